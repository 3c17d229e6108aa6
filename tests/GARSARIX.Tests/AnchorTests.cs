using System;
using System.IO;
using System.Linq;
using System.Threading;
using GARSARIX.Calculation;
using GARSARIX.Contracts;
using GARSARIX.Project;
using GARSARIX.Services;
using GARSARIX.ViewModel;
using SellaVia.Measurement;
using Xunit;

namespace GARSARIX.Tests
{
    /// <summary>
    /// The anchor of a position as the program makes it and the Anchor tab chooses it: the values of
    /// its row in the product table of its type, read through the database service.
    /// </summary>
    [Collection("ApplicationServices")]
    public class AnchorTests : IDisposable, ICalculationCalculatedListener
    {
        private readonly ICalculationService service;
        private readonly IDataElementService data;
        private readonly ManualResetEvent calculated = new ManualResetEvent(false);

        public AnchorTests()
        {
            ApplicationServices.Load(new ViewControllerFactory(), new DataElementServiceFactory(), new FactoryServiceFactory(),
                                     new CalculationServiceFactory(), new DataBaseServiceFactory(), new PlusServiceFactory());
            service = ApplicationServices.getService<ICalculationService>();
            data = ApplicationServices.getService<IDataElementService>();
        }

        public void Dispose()
        {
            ApplicationServices.Destroy();
        }

        void ICalculationCalculatedListener.OnCalculated(object sender, IResults result)
        {
            calculated.Set();
        }

        [Fact]
        public void NewPositionCalculatesWithTheValuesOfItsProductRow()
        {
            // The start's position: T-FIXX GV M12x70, row ('M12', 70) of TAB_TFIXX_GV.
            IPosition position = service.Position;
            position.Common.DesignCode = EDesignCode.EN_1992_4;
            service.attach(this);

            service.Start();

            Assert.True(calculated.WaitOne(10000));
            Assert.True(service.IsSuccessful);
            IResults results = position.Results;
            Assert.All(new[] { results.BetaMax, results.VCCF.Beta, results.VCPF.Beta, results.VPOF.Beta }, beta => Assert.InRange(beta, 0, 1));
            // Cone, cracked C20/25: N0Rk,c = 8.9·√20·hef^1.5 with hef 61.6; pull-out: 7.5·AH·20 with AH 213.8.
            Assert.Equal(8.9 * Math.Sqrt(20) * Math.Pow(61.6, 1.5) / 1000, results.VCCF.NRkc0, 6);
            Assert.Equal(7.5 * 213.8 * 20 / 1000, results.VPOF.NRkp, 6);
        }

        [Fact]
        public void AnchorTabTakesTheRowOfTheChosenAnchorAndASavedProjectKeepsItsValues()
        {
            var model = new AnchorViewModel();
            IGarsarixAnchor anchor = model.Position.GarsarixAnchor;

            // M16 holds 90 and 180; the first takes the place of 70.
            model.Thread = "M16";
            Assert.Equal(new[] { 90.0, 180.0 }, model.Lengths);
            Assert.Equal(90, anchor.Len);
            Assert.Equal(90 - 0.7 * 16, anchor.Hef, 6);
            // The 1988 bolts keep M16, with its one length.
            model.AnchorType = EAnchorType.BOLT_1988_GV;
            Assert.Equal("1988 GV M16x220", anchor.Name);
            Assert.Equal(new[] { 208.8, 220, 18, 157, 16 }, new[] { anchor.Hef, anchor.Hnom, anchor.Df, anchor.AS, anchor.Dnom });
            Assert.Contains("8.8", model.ScrewClasses);

            anchor.Hef = 200;
            string file = Path.GetTempFileName();
            data.Root.Save(file);
            data.Root.Load(file);
            File.Delete(file);
            Assert.Equal(200, ((IPosition)data.Root.Elements.Single()).GarsarixAnchor.Hef);
        }

        [Fact]
        public void MultiDesignOfACenTsPositionRunsOnTheCenTsCoreOverItsTypeTable()
        {
            // The start's position is designed after EN 1992-4; the project explorer's New adds one
            // after CEN/TS, the default, and selects it.
            service.Position.Common.DesignCode = EDesignCode.EN_1992_4;
            Assert.IsAssignableFrom<ICalculationEN_1992_4>(service.SelectedCalculationCore);
            data.Add(data.Root.CreateElement());
            IPosition position = service.Position;
            position.Loads.ActiveLoad.Nd[Pointload.kN] = 40;
            var model = new AnchorViewModel();

            var suitable = model.MultiDesign();

            Assert.IsAssignableFrom<ICalculationCENTS1992_4>(service.SelectedCalculationCore);
            // Up to M20 (Cmin 5 d within C4 = 100): the cone of M10x60 takes 0.97 after CEN/TS,
            // more than 1 after EN 1992-4.
            Assert.Equal(new[] { "M10x60", "M10x120", "M12x70", "M12x140", "M16x90", "M16x180", "M20x110", "M20x220" },
                         suitable.Select(a => a.Name.Replace("T-FIXX GV ", "")));
            Assert.Equal((0.97).ToString("0.00"), suitable[0].Utilisation);
            Assert.All(suitable, a => Assert.Equal("8.8", a.ScrewClass));
            model.Choose(suitable[1]);
            Assert.Same(suitable[1].Anchor, position.GarsarixAnchor);
            Assert.Equal(suitable[1].ScrewClass, position.ScrewStrengthClass);
        }
    }
}
