using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Threading;
using GARSARIX.Calculation;
using GARSARIX.Calculation.Resources;
using GARSARIX.Contracts;
using GARSARIX.Project;
using GARSARIX.Services;
using SellaVia.Measurement;
using Xunit;

// The language tests switch the process's default cultures for a moment, which tests running
// beside them would read.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace GARSARIX.Tests
{
    /// <summary>
    /// The calculation runs as the program joins it: the services are registered through their
    /// factories, the selected position is the view controller's model, the calculation service
    /// starts, and the results are read from the position.
    /// </summary>
    [Collection("ApplicationServices")]
    public class CalculationTests : IDisposable
    {
        // M12, stressed area 84.3 mm², screw class 8.8 (fuk 800): the shipped sample rows.
        private const double NRks = 84.3 * 800 / 1000;

        private readonly ICalculationService service;
        private readonly IPosition position;
        private readonly Listener listener = new Listener();

        public CalculationTests()
        {
            ApplicationServices.Load(new FactoryServiceFactory(), new ViewControllerFactory(), new DataElementServiceFactory(),
                                     new DataBaseServiceFactory(), new PlusServiceFactory(), new CalculationServiceFactory());
            service = ApplicationServices.getService<ICalculationService>();
            service.attach(listener);
            position = service.Position;

            // One M12 anchor without plate, far from every edge, in cracked C20/25, under 20 kN of
            // tension (and the new position's 1 kN of shear).
            position.Geometry.AnchorGroupLayoutNr = AnchorGroupLayout.Anchor_0;
            position.Geometry.Edges = 0;
            SetAnchor(position.GarsarixAnchor, "M12", 100, 84.3);
            position.Loads.ActiveLoad.Nd[Pointload.kN] = 20;
        }

        public void Dispose()
        {
            ApplicationServices.Destroy();
        }

        internal static void SetAnchor(IGarsarixAnchor anchor, string thread, double hef, double stressedArea)
        {
            double d = double.Parse(thread.Substring(1), CultureInfo.InvariantCulture);
            anchor.AnchorType = EAnchorType.BOLT_1988_GV;
            anchor.Thread = thread;
            anchor.Hef = hef;
            anchor.Hnom = hef + 10;
            anchor.Cmin = 30;
            anchor.Smin = 50;
            anchor.Df = d + 2;
            anchor.AS = stressedArea;
            anchor.AH = 400;
            anchor.Dnom = d;
            anchor.Lf = hef;
            anchor.K3 = 1;
        }

        private class Listener : ICalculationStartedListener, ICalculationCalculatedListener, ICalculationClearedListener
        {
            public readonly AutoResetEvent Calculated = new AutoResetEvent(false);
            public int Started;
            public int Cleared;

            public void OnStarted(object sender, EventArgs e)
            {
                Started++;
            }

            public void OnCalculated(object sender, IResults result)
            {
                Calculated.Set();
            }

            public void OnCleared(object sender, EventArgs e)
            {
                Cleared++;
            }
        }

        /// <summary>Starts the calculation and waits until the service tells it is calculated.</summary>
        private IResults Calculate()
        {
            service.Start();
            Assert.True(listener.Calculated.WaitOne(10000));
            return position.Results;
        }

        // ---- the jobs ----

        [Fact]
        public void PositionIsCalculatedAfterEN1992_4()
        {
            position.Common.DesignCode = EDesignCode.EN_1992_4;

            IResults results = Calculate();

            Assert.IsAssignableFrom<ICalculationEN_1992_4>(service.SelectedCalculationCore);
            Assert.True(service.IsSuccessful);
            Assert.Equal(new[] { 20.0 }, results.RSNedList);
            // Steel: NEd / (As·fuk / γMs) = 20 / (67.44 / 1.5).
            Assert.Equal(20 / (NRks / 1.5), results.VSTF.Beta, 6);
            // Concrete cone, cracked: N0Rk,c = 8.9·√fck·hef^1.5 = 8.9·√20·1000 N = 39.80 kN.
            Assert.Equal(39.802, results.VCCF.NRkc0, 3);
            Assert.Equal(20 / (39.802 / 1.5), results.VCCF.Beta, 3);
        }

        [Fact]
        public void SamePositionAfterCENTS1992_4GivesItsOwnResults()
        {
            position.Common.DesignCode = EDesignCode.CENTS;

            IResults results = Calculate();

            Assert.IsAssignableFrom<ICalculationCENTS1992_4>(service.SelectedCalculationCore);
            Assert.True(service.IsSuccessful);
            // Concrete cone, cracked: N0Rk,c = 8.5·√fck,cube·hef^1.5 = 8.5·√25·1000 N = 42.5 kN.
            Assert.Equal(42.5, results.VCCF.NRkc0, 6);
            Assert.Equal(20 / (42.5 / 1.5), results.VCCF.Beta, 6);
            // Pull-out from the table: 7.5·Ah·25 for C20/25 (factor 1), Ah = π/4·(20.4² − 12²).
            Assert.Equal(7.5 * Math.PI / 4 * (20.4 * 20.4 - 144) * 25 / 1000, results.VPOF.NRkp, 3);
            Assert.Equal(1.0, results.VPOF.Psi_c);
        }

        [Fact]
        public void FireCaseIsCalculatedWithTheFireResistances()
        {
            // The new position's second load case is its fire case.
            position.Loads.Pointloads[0].IsActiv = false;
            IDesignLoad fire = position.Loads.Pointloads[1];
            fire.IsActiv = true;
            fire.Nd[Pointload.kN] = 1;
            fire.Fireload.Duration = FireDuration.R60;

            IResults results = Calculate();

            // Steel: σRk,s,fi·As = 30·84.3 N for R60, γMs,fi = 1.
            Assert.Equal(30 * 84.3 / 1000, results.VSTF.NRks, 6);
            Assert.Equal(1.0, results.VSTF.GammaMs);
            Assert.Equal(1 / (30 * 84.3 / 1000), results.VSTF.Beta, 6);
            // Cone: s_cr,N = 4·hef, N0Rk,c reduced by hef/200, γMc = 1.
            Assert.Equal(400, results.VCCF.S_crN);
            Assert.Equal(42.5 * 100 / 200, results.VCCF.NRkc0, 6);
            Assert.Equal(1.0, results.VCCF.GammaMc);
        }

        [Fact]
        public void MultiDesignKeepsTheAnchorsWithinThePermittedUtilisation()
        {
            position.Common.DesignCode = EDesignCode.EN_1992_4;
            position.Results.PermittedMaxUtilisation = 80;
            var factory = ApplicationServices.getService<IFactoryService>();
            var available = new List<IGarsarixAnchor>();
            foreach (var size in new[] { Tuple.Create("M10", 60.0, 58.0), Tuple.Create("M12", 100.0, 84.3), Tuple.Create("M16", 150.0, 157.0) })
            {
                IGarsarixAnchor anchor = factory.createGarsarixAnchor();
                SetAnchor(anchor, size.Item1, size.Item2, size.Item3);
                available.Add(anchor);
            }
            List<IGarsarixAnchor> suitable = null;
            List<IResults> results = null;
            var screwClasses = new List<string>();
            List<string> utilisations = null;

            service.SelectedCalculationCore.MultiDesign(available, ref suitable, ref results, ref screwClasses, ref utilisations);

            // The M10 cone takes 20 / (8.9·√20·60^1.5 N / 1.5) = 1.62 and is left out. The M12 cone
            // takes 0.75; for the M16 pull-out governs: 20 / (7.5·Ah·fck / 1.5) = 20 / 40.
            Assert.Equal(new[] { "M12", "M16" }, suitable.Select(a => a.Thread));
            Assert.Equal(new[] { "8.8", "8.8" }, screwClasses);
            Assert.Equal(new[] { (0.75).ToString("0.00"), (0.50).ToString("0.00") }, utilisations);
            Assert.All(results, r => Assert.True(r.VCCF.Beta <= 0.8));
        }

        [Fact]
        public void NoEquilibriumIsReportedWithItsMessage()
        {
            // A single anchor without plate cannot take a bending moment alone.
            position.Loads.ActiveLoad.Nd[Pointload.kN] = 0;
            position.Loads.ActiveLoad.Mx[PointMoment.kNm] = 10;

            IResults results = Calculate();

            IValidationMessage message = results.MessageList.Single();
            Assert.Equal((int)EValidationMessageID.NOEQUILIBRIUM, message.ID);
            Assert.Equal(EValidationMessageType.Error, message.Type);
            Assert.Equal(CalcResource.NoEquilibrium, message.Message);
            Assert.False(results.IsInputValid);
            Assert.False(service.IsSuccessful);
            Assert.Empty(results.RSNedList);
        }

        [Fact]
        public void DistancesBelowTheMinimumAreNotCalculatedWithoutPlus()
        {
            position.Geometry.Edges = 2;
            position.Geometry.C1[Linear.mm] = 25;
            // Plus is a purchase: no password unlocks it here, and a locked Plus cannot be enabled.
            IPlusService plus = ApplicationServices.getService<IPlusService>();
            Assert.False(plus.WillUnlock("0000-0000"));
            plus.Enabled = true;

            service.Start();

            Assert.False(plus.Enabled);
            Assert.Equal(0, listener.Started);
            Assert.Empty(position.Results.RSNedList);
            Assert.False(service.IsSuccessful);
        }

        [Fact]
        public void EmbedmentAndCoverBeyondTheThicknessAreNotCalculated()
        {
            // Hnom 110 + Cnom 30 > 130.
            position.Basement.Thickness[Linear.mm] = 130;

            service.Start();

            Assert.Equal(0, listener.Started);
            Assert.Empty(position.Results.RSNedList);
            Assert.False(service.IsSuccessful);
        }
        // ---- the rules the jobs rest on ----

        [Fact]
        public void OverlappingConeAreasOfAGroupCountOnce()
        {
            position.Common.DesignCode = EDesignCode.EN_1992_4;
            // 2 by 2 anchors 150 apart: the four 300 by 300 cone areas unite to 450 by 450.
            position.Geometry.AnchorGroupLayoutNr = AnchorGroupLayout.Anchor_4;

            IResults results = Calculate();

            Assert.Equal(new[] { 5.0, 5.0, 5.0, 5.0 }, results.RSNedList);
            Assert.Equal(450 * 450, results.VCCF.A_cN, 6);
            Assert.Equal(300 * 300, results.VCCF.A_cN0, 6);
        }

        [Fact]
        public void BendingIsCarriedInEquilibriumAboutThePlateMiddle()
        {
            position.Geometry.AnchorGroupLayoutNr = AnchorGroupLayout.Anchor_4;
            IDesignLoad load = position.Loads.ActiveLoad;
            load.Nd[Pointload.kN] = -20;
            load.Mx[PointMoment.kNm] = 10;
            load.My[PointMoment.kNm] = 5;

            IResults results = Calculate();

            // Forces in kN, points in mm about the plate middle with y upwards, moments in kNmm.
            Assert.Equal(-20, results.RSNedList.Sum() + results.RSNedCon, 2);
            Assert.Equal(results.RSNedList.Sum(), results.RSNedGroup, 6);
            Assert.InRange(results.RSNedGroup * results.RSRTFPt.Y + results.RSNedCon * results.RSRCFPt.Y, 9990, 10010);
            Assert.InRange(-(results.RSNedGroup * results.RSRTFPt.X + results.RSNedCon * results.RSRCFPt.X), 4990, 5010);
            // Mx and My lift the anchor at the upper left, (0, 0) on the plan whose y points down.
            Assert.Equal(results.RSNedList.Max(), results.RSNedList[0]);
        }

        [Fact]
        public void BendingJustBelowAFullTurnEndsInEquilibrium()
        {
            // Mx with a small negative My points just below 2π: the plate's angle is bracketed
            // around 2π, where the search used to run on without end.
            position.Geometry.AnchorGroupLayoutNr = AnchorGroupLayout.Anchor_6;
            IDesignLoad load = position.Loads.ActiveLoad;
            load.Nd[Pointload.kN] = -20;
            load.Mx[PointMoment.kNm] = 10;
            load.My[PointMoment.kNm] = -0.2;

            var run = System.Threading.Tasks.Task.Run(() => Calculate());
            Assert.True(run.Wait(60000));
            IResults results = run.Result;

            Assert.True(service.IsSuccessful);
            Assert.Equal(-20, results.RSNedList.Sum() + results.RSNedCon, 2);
            Assert.InRange(results.RSNedGroup * results.RSRTFPt.Y + results.RSNedCon * results.RSRCFPt.Y, 9990, 10010);
            Assert.InRange(-(results.RSNedGroup * results.RSRTFPt.X + results.RSNedCon * results.RSRCFPt.X), -210, -190);
        }

        [Fact]
        public void SmallMomentsLeaveEveryAnchorInTensionAsOnARigidPlate()
        {
            position.Geometry.AnchorGroupLayoutNr = AnchorGroupLayout.Anchor_4;
            IDesignLoad load = position.Loads.ActiveLoad;
            load.Nd[Pointload.kN] = 12.5;
            load.Mx[PointMoment.kNm] = 0.3;
            load.My[PointMoment.kNm] = 0.1;

            IResults results = Calculate();

            // The anchors (0,0), (0,150), (150,0), (150,150) on the plan whose y points down lie at
            // x = ∓75, y = ±75 about the plate middle with y upwards: Σx² = Σy² = 4·75² = 22500 mm².
            // F = N/4 + Mx·y/Σy² − My·x/Σx² = 3.125 ± 300·75/22500 ± 100·75/22500 = 3.125 ± 1 ± 1/3 kN.
            double[] expected = { 3.125 + 1 + 1 / 3.0, 3.125 - 1 + 1 / 3.0, 3.125 + 1 - 1 / 3.0, 3.125 - 1 - 1 / 3.0 };
            Assert.Equal(4, results.RSNedList.Count);
            for (int i = 0; i < 4; i++)
                Assert.Equal(expected[i], results.RSNedList[i], 3);
            Assert.Equal(0, results.RSNedCon);
        }

        [Fact]
        public void BlowOutNearAnEdgeCountsTheSpacingAlongThatEdge()
        {
            position.Common.DesignCode = EDesignCode.EN_1992_4;
            // Two anchors 150 apart along edge C3, 40 from it (less than hef/2).
            position.Geometry.AnchorGroupLayoutNr = AnchorGroupLayout.Anchor_4;
            position.Geometry.Edges = 1;
            position.Geometry.C3[Linear.mm] = 40;

            IResults results = Calculate();

            // ψg,Nb = √n + (1 − √n)·s/(4·c1) with n = 2, s = 150, c1 = 40.
            Assert.True(results.VBOF.Relevant);
            Assert.Equal(Math.Sqrt(2) + (1 - Math.Sqrt(2)) * 150 / 160, results.VBOF.Psi_gnb[2], 6);
        }

        [Fact]
        public void PullOutTakesTheFactorOfTheConcreteClassUpToC50_60()
        {
            position.Basement.Concrete = "C30/37";
            Assert.Equal(37 / 25.0, Calculate().VPOF.Psi_c, 6);

            // Stronger classes count as C50/60.
            position.Basement.Concrete = "C55/67";
            Assert.Equal(60 / 25.0, Calculate().VPOF.Psi_c, 6);
        }

        [Fact]
        public void EveryAnchorTheModelOffersFindsItsResistances()
        {
            IGarsarixAnchor anchor = position.GarsarixAnchor;
            // One type for each table key the two calculations choose by type (the last one takes the default key).
            var types = new[] { EAnchorType.TFIXX_GV, EAnchorType.TFIXX_A4, EAnchorType.PLATE_1980_GV, EAnchorType.PLATE_1980_A4_80,
                                EAnchorType.BOLT_1988_A4_50, EAnchorType.BOLT_1988_A4_80, EAnchorType.HAB_H, EAnchorType.TWS_GV, EAnchorType.BOLT_1988_GV };
            foreach (EDesignCode code in new[] { EDesignCode.EN_1992_4, EDesignCode.CENTS })
            {
                position.Common.DesignCode = code;
                foreach (EAnchorType type in types)
                {
                    anchor.AnchorType = type;
                    IResults results = Calculate();
                    Assert.True(results.VSTF.NRks > 0 && results.VSSF.VRks > 0, code + " " + type);
                    Assert.True(code == EDesignCode.EN_1992_4 || results.VPOF.NRkp > 0, code + " " + type);
                    // The fire case reads its own table.
                    position.Loads.Pointloads[1].IsActiv = true;
                    position.Loads.Pointloads[0].IsActiv = false;
                    position.Loads.Pointloads[1].Nd[Pointload.kN] = 1;
                    results = Calculate();
                    Assert.True(results.VSTF.NRks > 0 && results.VSSF.VRks > 0, code + " " + type + " fire");
                    position.Loads.Pointloads[0].IsActiv = true;
                    position.Loads.Pointloads[1].IsActiv = false;
                }
            }
        }

        [Fact]
        public void ShowResultsReplaysAFinishedCalculationUntilTheModelChanges()
        {
            Calculate();

            service.ShowResults();
            Assert.True(listener.Calculated.WaitOne(0));

            // A remark changes no result; any other change clears them.
            position.Common.Remark = "checked";
            Assert.True(service.IsSuccessful);
            position.Geometry.C1[Linear.mm] = 500;
            int cleared = listener.Cleared;
            service.ShowResults();
            Assert.False(listener.Calculated.WaitOne(0));
            Assert.Equal(cleared + 1, listener.Cleared);
            Assert.False(service.IsSuccessful);
        }

        [Fact]
        public void GermanChosenThroughTheLanguageChangeGivesGermanMenuAndCalculationTexts()
        {
            CultureInfo before = Thread.CurrentThread.CurrentUICulture, beforeCulture = Thread.CurrentThread.CurrentCulture;
            try
            {
                // German chosen in the language list runs the command that CommandProvider.cmdCultureChange holds.
                var command = new GARSARIX.Windows.Commands.LanguageChangeCommand();
                string told = null;
                command.CanExecuteChanged += (sender, e) => told = Thread.CurrentThread.CurrentUICulture.Name;
                command.Execute(new CultureInfo("de-DE"));
                Assert.Equal("de-DE", told);
                Assert.Equal("Datei", GARSARIX.ViewModel.Resources.MenuResource.FileMenuFile);

                position.Loads.ActiveLoad.Nd[Pointload.kN] = 0;
                position.Loads.ActiveLoad.Mx[PointMoment.kNm] = 10;
                IResults results = Calculate();

                Assert.Equal("Kein Gleichgewicht gefunden: Die Ankerplatte kann die Lasten nicht aufnehmen.", results.MessageList.Single().Message);
            }
            finally
            {
                Thread.CurrentThread.CurrentUICulture = before;
                CultureInfo.DefaultThreadCurrentUICulture = null;
                Thread.CurrentThread.CurrentCulture = beforeCulture;
                CultureInfo.DefaultThreadCurrentCulture = null;
            }
        }
    }
}
