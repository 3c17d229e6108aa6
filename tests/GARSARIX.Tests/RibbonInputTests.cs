using System;
using System.IO;
using System.Threading;
using System.Windows.Automation;
using GARSARIX.Calculation;
using GARSARIX.Contracts;
using GARSARIX.MergedReport;
using GARSARIX.Project;
using GARSARIX.Services;
using GARSARIX.ViewModel;
using GARSARIX.ViewModel.Resources;
using GARSARIX.Windows.Commands;
using SellaVia.Measurement;
using Xunit;

namespace GARSARIX.Tests
{
    /// <summary>
    /// The inputs of the main window's ribbon, through the view model its controls bind to, over
    /// the services as the program's start registers them; the ribbon's Calculate command
    /// calculates. The reports of a position and the merged report's choice of positions.
    /// </summary>
    [Collection("ApplicationServices")]
    public class RibbonInputTests : IDisposable, ICalculationCalculatedListener
    {
        private readonly AutoResetEvent calculated = new AutoResetEvent(false);
        private readonly ResultViewModel ribbon;

        public RibbonInputTests()
        {
            ApplicationServices.Load(new ViewControllerFactory(), new DataElementServiceFactory(), new FactoryServiceFactory(),
                                     new CalculationServiceFactory(), new DataBaseServiceFactory(), new PlusServiceFactory());
            ribbon = new ResultViewModel();
            ribbon.CalculationService.attach(this);

            // One M12 anchor without plate, far from every edge, in cracked C20/25 after EN 1992-4,
            // under 20 kN of tension.
            IPosition position = ribbon.Position;
            position.Common.DesignCode = EDesignCode.EN_1992_4;
            position.Geometry.AnchorGroupLayoutNr = AnchorGroupLayout.Anchor_0;
            position.Geometry.Edges = 0;
            CalculationTests.SetAnchor(position.GarsarixAnchor, "M12", 100, 84.3);
            position.Loads.ActiveLoad.Nd[Pointload.kN] = 20;
        }

        public void Dispose()
        {
            ApplicationServices.Destroy();
        }

        void ICalculationCalculatedListener.OnCalculated(object sender, IResults result)
        {
            calculated.Set();
        }

        private IResults Calculate()
        {
            new CalculationCommand().Execute(ribbon.Position);
            Assert.True(calculated.WaitOne(10000));
            return ribbon.Position.Results;
        }

        [Fact]
        public void ConcreteChosenInTheRibbonIsCalculated()
        {
            Assert.Contains("C50/60", ribbon.Concretes);

            // Concrete cone: N0Rk,c = k1·√fck·hef^1.5, k1 8.9 cracked and 12.7 uncracked.
            ribbon.IsCracked = false;
            ribbon.Concrete = "C30/37";
            Assert.Equal(12.7 * Math.Sqrt(30), Calculate().VCCF.NRkc0, 3);
        }

        [Fact]
        public void ThicknessEditedInTheRibbonClearsTheResultsAndMarksTheProjectChanged()
        {
            Calculate();
            IDataElementService data = ApplicationServices.getService<IDataElementService>();
            data.Root.Changed = false;

            ribbon.Thickness = 250;

            Assert.False(ribbon.CalculationService.IsSuccessful);
            Assert.Empty(ribbon.Position.Results.RSNedList);
            // LoadSave.SecurityQuestion asks before closing a changed project.
            Assert.True(data.Root.Changed);
        }

        [Fact]
        public void ShortOrFullReportChosenInTheRibbonIsWritten()
        {
            string fullTitle = "D. " + GeneralResource.RSProofOverviewTitle;
            try
            {
                Calculate();
                Assert.Contains(fullTitle, ribbon.Report);

                // The report shown is written anew.
                ribbon.FullReport = false;
                Assert.False(ribbon.FullReport);
                Assert.DoesNotContain(fullTitle, ribbon.Report);
                Assert.Contains(GeneralResource.RSProofOverviewTitle, ribbon.Report);
            }
            finally
            {
                ribbon.FullReport = true;
            }
        }

        [Fact]
        public void NoReportIsWrittenForAPositionWithoutResults()
        {
            // A run that fails leaves none: a single anchor without plate takes no bending moment alone.
            IDesignLoad load = ribbon.Position.Loads.ActiveLoad;
            load.Nd[Pointload.kN] = 0;
            load.Mx[PointMoment.kNm] = 10;
            Calculate();
            Assert.Equal(string.Empty, ribbon.Report);

            load.Mx[PointMoment.kNm] = 0;
            load.Nd[Pointload.kN] = 20;
            ribbon.Position.Common.DesignCode = EDesignCode.CENTS;
            Calculate();
            // A static load's proofs print the plain symbols; ",fi" belongs to a fire load.
            Assert.DoesNotContain("Rd,s,fi", ribbon.Report);
            // The project explorer's New adds a position after CEN/TS too and selects it; the report
            // choice replays no outcome of the other position.
            var data = ApplicationServices.getService<IDataElementService>();
            data.Add(data.Root.CreateElement());
            try
            {
                ribbon.FullReport = false;
                Assert.False(calculated.WaitOne(0));
                Assert.Equal(string.Empty, ribbon.Report);
            }
            finally
            {
                ribbon.FullReport = true;
            }
        }

        [Fact]
        public void MergedReportOfAnOpenedProjectTakesOnlyThePositionWithResults()
        {
            // A project of three positions is opened; opening calculates the selected one.
            var data = ApplicationServices.getService<IDataElementService>();
            data.Add(data.Root.CreateElement());
            data.Add(data.Root.CreateElement());
            string file = Path.GetTempFileName();
            data.Root.Save(file);
            data.Root.Load(file);
            File.Delete(file);
            Calculate();

            var model = new MergedReportViewModel();
            model.GetPosToUse();

            Assert.Equal(3, model.PostionsToUse.Count);
            ReportPos ticked = Assert.Single(model.PostionsToUse, reportPos => reportPos.CheckState == ToggleState.On);
            Assert.Same(ribbon.Position, ticked.Position);
            // The merged report's worker writes the report of each ticked position.
            Assert.NotEqual(string.Empty, new ReportGenerator(null, true) { Pos2Report = ticked.Position }.DetailReport());
        }
    }
}
