using System;
using System.Threading;
using GARSARIX.Calculation;
using GARSARIX.Contracts;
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
    /// calculates.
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
    }
}
