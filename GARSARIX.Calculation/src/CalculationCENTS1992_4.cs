/*
 * Checks a single anchor position against a set of tension, shear and combined failure modes, and
 * in MultiDesign screens a list of candidate anchors with the same checks. Start runs Calculate on
 * a BackgroundWorker while pumping the dispatcher, so the caller sees a blocking call that still
 * delivers progress and completion events. Calculate and MultiDesign call the failure methods in a
 * fixed order on one IResults object. Each method reads per-anchor load values from that object
 * and writes its own record (VSTF, VPOF, VCCF and so on), and later methods read records written
 * earlier. Each failure method returns a utilisation ratio: design load over design resistance.
 */
using GeoLib;
using SellaVia.Common;
using SellaVia.Data;
using SellaVia.Log;
using SellaVia.Measurement;
using SellaVia.Services;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Diagnostics;
using System.Globalization;
using System.Windows;
using System.Windows.Threading;
using GARSARIX.Contracts;
using GARSARIX.Services;

namespace GARSARIX.Calculation
{
    /// <summary>
    /// Besides the run lifecycle (Start, IsSuccessful, SteelType, MultiDesign), the public failure
    /// methods can be called one by one. Several of them depend on values an earlier method left in
    /// the results object. The pry-out check reads VCCF.Hef.
    /// AnchorageFailureOfSupplementaryReinforcement reads VRSSF.NEdre and VRSSF.Edge.
    /// SteelFailureOfSupplementaryReinforcement reads VCEF.Beta.
    /// </summary>
    internal class CalculationCENTS1992_4 : CalculationBase, ICalculationCENTS1992_4
    {
        /// <summary>
        /// Culture of the thread that called Start. The worker thread copies it in
        /// backgroundWorker_DoWork, so parsing and formatting there follow the caller's culture
        /// (double.Parse in GetFbd, for example).
        /// </summary>
        CultureInfo cultureInfo = null;

        /// <summary>
        /// Default construcor
        /// </summary>
        public CalculationCENTS1992_4()
        {
            // The handlers are attached once per instance. Start reuses the same inherited
            // backgroundWorker for every run, so attaching them a second time would run each
            // handler twice per event.
            backgroundWorker.DoWork += new DoWorkEventHandler(backgroundWorker_DoWork);
            backgroundWorker.ProgressChanged += new ProgressChangedEventHandler(backgroundWorker_ProgressChanged);
            backgroundWorker.RunWorkerCompleted += new RunWorkerCompletedEventHandler(backgroundWorker_RunWorkerCompleted);
        }

        /// <summary>
        /// Gets a value indicating whether this calculation is successful.
        /// </summary>
        /// <value>
        ///   <c>true</c> if this instance is successful; otherwise, <c>false</c>.
        /// </value>
        public override bool IsSuccessful
        {
            get
            {
                // Without a position there is no result to judge, so the property is false.
                if (Position != null)
                {
                    // A run that has ended, was neither cancelled nor cleared since, and left no
                    // error message on the position.
                    return !isBusy && !isCleared && !isCanceled && Position.Results.IsInputValid;
                }
                return false;
            }
        }

        /// <summary>In this core TWS takes the plain "Bolt" rows.</summary>
        public override string SteelType(EAnchorType anchorType)
        {
            // Only TWS_GV is mapped here; every other anchor type takes the base mapping. The
            // returned string becomes the TYP key for the steel tension table lookups in
            // SteelFailureOfFastener.
            return anchorType == EAnchorType.TWS_GV ? "Bolt" : base.SteelType(anchorType);
        }

        /// <summary>
        /// Escapes a value that is written into a double quoted SQL literal.
        /// </summary>
        /// <param name="value">The value.</param>
        /// <returns></returns>
        private static string EscapeSqlValue(string value)
        {
            // Doubling each double quote keeps the value inside its quoted literal, so ab"c
            // becomes ab""c. A null value is passed through, and string.Format then writes it as
            // an empty string.
            return value == null ? value : value.Replace("\"", "\"\"");
        }

        /// <summary>
        /// Starts the check of the position.
        /// </summary>
        public override void Start()
        {
            try
            {
                // A second Start while a run is active returns at once, so only one run uses
                // backgroundWorker and the shared results at a time.
                if (IsBusy) { return; }

                // An error with this message ID left on the position by an earlier run is removed,
                // so it does not stay on the position during this one.
                Position.Results.RemoveMsg(EValidationMessageType.Error,EValidationMessageID.STOPPEDCALCULATIONS, "");

                //Set the culture info  variable of al the calculation
                cultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture;

                // Both flags are set before the worker starts. IsSuccessful reads isBusy, and
                // Calculate returns at once while isCanceled is true.
                isBusy = true;
                isCanceled = false;

                Clear();

                fireStarted();

                // RunWorkerAsync returns immediately. The loop below keeps Start from returning
                // until the worker is no longer busy or a cancellation is pending.
                backgroundWorker.RunWorkerAsync();

                //Wait until async calculation is done
                while (backgroundWorker.IsBusy)
                {
                    // Invoking an empty delegate at Background priority lets the dispatcher first
                    // process queued work of higher priority. That includes the ProgressChanged
                    // and RunWorkerCompleted handlers, which BackgroundWorker posts back to the
                    // starting thread when that thread has a dispatcher context. Without this
                    // call, those handlers could not run while the loop holds the thread. When
                    // there is no current Application, the loop only polls IsBusy without
                    // dispatching.
                    if (!backgroundWorker.CancellationPending)
                    {
                        //Wait for all events to be done in the main thread 
                        //if they  are fired from background calculations e.g fireProgressChanged.

                        Application.Current?.Dispatcher.Invoke(DispatcherPriority.Background, new Action(delegate { }));

                    }
                    else
                    {
                        // On a pending cancellation Start stops waiting and returns, while the
                        // worker may still be running. RunWorkerCompleted later resets isBusy.
                        Debug.WriteLine("CancellationPending = TRUE");
                        break;
                    }
                }
            }
            catch (Exception ex)
            {
                // An exception raised on this thread is logged together with the position's data
                // XML and is not rethrown. Exceptions from the worker itself arrive in
                // RunWorkerCompleted instead.
                IDataElementService dataElementService = ApplicationServices.getService<IDataElementService>();
                LogWriter.Write(ELogType.Error, ex, dataElementService.Root.GetDataXML(Position));
            }
        }

        /// <summary>
        /// Backgrounds the worker do work.
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">The <see cref="DoWorkEventArgs"/> instance containing the event data.</param>
        /// <exception cref="System.Exception"></exception>
        protected void backgroundWorker_DoWork(object sender, DoWorkEventArgs e)
        {
            // Runs on the worker thread. Every result write made by Calculate happens here while
            // Start keeps the calling thread pumping.
            try
            {
                // Progress runs 5, then 15 from inside Calculate, then 80 and 100. Each report
                // reaches listeners through backgroundWorker_ProgressChanged.
                backgroundWorker.ReportProgress(5);

                //Set culture info in async calculations 
                System.Threading.Thread.CurrentThread.CurrentCulture = cultureInfo;
                // Both culture and UI culture take the caller's culture, so number handling and
                // resource lookups on this thread match the thread that called Start.
                System.Threading.Thread.CurrentThread.CurrentUICulture = cultureInfo;

                // Abort the operation if the user has canceled.
                if (backgroundWorker.CancellationPending)
                {
                    // Setting e.Cancel makes RunWorkerCompleted see a cancelled run with no error,
                    // so isCleared stays false there.
                    e.Cancel = true;
                    return;
                }

                // Abort the operation if the user has canceled.
                if (backgroundWorker.CancellationPending)
                {
                    e.Cancel = true;
                    return;
                }

                // Calculate runs the whole check synchronously on this thread and writes its
                // findings into Position.Results.
                Calculate();

                backgroundWorker.ReportProgress(80);

                // Abort the operation if the user has canceled.
                if (backgroundWorker.CancellationPending)
                {
                    e.Cancel = true;
                    return;
                }

                backgroundWorker.ReportProgress(100);

            }
            catch (Exception ex)
            {
                // The new exception keeps the caught message and its inner exception.
                // BackgroundWorker catches it and hands it to RunWorkerCompleted as e.Error, where
                // it is logged.
                throw new Exception(ex.Message, ex.InnerException);
            }
        }

        /// <summary>
        /// Handles the ProgressChanged event of the backgroundWorker control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="ProgressChangedEventArgs"/> instance containing the event data.</param>
        private void backgroundWorker_ProgressChanged(object sender, ProgressChangedEventArgs e)
        {
            //Fire progress changed event.
            fireProgressChanged(e);
        }

        /// <summary>
        /// Handles the RunWorkerCompleted event of the backgroundWorker control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="RunWorkerCompletedEventArgs"/> instance containing the event data.</param>
        private void backgroundWorker_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            //Fire calculated event

            isBusy = false;
            isCleared = e.Error != null; // a run that failed leaves no results
            // fireCalculated runs after isBusy and isCleared are updated, so handlers that read
            // IsSuccessful see this run's outcome.
            fireCalculated();

            //If error occur during the execution of the calculation write them into the log file.
            //Notice: Exceptions should be handled inside the calculation and written to log using LogWriter class.

            if (e.Error != null)
            {
                // A worker exception is logged here together with the position's data XML, after
                // listeners were notified. It is not rethrown.
                IDataElementService dataElementService = ApplicationServices.getService<IDataElementService>();
                LogWriter.Write(ELogType.Error, e.Error, dataElementService.Root.GetDataXML(this.Position));
            }
        }

        /// <summary>
        /// Runs every check for the position's anchor in a fixed order on Position.Results: load
        /// distribution, steel, pull-out, cone, splitting, optional tension reinforcement,
        /// blow-out, steel shear, edge, pry-out, optional shear reinforcement, then one combined
        /// check. The order matters because later steps read what earlier ones wrote. Pry-out takes
        /// the cone step's ref values, and the combined step reads VCEF.Beta and VRSSF.Edge.
        /// Exceptions are rethrown to the worker.
        /// </summary>
        private void Calculate()
        {
            try
            {
                // The step of 10 added to the starting 5 gives the single progress report of 15
                // sent from this method.
                double dProgress_5 = 10;

                double dProgressAccumulate = 5;

                // Canceling
                if (isCanceled)
                    return;

                // initCalc is called before activLoad is tested. A null activLoad cancels the run
                // before Results.Clear below is reached.
                initCalc();

                if (activLoad == null)
                {
                    Cancel();
                    return;
                }

                // Results.Clear runs once per run, before any check writes to Position.Results.
                Position.Results.Clear();

                dProgressAccumulate += dProgress_5;
                backgroundWorker.ReportProgress((int)dProgressAccumulate);

                // This call comes before every check. All of them read per-anchor values such as
                // RSNedList, RSVedxList and RSNedBoltMax from the same results.
                GetTensileLoadAndShearLoadOfAnchor(Position.Results);

                // sBolt is the TYP key for the steel tension tables, sPlate for the pull-out table
                // and sBolt_SV for the steel shear tables. Several anchor types share keys; both
                // PLATE_1980 GV and FV variants, for example, use Plate and Bolt. Anchor types
                // that are not listed fall to Bolt for both keys.
                string sBolt = SteelType(Position.GarsarixAnchor.AnchorType);
                string sPlate = "";
                string sBolt_SV = "";
                switch (Position.GarsarixAnchor.AnchorType)
                {
                    case EAnchorType.TFIXX_GV:
                        sPlate = "T-FIXX-GV";
                        sBolt_SV = "T-FIXX";
                        break;
                    case EAnchorType.TFIXX_A4:
                        sPlate = "T-FIXX-A4";
                        sBolt_SV = "T-FIXX";
                        break;
                    case EAnchorType.PLATE_1980_GV:
                    case EAnchorType.PLATE_1980_FV:
                        sPlate = "Plate";
                        sBolt_SV = "Bolt";
                        break;
                    case EAnchorType.PLATE_1980_A4_80:
                        sPlate = "Plate";
                        sBolt_SV = "Bolt-A4-80";
                        break;
                    case EAnchorType.BOLT_1988_A4_50:
                        sPlate = "Bolt";
                        sBolt_SV = "Bolt-A4-50";
                        break;
                    case EAnchorType.BOLT_1988_A4_80_BOLT_A4:
                    case EAnchorType.BOLT_1988_A4_80:
                        sPlate = "Bolt";
                        sBolt_SV = "Bolt-A4-80";
                        break;
                    case EAnchorType.HAB_H:
                        sPlate = "HAB";
                        sBolt_SV = "HAB";
                        break;
                    default:
                        sPlate = "Bolt";
                        sBolt_SV = "Bolt";
                        break;
                }

                // For a stand-off, freely rotating group whose layout is not Anchor_0 and whose
                // RSEpsilonB is positive, free rotation is switched off on Position.Geometry
                // itself. This happens before the steel shear check, where it selects a factor of
                // 2 instead of 1 on the lever-arm resistance. The change stays on the geometry
                // after this run.
                if (Position != null && Position.Geometry.IsStandOff && Position.Geometry.IsFreeRotate && Position.Geometry.AnchorGroupLayoutNr != AnchorGroupLayout.Anchor_0
                    && Position.Results.RSEpsilonB > 0)
                {
                    Position.Geometry.SetIsFreeRotateInternal(false);
                }

                // Each check returns a utilisation ratio (design load over design resistance). Ns
                // and Vs are the steel ratios, kept apart for choosing the combined check below.
                double Ns = SteelFailureOfFastener(Position.GarsarixAnchor, sBolt, Position.ScrewStrengthClass, Position.Results);
                double NRkp = 0d;
                // NRkp comes back by ref as the table pull-out value, after any fire reduction,
                // without the concrete factor Psi_c.
                double Np = PullOutFailureOfFastener(Position.GarsarixAnchor, sPlate, ref NRkp, Position.Results);

                double NRkc_cp = 0d;
                double A_cN_cp = 0d;
                double s_crN = 0d;
                double psi_ecn = 1d;
                // The ref values start at 0, 0, 0 and 1. ConcreteConeFailure sets NRkc_cp, s_crN
                // and psi_ecn, which are then passed on to the pry-out check.
                double Nc = ConcreteConeFailure(Position.GarsarixAnchor, ref NRkc_cp, ref A_cN_cp, ref s_crN, ref psi_ecn, Position.Results);

                // The pull-out value passed to SplittingFailure is scaled by the Psi_c stored in
                // VPOF. That Psi_c is only written when the pull-out check saw a nonzero load.
                NRkp *= Position.Results.VPOF.Psi_c;
                double Nsp = SplittingFailure(Position.GarsarixAnchor, NRkp, 0d, Position.Results);

                double Nsu = 0d;
                double Nau = 0d;
                // The two tension reinforcement checks run only when the basement is flagged as
                // supplementary reinforced. Otherwise both ratios stay 0 and cannot raise the
                // maxima below.
                if (Position.Basement.IsSupplementaryReinforced)
                {
                    Nsu = ReinforcementSteelFailure(Position.Results);
                    Nau = ReinforcementAnchorageFailure(Position.GarsarixAnchor, Position.Results);
                }

                double NB = BlowOutFailure(Position.GarsarixAnchor, Position.Results);

                // Steel shear uses its own key sBolt_SV and the position's screw class. On the
                // stand-off lever path it also reads the steel tension table with that key.
                double Vs = SteelShearFailureOfFastener(Position.GarsarixAnchor, sBolt_SV, Position.ScrewStrengthClass, Position.Results);
                double Vc = ConcreteEdgeFailure(Position.GarsarixAnchor, Position.Results);
                // Pry-out receives the cone step's s_crN and psi_ecn. With a nonzero Mz it builds
                // its own values instead.
                double V_cp = ConcretePryOutFailure(Position.GarsarixAnchor, NRkc_cp, s_crN, psi_ecn, A_cN_cp, Position.Results);

                //supplementary reinforcement

                double Vsu = 0d;
                double Vau = 0d;
                // AnchorageFailureOfSupplementaryReinforcement reads the VRSSF values written by
                // the call before it, so the two must stay in this order.
                if (Position.Basement.IsSupplementaryReinforcedShear)
                {
                    Vsu = SteelFailureOfSupplementaryReinforcement(Position.Results);
                    AnchorageFailureOfSupplementaryReinforcement(Position.Results);
                }

                /** Combined tension and shear of fasteners **/

                double N_int = Math.Max(0d, Np);
                N_int = Math.Max(N_int, Nc);
                N_int = Math.Max(N_int, Nsp);
                N_int = Math.Max(N_int, NB);
                N_int = Math.Max(N_int, Nsu);
                N_int = Math.Max(N_int, Nau);

                // Vint starts from the largest edge-failure ratio, skipping an edge whose index
                // pairs with the VRSSF.Edge code: index 0 with 1, 1 with 8, 2 with 2, 3 with 4.
                // For example, Beta {0.5, 0.9, 0, 0} with Edge 8 gives 0.5.
                double Vint = 0d;
                if (Position.Results.VCEF.Beta[0] > Vint && Position.Results.VRSSF.Edge != 1)
                    Vint = Position.Results.VCEF.Beta[0];
                if (Position.Results.VCEF.Beta[1] > Vint && Position.Results.VRSSF.Edge != 8)
                    Vint = Position.Results.VCEF.Beta[1];
                if (Position.Results.VCEF.Beta[2] > Vint && Position.Results.VRSSF.Edge != 2)
                    Vint = Position.Results.VCEF.Beta[2];
                if (Position.Results.VCEF.Beta[3] > Vint && Position.Results.VRSSF.Edge != 4)
                    Vint = Position.Results.VCEF.Beta[3];
                Vint = Math.Max(Vint, V_cp);
                Vint = Math.Max(Vint, Vsu);
                Vint = Math.Max(Vint, Vau);

                // If any non-steel ratio exceeds the matching steel ratio, the other-failure
                // interaction is used with both maxima including steel; otherwise steel alone
                // decides. For example, Ns 0.4, Vs 0.3, N_int 0.5 and Vint 0.2 give N 0.5 and V
                // 0.3. The record of the combination not chosen is marked not relevant.
                if (N_int > Ns || Vint > Vs)
                {
                    N_int = Math.Max(N_int, Ns);
                    Vint = Math.Max(Vint, Vs);
                    CombinedTensionShearOtherFailure(N_int, Vint, Position.Results);
                    Position.Results.VCTSSF.Relevant = false;
                }
                else
                {
                    CombinedTensionShearSteelFailure(Ns, Vs, Position.Results);
                    Position.Results.VCTSOF.Relevant = false;
                }
            }
            catch (Exception ex)
            {
                throw new Exception(ex.Message, ex.InnerException);
            }
        }

        /// <summary>
        /// The design is calculated for multi anchors.
        /// </summary>
        /// <param name="availableAnchor">The list of anchors are defined by user in the data base</param>
        /// <param name="suitableAnchors">The list of anchors are concluded after the design</param>
        /// <param name="resultsList">The list of the resukts </param>
        /// <param name="screwClassList">The list of screw class that is used in calculation or design</param>
        /// <param name="utilizationList">The list of the utilization (maximum exploration) that is the maximum utilization for the given load.</param>
        public override void MultiDesign(List<IGarsarixAnchor> availableAnchor, ref List<IGarsarixAnchor> suitableAnchors, 
                                        ref List<IResults> resultsList, ref List<string> screwClassList, ref List<string> utilizationList)
        {
            // Screens each candidate in turn with the same checks as Calculate, but on a fresh
            // results object per candidate and with a screw class chosen for that anchor type. A
            // candidate is dropped at the first check whose ratio exceeds the permitted fraction.
            // Survivors are appended in matching order to the four ref lists, so index k in each
            // list describes the same anchor. Existing list contents are kept.
            try
            {
                initCalc();

                // With no active load nothing is screened, and the ref lists are left as they were
                // passed, even if null.
                if (activLoad == null)
                {
                    return;
                }

                if (suitableAnchors == null)
                    suitableAnchors = new List<IGarsarixAnchor>();
                if (resultsList == null)
                    resultsList = new List<IResults>();
                if (utilizationList == null)
                    utilizationList = new List<string>();

                // PermittedMaxUtilisation is read as a percentage. For example, 95 gives a limit
                // of 0.95, which every ratio below is compared with.
                double Fraction = Position.Results.PermittedMaxUtilisation / 100;
                //Anchor list is checked.
                for (int I = 0; I < availableAnchor.Count; I++)
                {
                    // Geometric filters come before any table lookup. A candidate is skipped when
                    // its Cmin exceeds C1 to C4 for a flagged edge, when its Smin exceeds SminY,
                    // when Hnom plus Cnom exceeds the basement thickness, or when a positive R1 or
                    // R2 is below 1.2 times its Df. For example, Df 14 needs R1 of at least 16.8
                    // when R1 is set.
                    IGarsarixAnchor anchor = availableAnchor[I];
                    // MaxExploitation collects the largest ratio among checks marked relevant. It
                    // is the utilisation reported for a surviving anchor.
                    double MaxExploitation = 0d;
                    //Cmin check 
                    if (rightEdgeC1 && anchor.Cmin > Position.Geometry.C1[Linear.mm]) continue;
                    if (bottomEdgeC2 && anchor.Cmin > Position.Geometry.C2[Linear.mm]) continue;
                    if (leftEdgeC3 && anchor.Cmin > Position.Geometry.C3[Linear.mm]) continue;
                    if (topEdgeC4 && anchor.Cmin > Position.Geometry.C4[Linear.mm]) continue;
                    //Smin check
                    if (anchor.Smin > this.SminY) continue;
                    //Thickness check
                    if (anchor.Hnom + Position.Basement.Cnom[Linear.mm] > Position.Basement.Thickness[Linear.mm]) continue;
                    //Radius hole check
                    if (Position.Geometry.R1[Linear.mm] > 0 && Position.Geometry.R1[Linear.mm] < anchor.Df * 1.2) continue;
                    if (Position.Geometry.R2[Linear.mm] > 0 && Position.Geometry.R2[Linear.mm] < anchor.Df * 1.2) continue;

                    // Each candidate gets its own results object from the factory, so one anchor's
                    // checks never see another anchor's records. The load distribution is computed
                    // on it first.
                    IResults results = ApplicationServices.getService<IFactoryService>().createResults();
                    GetTensileLoadAndShearLoadOfAnchor(results);

                    // 8.8 is only a starting value; every branch of the switch below assigns its
                    // own class.
                    string sScrewClass = "8.8";

                    string sBolt = SteelType(anchor.AnchorType);
                    string sPlate = "";
                    string sBolt_SV = "";
                    switch (anchor.AnchorType)
                    {
                        case EAnchorType.TFIXX_GV:
                            sPlate = "T-FIXX-GV";
                            sBolt_SV = "T-FIXX";
                            // For TFIXX_GV, a position class starting with A4 is swapped for 8.8
                            // and any other class is kept. TFIXX_A4 does the reverse: it keeps an
                            // A4 class and otherwise uses A4-80. For example, a position class of
                            // A4-70 gives 8.8 here and A4-70 for TFIXX_A4.
                            sScrewClass = Position.ScrewStrengthClass.Substring(0, 2) == "A4" ? "8.8" : Position.ScrewStrengthClass;
                            break;
                        case EAnchorType.TFIXX_A4:
                            sPlate = "T-FIXX-A4";
                            sBolt_SV = "T-FIXX";
                            sScrewClass = Position.ScrewStrengthClass.Substring(0, 2) == "A4" ? Position.ScrewStrengthClass : "A4-80";
                            break;
                        case EAnchorType.PLATE_1980_GV:
                        case EAnchorType.PLATE_1980_FV:
                            sPlate = "Plate";
                            sBolt_SV = "Bolt";
                            sScrewClass = Position.ScrewStrengthClass.Substring(0, 2) == "A4" ? "8.8" : Position.ScrewStrengthClass;
                            break;
                        case EAnchorType.PLATE_1980_A4_80:
                            sPlate = "Plate";
                            sBolt_SV = "Bolt-A4-80";
                            // Fixed classes, such as A4-80 here and WB for HAB_H, ignore the
                            // position's screw class entirely.
                            sScrewClass = "A4-80";
                            break;
                        case EAnchorType.BOLT_1988_A4_50:
                            sPlate = "Bolt";
                            sBolt_SV = "Bolt-A4-50";
                            sScrewClass = Position.ScrewStrengthClass.Substring(0, 2) == "A4" ? Position.ScrewStrengthClass : "A4-80";
                            break;
                        case EAnchorType.BOLT_1988_A4_80_BOLT_A4:
                        case EAnchorType.BOLT_1988_A4_80:
                            sPlate = "Bolt";
                            sBolt_SV = "Bolt-A4-80";
                            sScrewClass = "A4-80";
                            break;
                        case EAnchorType.HAB_H:
                            sPlate = "HAB";
                            sBolt_SV = "HAB";
                            sScrewClass = "WB";
                            break;
                        default:
                            sPlate = "Bolt";
                            sBolt_SV = "Bolt";
                            sScrewClass = Position.ScrewStrengthClass.Substring(0, 2) == "A4" ? "8.8" : Position.ScrewStrengthClass;
                            break;
                    }

                    // This test reads the candidate's own RSEpsilonB but changes the shared
                    // Position.Geometry. Once free rotation is off, it stays off for later
                    // candidates and later runs of Calculate.
                    if (Position != null && Position.Geometry.IsStandOff && Position.Geometry.IsFreeRotate && Position.Geometry.AnchorGroupLayoutNr != AnchorGroupLayout.Anchor_0
                    && results.RSEpsilonB > 0)
                    {
                        Position.Geometry.SetIsFreeRotateInternal(false);
                    }

                    //Design based on Ns
                    double Ns = SteelFailureOfFastener(anchor, sBolt, sScrewClass, results);
                    // A check marked not relevant still rejects the anchor when its ratio is above
                    // the limit, but its ratio is left out of MaxExploitation.
                    if (Ns > Fraction) continue;
                    if (results.VSTF.Relevant) MaxExploitation = Math.Max(Ns, MaxExploitation);

                    //Design based on Np
                    double NRkp = 0d;
                    double Np = PullOutFailureOfFastener(anchor, sPlate, ref NRkp, results);
                    if (Np > Fraction) continue;
                    if (results.VPOF.Relevant) MaxExploitation = Math.Max(Np, MaxExploitation);

                    //Design based on Nc
                    double NRkc_cp = 0d;
                    double A_cN_cp = 0d;
                    double s_crN = 0d;
                    double psi_ecn = 1d;
                    double Nc = ConcreteConeFailure(anchor, ref NRkc_cp, ref A_cN_cp, ref s_crN, ref psi_ecn, results);
                    if (Nc > Fraction) continue;
                    if (results.VCCF.Relevant) MaxExploitation = Math.Max(Nc, MaxExploitation);

                    //Design based on Nsp
                    NRkp *= results.VPOF.Psi_c;
                    double Nsp = SplittingFailure(anchor, NRkp, 0d, results);
                    if (Nsp > Fraction) continue;
                    if (results.VSPF.Relevant) MaxExploitation = Math.Max(Nsp, MaxExploitation);

                    //Design bsed on reinforcement of tension
                    double Nsu = 0d, Nau = 0d;
                    if (Position.Basement.IsSupplementaryReinforced)
                    {
                        Nsu = ReinforcementSteelFailure(results);
                        if (Nsu > Fraction) continue;
                        if (results.VRTSF.Relevant) MaxExploitation = Math.Max(Nsu, MaxExploitation);
                        // This passes Position.GarsarixAnchor instead of the candidate anchor.
                        // ReinforcementAnchorageFailure does not read its anchor argument, so the
                        // result is the same.
                        Nau = ReinforcementAnchorageFailure(Position.GarsarixAnchor, results);
                        if (Nau > Fraction) continue;
                        if (results.VRTAF.Relevant) MaxExploitation = Math.Max(Nau, MaxExploitation);
                    }

                    //Design based on NB 
                    double NB = BlowOutFailure(anchor, results);
                    if (NB > Fraction) continue;
                    if (results.VBOF.Relevant) MaxExploitation = Math.Max(NB, MaxExploitation);

                    //Design based on Vs
                    double Vs = SteelShearFailureOfFastener(anchor, sBolt_SV, sScrewClass, results);
                    if (Vs > Fraction) continue;
                    if (results.VSSF.Relevant) MaxExploitation = Math.Max(Vs, MaxExploitation);

                    //Design based on Vc
                    double Vc = ConcreteEdgeFailure(anchor, results);
                    if (Vc > Fraction) continue;
                    if (results.VCEF.Relevant) MaxExploitation = Math.Max(Vc, MaxExploitation);

                    //Design based on VCP
                    double V_cp = ConcretePryOutFailure(anchor, NRkc_cp, s_crN, psi_ecn, A_cN_cp, results);
                    if (V_cp > Fraction) continue;
                    if (results.VCPF.Relevant) MaxExploitation = Math.Max(V_cp, MaxExploitation);

                    //Design bsed on reinforcement of shear
                    double Vsu = 0d, Vau = 0d;
                    if (Position.Basement.IsSupplementaryReinforcedShear)
                    {
                        Vsu = SteelFailureOfSupplementaryReinforcement(results);
                        if (Vsu > Fraction) continue;
                        if (results.VRSSF.Relevant) MaxExploitation = Math.Max(Vsu, MaxExploitation);
                        Vau = AnchorageFailureOfSupplementaryReinforcement(results);
                        if (Vau > Fraction) continue;
                        if (results.VRSAF.Relevant) MaxExploitation = Math.Max(Vau, MaxExploitation);
                    }

                    //Design based on combined tension and shear 
                    double N_int = Math.Max(0d, Np);
                    N_int = Math.Max(N_int, Nc);
                    N_int = Math.Max(N_int, Nsp);
                    N_int = Math.Max(N_int, NB);
                    N_int = Math.Max(N_int, Nsu);
                    N_int = Math.Max(N_int, Nau);

                    double Vint = 0d;
                    if (results.VCEF.Beta[0] > Vint && results.VRSSF.Edge != 1)
                        Vint = results.VCEF.Beta[0];
                    if (results.VCEF.Beta[1] > Vint && results.VRSSF.Edge != 8)
                        Vint = results.VCEF.Beta[1];
                    if (results.VCEF.Beta[2] > Vint && results.VRSSF.Edge != 2)
                        Vint = results.VCEF.Beta[2];
                    if (results.VCEF.Beta[3] > Vint && results.VRSSF.Edge != 4)
                        Vint = results.VCEF.Beta[3];

                    Vint = Math.Max(Vint, V_cp);
                    Vint = Math.Max(Vint, Vsu);
                    Vint = Math.Max(Vint, Vau);
                    // Same interaction choice as in Calculate. Here the chosen combined ratio is
                    // also compared with the limit and can reject the anchor at this last step.
                    if (N_int > Ns || Vint > Vs)
                    {
                        N_int = Math.Max(N_int, Ns);
                        Vint = Math.Max(Vint, Vs);
                        double NsVs = CombinedTensionShearOtherFailure(N_int, Vint, results);
                        results.VCTSSF.Relevant = false;
                        if (NsVs > Fraction) continue;
                        if (results.VCTSOF.Relevant) MaxExploitation = Math.Max(NsVs, MaxExploitation);
                    }
                    else
                    {
                        double NsVs = CombinedTensionShearSteelFailure(Ns, Vs, results);
                        results.VCTSOF.Relevant = false;
                        if (NsVs > Fraction) continue;
                        if (results.VCTSSF.Relevant) MaxExploitation = Math.Max(NsVs, MaxExploitation);
                    }

                    // The four lists grow together only here, after every check has passed. The
                    // utilisation is stored as text with two decimals, so 0.8734 becomes 0.87,
                    // using the current culture's decimal separator.
                    suitableAnchors.Add(anchor);
                    resultsList.Add(results);
                    screwClassList.Add(sScrewClass);
                    utilizationList.Add(MaxExploitation.ToString("0.00"));
                }
            }
            catch (Exception ex)
            {
                throw new Exception(ex.Message, ex.InnerException);
            }
        }

        /// <summary>
        /// Calculate tension loads on the anchors when bending moments are aplied by equal distribution.
        /// </summary>
        /// <returns></returns>
        public double CalculateAnchorTensionForces()
        {
            // Returns the load's Nd in kN split evenly over the anchor points, so 20 kN over 4
            // anchors gives 5. The per-anchor forces from My go into a list local to this method.
            // On any exception, such as an empty anchor list once My is nonzero, the message is
            // traced and NaN is returned.
            try
            {
                //the tension loads on anchors
                double dVal1 = this.activLoad.Nd[Pointload.kN] / Position.Geometry.AnchorPts.Count;
                List<double> ts = new List<double>();
                CalculateTensionForceFromMy(ts);

                return dVal1;
            }
            catch (Exception ex)
            {
                Trace.WriteLine(String.Format("Unexpected Exception in CalculateAnchorTensionForces: {0}", ex.Message, "Calculation"));
                return Double.NaN;
            }
        }

        /// <summary>
        /// Calculate tension load on the anchors that define by the user
        /// </summary>
        /// <param name="TsList">The list of the tension loads</param>
        public void CalculateTensionForceFromMy(List<double> TsList)
        {
            // Appends one tension value per anchor point to TsList, in AnchorPts order; with My
            // equal to 0 nothing is appended. A depth a1 is found by stepping, then My is shared
            // over the anchors lying beyond a1 in proportion to their distance past it. The two
            // moduli and the bolt area are fixed constants here, not values taken from the anchor.
            try
            {
                double dMy = this.activLoad.My[PointMoment.Nmm];
                if (dMy == 0) return;

                // The bounding rectangle starts as the first anchor point and grows by union. An
                // empty AnchorPts makes the index access throw.
                Rect r = new Rect(Position.Geometry.AnchorPts[0], Position.Geometry.AnchorPts[0]);
                double x;
                for (int I = 0; I < Position.Geometry.AnchorPts.Count; I++)
                {
                    r.Union(Position.Geometry.AnchorPts[I]);
                }

                List<double> ts = new List<double>();
                for (int I = 0; I < Position.Geometry.AnchorPts.Count; I++)
                {
                    // x measures each anchor from a line R1 beyond the rectangle's right side for
                    // positive My, or from a line R1 beyond its left side otherwise. For example,
                    // anchors at X 0 and 100 with R1 50 and positive My give 150 and 50.
                    if (dMy > 0)
                        x = -(Position.Geometry.AnchorPts[I].X - (r.Right + Position.Geometry.R1[Linear.mm]));
                    else
                        x = Position.Geometry.AnchorPts[I].X - r.Left + Position.Geometry.R1[Linear.mm];
                    ts.Add(x);
                }

                double a1 = 0d;
                double a1_H = r.Width + Position.Geometry.R1[Linear.mm];
                double EModConcrete = 30500;
                double Es = 210000;
                double boltArea = 84;
                double d = r.Height + 2 * Position.Geometry.R2[Linear.mm];
                // EsodEpsilon first holds a target ratio built from the fixed constants and d,
                // where d is the rectangle height plus twice R2. It is reused below for a
                // different quantity.
                double EsodEpsilon = (d * EModConcrete / (2 * Es * boltArea));
                // a1 grows in steps of 0.1 until sa / a1² drops below the target plus 0.00001, or
                // until a1 reaches a1_H (the rectangle width plus R1). sa sums x - a1 over the
                // anchors with x beyond a1.
                do
                {
                    a1 += 0.1d;
                    double sa = 0d;
                    for (int I = 0; I < ts.Count; I++)
                    {
                        x = ts[I];
                        if (a1 < x)
                        {
                            sa += (x - a1);
                        }
                    }
                    if ((sa / (a1 * a1) - EsodEpsilon) < 0.00001)
                    {
                        break;
                    }
                } while (a1 < a1_H);

                // From here EsodEpsilon is the My of the first point load divided by Es times
                // boltArea. f sums (x - a1/3)(x/a1 - 1) over the anchors beyond a1, and epsilon_0
                // is their quotient.
                EsodEpsilon = (this.Position.Loads.Pointloads[0].My[PointMoment.Nmm] / (Es * boltArea));

                double f = 0d;
                for (int I = 0; I < ts.Count; I++)
                {
                    x = ts[I];
                    if (a1 < x)
                    {
                        f += ((x - a1 / 3) * (x / a1 - 1));
                    }
                }
                double epsilon_0 = EsodEpsilon / f;

                // Anchors beyond a1 get a force growing linearly with x - a1, and anchors within
                // a1 get 0, so TsList gains exactly one entry per anchor.
                for (int I = 0; I < ts.Count; I++)
                {
                    x = ts[I];
                    if (a1 < x)
                    {
                        TsList.Add((x - a1) / a1 * epsilon_0 * Es * boltArea);
                    }
                    else
                    {
                        TsList.Add(0d);
                    }
                }
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Gets the fbd.
        /// </summary>
        /// <param name="bondcondition">The bondcondition: 0 -> diamond 1-> ribbed.</param>
        /// <returns></returns>
        public double GetFbd(int bondcondition)
        {
            // Returns the bond value for the basement concrete. It uses the Fbd column of the
            // first TAB_CONCRETES row whose Description equals the concrete name, or else a value
            // computed from the number in that name. bondcondition 1 multiplies either result by
            // 0.7; any other value leaves it unchanged.
            try
            {
                double dFbd = 0d;
                double r2 = 1d;
                double bond = 1.0;
                double SfactorC = 1.5;
                if (bondcondition == 1)
                {
                    r2 = 0.7;
                }
                string sConcrete = Position.Basement.Concrete;
                string sb = string.Format("select * from TAB_CONCRETES where Description = \"{0}\" ", EscapeSqlValue(sConcrete));
                DataTable dt = DataBaseService.readDataTable(sb, "TAB_CONCRETES");
                if (dt != null && dt.Rows.Count > 0)
                {
                    // A table value is used as stored apart from the 0.7 factor; only the computed
                    // fallback is rounded to three decimals.
                    dFbd = (double)dt.Rows[0]["Fbd"];
                    dFbd = dFbd * r2;
                }
                else
                {
                    // The fallback reads the second and third characters of the name as the
                    // strength, so C25/30 gives 25. A name with no number at that place makes
                    // double.Parse throw.
                    double dFck = double.Parse(Position.Basement.Concrete.Substring(1, 2));
                    // For 25: 0.3 × 25^(2/3) = 2.565, times 0.7 is 1.795, and 2.25 × 1.795 / 1.5 =
                    // 2.693, or 1.885 with the 0.7 bond factor. Above 50 the logarithmic form is
                    // used instead, so 55 gives 2.12 × ln(7.3) = 4.214.
                    double dFctm = 0.3 * Math.Pow(dFck, 2d / 3);
                    if (dFck > 50)
                        dFctm = 2.12 * Math.Log(1 + ((dFck + 8d) / 10));

                    double dFctk = 0.7 * dFctm;
                    dFbd = 2.25 * r2 * bond * dFctk / SfactorC;
                    dFbd = Math.Round(dFbd, 3);
                }
                return dFbd;
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Steel Failure Steel Failure of Fastener
        /// </summary>
        /// <param name="anchor">The anchor.</param>
        /// <param name="sType">The type.</param>
        /// <param name="ScrewStrengthClass">The screw strength class.</param>
        /// <param name="results">The results.</param>
        /// <returns></returns>
        public double SteelFailureOfFastener(IGarsarixAnchor anchor, string sType, string ScrewStrengthClass, IResults results = null)
        {
            // Looks up the characteristic steel value and its partial factor by anchor type and
            // thread, plus fire duration under fire or screw class otherwise. It returns
            // RSNedBoltMax divided by value over factor. For example, 10 kN on a table value of 50
            // with factor 1.5 gives 10 / 33.33 = 0.3. With no matching row Ns stays 0, so the
            // ratio is infinite for a positive load and NaN for zero load.
            try
            {
                double Ns = 0d;
                double SfactorMs = 1d;
                string M = anchor.Thread;
                // Fire uses its own table and factor, with the duration text from ToString as the
                // FRD key; the screw class argument plays no part then.
                if (Position.Loads.ActiveLoad.Type == ELoadType.FIRE)
                {
                    string sFRDuration = Position.Loads.ActiveLoad.Fireload.Duration.ToString();
                    string sq = string.Format("select * from TAB_F_Rks_fi where TYP = \"{0}\" AND M = \"{1}\" AND FRD = \"{2}\"", EscapeSqlValue(sType), EscapeSqlValue(M), EscapeSqlValue(sFRDuration));
                    DataTable dt = DataBaseService.readDataTable(sq, "TAB_F_Rks_fi");
                    if (dt != null && dt.Rows.Count > 0)
                    {
                        Ns = (double)dt.Rows[0]["F_Rks_fi"];
                        SfactorMs = (double)dt.Rows[0]["GammaMs_fi"];
                    }
                }
                else
                {
                    string sq = string.Format("select * from TAB_N_Rks where TYP = \"{0}\" AND M = \"{1}\" AND Screw_Class = \"{2}\"", EscapeSqlValue(sType), EscapeSqlValue(M), EscapeSqlValue(ScrewStrengthClass));
                    DataTable dt = DataBaseService.readDataTable(sq, "TAB_N_Rks");
                    if (dt != null && dt.Rows.Count > 0)
                    {
                        Ns = (double)dt.Rows[0]["N_Rk,s"];
                        SfactorMs = (double)dt.Rows[0]["GammaMs"];
                    }
                }
                // The highest bolt tension is checked, so the ratio describes the most loaded
                // anchor rather than the group.
                double Neds = results.RSNedBoltMax;
                double beta = Neds / (Ns / SfactorMs);
                if (results != null)
                {
                    // With no tension the table values are still recorded but the check is marked
                    // not relevant, and Beta keeps its earlier value.
                    if (Neds == 0)
                    {
                        results.VSTF.Relevant = false;
                        results.VSTF.NRks = Ns;
                        results.VSTF.GammaMs = SfactorMs;
                    }
                    else
                    {
                        results.VSTF.Relevant = true;
                        results.VSTF.Neds = Neds;
                        results.VSTF.NRks = Ns;
                        results.VSTF.GammaMs = SfactorMs;
                        results.VSTF.Verification();
                        results.VSTF.Beta = beta;
                    }
                }

                return beta;
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Pulls the out failure of fastener.
        /// </summary>
        /// <param name="anchor">The anchor.</param>
        /// <param name="sType">The type.</param>
        /// <param name="dNRkp">The d nr KP.</param>
        /// <param name="results">The results.</param>
        /// <returns></returns>
        public double PullOutFailureOfFastener(IGarsarixAnchor anchor, string sType, ref double dNRkp, IResults results = null)
        {
            // Returns RSNedBoltMax over NRkp / GammaMp × Psi_c, taking all three from the first
            // TAB_N_Rkp row for type, thread and cracked state. For example, NRkp 20, GammaMp 1.5
            // and Psi_c 1.1 give a design value of 14.67, so 10 kN yields 0.68. The raw NRkp,
            // after any fire reduction, is also returned by ref.
            try
            {
                string M = anchor.Thread;
                // The Cracked value is written through bool.ToString, so the query holds True or
                // False without quotes.
                string sq = string.Format("select * from TAB_N_Rkp where TYP = \"{0}\" AND M = \"{1}\" AND Cracked = {2}", EscapeSqlValue(sType), EscapeSqlValue(M), Position.Basement.IsCracked);
                DataTable dt = DataBaseService.readDataTable(sq, "TAB_N_Rkp");
                double SfactorMp = 1d;
                double SfactorC = 1d;

                if (dt != null && dt.Rows.Count > 0)
                {
                    // The concrete factor column is named Psi_ plus the concrete name, except that
                    // an fckcube of 60 always selects the Psi_C50/60 column.
                    string per1 = "Psi_";
                    if (this.fckcube == 60)
                        per1 += "C50/60";
                    else
                        per1 += Position.Basement.Concrete;

                    dNRkp = (double)dt.Rows[0]["N_Rk,p"];
                    SfactorMp = (double)dt.Rows[0]["GammaMp"];
                    SfactorC = (double)dt.Rows[0][per1];
                }

                // Under fire NRkp drops to 25 %, or to 20 % for R120, and the partial factor
                // becomes 1. This applies even when no row matched, in which case NRkp keeps the
                // value passed in.
                if (Position.Loads.ActiveLoad.Type == ELoadType.FIRE)
                {
                    if (Position.Loads.ActiveLoad.Fireload.Duration != FireDuration.R120)
                        dNRkp *= 0.25;
                    else
                        dNRkp *= 0.20;
                    SfactorMp = 1d;
                }

                double Nedp = results.RSNedBoltMax;
                double beta = Nedp / (dNRkp / SfactorMp * SfactorC);
                if (results != null)
                {
                    // With no tension only Relevant is updated. Psi_c, which the callers read
                    // afterwards, keeps its earlier value.
                    if (Nedp == 0)
                    {
                        results.VPOF.Relevant = false;
                    }
                    else
                    {
                        results.VPOF.Relevant = true;
                        results.VPOF.Nedp = Nedp;
                        results.VPOF.NRkp = dNRkp;
                        results.VPOF.Psi_c = SfactorC;
                        results.VPOF.GammaMp = SfactorMp;
                        results.VPOF.Beta = beta;
                    }
                }

                return beta;
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Concretes the cone failure.
        /// </summary>
        /// <param name="anchor">The anchor.</param>
        /// <param name="dNRkc_cp">The d nr KC cp.</param>
        /// <param name="A_cN_cp">The a c n cp.</param>
        /// <param name="s_crN">The s cr n.</param>
        /// <param name="psi_ecn">The psi ecn.</param>
        /// <param name="results">The results.</param>
        /// <returns></returns>
        public double ConcreteConeFailure(IGarsarixAnchor anchor, ref double dNRkc_cp, ref double A_cN_cp, ref double s_crN, ref double psi_ecn, IResults results = null)
        {
            // Computes the group cone ratio: the sum of non-negative anchor tensions over NRkc0 ×
            // A_cN/A_cN0 × psi_s_N × psi_ren × psi_ecn divided by the partial factor. It also
            // returns by ref the s_crN and psi_ecn it used, plus a second resistance dNRkc_cp for
            // the pry-out check. The record is marked relevant only without tension reinforcement
            // or under fire, and with positive total tension.
            try
            {
                // Negative entries are skipped, so compression does not reduce the tension sum.
                double sumNed = 0d;
                for (int i = 0; i < Position.Geometry.AnchorPts.Count; i++)
                {
                    if (results.RSNedList.Count > 0 && results.RSNedList[i] < 0)
                        continue;
                    sumNed += results.RSNedList[i];
                }
                double beta = 0d;
                double SfactorMc = 1.5d;
                double psi_ren = 1d;
                psi_ecn = 1d;
                double Ned = 0d;
                double dkcr;
                // The factor is 8.5 for cracked and 11.9 for uncracked concrete. It multiplies
                // sqrt(fckcube) × hef^1.5 / 1000 below, so hef 100 with fckcube 25 gives 8.5 × 5 ×
                // 1000 / 1000 = 42.5.
                if (Position.Basement.IsCracked)
                    dkcr = 8.5;
                else
                    dkcr = 11.9;

                // Without reduction s_crN is 3 times Hef and c_crN 1.5 times Hef, so 300 and 150
                // for Hef 100.
                s_crN = 3 * anchor.Hef;
                double c_crN = 1.5 * anchor.Hef;
                List<Point> anchorList = new List<Point>(Position.Geometry.AnchorPts);
                // Edge bits pair with C values as 4 with C4, 8 with C2, 1 with C3 and 2 with C1.
                bool TOP = (Position.Geometry.Edges & 4) == 4;
                bool RIGHT = (Position.Geometry.Edges & 8) == 8;
                bool BOTTOM = (Position.Geometry.Edges & 1) == 1;
                bool LEFT = (Position.Geometry.Edges & 2) == 2;

                //min distance to the edge
                double minc = 0d;
                int count = 0;
                // minc ends as the largest flagged C value below c_crN, and count as the number of
                // such edges. For example, Hef 100 (c_crN 150) with C4 90, C2 120 and C3 80 gives
                // minc 120 and count 3.
                if (TOP && Position.Geometry.C4[Linear.mm] < c_crN) { minc = Position.Geometry.C4[Linear.mm]; count++; }
                if (RIGHT && Position.Geometry.C2[Linear.mm] < c_crN) { minc = Math.Max(Position.Geometry.C2[Linear.mm], minc); count++; }
                if (BOTTOM && Position.Geometry.C3[Linear.mm] < c_crN) { minc = Math.Max(Position.Geometry.C3[Linear.mm], minc); count++; }
                if (LEFT && Position.Geometry.C1[Linear.mm] < c_crN) { minc = Math.Max(Position.Geometry.C1[Linear.mm], minc); count++; }
                double Smax = GetSmaxOfAnchorGroupeInTension(anchorList, results);
                double hef;
                // With three or more such edges, hef becomes minc / c_crN × Hef, and for a group
                // at least Smax / s_crN × Hef. Continuing with Smax 200: 120/150 × 100 = 80 and
                // 200/300 × 100 = 66.7, so hef is 80, s_crN 240 and c_crN 120.
                if (count >= 3)
                {
                    minc = Math.Min(minc, c_crN);
                    hef = minc / c_crN * anchor.Hef;

                    if (Position.Geometry.AnchorPts.Count > 1)
                    {
                        Smax = Math.Min(Smax, s_crN);
                        hef = Math.Max(hef, Smax / s_crN * anchor.Hef);
                    }

                    s_crN = 3 * hef;
                    c_crN = 1.5 * hef;
                }
                else
                {
                    hef = anchor.Hef;
                }

                // Fire sets spacing and distance to 4 and 2 times hef, overriding the values set
                // above.
                if (Position.Loads.ActiveLoad.Type == ELoadType.FIRE)
                {
                    s_crN = 4 * hef;
                    c_crN = 2 * hef;
                }

                double A_cN0 = s_crN * s_crN;
                double A_cN = 0d;

                // A_cN is the union area of rectangles around the tensioned anchors. A_cN0 is the
                // single-anchor square, so the ratio is 1 for one anchor far from every edge.
                A_cN = GetAcNForAnchorInTension(c_crN, s_crN, results);
                double NRkc_cp = dkcr * Math.Sqrt(this.fckcube) * Math.Pow(hef, 1.5) / 1000;
                // Under fire the base value is scaled by hef / 200 (0.8 × hef / 200 for R120) but
                // never raised, and the partial factor becomes 1. For example, hef 100 halves 42.5
                // to 21.25.
                if (Position.Loads.ActiveLoad.Type == ELoadType.FIRE)
                {
                    if (Position.Loads.ActiveLoad.Fireload.Duration != FireDuration.R120)
                        NRkc_cp = Math.Min(hef / 200 * NRkc_cp, NRkc_cp);
                    else
                        NRkc_cp = Math.Min(0.8 * hef / 200 * NRkc_cp, NRkc_cp);
                    SfactorMc = 1d;
                }
                // Cmin is the smallest flagged C value, capped at c_crN. For example, C1 90 with
                // c_crN 150 gives psi_s_N = 0.7 + 0.3 × 0.6 = 0.88; no flagged edge gives 1.
                double Cmin = LEFT ? Math.Min(Position.Geometry.C1[Linear.mm], c_crN) : c_crN;
                Cmin = RIGHT ? Math.Min(Position.Geometry.C2[Linear.mm], Cmin) : Cmin;
                Cmin = BOTTOM ? Math.Min(Position.Geometry.C3[Linear.mm], Cmin) : Cmin;
                Cmin = TOP ? Math.Min(Position.Geometry.C4[Linear.mm], Cmin) : Cmin;
                double psi_s_N = 0.7d + 0.3 * Cmin / c_crN;
                // psi_ren is 1 when Reinforcement is 0, and otherwise 0.5 + min(Hef, 100) / 200,
                // which never exceeds 1. For example, Hef 60 gives 0.8.
                double Hefs = anchor.Hef < 100 ? anchor.Hef : 100d;
                if (Position.Basement.Reinforcement == 0) // none    
                    psi_ren = 1;
                else
                {
                    psi_ren = 0.5 + Hefs / 200;
                }

                // Each eccentricity factor is 1 / (1 + 2e / s_crN), capped at 1. For example,
                // RSeNx 30 with s_crN 300 gives 0.833, and zero eccentricity gives 1.
                double psi_ecn_y = Math.Min(1 / (1 + 2 * (Math.Abs(results.RSeNx) / s_crN)), 1);
                double psi_ecn_z = Math.Min(1 / (1 + 2 * (Math.Abs(results.RSeNy) / s_crN)), 1);
                psi_ecn = psi_ecn_y * psi_ecn_z;

                double RkcCp = NRkc_cp * (A_cN / A_cN0) * psi_s_N * psi_ren * psi_ecn;

                // dNRkc_cp scales by the A_cN_cp passed in, not by A_cN. Calculate and MultiDesign
                // pass 0, which makes it 0 here.
                dNRkc_cp = NRkc_cp * (A_cN_cp / A_cN0) * psi_s_N * psi_ren * psi_ecn;

                // When this condition fails, the geometry is still stored but the record is not
                // relevant and 0 is returned.
                if ((!Position.Basement.IsSupplementaryReinforced || Position.Loads.ActiveLoad.Type == ELoadType.FIRE) && sumNed > 0)
                {
                    Ned = sumNed;
                    beta = sumNed / (RkcCp / SfactorMc);
                    if (results != null)
                    {
                        if (sumNed == 0)
                        {
                            results.VCCF.Relevant = false;
                            results.VCCF.NRkc0 = NRkc_cp;
                            results.VCCF.A_cN = A_cN;
                            results.VCCF.A_cN0 = A_cN0;
                            results.VCCF.C_crN = c_crN;
                            results.VCCF.S_crN = s_crN;
                            results.VCCF.Cmin = Cmin;
                            results.VCCF.Hef = hef;
                            results.VCCF.K_cr = dkcr;
                            results.VCCF.Psi_ren = psi_ren;
                            results.VCCF.Psi_sn = psi_s_N;
                        }
                        else
                        {
                            results.VCCF.Relevant = true;
                            results.VCCF.Nedc = Ned;
                            results.VCCF.NRkc = RkcCp;
                            results.VCCF.NRkc0 = NRkc_cp;
                            results.VCCF.GammaMc = SfactorMc;
                            results.VCCF.A_cN = A_cN;
                            results.VCCF.A_cN0 = A_cN0;
                            results.VCCF.C_crN = c_crN;
                            results.VCCF.S_crN = s_crN;
                            results.VCCF.Cmin = Cmin;
                            // EcN shows RSeNx when it is nonzero and RSeNy otherwise, while
                            // psi_ecn used both.
                            results.VCCF.EcN = Math.Abs(results.RSeNx) > 0 ? Math.Abs(results.RSeNx) : Math.Abs(results.RSeNy);
                            results.VCCF.Hef = hef;
                            results.VCCF.K_cr = dkcr;
                            results.VCCF.Psi_ecn = psi_ecn;
                            results.VCCF.Psi_ren = psi_ren;
                            results.VCCF.Psi_sn = psi_s_N;
                            results.VCCF.Beta = beta;
                        }
                    }
                }
                else
                {
                    if (results != null)
                    {
                        results.VCCF.Relevant = false;
                        results.VCCF.NRkc0 = NRkc_cp;
                        results.VCCF.A_cN = A_cN;
                        results.VCCF.A_cN0 = A_cN0;
                        results.VCCF.C_crN = c_crN;
                        results.VCCF.S_crN = s_crN;
                        results.VCCF.Cmin = Cmin;
                        results.VCCF.Hef = hef;
                        results.VCCF.K_cr = dkcr;
                        results.VCCF.Psi_ren = psi_ren;
                        results.VCCF.Psi_sn = psi_s_N;
                    }
                }

                return beta;
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Splittings the failure.
        /// </summary>
        /// <param name="anchor">The anchor.</param>
        /// <param name="dNRkp">The d nr KP.</param>
        /// <param name="A_cN">A c n.</param>
        /// <param name="results">The results.</param>
        /// <returns></returns>
        public double SplittingFailure(IGarsarixAnchor anchor, double dNRkp, double A_cN, IResults results = null)
        {
            // Returns 0 with the record not relevant when the basement has splitting
            // reinforcement. It also returns 0 when every tensioned anchor is at least C_crN_sp
            // from the outer lines and the anchor type and thickness do not force the check.
            // Otherwise it returns the tension sum over NRk0 × A_cN/S_crN × psi_s_N × psi_ren ×
            // psi_ecn × psi_h_sp divided by 1.5.
            try
            {
                double beta = 0d;
                if (!Position.Basement.IsSplittingReinforced)
                {
                    double SfactorMspP = 1.5d;

                    double s_crsp_pre = 3 * anchor.Hef;
                    double C_crsp_pre = 1.5d * anchor.Hef;

                    double Hef = anchor.Hef;

                    double S_crN = s_crsp_pre * s_crsp_pre;
                    double C_crN_sp = C_crsp_pre;
                    // A group uses 1.2 times the single-anchor distance, so Hef 100 gives 150 for
                    // one anchor and 180 for several.
                    if (Position.Geometry.AnchorPts.Count > 1)
                        C_crN_sp *= 1.2;
                    double C_min = rightEdgeC1 ? Math.Min(Position.Geometry.C1[Linear.mm], C_crN_sp) : C_crN_sp;
                    C_min = bottomEdgeC2 ? Math.Min(Position.Geometry.C2[Linear.mm], C_min) : C_min;
                    C_min = leftEdgeC3 ? Math.Min(Position.Geometry.C3[Linear.mm], C_min) : C_min;
                    C_min = topEdgeC4 ? Math.Min(Position.Geometry.C4[Linear.mm], C_min) : C_min;

                    int cn = 0;
                    double mindisG = 0d;
                    // mindisG and cn repeat the cone reduction test against C_crsp_pre: the
                    // largest flagged C value below it, and how many such edges there are.
                    if (topEdgeC4 && Position.Geometry.C4[Linear.mm] < C_crsp_pre)
                    {
                        mindisG = Position.Geometry.C4[Linear.mm];
                        cn++;
                    }
                    if (bottomEdgeC2 && Position.Geometry.C2[Linear.mm] < C_crsp_pre)
                    {
                        mindisG = Math.Max(Position.Geometry.C2[Linear.mm], mindisG);
                        cn++;
                    }
                    if (leftEdgeC3 && Position.Geometry.C3[Linear.mm] < C_crsp_pre)
                    {
                        mindisG = Math.Max(Position.Geometry.C3[Linear.mm], mindisG);
                        cn++;
                    }
                    if (rightEdgeC1 && Position.Geometry.C1[Linear.mm] < C_crsp_pre)
                    {
                        mindisG = Math.Max(Position.Geometry.C1[Linear.mm], mindisG);
                        cn++;
                    }

                    List<double> listX1 = new List<double>();
                    List<double> listY1 = new List<double>();
                    List<Point> listP = new List<Point>(Position.Geometry.AnchorPts);
                    // Coordinates are rounded to two decimals and de-duplicated, so anchors in one
                    // row or column share an entry. After sorting, the first and last entries are
                    // the outer rows.
                    for (int I = 0; I < Position.Geometry.AnchorPts.Count; I++)
                    {
                        if (!listX1.Contains(Math.Round(Position.Geometry.AnchorPts[I].X, 2, MidpointRounding.AwayFromZero)))
                            listX1.Add(Math.Round(Position.Geometry.AnchorPts[I].X, 2, MidpointRounding.AwayFromZero));
                        if (!listY1.Contains(Math.Round(Position.Geometry.AnchorPts[I].Y, 2, MidpointRounding.AwayFromZero)))
                            listY1.Add(Math.Round(Position.Geometry.AnchorPts[I].Y, 2, MidpointRounding.AwayFromZero));
                    }
                    listX1.Sort(); listY1.Sort();
                    int listXCount = listX1.Count;
                    int listYCount = listY1.Count;
                    // The outer lines lie beyond the outer rows by the flagged C value (C3 at
                    // smallest X, C1 at largest X, C4 at smallest Y, C2 at largest Y), or by
                    // C_crN_sp when that side is not flagged. For example, X rows 0 and 100 with
                    // only C1 60 flagged and C_crN_sp 180 give lines at -180 and 160.
                    double leftmostDisX = listX1[0] - (leftEdgeC3 ? Position.Geometry.C3[Linear.mm] : C_crN_sp);
                    double rightmostDisX = listX1[listXCount - 1] + (rightEdgeC1 ? Position.Geometry.C1[Linear.mm] : C_crN_sp);
                    double topmostDisX = listY1[0] - (topEdgeC4 ? Position.Geometry.C4[Linear.mm] : C_crN_sp);
                    double bottommostDisX = listY1[listYCount - 1] + (bottomEdgeC2 ? Position.Geometry.C2[Linear.mm] : C_crN_sp);

                    double minH = C_crN_sp;
                    double minL = C_crN_sp;
                    double ct = C_crN_sp;
                    double cb = C_crN_sp;
                    // Only anchors with positive tension measure their distance to the four lines.
                    // C_min becomes the smallest of those, capped at C_crN_sp. RSNedList must hold
                    // one entry per anchor point.
                    for (int I = 0; I < listP.Count; I++)
                    {
                        if (results.RSNedList[I] <= 0) continue;
                        minH = Math.Min(minH, Math.Abs(listP[I].X - rightmostDisX));
                        cb = Math.Min(cb, Math.Abs(listP[I].Y - bottommostDisX));
                        minL = Math.Min(minL, Math.Abs(listP[I].X - leftmostDisX));
                        ct = Math.Min(ct, Math.Abs(listP[I].Y - topmostDisX));
                    }

                    C_min = Math.Min(minH, C_crN_sp);
                    C_min = Math.Min(cb, C_min);
                    C_min = Math.Min(minL, C_min);
                    C_min = Math.Min(ct, C_min);
                    // The check runs when a tensioned anchor lies closer than C_crN_sp to a line.
                    // It also runs for TFIXX_GV, TFIXX_A4 and TWS_GV whenever the basement is
                    // thinner than 2 × Hef.
                    if (C_min < C_crN_sp || ((anchor.AnchorType == EAnchorType.TFIXX_GV || anchor.AnchorType == EAnchorType.TFIXX_A4 || anchor.AnchorType == EAnchorType.TWS_GV)
                        && Position.Basement.Thickness[Linear.mm] < 2 * anchor.Hef))
                    {
                        double Smax = GetSmaxOfAnchorGroupeInTension(listP, results);
                        // Three or more close edges reduce Hef as in the cone check; with fewer
                        // edges Hef stays the anchor's value. The reduced Hef enters NRk0 only,
                        // since the area uses the unreduced C_crsp_pre and s_crsp_pre.
                        if (cn >= 3)
                        {
                            mindisG = Math.Min(mindisG, C_crsp_pre);
                            Hef = mindisG / C_crsp_pre * anchor.Hef;

                            if (Position.Geometry.AnchorPts.Count > 1)
                            {
                                Smax = Math.Min(Smax, s_crsp_pre);
                                Hef = Math.Max(Hef, Smax / s_crsp_pre * anchor.Hef);
                            }

                        }
                        else
                        {
                            Hef = anchor.Hef;
                        }

                        S_crN = s_crsp_pre * s_crsp_pre;
                        A_cN = 0d;
                        A_cN = GetAcNForAnchorInTension(C_crsp_pre, s_crsp_pre, results);

                        double crf;
                        if (Position.Basement.IsCracked)
                            crf = 8.5;
                        else
                            crf = 11.9;
                        double NRk0 = crf * Math.Sqrt(this.fckcube) * Math.Pow(Hef, 1.5) / 1000;
                        double NRkSp_CP = NRk0;

                        // psi_s_N uses C_min over C_crsp_pre and is capped at 1, because C_min can
                        // reach 1.2 × C_crsp_pre for a group.
                        double psi_s_N = Math.Min(1, 0.7 + 0.3 * C_min / C_crsp_pre);

                        double psi_ren = 1d;
                        if (Position.Basement.Reinforcement == 0) // none    
                            psi_ren = 1;
                        else
                            psi_ren = Math.Min(0.5 + (anchor.Hef / 200), 1);

                        double psi_ecn_y = Math.Min(1 / (1 + 2 * (Math.Abs(results.RSeNx) / s_crsp_pre)), 1);
                        double psi_ecn_z = Math.Min(1 / (1 + 2 * (Math.Abs(results.RSeNy) / s_crsp_pre)), 1);
                        double psi_ecn = psi_ecn_y * psi_ecn_z;
                        // Hs is Hnom plus Cnom, and psi_h_sp is the smaller of (h / Hs)^(2/3) and
                        // (2 Hef / Hs)^(2/3). For TFIXX and TWS types it becomes min((h /
                        // 2Hef)^(2/3), 1), so h 160 with Hef 100 gives 0.8^(2/3) = 0.862.
                        double Hs = anchor.Hnom + Position.Basement.Cnom[Linear.mm];
                        double h = Position.Basement.Thickness[Linear.mm];
                        double psi_h_sp = Math.Min(Math.Pow(h / Hs, 2.0 / 3), Math.Pow((2 * anchor.Hef / Hs), 2.0 / 3));
                        if (((anchor.AnchorType == EAnchorType.TFIXX_GV || anchor.AnchorType == EAnchorType.TFIXX_A4)) || anchor.AnchorType == EAnchorType.TWS_GV)
                            psi_h_sp = Math.Min(Math.Pow(h / (2 * anchor.Hef), 2.0 / 3), Math.Pow((2 * anchor.Hef / (2 * anchor.Hef)), 2.0 / 3));

                        NRkSp_CP = NRk0 * (A_cN / S_crN) * psi_s_N * psi_ren * psi_ecn * psi_h_sp;

                        double Ned = 0d;
                        // As in the cone check, only negative entries are skipped from the tension
                        // sum.
                        for (int i = 0; i < Position.Geometry.AnchorPts.Count; i++)
                        {
                            if (results.RSNedList[i] < 0)
                                continue;
                            Ned += results.RSNedList[i];
                        }
                        beta = Ned / (NRkSp_CP / SfactorMspP);
                        if (results != null)
                        {
                            if (Ned == 0)
                            {
                                results.VSPF.Relevant = false;
                            }
                            else
                            {
                                results.VSPF.Relevant = true;
                                results.VSPF.Nedsp = Ned;
                                results.VSPF.NRksp = NRkSp_CP;
                                results.VSPF.NRk0 = NRk0;
                                results.VSPF.GammaMsp = SfactorMspP;
                                results.VSPF.A_cN = A_cN;
                                results.VSPF.A_cN0 = S_crN;
                                results.VSPF.Hef = Hef;
                                results.VSPF.C_crsp = C_crsp_pre;
                                results.VSPF.S_crsp = s_crsp_pre;
                                results.VSPF.Psi_ecn = psi_ecn;
                                results.VSPF.Psi_ren = psi_ren;
                                results.VSPF.Psi_sn = psi_s_N;
                                results.VSPF.Psi_hsp = psi_h_sp;
                                results.VSPF.Beta = beta;
                            }
                        }
                    }
                    else
                    {
                        if (results != null)
                        {
                            results.VSPF.Relevant = false;
                            results.VSPF.C_crsp = C_crsp_pre;
                        }
                    }
                }
                else
                {
                    if (results != null)
                        results.VSPF.Relevant = false;
                }

                return beta;
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Blow-out failure.
        /// </summary>
        /// <param name="anchor">The anchor.</param>
        /// <param name="results">The results.</param>
        /// <returns></returns>
        public double BlowOutFailure(IGarsarixAnchor anchor, IResults results = null)
        {
            // Checks each of four edges on its own and returns the largest ratio. An edge takes
            // part only when its bit is set, its C value is below half of Hef, and an anchor in
            // the outer row facing it carries positive tension. That edge's tension is compared
            // with 8 × c × sqrt(AH) × sqrt(fckcube) / 1000, scaled by an area ratio and four
            // factors, then divided by 1.5.
            try
            {
                double SfactorMN = 1.5;
                double beta = 0d;
                double Ncb = anchor.Hef;

                double[] NRkcb_0 = new double[4],
                        AcN_cb = new double[4],
                        psi_ecn = new double[4],
                        psi_rn = new double[4],
                        psi_sn = new double[4],
                        psi_ucr = new double[4],
                        NRkcb = new double[4] { 0d, 0d, 0d, 0d };

                bool top = (Position.Geometry.Edges & 4) == 4,
                    right = (Position.Geometry.Edges & 8) == 8,
                    bottom = (Position.Geometry.Edges & 1) == 1,
                    left = (Position.Geometry.Edges & 2) == 2;
                // Edge bits pair with C values as in the cone check. An edge whose bit is clear
                // gets double.MaxValue, which keeps it out of every test against half of Hef.
                double c1 = left ? Position.Geometry.C1[Linear.mm] : double.MaxValue,
                    c2 = right ? Position.Geometry.C2[Linear.mm] : double.MaxValue,
                    c3 = bottom ? Position.Geometry.C3[Linear.mm] : double.MaxValue,
                    c4 = top ? Position.Geometry.C4[Linear.mm] : double.MaxValue;

                double Ned_c1 = 0d,
                    Ned_c2 = 0d,
                    Ned_c3 = 0d,
                    Ned_c4 = 0d;

                double ANcb_1 = 0d,
                    ANcb_2 = 0d,
                    ANcb_3 = 0d,
                    ANcb_4 = 0d;

                int countC1 = 0,
                    countC2 = 0,
                    countC3 = 0,
                    countC4 = 0;

                // acfc is 2c plus the smaller of 2c and the thickness minus Hef. For example, c 40
                // with thickness 200 and Hef 100 gives 80 + 80 = 160.
                double dFif = Position.Basement.Thickness[Linear.mm] - anchor.Hef;
                double acfc1 = left ? 2 * c1 + Math.Min(dFif, 2 * c1) : double.MaxValue;
                double acfc2 = right ? 2 * c2 + Math.Min(dFif, 2 * c2) : double.MaxValue;
                double acfc3 = bottom ? 2 * c3 + Math.Min(dFif, 2 * c3) : double.MaxValue;
                double acfc4 = top ? 2 * c4 + Math.Min(dFif, 2 * c4) : double.MaxValue;

                // psi_ucr is 1.0 for cracked and 1.4 for uncracked concrete, the same on all four
                // edges.
                if (Position.Basement.IsCracked)
                    psi_ucr[0] = psi_ucr[1] = psi_ucr[2] = psi_ucr[3] = 1.0;
                else
                    psi_ucr[0] = psi_ucr[1] = psi_ucr[2] = psi_ucr[3] = 1.4;
                double AH = anchor.AH;

                double AcN_cb0_c1 = 0d, AcN_cb0_c2 = 0d, AcN_cb0_c3 = 0d, AcN_cb0_c4 = 0d;

                List<double> xList = new List<double>();
                List<double> yList = new List<double>();
                List<Point> listPoints = new List<Point>(Position.Geometry.AnchorPts);

                for (int I = 0; I < Position.Geometry.AnchorPts.Count; I++)
                {
                    if (!xList.Contains(Math.Round(Position.Geometry.AnchorPts[I].X, 2, MidpointRounding.AwayFromZero)))
                        xList.Add(Math.Round(Position.Geometry.AnchorPts[I].X, 2, MidpointRounding.AwayFromZero));
                    if (!yList.Contains(Math.Round(Position.Geometry.AnchorPts[I].Y, 2, MidpointRounding.AwayFromZero)))
                        yList.Add(Math.Round(Position.Geometry.AnchorPts[I].Y, 2, MidpointRounding.AwayFromZero));
                }

                xList.Sort(); yList.Sort();
                // nedList is a copy that shrinks in step with listPoints, so index i in both still
                // names the same anchor after removals.
                List<double> nedList = new List<double>(results.RSNedList);
                // Rows walk the sorted distinct X values and columns the sorted Y values; each
                // grid cell takes the first tensioned anchor at that position. Row 0 faces the C3
                // edge, the last row C1, column 0 C4 and the last column C2.
                for (int Row = 0; Row < xList.Count; Row++)
                {
                    for (int Column = 0; Column < yList.Count; Column++)
                    {
                        for (int i = 0; i < listPoints.Count; i++)
                        {
                            if (nedList[i] <= 0) continue;

                            if (Math.Abs(listPoints[i].X - xList[Row]) < epsilon &&
                                Math.Abs(listPoints[i].Y - yList[Column]) < epsilon)
                            {
                                if (Row == 0 && bottom && c3 < 0.5 * Ncb)
                                {
                                    Ned_c3 += nedList[i];
                                    countC3++;//count ,he number of the anchors with positive NedList
                                    if (Column == 0)
                                    {
                                        // Each edge anchor adds two widths to the edge's base
                                        // length, one per side. Each width is the smaller of 2c
                                        // and either half the spacing to the next anchor along the
                                        // edge or, at the ends, the neighbouring edge's C value
                                        // (2c if that edge is not flagged). For example, a lone
                                        // anchor with C3 40 gives 80 + 80 = 160.
                                        AcN_cb0_c3 += Math.Min(2 * c3, top ? c4 : 2 * c3);
                                        if (yList.Count > Column + 1)
                                            AcN_cb0_c3 += Math.Min(2 * c3, (yList[Column + 1] - yList[Column]) / 2);
                                        else
                                            AcN_cb0_c3 += Math.Min(2 * c3, right ? c2 : 2 * c3);
                                    }
                                    else if (Column == yList.Count - 1)
                                    {
                                        AcN_cb0_c3 += Math.Min(2 * c3, (yList[Column] - yList[Column - 1]) / 2);
                                        AcN_cb0_c3 += Math.Min(2 * c3, right ? c2 : 2 * c3);
                                    }
                                    else
                                    {
                                        AcN_cb0_c3 += Math.Min(2 * c3, (yList[Column] - yList[Column - 1]) / 2);
                                        AcN_cb0_c3 += Math.Min(2 * c3, (yList[Column + 1] - yList[Column]) / 2);
                                    }

                                    // The reference area is (4c)², which is 25600 for c 40. That
                                    // equals the 160 × 160 area of the lone anchor in the example,
                                    // giving a ratio of 1.
                                    ANcb_3 = Math.Pow(4 * c3, 2);
                                }
                                if (Row == xList.Count - 1 && left && c1 < 0.5 * Ncb)
                                {
                                    Ned_c1 += nedList[i];
                                    countC1++;
                                    if (Column == 0)
                                    {
                                        AcN_cb0_c1 += Math.Min(2 * c1, top ? c4 : 2 * c1);
                                        if (yList.Count > Column + 1)
                                            AcN_cb0_c1 += Math.Min(2 * c1, (yList[Column + 1] - yList[Column]) / 2);
                                        else
                                            AcN_cb0_c1 += Math.Min(2 * c1, right ? c2 : 2 * c1);
                                    }
                                    else if (Column == yList.Count - 1)
                                    {
                                        AcN_cb0_c1 += Math.Min(2 * c1, (yList[Column] - yList[Column - 1]) / 2);
                                        AcN_cb0_c1 += Math.Min(2 * c1, right ? c2 : 2 * c1);
                                    }
                                    else
                                    {
                                        AcN_cb0_c1 += Math.Min(2 * c1, (yList[Column] - yList[Column - 1]) / 2);
                                        AcN_cb0_c1 += Math.Min(2 * c1, (yList[Column + 1] - yList[Column]) / 2);
                                    }
                                    ANcb_1 = Math.Pow(4 * c1, 2);
                                }
                                if (Column == 0 && top && c4 < 0.5 * Ncb)
                                {
                                    Ned_c4 += nedList[i];
                                    countC4++;
                                    if (Row == 0)
                                    {
                                        AcN_cb0_c4 += Math.Min(2 * c4, bottom ? c3 : 2 * c4);
                                        if (xList.Count > Row + 1)
                                            AcN_cb0_c4 += Math.Min(2 * c4, (xList[Row + 1] - xList[Row]) / 2);
                                        else
                                            AcN_cb0_c4 += Math.Min(2 * c4, left ? c1 : 2 * c4);
                                    }
                                    else if (Row == xList.Count - 1)
                                    {
                                        AcN_cb0_c4 += Math.Min(2 * c4, (xList[Row] - xList[Row - 1]) / 2);
                                        AcN_cb0_c4 += Math.Min(2 * c4, left ? c1 : 2 * c4);
                                    }
                                    else
                                    {
                                        AcN_cb0_c4 += Math.Min(2 * c4, (xList[Row] - xList[Row - 1]) / 2);
                                        AcN_cb0_c4 += Math.Min(2 * c4, (xList[Row + 1] - xList[Row]) / 2);
                                    }
                                    ANcb_4 = Math.Pow(4 * c4, 2);
                                }
                                if (Column == yList.Count - 1 && right && c2 < 0.5 * Ncb)
                                {
                                    Ned_c2 += nedList[i];
                                    countC2++;
                                    if (Row == 0)
                                    {
                                        AcN_cb0_c2 += Math.Min(2 * c2, bottom ? c3 : 2 * c2);
                                        if (xList.Count > Row + 1)
                                            AcN_cb0_c2 += Math.Min(2 * c2, (xList[Row + 1] - xList[Row]) / 2);
                                        else
                                            AcN_cb0_c2 += Math.Min(2 * c2, left ? c1 : 2 * c2);
                                    }
                                    else if (Row == xList.Count - 1)
                                    {
                                        AcN_cb0_c2 += Math.Min(2 * c2, (xList[Row] - xList[Row - 1]) / 2);
                                        AcN_cb0_c2 += Math.Min(2 * c2, left ? c1 : 2 * c2);
                                    }
                                    else
                                    {
                                        AcN_cb0_c2 += Math.Min(2 * c2, (xList[Row] - xList[Row - 1]) / 2);
                                        AcN_cb0_c2 += Math.Min(2 * c2, (xList[Row + 1] - xList[Row]) / 2);
                                    }
                                    ANcb_2 = Math.Pow(4 * c2, 2);
                                }

                                // A matched anchor is removed so that no later cell picks it
                                // again. Within one match, a corner anchor can still count toward
                                // two edges, for example C3 and C4.
                                listPoints.RemoveAt(i);
                                nedList.RemoveAt(i);
                                break;
                            }
                        }
                    }
                }

                double SfactorMC = 1.5d;

                NRkcb[0] = NRkcb[1] = NRkcb[2] = NRkcb[3] = 0;
                // Relevant starts false and is set only by an edge that is actually checked.
                results.VBOF.Relevant = false;
                if (left && c1 < 0.5 * Ncb && Ned_c1 > 0)
                {
                    // With AH 100, c 40 and fckcube 25 the base value is 8 × 40 × 10 × 5 / 1000 =
                    // 16.
                    NRkcb_0[0] = 8d * c1 * Math.Sqrt(AH) * Math.Sqrt(this.fckcube) / 1000;
                    AcN_cb[0] = AcN_cb0_c1 * acfc1;

                    // psi_sn takes the smallest of this edge's value and two other flagged edges
                    // (C2 and C4 here), giving 0.7 + 0.3 × c / c1, at most 1. The eccentricity
                    // factors use 4c as the reference length.
                    double c = Math.Min(c1, right ? c2 : c1);
                    c = Math.Min(c, top ? c4 : c);
                    psi_sn[0] = 0.7 + 0.3 * c / c1;
                    psi_rn[0] = 1;

                    double psi_ecnS1_x = 1 / (1 + 2 * Math.Abs(results.RSeNx) / (4 * c1));
                    double psi_ecnS1_y = 1 / (1 + 2 * Math.Abs(results.RSeNy) / (4 * c1));
                    psi_ecn[0] = psi_ecnS1_x * psi_ecnS1_y;

                    NRkcb[0] = NRkcb_0[0] * (AcN_cb[0] / ANcb_1) * psi_sn[0] * psi_rn[0] * psi_ecn[0] * psi_ucr[0];
                    // beta keeps the worst edge. Each edge's own ratio is also stored in VBOF.Beta
                    // at its index: 0 for C1, 1 for C2, 2 for C3, 3 for C4.
                    beta = Math.Max(beta, Ned_c1 / (NRkcb[0] / SfactorMN));

                    if (Ned_c1 != 0 && results != null)
                    {
                        results.VBOF.Relevant = true;
                        results.VBOF.Nedcb[0] = Ned_c1;
                        results.VBOF.NRkcb[0] = NRkcb[0];
                        results.VBOF.NRkcb0[0] = NRkcb_0[0];
                        results.VBOF.GammaMc = SfactorMC;
                        results.VBOF.A_cN[0] = AcN_cb[0];
                        results.VBOF.A_cN0[0] = ANcb_1;

                        results.VBOF.Psi_ecnb[0] = psi_ecn[0];
                        results.VBOF.Psi_gnb[0] = psi_rn[0];
                        results.VBOF.Psi_snb[0] = psi_sn[0];
                        results.VBOF.Psi_ucrn[0] = psi_ucr[0];
                        results.VBOF.Beta[0] = Ned_c1 / (NRkcb[0] / SfactorMN);
                    }
                }
                // Same steps for the C2 edge, with C1 and C3 as the other edges in psi_sn.
                if (right && c2 < 0.5 * Ncb && Ned_c2 > 0)
                {
                    NRkcb_0[1] = 8d * c2 * Math.Sqrt(AH) * Math.Sqrt(this.fckcube) / 1000;
                    AcN_cb[1] = AcN_cb0_c2 * acfc2;

                    double c = Math.Min(c2, left ? c1 : c2);
                    c = Math.Min(c, bottom ? c3 : c);
                    psi_sn[1] = 0.7 + 0.3 * c / c2;
                    psi_rn[1] = 1;

                    double psi_ecnS2_x = 1 / (1 + 2 * Math.Abs(results.RSeNx) / (4 * c2));
                    double psi_ecnS2_y = 1 / (1 + 2 * Math.Abs(results.RSeNy) / (4 * c2));
                    psi_ecn[1] = psi_ecnS2_x * psi_ecnS2_y;

                    NRkcb[1] = NRkcb_0[1] * (AcN_cb[1] / ANcb_2) * psi_sn[1] * psi_rn[1] * psi_ecn[1] * psi_ucr[1];
                    beta = Math.Max(beta, Ned_c2 / (NRkcb[1] / SfactorMN));

                    if (Ned_c2 != 0 && results != null)
                    {
                        results.VBOF.Relevant = true;
                        results.VBOF.Nedcb[1] = Ned_c2;
                        results.VBOF.NRkcb[1] = NRkcb[1];
                        results.VBOF.NRkcb0[1] = NRkcb_0[1];
                        results.VBOF.GammaMc = SfactorMC;
                        results.VBOF.A_cN[1] = AcN_cb[1];
                        results.VBOF.A_cN0[1] = ANcb_2;

                        results.VBOF.Psi_ecnb[1] = psi_ecn[1];
                        results.VBOF.Psi_gnb[1] = psi_rn[1];
                        results.VBOF.Psi_snb[1] = psi_sn[1];
                        results.VBOF.Psi_ucrn[1] = psi_ucr[1];
                        results.VBOF.Beta[1] = Ned_c2 / (NRkcb[1] / SfactorMN);
                    }
                }
                // Same steps for the C3 edge, with C2 and C4 as the other edges in psi_sn.
                if (bottom && c3 < 0.5 * Ncb && Ned_c3 > 0)
                {
                    NRkcb_0[2] = 8d * c3 * Math.Sqrt(AH) * Math.Sqrt(this.fckcube) / 1000;
                    AcN_cb[2] = AcN_cb0_c3 * acfc3;

                    double c = Math.Min(c3, right ? c2 : c3);
                    c = Math.Min(c, top ? c4 : c);
                    psi_sn[2] = 0.7 + 0.3 * c / c3;
                    psi_rn[2] = 1;

                    double psi_ecnS3_x = 1 / (1 + 2 * Math.Abs(results.RSeNx) / (4 * c3));
                    double psi_ecnS3_y = 1 / (1 + 2 * Math.Abs(results.RSeNy) / (4 * c3));
                    psi_ecn[2] = psi_ecnS3_x * psi_ecnS3_y;

                    NRkcb[2] = NRkcb_0[2] * (AcN_cb[2] / ANcb_3) * psi_sn[2] * psi_rn[2] * psi_ecn[2] * psi_ucr[2];
                    beta = Math.Max(beta, Ned_c3 / (NRkcb[2] / SfactorMN));

                    if (Ned_c3 != 0 && results != null)
                    {
                        results.VBOF.Relevant = true;
                        results.VBOF.Nedcb[2] = Ned_c3;
                        results.VBOF.NRkcb[2] = NRkcb[2];
                        results.VBOF.NRkcb0[2] = NRkcb_0[2];
                        results.VBOF.GammaMc = SfactorMC;
                        results.VBOF.A_cN[2] = AcN_cb[2];
                        results.VBOF.A_cN0[2] = ANcb_3;

                        results.VBOF.Psi_ecnb[2] = psi_ecn[2];
                        results.VBOF.Psi_gnb[2] = psi_rn[2];
                        results.VBOF.Psi_snb[2] = psi_sn[2];
                        results.VBOF.Psi_ucrn[2] = psi_ucr[2];
                        results.VBOF.Beta[2] = Ned_c3 / (NRkcb[2] / SfactorMN);
                    }
                }
                // Same steps for the C4 edge, with C1 and C3 as the other edges in psi_sn.
                if (top && c4 < 0.5 * Ncb && Ned_c4 > 0)
                {
                    NRkcb_0[3] = 8d * c4 * Math.Sqrt(AH) * Math.Sqrt(this.fckcube) / 1000;
                    AcN_cb[3] = AcN_cb0_c4 * acfc4;

                    double c = Math.Min(c4, left ? c1 : c4);
                    c = Math.Min(c, bottom ? c3 : c);
                    psi_sn[3] = 0.7 + 0.3 * c / c4;
                    psi_rn[3] = 1;

                    double psi_ecnS4_x = 1 / (1 + 2 * Math.Abs(results.RSeNx) / (4 * c4));
                    double psi_ecnS4_y = 1 / (1 + 2 * Math.Abs(results.RSeNy) / (4 * c4));
                    psi_ecn[3] = psi_ecnS4_x * psi_ecnS4_y;

                    NRkcb[3] = NRkcb_0[3] * (AcN_cb[3] / ANcb_4) * psi_sn[3] * psi_rn[3] * psi_ecn[3] * psi_ucr[3];
                    beta = Math.Max(beta, Ned_c4 / (NRkcb[3] / SfactorMN));

                    if (Ned_c4 != 0 && results != null)
                    {
                        results.VBOF.Relevant = true;
                        results.VBOF.Nedcb[3] = Ned_c4;
                        results.VBOF.NRkcb[3] = NRkcb[3];
                        results.VBOF.NRkcb0[3] = NRkcb_0[3];
                        results.VBOF.GammaMc = SfactorMC;
                        results.VBOF.A_cN[3] = AcN_cb[3];
                        results.VBOF.A_cN0[3] = ANcb_4;

                        results.VBOF.Psi_ecnb[3] = psi_ecn[3];
                        results.VBOF.Psi_gnb[3] = psi_rn[3];
                        results.VBOF.Psi_snb[3] = psi_sn[3];
                        results.VBOF.Psi_ucrn[3] = psi_ucr[3];
                        results.VBOF.Beta[3] = Ned_c4 / (NRkcb[3] / SfactorMN);
                    }
                }

                return beta;
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Reinforcements the steel failure.
        /// </summary>
        /// <param name="results">The results.</param>
        /// <returns></returns>
        public double ReinforcementSteelFailure(IResults results = null)
        {
            // Returns RSNedBoltMax over the reinforcement's steel resistance divided by 1.15; the
            // resistance is count × π ds² / 4 × fyk / 1000. For example, 4 legs of ds 10 with fyk
            // 500 give 157.08, a design value of 136.6, so 50 kN yields 0.366.
            try
            {
                double dNRdre = 0d; double SfactorMRE = 1.15;
                double dAs = Math.PI * Math.Pow(this.Position.SupReT.ReT_Ds, 2) / 4;
                int nAs = this.Position.SupReT.ReT_Count;
                dNRdre = nAs * dAs * this.Position.SupReT.ReT_Fyk / 1000;
                double ned = results.RSNedBoltMax;
                double beta = ned / (dNRdre / SfactorMRE);
                if (results != null)
                {
                    // Beta is stored as 0 when there is no load or no tension reinforcement, but
                    // the computed ratio is still returned.
                    if (ned == 0 || !Position.Basement.IsSupplementaryReinforced)
                    {
                        results.VRTSF.Relevant = false;
                        results.VRTSF.NRkre = dNRdre;
                        results.VRTSF.GammaMsre = SfactorMRE;
                        results.VRTSF.Beta = 0;
                    }
                    else
                    {
                        results.VRTSF.Relevant = true;
                        results.VRTSF.Nedre = ned;
                        results.VRTSF.NRkre = dNRdre;
                        results.VRTSF.GammaMsre = SfactorMRE;

                        results.VRTSF.LegNum = nAs;
                        results.VRTSF.Ds = this.Position.SupReT.ReT_Ds;
                        results.VRTSF.As = dAs;
                        results.VRTSF.Fyk = this.Position.SupReT.ReT_Fyk;

                        results.VRTSF.Beta = beta;
                    }
                }
                return beta;
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Reinforcements the anchorage failure.
        /// </summary>
        /// <param name="anchor">The anchor.</param>
        /// <param name="results">The results.</param>
        /// <returns></returns>
        public double ReinforcementAnchorageFailure(IGarsarixAnchor anchor, IResults results = null)
        {
            // Returns RSNedBoltMax over the bond resistance count × L1 × π × ds × fbd / 0.7 /
            // 1000, with L1 from SupReTAnchorageLength and fbd from GetFbd. It also computes the
            // required length and sets LdbTooLong when the thickness minus twice Cnom minus L1 is
            // shorter than that length.
            try
            {
                double SfactorMRS = 1.15;
                double beta = 0d;
                double alpha = 1d;
                double dfbd = GetFbd(this.Position.SupReT.ReT_Bond);

                double dNRda = 0d;
                double dDs = Position.SupReT.ReT_Ds;
                double DH = 0d, R = 0d;
                double dL1 = Position.SupReTAnchorageLength(out DH, out R);
                int nAs = this.Position.SupReT.ReT_Count;
                // alpha 0.7 for shape 0 changes only the required length. The resistance divides
                // by 0.7 whatever the shape.
                if (Position.SupReT.ReT_Shape == 0) alpha = 0.7;
                dNRda = nAs * dL1 * Math.PI * dDs * dfbd / 0.7 / 1000;
                double ned = results.RSNedBoltMax;
                beta = ned / dNRda;

                //Calculation of the needed anchorage length
                double dAs = Math.PI * Math.Pow(this.Position.SupReT.ReT_Ds, 2) / 4;
                // Worked case: ned 50, fyk 500, ds 10, four legs and fbd 2.693 give Asrqd = 50 ×
                // 1.15 × 1000 / 500 = 115 and LBrqd = 2.5 × 500 / 3.097 × 115 / 314.16 = 147.7.
                // With alpha 1, l2_min = max(44.3, 100, 100) = 100, so l1 is 147.7.
                double dAsrqd = ned * SfactorMRS * 1000 / Position.SupReT.ReT_Fyk;
                double be = nAs * dAs;

                double LBrqd = dDs / 4 * Position.SupReT.ReT_Fyk / (1.15 * dfbd) * dAsrqd / be;

                double l1 = alpha * LBrqd;
                double l2_min = Math.Max(0.3 * alpha * LBrqd, 10 * dDs);
                l2_min = Math.Max(l2_min, 100);
                l1 = Math.Max(l1, l2_min);

                //Recordings
                if (results != null)
                {
                    if (ned == 0 || !Position.Basement.IsSupplementaryReinforced)
                    {
                        results.VRTAF.Relevant = false;
                        results.VRTAF.NRda = dNRda;
                        results.VRTAF.Beta = 0d;
                    }
                    else
                    {
                        results.VRTAF.Relevant = true;
                        results.VRTAF.Neda = ned;
                        results.VRTAF.NRda = dNRda;
                        results.VRTAF.Beta = beta;

                        results.VRTAF.Alpha = alpha;
                        results.VRTAF.As = dAs;
                        results.VRTAF.Asrqd = dAsrqd;
                        results.VRTAF.Ds = dDs;
                        results.VRTAF.DH = DH;
                        results.VRTAF.R = R;
                        results.VRTAF.Fbd = dfbd;
                        results.VRTAF.Fyk = Position.SupReT.ReT_Fyk;
                        results.VRTAF.L1 = dL1;
                        results.VRTAF.Lbrqd = LBrqd;
                        results.VRTAF.LegNum = nAs;

                        //Length of the leg is long enough
                        results.VRTAF.LdbTooLong = false;
                        // l1 is already at least l2_min, so the test compares with l1. For
                        // example, thickness 250, Cnom 30 and L1 80 leave 110, below 147.7, so the
                        // flag is set.
                        if (Position.Basement.Thickness[Linear.mm] - Position.Basement.Cnom[Linear.mm] * 2 - dL1 < Math.Max(l1, l2_min))
                            results.VRTAF.LdbTooLong = true;
                    }
                }
                return beta;
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Steel shear failure of fastener.
        /// </summary>
        /// <param name="anchor">The anchor.</param>
        /// <param name="sType">The type.</param>
        /// <param name="ScrewStrengthClass">The screw strength class.</param>
        /// <param name="results">The results.</param>
        /// <returns></returns>
        public double SteelShearFailureOfFastener(IGarsarixAnchor anchor, string sType, string ScrewStrengthClass, IResults results = null)
        {
            // Returns the steel shear ratio stored in VSSF.Beta. Without a stand-off lever it is
            // RSVedBoltMax over Vs / GammaMs from the table. With a stand-off and positive lever,
            // each anchor's shear is compared with a lever-arm resistance reduced by its tension.
            // The stored Beta is then the larger of the worst anchor's ratio and the plain ratio.
            double beta = 0d;
            try
            {
                double Vs = 0d;
                double M_0sRk = 0d;
                double SfactorMs = 1d;
                double SfactorMs_Lever = 1d;
                if (Position.Loads.ActiveLoad.Type == ELoadType.FIRE)
                {
                    // Fire reads one fire table row for both the shear value and the lever moment,
                    // and uses its fire factor on both paths.
                    string sFRDuration = Position.Loads.ActiveLoad.Fireload.Duration.ToString();
                    string sq = string.Format("select * from TAB_F_Rks_fi where TYP = \"{0}\" AND M = \"{1}\" AND FRD = \"{2}\"", EscapeSqlValue(sType), EscapeSqlValue(anchor.Thread), EscapeSqlValue(sFRDuration));
                    DataTable dt = DataBaseService.readDataTable(sq, "TAB_F_Rks_fi");
                    if (dt != null && dt.Rows.Count > 0)
                    {
                        Vs = (double)dt.Rows[0]["F_Rks_fi"];
                        SfactorMs = (double)dt.Rows[0]["GammaMs_fi"];
                        M_0sRk = (double)dt.Rows[0]["M_Rks_0_fi"];
                        SfactorMs_Lever = (double)dt.Rows[0]["GammaMs_fi"];
                    }
                }
                else
                {
                    string sq = string.Format("select * from TAB_V_Rks where TYP = \"{0}\" AND M = \"{1}\" AND Screw_Class = \"{2}\"", EscapeSqlValue(sType), EscapeSqlValue(anchor.Thread), EscapeSqlValue(ScrewStrengthClass));
                    DataTable dt = DataBaseService.readDataTable(sq, "TAB_V_Rks");
                    if (dt != null && dt.Rows.Count > 0)
                    {
                        Vs = (double)dt.Rows[0]["V_Rks"];
                        SfactorMs = (double)dt.Rows[0]["GammaMs"];
                        M_0sRk = (double)dt.Rows[0]["M_Rks_0"];
                        SfactorMs_Lever = (double)dt.Rows[0]["GammaMs_Lever"];
                    }
                }
                double alpha_m = 1d;
                // r6 is the largest bolt shear, used for the plain steel ratio.
                double r6 = results.RSVedBoltMax;
                double nrd = 0d;

                // The lever path also needs the steel tension value. It reads that value again
                // from the tension table using the shear TYP key sType.
                if (Position.Geometry.IsStandOff && Position.Geometry.Lever[Linear.mm] > 0)
                {
                    string sBolt = anchor.Thread;
                    double Ns = 0d;
                    double SfactorMsN = 1d;
                    if (Position.Loads.ActiveLoad.Type == ELoadType.FIRE)
                    {
                        string sFRDuration = Position.Loads.ActiveLoad.Fireload.Duration.ToString();
                        string sq = string.Format("select * from TAB_F_Rks_fi where TYP = \"{0}\" AND M = \"{1}\" AND FRD = \"{2}\"", EscapeSqlValue(sType), EscapeSqlValue(anchor.Thread), EscapeSqlValue(sFRDuration));
                        DataTable dt = DataBaseService.readDataTable(sq, "TAB_F_Rks_fi");
                        if (dt != null && dt.Rows.Count > 0)
                        {
                            Ns = (double)dt.Rows[0]["F_Rks_fi"];
                            SfactorMsN = (double)dt.Rows[0]["GammaMs_fi"];
                        }
                    }
                    else
                    {
                        string sq = string.Format("select * from TAB_N_Rks where TYP = \"{0}\" AND M = \"{1}\" AND Screw_Class = \"{2}\"", EscapeSqlValue(sType), EscapeSqlValue(sBolt), EscapeSqlValue(ScrewStrengthClass));
                        DataTable dt = DataBaseService.readDataTable(sq, "TAB_N_Rks");
                        if (dt != null && dt.Rows.Count > 0)
                        {
                            Ns = (double)dt.Rows[0]["N_Rk,s"];
                            SfactorMsN = (double)dt.Rows[0]["GammaMs"];
                        }
                    }

                    double U = 1d;
                    double RSVed = 0d;
                    double RSNr6 = 0d;
                    for (int I = 0; I < Position.Geometry.AnchorPts.Count; I++)
                    {
                        // RSVed is each anchor's resultant shear, so x 3 and y 4 give 5. It is
                        // appended to RSVedList, which the pry-out and area methods later index by
                        // anchor.
                        RSVed = Math.Sqrt(Math.Pow(results.RSVedxList[I], 2) + Math.Pow(results.RSVedyList[I], 2));
                        results.RSVedList.Add(RSVed);
                        RSNr6 = results.RSNedList[I];
                        // U = 1 - N / (Ns / γ) reduces the moment resistance by the anchor's
                        // tension use, so a half-used anchor keeps half. When no tension row was
                        // found, Ns is 0 and U keeps its last value, starting from 1.
                        if (Ns != 0d)
                            U = 1 - ((RSNr6) / (Ns / SfactorMsN));
                        double M_0Rks_r6 = M_0sRk * U;
                        double alpham;
                        if (Position.Geometry.IsFreeRotate)
                            alpham = 1d;
                        else
                            alpham = 2d;
                        // Fixed rotation doubles the resistance. For example, a moment of 120 with
                        // U 0.8 gives 96; times 2 over lever 40 gives 4.8, and with factor 1.25 a
                        // shear of 2 gives 2 / 3.84 = 0.52. A resistance of 0 or less is reported
                        // as double.MaxValue.
                        double r7 = (alpham * M_0Rks_r6) / Position.Geometry.Lever[Linear.mm];
                        if (r7 <= 0)
                            beta = Double.MaxValue;
                        else
                            beta = RSVed / (r7 / SfactorMs_Lever);
                        // Only a new worst anchor rewrites the record, so VSSF describes the
                        // governing anchor.
                        if (beta > nrd && results != null)
                        {
                            results.VSSF.Relevant = true;
                            results.VSSF.Veds = RSVed;
                            results.VSSF.VRks = r7;
                            results.VSSF.GammaMs = SfactorMs_Lever;
                            results.VSSF.AlphaM = alpham;
                            results.VSSF.Lever = Position.Geometry.Lever[Linear.mm];
                            results.VSSF.MRks = M_0Rks_r6;
                            results.VSSF.MRks0 = M_0sRk;
                            results.VSSF.Neds = RSNr6;
                            results.VSSF.Nrds = Ns / SfactorMsN;
                            results.VSSF.Beta = beta;
                            nrd = beta;
                        }
                    }
                    if (results != null && nrd <= 0)
                    {
                        results.VSSF.Relevant = false;
                        results.VSSF.VRks = Vs;
                        results.VSSF.GammaMs = SfactorMs_Lever;
                    }
                    results.VSSF.VRks_nolever = Vs;
                    results.VSSF.GammaMs_nolever = SfactorMs;
                    // The plain steel ratio without lever is folded in as well, so the stored Beta
                    // is never below it.
                    results.VSSF.Beta = Math.Max(results.VSSF.Beta, r6 / (alpha_m * Vs / SfactorMs));
                }
                else
                {
                    beta = r6 / (alpha_m * Vs / SfactorMs);
                    if (results != null)
                    {
                        if (r6 == 0)
                        {
                            results.VSSF.Relevant = false;
                            results.VSSF.VRks = Vs;
                            results.VSSF.GammaMs = SfactorMs;
                        }
                        else
                        {
                            results.VSSF.Relevant = true;
                            results.VSSF.Veds = r6;
                            results.VSSF.VRks = Vs;
                            results.VSSF.GammaMs = SfactorMs;
                            results.VSSF.Beta = beta;
                        }
                    }
                }
                // The stored Beta is returned, not the local beta. Without a lever and with zero
                // shear it is whatever VSSF.Beta already held.
                return results.VSSF.Beta;
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Concrete edge failure.
        /// </summary>
        /// <param name="anchor">The anchor.</param>
        /// <param name="results">The results.</param>
        /// <returns></returns>
        public double ConcreteEdgeFailure(IGarsarixAnchor anchor, IResults results = null)
        {
            // Checks edge breakout toward each flagged edge the loading pushes against and returns
            // the largest ratio. Per edge, Ved_ConcreteEdgeBreakout gives the resultant shear and
            // its angle, and the method builds a projected area from the anchors in the outer row.
            // Vrkc_ConcreteEdgeBreakout then gives the resistance and fills the VCEF arrays at
            // that edge's index. Ratios use a partial factor of 1.5, or 1 under fire.
            double beta = 0d;
            try
            {
                double VRkc1 = 0d, VRkc2 = 0d, VRkc3 = 0d, VRkc4 = 0d;
                double A1 = 0d, A2 = 0d, A3 = 0d, A4 = 0d;
                // dn is the smaller of 10 × Hef and 60 × Dnom, so Hef 100 and Dnom 12 give 720. A
                // group of up to four anchors whose every flagged edge is farther than dn is not
                // checked at all.
                double dn = Math.Min(anchor.Hef * 10, anchor.Dnom * 60);
                if (Position.Geometry.AnchorPts.Count <= 4)
                    if (Position.Geometry.C1[Linear.mm] > dn || (Position.Geometry.Edges & 2) != 2)
                        if (Position.Geometry.C2[Linear.mm] > dn || (Position.Geometry.Edges & 8) != 8)
                            if (Position.Geometry.C3[Linear.mm] > dn || (Position.Geometry.Edges & 1) != 1)
                                if (Position.Geometry.C4[Linear.mm] > dn || (Position.Geometry.Edges & 4) != 4)
                                {
                                    if (results != null)
                                    {
                                        results.VCEF.Relevant = false;
                                        results.VCEF.UnconservativeCase = false;
                                    }
                                    return 0d;
                                }

                double A_1 = 0d;
                double A_2 = 0d;
                double A_3 = 0d;
                double A_4 = 0d;

                Rect anchorRectX = Rect.Empty;
                Rect anchorRectY = Rect.Empty;
                for (int I = 0; I < Position.Geometry.AnchorPts.Count; I++)
                {
                    // These rectangles use only anchors whose HolePts coordinate on that axis is
                    // zero, or all anchors when IsToFillHoles is set. The distances below are
                    // measured from them rather than from the full anchor rectangle.
                    if (Math.Abs(Position.Geometry.HolePts[I].X) < 0.00001 || Position.IsToFillHoles)
                    {
                        if (anchorRectX.IsEmpty)
                            anchorRectX = new Rect(Position.Geometry.AnchorPts[I], Position.Geometry.AnchorPts[I]);
                        else
                            anchorRectX.Union(Position.Geometry.AnchorPts[I]);
                    }
                    if (Math.Abs(Position.Geometry.HolePts[I].Y) < 0.00001 || Position.IsToFillHoles)
                    {
                        if (anchorRectY.IsEmpty)
                            anchorRectY = new Rect(Position.Geometry.AnchorPts[I], Position.Geometry.AnchorPts[I]);
                        else
                            anchorRectY.Union(Position.Geometry.AnchorPts[I]);
                    }
                }

                // Each distance is the flagged C value plus the gap between the full rectangle and
                // the reduced one on that side; an unflagged side takes dn. For example, an outer
                // anchor 30 inside the full rectangle's right side, with C1 80, gives c1 110.
                double c1 = rightEdgeC1 ? Math.Abs(anchorRect.Right - anchorRectX.Right) + Position.Geometry.C1[Linear.mm] : dn;
                double c2 = bottomEdgeC2 ? Math.Abs(anchorRect.Bottom - anchorRectY.Bottom) + Position.Geometry.C2[Linear.mm] : dn;
                double c3 = leftEdgeC3 ? Math.Abs(anchorRect.Left - anchorRectX.Left) + Position.Geometry.C3[Linear.mm] : dn;
                double c4 = topEdgeC4 ? Math.Abs(anchorRect.Top - anchorRectY.Top) + Position.Geometry.C4[Linear.mm] : dn;

                double h1 = Position.Basement.Thickness[Linear.mm];

                // Each h_i is the member thickness capped at 1.5 times that edge's distance.
                double h_1 = Math.Min(Position.Basement.Thickness[Linear.mm], 1.5 * c1);
                double h_2 = Math.Min(Position.Basement.Thickness[Linear.mm], 1.5 * c2);
                double h_3 = Math.Min(Position.Basement.Thickness[Linear.mm], 1.5 * c3);
                double h_4 = Math.Min(Position.Basement.Thickness[Linear.mm], 1.5 * c4);


                double c_121 = 0d, c_123 = 0d, c_234 = 0d, c_341 = 0d;


                List<double> xList = new List<double>();
                List<double> yList = new List<double>();
                List<Point> listPoints = new List<Point>(Position.Geometry.AnchorPts);

                for (int I = 0; I < Position.Geometry.AnchorPts.Count; I++)
                {
                    if (!xList.Contains(Math.Round(Position.Geometry.AnchorPts[I].X, 2, MidpointRounding.AwayFromZero)))
                        xList.Add(Math.Round(Position.Geometry.AnchorPts[I].X, 2, MidpointRounding.AwayFromZero));
                    if (!yList.Contains(Math.Round(Position.Geometry.AnchorPts[I].Y, 2, MidpointRounding.AwayFromZero)))
                        yList.Add(Math.Round(Position.Geometry.AnchorPts[I].Y, 2, MidpointRounding.AwayFromZero));
                }
                xList.Sort(); yList.Sort();

                // Same row and column walk as in BlowOutFailure, but with 1.5c as the width limit
                // and no tension filter. A group of more than four anchors measures all four outer
                // rows even when their edge is not flagged. c_121, c_123, c_341 and c_234 keep the
                // spacing between each outer row and its neighbour.
                for (int Row = 0; Row < xList.Count; Row++)
                {
                    for (int Column = 0; Column < yList.Count; Column++)
                    {
                        for (int i = 0; i < listPoints.Count; i++)
                        {
                            if (Math.Abs(listPoints[i].X - xList[Row]) < epsilon &&
                                Math.Abs(listPoints[i].Y - yList[Column]) < epsilon)
                            {
                                if (Row == 0 && (leftEdgeC3 || Position.Geometry.AnchorPts.Count > 4))
                                {
                                    if (Column == 0)
                                    {
                                        A_1 += Math.Min(1.5 * c3,
                                            topEdgeC4 ? Position.Geometry.C4[Linear.mm] : 1.5 * c3);
                                        if (yList.Count > Column + 1)
                                            A_1 += Math.Min(1.5 * c3, (yList[Column + 1] - yList[Column]) / 2);
                                        else
                                            A_1 += Math.Min(1.5 * c3, bottomEdgeC2 ? Position.Geometry.C2[Linear.mm] : 1.5 * c3);
                                    }
                                    else if (Column == yList.Count - 1)
                                    {
                                        A_1 += Math.Min(1.5 * c3, (yList[Column] - yList[Column - 1]) / 2);
                                        A_1 += Math.Min(1.5 * c3, bottomEdgeC2 ? Position.Geometry.C2[Linear.mm] : 1.5 * c3);
                                    }
                                    else
                                    {
                                        A_1 += Math.Min(1.5 * c3, (yList[Column] - yList[Column - 1]) / 2);
                                        A_1 += Math.Min(1.5 * c3, (yList[Column + 1] - yList[Column]) / 2);
                                    }
                                    if (xList.Count > Row + 1)
                                        c_121 = xList[Row + 1] - xList[Row];
                                    A4 = 4.5 * c3 * c3;
                                }
                                if (Row == xList.Count - 1 && (rightEdgeC1 || Position.Geometry.AnchorPts.Count > 4))
                                {
                                    if (Column == 0)
                                    {
                                        A_3 += Math.Min(1.5 * c1,
                                            topEdgeC4 ? Position.Geometry.C4[Linear.mm] : 1.5 * c1);
                                        if (yList.Count > Column + 1)
                                            A_3 += Math.Min(1.5 * c1, (yList[Column + 1] - yList[Column]) / 2);
                                        else
                                            A_3 += Math.Min(1.5 * c1, bottomEdgeC2 ? Position.Geometry.C2[Linear.mm] : 1.5 * c1);
                                    }
                                    else if (Column == yList.Count - 1)
                                    {
                                        A_3 += Math.Min(1.5 * c1, (yList[Column] - yList[Column - 1]) / 2);
                                        A_3 += Math.Min(1.5 * c1, bottomEdgeC2 ? Position.Geometry.C2[Linear.mm] : 1.5 * c1);
                                    }
                                    else
                                    {
                                        A_3 += Math.Min(1.5 * c1, (yList[Column] - yList[Column - 1]) / 2);
                                        A_3 += Math.Min(1.5 * c1, (yList[Column + 1] - yList[Column]) / 2);
                                    }
                                    if (Row > 0)
                                        c_123 = xList[Row] - xList[Row - 1];
                                    A2 = 4.5 * c1 * c1;
                                }
                                if (Column == 0 && (topEdgeC4 || Position.Geometry.AnchorPts.Count > 4))
                                {
                                    if (Row == 0)
                                    {
                                        A_4 += Math.Min(1.5 * c4,
                                            leftEdgeC3 ? Position.Geometry.C3[Linear.mm] : 1.5 * c4);
                                        if (xList.Count > Row + 1)
                                            A_4 += Math.Min(1.5 * c4, (xList[Row + 1] - xList[Row]) / 2);
                                        else
                                            A_4 += Math.Min(1.5 * c4, rightEdgeC1 ? Position.Geometry.C1[Linear.mm] : 1.5 * c4);
                                    }
                                    else if (Row == xList.Count - 1)
                                    {
                                        A_4 += Math.Min(1.5 * c4, (xList[Row] - xList[Row - 1]) / 2);
                                        A_4 += Math.Min(1.5 * c4, rightEdgeC1 ? Position.Geometry.C1[Linear.mm] : 1.5 * c4);
                                    }
                                    else
                                    {
                                        A_4 += Math.Min(1.5 * c4, (xList[Row] - xList[Row - 1]) / 2);
                                        A_4 += Math.Min(1.5 * c4, (xList[Row + 1] - xList[Row]) / 2);
                                    }
                                    if (yList.Count > Column + 1)
                                        c_341 = yList[Column + 1] - yList[Column];
                                    A3 = 4.5 * c4 * c4;
                                }
                                if (Column == yList.Count - 1 && (bottomEdgeC2 || Position.Geometry.AnchorPts.Count > 4))
                                {
                                    if (Row == 0)
                                    {
                                        A_2 += Math.Min(1.5 * c2,
                                            leftEdgeC3 ? Position.Geometry.C3[Linear.mm] : 1.5 * c2);
                                        if (xList.Count > Row + 1)
                                            A_2 += Math.Min(1.5 * c2, (xList[Row + 1] - xList[Row]) / 2);
                                        else
                                            A_2 += Math.Min(1.5 * c2, rightEdgeC1 ? Position.Geometry.C1[Linear.mm] : 1.5 * c2);
                                    }
                                    else if (Row == xList.Count - 1)
                                    {
                                        A_2 += Math.Min(1.5 * c2, (xList[Row] - xList[Row - 1]) / 2);
                                        A_2 += Math.Min(1.5 * c2, rightEdgeC1 ? Position.Geometry.C1[Linear.mm] : 1.5 * c2);
                                    }
                                    else
                                    {
                                        A_2 += Math.Min(1.5 * c2, (xList[Row] - xList[Row - 1]) / 2);
                                        A_2 += Math.Min(1.5 * c2, (xList[Row + 1] - xList[Row]) / 2);
                                    }
                                    if (Column > 0)
                                        c_234 = yList[Column] - yList[Column - 1];
                                    A1 = 4.5 * c2 * c2;
                                }
                                listPoints.RemoveAt(i);

                                break;
                            }
                        }
                    }
                }


                double SfactorMCE = 1.5d;
                if (this.Position.Loads.ActiveLoad.Type == ELoadType.FIRE)
                    SfactorMCE = 1.0d;

                double UtilisationPre1 = 0d;
                double ved = 0d;
                double A_cV0 = 0d, A_cV = 0d;
                if (results != null)
                    results.VCEF.Relevant = false;
                // The load's total shears and Mz decide which flagged edges are checked. C1 is
                // checked for positive Vx, C3 for negative Vx, C4 for positive Vy and C2 for
                // negative Vy. Each of them is also checked whenever the shear along it or Mz is
                // nonzero.
                double dVedx = Position.Loads.ActiveLoad.Vx[Pointload.kN];
                double dVedy = Position.Loads.ActiveLoad.Vy[Pointload.kN];
                double dMt = activLoad.Mz[PointMoment.kNmm];
                bool c1_is_controlling_case = false;
                results.VCEF.UnconservativeCase = false;
                if (rightEdgeC1 && (dVedx > 0 || dVedy != 0 || dMt != 0))
                {
                    double alpha_v, ev1;
                    Ved_ConcreteEdgeBreakout("C1", dVedx, dVedy, dMt, midAnchorGr, anchorRect, results, out ved, out alpha_v, out ev1);
                    c1_is_controlling_case = false;
                    // The unconservative flag is raised for an edge closer than 150 when three
                    // things hold: the outer row spacing is below the edge distance, the load has
                    // a component along the edge, and the layout is Anchor_2 or Anchor_4 with ACol
                    // 2, or Anchor_2_1, or Anchor_4_2. It reaches VCEF only if this edge becomes
                    // the worst so far.
                    if (c1 < 150 && c_123 < c1 && ved * Math.Sin(alpha_v) != 0 &&
                        ((Position.Geometry.AnchorGroupLayoutNr == AnchorGroupLayout.Anchor_2 &&
                          Position.Geometry.ACol == 2) ||
                         (Position.Geometry.AnchorGroupLayoutNr == AnchorGroupLayout.Anchor_4 &&
                          Position.Geometry.ACol == 2) ||
                         Position.Geometry.AnchorGroupLayoutNr == AnchorGroupLayout.Anchor_2_1 ||
                         Position.Geometry.AnchorGroupLayoutNr == AnchorGroupLayout.Anchor_4_2))
                    {
                        c1_is_controlling_case = true;
                    }

                    double c11 = c1;
                    // In a narrow, thin member (both side edges flagged and within 1.5 × c1,
                    // thickness within 1.5 × c1), the distance becomes the largest of the side
                    // distances and h_1, over 1.5. A group also keeps at least a third of the
                    // spacing. For example, c1 200, c2 90, c4 120 and thickness 250 give c11 = 250
                    // / 1.5 = 166.7.
                    if (bottomEdgeC2 && topEdgeC4 && Math.Max(c2, c4) <= 1.5 * c1 && h1 <= 1.5 * c1)
                    {
                        if (Position.Geometry.AnchorPts.Count == 1)
                            c11 = Math.Max(Math.Max(c2, c4), h_1) / 1.5;
                        else
                        {
                            c11 = Math.Max(Math.Max(c2, c4), h_1) / 1.5;
                            c11 = Math.Max(c11, c_234 / 3);
                        }
                    }
                    // c12 is the smaller flagged side distance, or -1 when neither side is
                    // flagged. Vrkc_ConcreteEdgeBreakout treats -1 as no side influence.
                    double c12 = -1;
                    if (!bottomEdgeC2 && topEdgeC4)
                        c12 = c4;
                    else if (bottomEdgeC2 && topEdgeC4)
                        c12 = Math.Min(c2, c4);
                    else if (bottomEdgeC2 && !topEdgeC4)
                        c12 = c2;
                    // A_cV0 is 4.5 c², which is 125000 for c11 166.7. A_cV is the edge width sum
                    // times h_1.
                    A2 = 4.5 * c11 * c11;
                    A_cV0 = A2;
                    A_cV = A_3 * h_1;
                    Vrkc_ConcreteEdgeBreakout("C1", c11, c12, h_1, fckcube, A_cV0, A_cV, alpha_v, ev1, anchor, results, out VRkc1);

                    if (results != null)
                    {
                        results.VCEF.Ved[0] = ved;
                        results.VCEF.Beta[0] = ved / (VRkc1 / SfactorMCE);
                        // UtilisationPre1 tracks the worst edge. Only that edge writes C1,
                        // Relevant and the unconservative flag, while Ved and Beta are stored for
                        // every edge checked.
                        if (ved / (VRkc1 / SfactorMCE) > UtilisationPre1)
                        {
                            UtilisationPre1 = results.VCEF.Beta[0];
                            results.VCEF.UnconservativeCase = c1_is_controlling_case;
                            results.VCEF.Relevant = true;
                            results.VCEF.C1[0] = c1;
                        }
                    }
                }

                // Same steps for C2, with C1 and C3 as sides, c_234 as the row spacing and ARow in
                // the layout test.
                dVedx = Position.Loads.ActiveLoad.Vx[Pointload.kN];
                dVedy = Position.Loads.ActiveLoad.Vy[Pointload.kN];
                if (bottomEdgeC2 && (dVedx != 0 || dVedy < 0 || dMt != 0))
                {
                    double alpha_v, ev2;
                    Ved_ConcreteEdgeBreakout("C2", dVedx, dVedy, dMt, midAnchorGr, anchorRect, results, out ved, out alpha_v, out ev2);
                    c1_is_controlling_case = false;
                    if (c2 < 150 && c_234 < c2 && ved * Math.Sin(alpha_v) != 0 &&
                        ((Position.Geometry.AnchorGroupLayoutNr == AnchorGroupLayout.Anchor_2 &&
                          Position.Geometry.ARow == 2) ||
                         (Position.Geometry.AnchorGroupLayoutNr == AnchorGroupLayout.Anchor_4 &&
                          Position.Geometry.ARow == 2) ||
                         Position.Geometry.AnchorGroupLayoutNr == AnchorGroupLayout.Anchor_2_1 ||
                         Position.Geometry.AnchorGroupLayoutNr == AnchorGroupLayout.Anchor_4_2))
                    {
                        c1_is_controlling_case = true;
                    }

                    double c21 = c2;
                    if (rightEdgeC1 && leftEdgeC3 && Math.Max(c1, c3) <= 1.5 * c2 && h1 <= 1.5 * c2)
                    {
                        if (Position.Geometry.AnchorPts.Count == 1)
                            c21 = Math.Max(Math.Max(c1, c3), h_2) / 1.5;
                        else
                        {
                            c21 = Math.Max(Math.Max(c1, c3), h_2) / 1.5;
                            c21 = Math.Max(c21, c_123 / 3);
                        }
                    }

                    double c22 = -1;
                    if (!rightEdgeC1 && leftEdgeC3)
                        c22 = c3;
                    else if (rightEdgeC1 && leftEdgeC3)
                        c22 = Math.Min(c1, c3);
                    else if (rightEdgeC1 && !leftEdgeC3)
                        c22 = c1;

                    A1 = 4.5 * c21 * c21;
                    A_cV0 = A1;
                    A_cV = A_2 * h_2;
                    Vrkc_ConcreteEdgeBreakout("C2", c21, c22, h_2, fckcube, A_cV0, A_cV, alpha_v, ev2, anchor, results, out VRkc2);

                    if (results != null)
                    {
                        results.VCEF.Ved[1] = ved;
                        results.VCEF.Beta[1] = ved / (VRkc2 / SfactorMCE);
                        if (ved / (VRkc2 / SfactorMCE) > UtilisationPre1)
                        {
                            UtilisationPre1 = results.VCEF.Beta[1];
                            results.VCEF.UnconservativeCase = c1_is_controlling_case;
                            results.VCEF.Relevant = true;
                            results.VCEF.C1[1] = c2;
                        }
                    }
                }

                // Same steps for C3, with C2 and C4 as sides and c_121 as the row spacing.
                dVedx = Position.Loads.ActiveLoad.Vx[Pointload.kN];
                dVedy = Position.Loads.ActiveLoad.Vy[Pointload.kN];
                if (leftEdgeC3 && (dVedx < 0 || dVedy != 0 || dMt != 0))
                {
                    double alpha_v, ev3;
                    Ved_ConcreteEdgeBreakout("C3", dVedx, dVedy, dMt, midAnchorGr, anchorRect, results, out ved, out alpha_v, out ev3);
                    c1_is_controlling_case = false;
                    if (c3 < 150 && c_121 < c3 && ved * Math.Sin(alpha_v) != 0 &&
                        ((Position.Geometry.AnchorGroupLayoutNr == AnchorGroupLayout.Anchor_2 &&
                          Position.Geometry.ACol == 2) ||
                         (Position.Geometry.AnchorGroupLayoutNr == AnchorGroupLayout.Anchor_4 &&
                          Position.Geometry.ACol == 2) ||
                         Position.Geometry.AnchorGroupLayoutNr == AnchorGroupLayout.Anchor_2_1 ||
                         Position.Geometry.AnchorGroupLayoutNr == AnchorGroupLayout.Anchor_4_2))
                    {
                        c1_is_controlling_case = true;
                    }

                    double c31 = c3;
                    if (bottomEdgeC2 && topEdgeC4 && Math.Max(c2, c4) <= 1.5 * c3 && h1 <= 1.5 * c3)
                    {
                        if (Position.Geometry.AnchorPts.Count == 1)
                            c31 = Math.Max(Math.Max(c2, c4), h_3) / 1.5;
                        else
                        {
                            c31 = Math.Max(Math.Max(c2, c4), h_3) / 1.5;
                            c31 = Math.Max(c31, c_234 / 3);
                        }
                    }
                    double c32 = -1;
                    if (!bottomEdgeC2 && topEdgeC4)
                        c32 = c4;
                    else if (bottomEdgeC2 && topEdgeC4)
                        c32 = Math.Min(c2, c4);
                    else if (bottomEdgeC2 && !topEdgeC4)
                        c32 = c2;
                    A4 = 4.5 * c31 * c31;
                    A_cV0 = A4;
                    A_cV = A_1 * h_3;
                    Vrkc_ConcreteEdgeBreakout("C3", c31, c32, h_3, fckcube, A_cV0, A_cV, alpha_v, ev3, anchor, results, out VRkc3);

                    if (results != null)
                    {
                        results.VCEF.Ved[2] = ved;
                        results.VCEF.Beta[2] = ved / (VRkc3 / SfactorMCE);
                        if (results.VCEF.Beta[2] > UtilisationPre1)
                        {
                            UtilisationPre1 = results.VCEF.Beta[2];
                            results.VCEF.UnconservativeCase = c1_is_controlling_case;
                            results.VCEF.Relevant = true;
                            results.VCEF.C1[2] = c3;
                        }
                    }
                }

                // Same steps for C4, with C1 and C3 as sides and c_341 as the row spacing.
                dVedx = Position.Loads.ActiveLoad.Vx[Pointload.kN];
                dVedy = Position.Loads.ActiveLoad.Vy[Pointload.kN];
                if (topEdgeC4 && (dVedx != 0 || dVedy > 0 || dMt != 0))
                {
                    double alpha_v, ev4;
                    Ved_ConcreteEdgeBreakout("C4", dVedx, dVedy, dMt, midAnchorGr, anchorRect, results, out ved, out alpha_v, out ev4);
                    c1_is_controlling_case = false;
                    if (c4 < 150 && c_341 < c4 && ved * Math.Sin(alpha_v) != 0 &&
                        ((Position.Geometry.AnchorGroupLayoutNr == AnchorGroupLayout.Anchor_2 &&
                          Position.Geometry.ARow == 2) ||
                         (Position.Geometry.AnchorGroupLayoutNr == AnchorGroupLayout.Anchor_4 &&
                          Position.Geometry.ARow == 2) ||
                         Position.Geometry.AnchorGroupLayoutNr == AnchorGroupLayout.Anchor_2_1 ||
                         Position.Geometry.AnchorGroupLayoutNr == AnchorGroupLayout.Anchor_4_2))
                    {
                        c1_is_controlling_case = true;
                    }

                    double c41 = c4;
                    if (rightEdgeC1 && leftEdgeC3 && Math.Max(c1, c3) <= 1.5 * c4 && h1 <= 1.5 * c4)
                    {
                        if (Position.Geometry.AnchorPts.Count == 1)
                            c41 = Math.Max(Math.Max(c1, c3), h_4) / 1.5;
                        else
                        {
                            c41 = Math.Max(Math.Max(c1, c3), h_4) / 1.5;
                            c41 = Math.Max(c41, c_123 / 3);
                        }
                    }

                    double c42 = -1;
                    if (!rightEdgeC1 && leftEdgeC3)
                        c42 = c3;
                    else if (rightEdgeC1 && leftEdgeC3)
                        c42 = Math.Min(c1, c3);
                    else if (rightEdgeC1 && !leftEdgeC3)
                        c42 = c1;

                    A3 = 4.5 * c41 * c41;
                    A_cV0 = A3;
                    A_cV = A_4 * h_4;
                    Vrkc_ConcreteEdgeBreakout("C4", c41, c42, h_4, fckcube, A_cV0, A_cV, alpha_v, ev4, anchor, results, out VRkc4);

                    if (results != null)
                    {
                        results.VCEF.Ved[3] = ved;
                        results.VCEF.Beta[3] = ved / (VRkc4 / SfactorMCE);
                        if (ved / (VRkc4 / SfactorMCE) > UtilisationPre1)
                        {
                            UtilisationPre1 = results.VCEF.Beta[3];
                            results.VCEF.UnconservativeCase = c1_is_controlling_case;
                            results.VCEF.Relevant = true;
                            results.VCEF.C1[3] = c4;
                        }
                    }
                }
                // ved here holds the value from the last edge evaluated. With no edge checked it
                // is 0 and the record is not relevant.
                beta = UtilisationPre1;
                if (results != null)
                {
                    if (ved == 0)
                        results.VCEF.Relevant = false;
                    else
                    {
                        results.VCEF.Relevant = true;
                        results.VCEF.GammaMce = SfactorMCE;
                        results.VCEF.Dnom = anchor.Dnom;
                    }
                }

            }
            catch (Exception)
            {
                throw;
            }
            return beta;
        }

        /// <summary>
        /// Gets the projected area of the anchors.
        /// </summary>
        /// <param name="c_crN">The c cr n.</param>
        /// <param name="s_crN">The s cr n.</param>
        /// <param name="results">The results.</param>
        /// <param name="bInTesion">if set to <c>true</c> [b in tesion].</param>
        /// <param name="bInShear">if set to <c>true</c> [b in shear].</param>
        /// <returns></returns>
        public double GetAcNForAnchorInTension(double c_crN, double s_crN, IResults results, bool bInTesion = true, bool bInShear = false)
        {
            // Builds one rectangle per loaded anchor and returns the area of their union. With
            // bInTesion, anchors without positive tension are skipped; with bInShear, anchors
            // without positive RSVedList shear are skipped too. Only the first anchor at each
            // rounded row and column position is used, so coincident anchors count once. The
            // results lists need one entry per anchor point.
            try
            {
                List<double> listX1 = new List<double>();
                List<double> listY1 = new List<double>();
                List<Point> listP = new List<Point>(Position.Geometry.AnchorPts);
                for (int I = 0; I < Position.Geometry.AnchorPts.Count; I++)
                {
                    if (!listX1.Contains(Math.Round(Position.Geometry.AnchorPts[I].X, 2, MidpointRounding.AwayFromZero)))
                        listX1.Add(Math.Round(Position.Geometry.AnchorPts[I].X, 2, MidpointRounding.AwayFromZero));
                    if (!listY1.Contains(Math.Round(Position.Geometry.AnchorPts[I].Y, 2, MidpointRounding.AwayFromZero)))
                        listY1.Add(Math.Round(Position.Geometry.AnchorPts[I].Y, 2, MidpointRounding.AwayFromZero));
                }
                listX1.Sort();
                listY1.Sort();

                double s11 = 0d;
                double n11 = 0d;
                double s22 = 0d;
                double n22 = 0d;
                double s33 = 0d;
                double n33 = 0d;
                double s44 = 0d;
                double n44 = 0d;

                // An unflagged edge counts as c_crN away, so it never limits a rectangle.
                double c11 = rightEdgeC1 ? Position.Geometry.C1[Linear.mm] : c_crN;
                double c22 = bottomEdgeC2 ? Position.Geometry.C2[Linear.mm] : c_crN;
                double c33 = leftEdgeC3 ? Position.Geometry.C3[Linear.mm] : c_crN;
                double c44 = topEdgeC4 ? Position.Geometry.C4[Linear.mm] : c_crN;

                double AcN = 0d;

                List<C2DPolyBase> polyGroup2 = new List<C2DPolyBase>();
                s11 = s_crN / 2.0;
                n11 = s_crN / 2.0;
                s22 = s_crN / 2.0;
                n22 = s_crN / 2.0;
                s33 = s_crN / 2.0;
                n33 = s_crN / 2.0;
                s44 = s_crN / 2.0;
                n44 = s_crN / 2.0;
                // Each rectangle reaches s11 toward smaller X and n11 toward larger X, with s22
                // and n22 on Y. On an outer row that reach is the smaller of c_crN and the edge
                // value. Inside the group it is s_crN / 2, capped by the distance to the outer row
                // plus the edge value. For example, two anchors 100 apart with no edges, c_crN 150
                // and s_crN 300 give a union of 400 × 300 = 120000.
                for (int Row = 0; Row < listX1.Count; Row++)
                {
                    double n111 = listX1[Row] - listX1[0];
                    double s111 = listX1[listX1.Count - 1] - listX1[Row];


                    for (int Column = 0; Column < listY1.Count; Column++)
                    {
                        double n224 = listY1[Column] - listY1[0];
                        double s224 = listY1[listY1.Count - 1] - listY1[Column];

                        for (int i = 0; i < listP.Count; i++)
                        {
                            if (results.RSNedList[i] <= 0 && bInTesion)
                                continue;
                            else
                            {
                                if (results.RSVedList[i] <= 0 && bInShear)
                                    continue;

                                if (Math.Abs(listP[i].X - listX1[Row]) < epsilon &&
                                    Math.Abs(listP[i].Y - listY1[Column]) < epsilon)
                                {
                                    if (Row == 0)
                                    {
                                        s11 = Math.Min(c_crN, c33);
                                        n33 = s11;
                                    }
                                    else
                                    {
                                        s11 = Math.Min(s_crN / 2d, n111 + c33);
                                        n33 = Math.Min(s_crN / 2.0, (listX1[Row] - listX1[Row - 1]) / 2.0);
                                    }

                                    if (Row == listX1.Count - 1)
                                    {
                                        n11 = Math.Min(c_crN, c11);
                                        s33 = n11;
                                    }
                                    else
                                    {
                                        n11 = Math.Min(s_crN / 2d, s111 + c11);
                                        s33 = Math.Min(s_crN / 2.0, (listX1[Row + 1] - listX1[Row]) / 2.0);
                                    }

                                    if (Column == 0)
                                    {
                                        s22 = Math.Min(c_crN, c44);
                                        n44 = s22;
                                    }
                                    else
                                    {
                                        s22 = Math.Min(s_crN / 2d, n224 + c44);
                                        n44 = Math.Min(s_crN / 2.0, (listY1[Column] - listY1[Column - 1]) / 2.0);
                                    }

                                    if (Column == listY1.Count - 1)
                                    {
                                        n22 = Math.Min(c_crN, c22);
                                        s44 = n22;
                                    }
                                    else
                                    {
                                        n22 = Math.Min(s_crN / 2d, s224 + c22);
                                        s44 = Math.Min(s_crN / 2.0, (listY1[Column + 1] - listY1[Column]) / 2.0);
                                    }

                                    // AcN sums rectangles built from half spacings. It is returned
                                    // only when the polygon union reports errors.
                                    AcN += (n33 + s33) * (n44 + s44);

                                    C2DPoint p11 = new C2DPoint(listP[i].X - s11, listP[i].Y - s22);
                                    C2DPoint p22 = new C2DPoint(listP[i].X - s11, listP[i].Y + n22);
                                    C2DPoint p33 = new C2DPoint(listP[i].X + n11, listP[i].Y + n22);
                                    C2DPoint p44 = new C2DPoint(listP[i].X + n11, listP[i].Y - s22);
                                    List<C2DPoint> listPointGroup2 = new List<C2DPoint>(4) { p11, p22, p33, p44 };
                                    C2DPolygon P4 = new C2DPolygon(listPointGroup2, true);
                                    polyGroup2.Add(P4);

                                    break;
                                }
                            }
                        }
                    }
                }

                // The polygon set unifies the rectangles. On degenerate errors it retries once on
                // a fixed 0.01 grid, and if errors remain the half-spacing sum is returned
                // instead.
                C2DHoledPolyBaseSet p3 = new C2DHoledPolyBaseSet();

                p3.ExtractAllOf(polyGroup2);
                CGrid g2 = new CGrid();
                g2.DegenerateHandling = CGrid.eDegenerateHandling.DynamicGrid;
                p3.UnifyProgressive(g2);
                if (g2.DegenerateErrors != 0)
                {
                    g2.SetGridSize(0.01);
                    g2.DegenerateHandling = CGrid.eDegenerateHandling.PreDefinedGrid;
                    g2.ResetDegenerateErrors();
                    p3.UnifyProgressive(g2);
                }
                if (g2.DegenerateErrors != 0)
                {
                    return AcN;
                }
                double union = 0d;
                // Only each piece's rim is measured, so any hole inside the union counts as area.
                for (int i = 0; i < p3.Count; i++)
                {
                    C2DHoledPolygon p4 = new C2DHoledPolygon(p3[i].Rim);
                    union += p4.GetArea();
                }
                return union;
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Gets the s maximum of anchor groupe in tension.
        /// </summary>
        /// <param name="anchorpoints">The anchorpoints.</param>
        /// <param name="results">The results.</param>
        /// <returns></returns>
        public double GetSmaxOfAnchorGroupeInTension(List<Point> anchorpoints, IResults results = null)
        {
            // Returns the largest spacing between tensioned anchors that share a column or a row.
            // It looks only forward from each anchor and takes the first match per direction. For
            // example, tensioned anchors at (0,0), (100,0) and (0,150) give 150. A null results
            // object falls back to Position.Results.
            if (results == null)
                results = Position.Results;
            double s = 0.0;
            bool xFlag = false;
            bool yFlag = false;

            for (int I = 0; I < anchorpoints.Count; I++)
            {
                if (results.RSNedList[I] <= 0) continue;
                xFlag = false;
                yFlag = false;
                for (int J = I + 1; J < anchorpoints.Count; J++)
                {
                    if (!yFlag && Math.Abs(anchorpoints[J].X - anchorpoints[I].X) < 0.001 && results.RSNedList[J] > 0)
                    {
                        s = Math.Max(s, Math.Abs(anchorpoints[J].Y - anchorpoints[I].Y));
                        yFlag = true;
                    }
                    if (!xFlag && Math.Abs(anchorpoints[J].Y - anchorpoints[I].Y) < 0.001 && results.RSNedList[J] > 0)
                    {
                        s = Math.Max(s, Math.Abs(anchorpoints[J].X - anchorpoints[I].X));
                        xFlag = true;
                    }
                    if (xFlag && yFlag) break;
                }
            }
            return s;
        }

        /// <summary>
        /// Gets the s maximum of anchor groupe in shear.
        /// </summary>
        /// <param name="anchorpoints">The anchorpoints.</param>
        /// <param name="results">The results.</param>
        /// <returns></returns>
        public double GetSmaxOfAnchorGroupeInShear(List<Point> anchorpoints, IResults results = null)
        {
            // Same search as the tension version, filtered on positive RSVedList entries instead.
            if (results == null)
                results = Position.Results;
            double s = 0.0;
            bool xFlag = false;
            bool yFlag = false;

            for (int I = 0; I < anchorpoints.Count; I++)
            {
                if (results.RSVedList[I] <= 0) continue;
                xFlag = false;
                yFlag = false;
                for (int J = I + 1; J < anchorpoints.Count; J++)
                {
                    if (!yFlag && Math.Abs(anchorpoints[J].X - anchorpoints[I].X) < 0.001 && results.RSVedList[J] > 0)
                    {
                        s = Math.Max(s, Math.Abs(anchorpoints[J].Y - anchorpoints[I].Y));
                        yFlag = true;
                    }
                    if (!xFlag && Math.Abs(anchorpoints[J].Y - anchorpoints[I].Y) < 0.001 && results.RSVedList[J] > 0)
                    {
                        s = Math.Max(s, Math.Abs(anchorpoints[J].X - anchorpoints[I].X));
                        xFlag = true;
                    }
                    if (xFlag && yFlag) break;
                }
            }
            return s;
        }

        /// <summary>
        /// Concretes the cone failure resistancefor pryout.
        /// </summary>
        /// <param name="anchor">The anchor.</param>
        /// <param name="results">The results.</param>
        /// <returns></returns>
        public double ConcreteConeFailureResistanceforPryout(IGarsarixAnchor anchor, IResults results)
        {
            // Repeats the cone resistance of ConcreteConeFailure, but takes spacing and area from
            // the anchors carrying positive shear. It returns the characteristic resistance
            // without a partial factor and stores the geometry in VCPF. ConcretePryOutFailure
            // multiplies the result by its k3 factor.
            try
            {
                double sumNed = 0d;
                for (int i = 0; i < Position.Geometry.AnchorPts.Count; i++)
                {
                    if (results.RSNedList.Count > 0 && results.RSNedList[i] < 0)
                        continue;
                    sumNed += results.RSNedList[i];
                }
                double psi_ren = 1d;
                double psi_ecn = 1d;
                double dkcr;
                if (Position.Basement.IsCracked)
                    dkcr = 8.5;
                else
                    dkcr = 11.9;

                double s_crN = 3 * anchor.Hef;
                double c_crN = 1.5 * anchor.Hef;
                List<Point> anchorList = new List<Point>(Position.Geometry.AnchorPts);
                bool top = (Position.Geometry.Edges & 4) == 4;
                bool right = (Position.Geometry.Edges & 8) == 8;
                bool bottom = (Position.Geometry.Edges & 1) == 1;
                bool left = (Position.Geometry.Edges & 2) == 2;

                //min distance to the edge
                double minc = 0d;
                int count = 0;
                if (top && Position.Geometry.C4[Linear.mm] < c_crN) { minc = Position.Geometry.C4[Linear.mm]; count++; }
                if (right && Position.Geometry.C2[Linear.mm] < c_crN) { minc = Math.Max(Position.Geometry.C2[Linear.mm], minc); count++; }
                if (bottom && Position.Geometry.C3[Linear.mm] < c_crN) { minc = Math.Max(Position.Geometry.C3[Linear.mm], minc); count++; }
                if (left && Position.Geometry.C1[Linear.mm] < c_crN) { minc = Math.Max(Position.Geometry.C1[Linear.mm], minc); count++; }

                double Smax = GetSmaxOfAnchorGroupeInShear(anchorList, results);
                double hef;
                if (count >= 3)
                {
                    minc = Math.Min(minc, c_crN);
                    hef = minc / c_crN * anchor.Hef;
                    if (Position.Geometry.AnchorPts.Count > 1)
                    {
                        Smax = Math.Min(Smax, s_crN);
                        hef = Math.Max(hef, Smax / s_crN * anchor.Hef);
                    }
                    s_crN = 3 * hef;
                    c_crN = 1.5 * hef;
                }
                else
                {
                    hef = anchor.Hef;
                }

                if (Position.Loads.ActiveLoad.Type == ELoadType.FIRE)
                {
                    s_crN = 4 * hef;
                    c_crN = 2 * hef;
                }

                double A_cN0 = s_crN * s_crN;
                // Passing false and true makes the area count anchors with positive shear instead
                // of positive tension.
                double A_cN_cp = GetAcNForAnchorInTension(c_crN, s_crN, results, false, true);
                double NRkc_cp = dkcr * Math.Sqrt(this.fckcube) * Math.Pow(hef, 1.5) / 1000;
                if (this.Position.Loads.ActiveLoad.Type == ELoadType.FIRE)
                {
                    if (Position.Loads.ActiveLoad.Fireload.Duration != FireDuration.R120)
                        NRkc_cp = Math.Min(hef / 200 * NRkc_cp, NRkc_cp);
                    else
                        NRkc_cp = Math.Min(0.8 * hef / 200 * NRkc_cp, NRkc_cp);
                }
                double Cmin = left ? Math.Min(Position.Geometry.C1[Linear.mm], c_crN) : c_crN;
                Cmin = right ? Math.Min(Position.Geometry.C2[Linear.mm], Cmin) : Cmin;
                Cmin = bottom ? Math.Min(Position.Geometry.C3[Linear.mm], Cmin) : Cmin;
                Cmin = top ? Math.Min(Position.Geometry.C4[Linear.mm], Cmin) : Cmin;
                double psi_s_N = 0.7d + 0.3 * Cmin / c_crN;
                double Hefs = anchor.Hef < 100 ? anchor.Hef : 100d;
                if (Position.Basement.Reinforcement == 0) // none    
                    psi_ren = 1;
                else
                {
                    psi_ren = 0.5 + Hefs / 200;
                }

                double psi_ecn_y = Math.Min(1 / (1 + 2 * (Math.Abs(results.RSeNx) / s_crN)), 1);
                double psi_ecn_z = Math.Min(1 / (1 + 2 * (Math.Abs(results.RSeNy) / s_crN)), 1);
                psi_ecn = psi_ecn_y * psi_ecn_z;

                double NRkc = NRkc_cp * (A_cN_cp / A_cN0) * psi_s_N * psi_ren * psi_ecn;
                results.VCPF.NRkc0 = NRkc_cp;
                results.VCPF.A_cN = A_cN_cp;
                results.VCPF.A_cN0 = A_cN0;
                results.VCPF.C_crN = c_crN;
                results.VCPF.S_crN = s_crN;
                results.VCPF.Cmin = Cmin;
                results.VCPF.Hef = hef;
                results.VCPF.Psi_ren = psi_ren;
                results.VCPF.Psi_sn = psi_s_N;
                return NRkc;
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Concretes the pry out failure.
        /// </summary>
        /// <param name="anchor">The anchor.</param>
        /// <param name="dNRkc_cp">The d nr KC cp.</param>
        /// <param name="s_crN">The s cr n.</param>
        /// <param name="psi_ecn">The psi ecn.</param>
        /// <param name="A_cN_cp">The a c n cp.</param>
        /// <param name="results">The results.</param>
        /// <returns></returns>
        public double ConcretePryOutFailure(IGarsarixAnchor anchor, double dNRkc_cp, double s_crN, double psi_ecn, double A_cN_cp, IResults results = null)
        {
            // Two paths. With a nonzero Mz, each anchor is checked on its own rectangle and the
            // worst ratio is returned. Otherwise the resultant group shear is checked against k3
            // times the resistance from ConcreteConeFailureResistanceforPryout, with shear
            // eccentricity factors replacing the tension one. Shear supplementary reinforcement
            // scales k3 by 0.75 on both paths.
            try
            {
                double beta = 0d;
                double Ned = 0d;

                double SfactorMcp = 1.5d, k3 = anchor.K3, Vr = 0d;

                double sumVrsdxList = 0d, sumVrsdyList = 0d, sumVrsdxTyList = 0d, sumVrsdyTxList = 0d;

                // The sums run over anchorCoords and index the results shear lists in the same
                // order, so both need one entry per anchor. The moment sums feed the
                // eccentricities below.
                for (int i = 0; i < anchorCoords.Count; i++)
                {
                    sumVrsdxList += results.RSVedxList[i];
                    sumVrsdyList += results.RSVedyList[i];
                    sumVrsdxTyList += results.RSVedxList[i] * anchorCoords[i].Y;
                    sumVrsdyTxList += results.RSVedyList[i] * anchorCoords[i].X;
                }

                Vr = Math.Sqrt(Math.Pow(sumVrsdxList, 2) + Math.Pow(sumVrsdyList, 2));

                double VRkcp = 0d;

                if (Position.Loads.ActiveLoad.Mz[PointMoment.kNm] != 0)
                {
                    List<double> xList = new List<double>();
                    List<double> yList = new List<double>();
                    List<Point> anchorList = new List<Point>(Position.Geometry.AnchorPts);
                    for (int I = 0; I < Position.Geometry.AnchorPts.Count; I++)
                    {
                        if (!xList.Contains(Math.Round(Position.Geometry.AnchorPts[I].X, 2, MidpointRounding.AwayFromZero)))
                            xList.Add(Math.Round(Position.Geometry.AnchorPts[I].X, 2, MidpointRounding.AwayFromZero));
                        if (!yList.Contains(Math.Round(Position.Geometry.AnchorPts[I].Y, 2, MidpointRounding.AwayFromZero)))
                            yList.Add(Math.Round(Position.Geometry.AnchorPts[I].Y, 2, MidpointRounding.AwayFromZero));
                    }
                    xList.Sort();
                    yList.Sort();
                    double AcN = 0d,
                            psi_s_N = 1d,
                            psi_ren = 1d,
                            psi_ecN = 1d;
                    double haef = anchor.Hef;
                    // A single anchor takes the hef that ConcreteConeFailure stored in VCCF, so
                    // the cone check must run first on the same results.
                    if (Position.Geometry.AnchorPts.Count == 1) haef = results.VCCF.Hef;
                    double s_crN1 = haef;
                    double dkcr = 11.9;
                    if (Position.Basement.IsCracked)
                        dkcr = 8.5;
                    s_crN = 3 * s_crN1;
                    double cmin1 = 1.5 * s_crN1;
                    if (Position.Loads.ActiveLoad.Type == ELoadType.FIRE)
                    {
                        s_crN = 4 * s_crN1;
                        cmin1 = 2 * s_crN1;
                    }
                    double S_crN2 = s_crN * s_crN;

                    double k3_pre = anchor.K3;
                    // The value of K3 is reduced for the case of supplementary reinforcement
                    if (Position.Basement.IsSupplementaryReinforcedShear)
                    {
                        //“Where supplementary reinforcement is provided to tie the failure surface, the value of kcp should be reduced from 2,0 to 1,5”
                        k3_pre *= 0.75;
                    }

                    double s_crn_xmin = 0d, s_crn_xmax = 0d, s_crn_ymin = 0d, s_crn_ymax = 0d;
                    double UtilPre = 0d;

                    // Unflagged edges count as cmin1 away: 1.5 × hef, or 2 × hef under fire.
                    double c1 = rightEdgeC1 ? Position.Geometry.C1[Linear.mm] : cmin1;
                    double c2 = bottomEdgeC2 ? Position.Geometry.C2[Linear.mm] : cmin1;
                    double c3 = leftEdgeC3 ? Position.Geometry.C3[Linear.mm] : cmin1;
                    double c4 = topEdgeC4 ? Position.Geometry.C4[Linear.mm] : cmin1;

                    for (int Row = 0; Row < xList.Count; Row++)
                    {
                        for (int Column = 0; Column < yList.Count; Column++)
                        {
                            for (int i = 0; i < anchorList.Count; i++)
                            {
                                double cmin = cmin1;
                                if (Math.Abs(anchorList[i].X - xList[Row]) < epsilon &&
                                    Math.Abs(anchorList[i].Y - yList[Column]) < epsilon)
                                {
                                    // Each anchor's rectangle reaches half the spacing to the
                                    // neighbouring row or column, at most s_crN / 2. On an outer
                                    // row it reaches the edge, capped at cmin1, and cmin is the
                                    // smallest outer reach. For example, a corner anchor with C3
                                    // 60, C4 80, spacing 200 and hef 100 gives (60 + 100) × (80 +
                                    // 100) = 28800 against 90000.
                                    if (Row == 0)
                                    {
                                        s_crn_xmin = Math.Min(cmin1, c3);
                                        cmin = Math.Min(cmin, s_crn_xmin);
                                    }
                                    else
                                        s_crn_xmin = Math.Min(s_crN / 2d, (xList[Row] - xList[Row - 1]) / 2);
                                    if (Row == xList.Count - 1)
                                    {
                                        s_crn_xmax = Math.Min(cmin1, c1);
                                        cmin = Math.Min(cmin, s_crn_xmax);
                                    }
                                    else
                                        s_crn_xmax = Math.Min(s_crN / 2d, (xList[Row + 1] - xList[Row]) / 2);

                                    if (Column == 0)
                                    {
                                        s_crn_ymin = Math.Min(cmin1, c4);
                                        cmin = Math.Min(cmin, s_crn_ymin);
                                    }
                                    else
                                        s_crn_ymin = Math.Min(s_crN / 2d, (yList[Column] - yList[Column - 1]) / 2);
                                    if (Column == yList.Count - 1)
                                    {
                                        s_crn_ymax = Math.Min(cmin1, c2);
                                        cmin = Math.Min(cmin, s_crn_ymax);
                                    }
                                    else
                                        s_crn_ymax = Math.Min(s_crN / 2d, (yList[Column + 1] - yList[Column]) / 2);

                                    AcN = (s_crn_xmin + s_crn_xmax) * (s_crn_ymin + s_crn_ymax);

                                    double NRk0 = dkcr * Math.Sqrt(this.fckcube) * Math.Pow(haef, 1.5) / 1000;
                                    if (this.Position.Loads.ActiveLoad.Type == ELoadType.FIRE)
                                    {
                                        if (Position.Loads.ActiveLoad.Fireload.Duration != FireDuration.R120)
                                            NRk0 = Math.Min(haef / 200 * NRk0, NRk0);
                                        else
                                            NRk0 = Math.Min(0.8 * haef / 200 * NRk0, NRk0);
                                        SfactorMcp = 1;
                                    }
                                    // psi_s_N uses that smallest reach, so 60 over 150 gives 0.82.
                                    // psi_ecN stays 1 on this path.
                                    psi_s_N = 0.7 + 0.3 * cmin / cmin1;
                                    double Hefs = anchor.Hef < 100 ? anchor.Hef : 100d;
                                    if (Position.Basement.Reinforcement == 0) // none
                                        psi_ren = 1;
                                    else
                                        psi_ren = 0.5 + Hefs / 200;

                                    dNRkc_cp = NRk0 * (AcN / S_crN2) * psi_s_N * psi_ren * psi_ecN;
                                    Ned = results.RSVedList[i];
                                    double VRkcp_pre = k3_pre * dNRkc_cp;
                                    double Ut = Ned / (VRkcp_pre / SfactorMcp);
                                    // With >=, a later anchor with an equal ratio takes over the
                                    // record. Each ratio uses that anchor's own RSVedList entry.
                                    if (Ut >= UtilPre)
                                    {
                                        UtilPre = Ut;
                                        if (results != null)
                                        {
                                            if (Ned == 0)
                                            {
                                                results.VCPF.Relevant = false;
                                            }
                                            else
                                            {
                                                results.VCPF.Relevant = true;
                                                results.VCPF.Vedcp = Ned;
                                                results.VCPF.VRkcp = VRkcp_pre;
                                                results.VCPF.GammaMcp = SfactorMcp;
                                                results.VCPF.Evc1 = 0;
                                                results.VCPF.Evc2 = 0;
                                                results.VCPF.K3 = k3_pre;
                                                results.VCPF.Psi_evc1 = 1;
                                                results.VCPF.Psi_evc2 = 1;
                                                results.VCPF.NRkc = dNRkc_cp;
                                                results.VCPF.Beta = Ut;

                                                results.VCPF.NRkc0 = NRk0;
                                                results.VCPF.A_cN = AcN;
                                                results.VCPF.A_cN0 = S_crN2;
                                                results.VCPF.C_crN = cmin1;
                                                results.VCPF.S_crN = s_crN;
                                                results.VCPF.Cmin = cmin;
                                                results.VCPF.Hef = haef;
                                                results.VCPF.Psi_ren = psi_ren;
                                                results.VCPF.Psi_sn = psi_s_N;
                                            }
                                        }
                                    }
                                    break;
                                }
                            }
                        }
                    }
                    return UtilPre;
                }

                // Without a resultant, the largest bolt shear is used instead.
                if (Math.Abs(Vr) < epsilon)
                    Vr = results.RSVedBoltMax;
                // The eccentricities are moment sums over force sums. For example, x shears 6 and
                // 2 at Y 0 and 100 give 200 / 8 = 25, and with the s_crN passed in at 300 the
                // factor is 1 / (1 + 50 / 300) = 0.857.
                double evc1 = Math.Abs(sumVrsdxList) > 0.00001 ? sumVrsdxTyList / sumVrsdxList : 0d;
                double evc2 = Math.Abs(sumVrsdyList) > 0.00001 ? sumVrsdyTxList / sumVrsdyList : 0d;
                double psi_ecv1 = 1 / (1 + 2 * Math.Abs(evc1) / s_crN);
                double psi_ecv2 = 1 / (1 + 2 * Math.Abs(evc2) / s_crN);
                if (Position.Basement.IsSupplementaryReinforcedShear)
                    k3 *= 0.75;
                dNRkc_cp = ConcreteConeFailureResistanceforPryout(anchor, results);
                // The incoming tension factor psi_ecn is divided out, and the product of the two
                // shear factors, capped at 1, is applied instead. NRkc gets the same change for
                // display.
                VRkcp = k3 * dNRkc_cp / psi_ecn;
                double NRkc = dNRkc_cp / psi_ecn;
                psi_ecn = psi_ecv1 * psi_ecv2;
                VRkcp *= psi_ecn > 1 ? 1 : psi_ecn;
                NRkc *= psi_ecn > 1 ? 1 : psi_ecn;
                if (Position.Loads.ActiveLoad.Type == ELoadType.FIRE)
                    SfactorMcp = 1d;

                beta = Vr / (VRkcp / SfactorMcp);
                if (results != null)
                {
                    if (Vr == 0)
                        results.VCPF.Relevant = false;
                    else
                    {
                        results.VCPF.Relevant = true;
                        results.VCPF.Vedcp = Vr;
                        results.VCPF.VRkcp = VRkcp;
                        results.VCPF.GammaMcp = SfactorMcp;
                        results.VCPF.Evc1 = evc1;
                        results.VCPF.Evc2 = evc2;
                        results.VCPF.K3 = k3;
                        results.VCPF.Psi_evc1 = psi_ecv1;
                        results.VCPF.Psi_evc2 = psi_ecv2;
                        results.VCPF.NRkc = NRkc;
                        results.VCPF.Beta = beta;
                    }
                }
                return beta;
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Steel Failure of Supplementary Reinforcement
        /// </summary>
        /// <param name="results">The results.</param>
        /// <returns></returns>
        public double SteelFailureOfSupplementaryReinforcement(IResults results = null)
        {
            // Compares the largest edge-pulled shear, raised by ac / z + 1, with 0.5 × count × π
            // ds² / 4 × fyk / 1000 over 1.15. Edges are tried in the order C1, C3, C2, C4, each
            // with the anchors whose shear points at it. The last edge to set a new maximum
            // decides VRSSF.C1, VEd and the Edge code. The method also sets VCEF.DecisiveCase, so
            // it must run after ConcreteEdgeFailure.
            try
            {
                double dNRdre = 0d; double SfactorMRE = 1.15; double mu_fac = 0.5;
                double dAs = Math.PI * Math.Pow(this.Position.SupReS.ReS_Ds, 2) / 4;
                int nAs = this.Position.SupReS.ReS_Count;

                dNRdre = mu_fac * nAs * dAs * this.Position.SupReS.ReS_Fyk / 1000;

                //Length available for the supplementary reinforcement to be effective
                double ac = Position.Basement.Cnom[Linear.mm] + Position.SupReS.ReS_Ds / 2;
                double le = Position.Basement.Thickness[Linear.mm] - ac;

                // le starts as the depth below ac, capped at twice the position anchor's Hef, and
                // only shrinks as anchors near an edge are met, carrying over between anchors and
                // edges. For example, Cnom 30 and ds 10 give ac 35, and thickness 200 with Hef 100
                // gives le 165. An anchor 60 from the edge then cuts le to 120 and z to 102.
                le = Math.Min(le, 2 * Position.GarsarixAnchor.Hef);

                //Check shear loads at the anchors close to the edges
                double Vuf = 0;
                bool rightcase = false, leftcase = false;
                int ancCount = Position.Geometry.AnchorPts.Count;
                if (rightEdgeC1)
                {
                    // The edge coordinate is the last anchor point's X plus C1. Anchors with
                    // positive x shear measure their distance to it.
                    double Coord_C1 = Position.Geometry.AnchorPts[ancCount - 1].X + Position.Geometry.C1[Linear.mm];
                    for (int I = 0; I < results.RSVedxList.Count; I++)
                    {
                        if (results.RSVedxList[I] > 0)
                        {
                            double c1_case2 = Coord_C1 - Position.Geometry.AnchorPts[I].X;
                            le = Math.Min(le, 2 * c1_case2);
                            double z = 0.85 * le;
                            // With ac 35 and z 102 the shear is raised by 1.343, so 5 kN becomes
                            // 6.72. Two legs of ds 10 with fyk 500 give 39.27, or 34.15 after the
                            // 1.15 factor, for a ratio of 0.197.
                            if (Vuf < (ac / z + 1) * Math.Abs(results.RSVedxList[I]))
                            {
                                leftcase = true;
                                results.VRSSF.C1 = c1_case2;
                                results.VRSSF.VEd = Math.Abs(results.RSVedxList[I]);
                            }
                            Vuf = Math.Max(Vuf, (ac / z + 1) * Math.Abs(results.RSVedxList[I]));
                        }
                    }
                }
                if (leftEdgeC3)
                {
                    double Coord_C3 = Position.Geometry.AnchorPts[0].X - Position.Geometry.C3[Linear.mm];
                    for (int I = 0; I < results.RSVedxList.Count; I++)
                    {
                        if (results.RSVedxList[I] < 0)
                        {
                            double c3_case3 = Position.Geometry.AnchorPts[I].X - Coord_C3;
                            le = Math.Min(le, 2 * c3_case3);
                            double z = 0.85 * le;
                            if (Vuf < (ac / z + 1) * Math.Abs(results.RSVedxList[I]))
                            {
                                rightcase = true;
                                leftcase = false;
                                results.VRSSF.C1 = c3_case3;
                                results.VRSSF.VEd = Math.Abs(results.RSVedxList[I]);
                            }
                            Vuf = Math.Max(Vuf, (ac / z + 1) * Math.Abs(results.RSVedxList[I]));
                        }
                    }
                }
                bool bottomcase = false, topcase = false;
                if (bottomEdgeC2)
                {
                    double Coord_C2 = Position.Geometry.AnchorPts[ancCount - 1].Y + Position.Geometry.C2[Linear.mm];
                    for (int I = 0; I < results.RSVedyList.Count; I++)
                    {
                        if (results.RSVedyList[I] < 0)
                        {
                            double c2_case1 = Coord_C2 - Position.Geometry.AnchorPts[I].Y;
                            le = Math.Min(le, 2 * c2_case1);
                            double z = 0.85 * le;
                            if (Vuf < (ac / z + 1) * Math.Abs(results.RSVedyList[I]))
                            {
                                topcase = true;
                                rightcase = false;
                                leftcase = false;
                                results.VRSSF.C1 = c2_case1;
                                results.VRSSF.VEd = Math.Abs(results.RSVedyList[I]);
                            }
                            Vuf = Math.Max(Vuf, (ac / z + 1) * Math.Abs(results.RSVedyList[I]));
                        }
                    }
                }
                if (topEdgeC4)
                {
                    double Coord_C4 = Position.Geometry.AnchorPts[0].Y - Position.Geometry.C4[Linear.mm];
                    for (int I = 0; I < results.RSVedyList.Count; I++)
                    {
                        if (results.RSVedyList[I] > 0)
                        {
                            double c4_case4 = Position.Geometry.AnchorPts[I].Y - Coord_C4;
                            le = Math.Min(le, 2 * c4_case4);
                            double z = 0.85 * le;
                            if (Vuf < (ac / z + 1) * Math.Abs(results.RSVedyList[I]))
                            {
                                bottomcase = true;
                                topcase = false;
                                rightcase = false;
                                leftcase = false;
                                results.VRSSF.C1 = c4_case4;
                                results.VRSSF.VEd = Math.Abs(results.RSVedyList[I]);
                            }
                            Vuf = Math.Max(Vuf, (ac / z + 1) * Math.Abs(results.RSVedyList[I]));
                        }
                    }
                }

                double beta = Vuf / (dNRdre / SfactorMRE);
                if (results != null)
                {
                    // The record is not relevant with no raised shear, no shear reinforcement, no
                    // flagged edge, or under fire. C1, Edge and Beta are zeroed then, but the
                    // ratio is still returned.
                    if (Vuf == 0 || !Position.Basement.IsSupplementaryReinforcedShear || Position.Geometry.Edges == 0 ||
                        Position.Loads.ActiveLoad.Type == ELoadType.FIRE)
                    {
                        results.VRSSF.Relevant = false;
                        results.VRSSF.NRkre = dNRdre;
                        results.VRSSF.GammaMsre = SfactorMRE;
                        results.VRSSF.C1 = 0d;
                        results.VRSSF.Edge = 0;
                        results.VRSSF.Beta = 0;
                    }
                    else
                    {
                        // C1 records Edge 1, C3 records 2, C4 records 4 and C2 records 8.
                        // Calculate and MultiDesign use the same codes to drop the matching
                        // VCEF.Beta.
                        results.VRSSF.Relevant = true;
                        results.VRSSF.NEdre = Vuf;
                        results.VRSSF.NRkre = dNRdre;
                        results.VRSSF.GammaMsre = SfactorMRE;
                        results.VRSSF.Ds = Position.SupReS.ReS_Ds;
                        results.VRSSF.Fyk = Position.SupReS.ReS_Fyk;
                        results.VRSSF.k6 = mu_fac;
                        results.VRSSF.LegNum = nAs;

                        results.VRSSF.Beta = beta;
                        //decision for results
                        if (topcase) results.VRSSF.Edge = 8;
                        else if (bottomcase) results.VRSSF.Edge = 4;
                        else if (rightcase) results.VRSSF.Edge = 2;
                        else if (leftcase) results.VRSSF.Edge = 1;
                    }
                    // DecisiveCase is the index of the largest edge ratio not covered by the
                    // reinforced edge, or -1 when no such ratio is positive.
                    if (results.VCEF != null && results.VCEF.Relevant)
                    {
                        //Find max 
                        int indx = -1;
                        double maxbeta = 0d;
                        if (results.VCEF.Beta[0] > maxbeta && results.VRSSF.Edge != 1)
                        {
                            indx = 0;
                            maxbeta = results.VCEF.Beta[0];
                        }
                        if (results.VCEF.Beta[1] > maxbeta && results.VRSSF.Edge != 8)
                        {
                            indx = 1;
                            maxbeta = results.VCEF.Beta[1];
                        }
                        if (results.VCEF.Beta[2] > maxbeta && results.VRSSF.Edge != 2)
                        {
                            indx = 2;
                            maxbeta = results.VCEF.Beta[2];
                        }
                        if (results.VCEF.Beta[3] > maxbeta && results.VRSSF.Edge != 4)
                        {
                            indx = 3;
                            maxbeta = results.VCEF.Beta[3];
                        }
                        results.VCEF.DecisiveCase = indx;
                    }
                }
                return beta;
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Anchorages the failure of supplementary reinforcement.
        /// </summary>
        /// <param name="results">The results.</param>
        /// <returns></returns>
        public double AnchorageFailureOfSupplementaryReinforcement(IResults results = null)
        {
            // Computes the required anchorage length from the load that
            // SteelFailureOfSupplementaryReinforcement stored in VRSSF.NEdre, so that method must
            // run first. The returned ratio l2_min / l1 never exceeds 1, since l1 is raised to at
            // least l2_min. It equals 1 when the minimum length governs. Alpha 0.5 halves the bar
            // area counted.
            try
            {
                double SfactorMRE = 1.15; double Alpha = 0.5d;
                double LBrqd = 0d; double alpha = 1d;
                double dfbd = GetFbd(this.Position.SupReS.ReS_Bond);

                double dDs = this.Position.SupReS.ReS_Ds;
                int nAs = this.Position.SupReS.ReS_Count;

                if (this.Position.SupReS.ReS_Shape == 0) alpha = 0.7;

                double dAs = Math.PI * Math.Pow(this.Position.SupReS.ReS_Ds, 2) / 4;
                double dAsrqd = results.VRSSF.NEdre * SfactorMRE * 1000 / this.Position.SupReS.ReS_Fyk;
                double be = Alpha * nAs * dAs;

                LBrqd = dDs / 4 * this.Position.SupReS.ReS_Fyk / (1.15 * dfbd) * dAsrqd / be;

                double l1 = alpha * LBrqd;
                double l2_min = Math.Max(0.3 * alpha * LBrqd, 10 * dDs);
                l2_min = Math.Max(l2_min, 100);

                l1 = Math.Max(l1, l2_min);


                //recordings
                if (results != null)
                {
                    // When VRSSF is not relevant the record gets Beta 0, but the computed ratio is
                    // still returned.
                    if (!results.VRSSF.Relevant || !Position.Basement.IsSupplementaryReinforcedShear)
                    {
                        results.VRSAF.Relevant = false;
                        results.VRSAF.Beta = 0d;
                    }
                    else
                    {
                        results.VRSAF.Relevant = true;
                        results.VRSAF.Beta = l2_min / l1;

                        results.VRSAF.Alpha = alpha;
                        results.VRSAF.As = dAs;
                        results.VRSAF.Asrqd = dAsrqd;
                        results.VRSAF.Ds = dDs;
                        results.VRSAF.Fbd = dfbd;
                        results.VRSAF.Fyk = this.Position.SupReS.ReS_Fyk;
                        results.VRSAF.Lbrqd = LBrqd;
                        results.VRSAF.LegNum = nAs;
                        results.VRSAF.LdbTooLong = false;
                        // LdbTooLong compares l1 with the length toward the reinforced edge. For
                        // Edge 1 (bit 1, C3) and Edge 2 (bit 2, C1) that length is the rectangle
                        // width plus the edge value minus Cnom. For Edge 4 (bit 8, C2) and Edge 8
                        // (bit 4, C4) it uses the rectangle height. Other codes leave the flag
                        // false.
                        switch (results.VRSSF.Edge)
                        {
                            case 1:
                                if ((Position.Geometry.Edges & 1) == 1 && (anchorRect.Width) + Position.Geometry.C3[Linear.mm] - Position.Basement.Cnom[Linear.mm] < l1)
                                    results.VRSAF.LdbTooLong = true;
                                break;
                            case 2:
                                if ((Position.Geometry.Edges & 2) == 2 && (anchorRect.Width) + Position.Geometry.C1[Linear.mm] - Position.Basement.Cnom[Linear.mm] < l1)
                                    results.VRSAF.LdbTooLong = true;
                                break;
                            case 4:
                                if ((Position.Geometry.Edges & 8) == 8 && (anchorRect.Height) + Position.Geometry.C2[Linear.mm] - Position.Basement.Cnom[Linear.mm] < l1)
                                    results.VRSAF.LdbTooLong = true;
                                break;
                            case 8:
                                if ((Position.Geometry.Edges & 4) == 4 && (anchorRect.Height) + Position.Geometry.C4[Linear.mm] - Position.Basement.Cnom[Linear.mm] < l1)
                                    results.VRSAF.LdbTooLong = true;
                                break;
                            case 3:
                                break;
                        }
                    }
                }

                return l2_min / l1;
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Combineds the tension shear steel failure.
        /// </summary>
        /// <param name="beta_Ns">The beta ns.</param>
        /// <param name="beta_Vs">The beta vs.</param>
        /// <param name="results">The results.</param>
        /// <returns></returns>
        public double CombinedTensionShearSteelFailure(double beta_Ns, double beta_Vs, IResults results = null)
        {
            // The steel interaction is the sum of squares, so 0.6 and 0.5 give 0.61. The value is
            // returned even when either ratio is 0, though the record is then not relevant.
            double beta = Math.Pow(beta_Ns, 2) + Math.Pow(beta_Vs, 2);
            if (results != null)
            {
                if (beta_Ns > 0 && beta_Vs > 0)
                {
                    results.VCTSSF.Relevant = true;
                    results.VCTSSF.NBeta = beta_Ns;
                    results.VCTSSF.VBeta = beta_Vs;
                    results.VCTSSF.Alpha = 2d;
                    results.VCTSSF.Beta = Math.Pow(beta_Ns, 2) + Math.Pow(beta_Vs, 2);
                }
                else
                    results.VCTSSF.Relevant = false;
            }
            return beta;
        }

        /// <summary>
        /// Combineds the tension shear other failure.
        /// </summary>
        /// <param name="beta_Nmax">The beta nmax.</param>
        /// <param name="beta_Vmax">The beta vmax.</param>
        /// <param name="results">The results.</param>
        /// <returns></returns>
        public double CombinedTensionShearOtherFailure(double beta_Nmax, double beta_Vmax, IResults results = null)
        {
            // Returns the smaller of (N + V) / 1.2 and N^1.5 + V^1.5 when both ratios are
            // positive, and 0 otherwise. For example, 0.6 and 0.5 give 0.917 and 0.818, so the
            // result is 0.818 with Alpha 1.5.
            double beta = 0d;
            if (beta_Nmax > 0 && beta_Vmax > 0)
            {
                if (results != null)
                {
                    results.VCTSOF.Relevant = true;
                    results.VCTSOF.NBeta = beta_Nmax;
                    results.VCTSOF.VBeta = beta_Vmax;
                }
                if ((beta_Nmax + beta_Vmax) / 1.2 < Math.Pow(beta_Nmax, 1.5) + Math.Pow(beta_Vmax, 1.5))
                {
                    if (results != null)
                    {
                        results.VCTSOF.Alpha = 1d;
                        results.VCTSOF.Beta = (beta_Nmax + beta_Vmax) / 1.2;
                    }
                    beta = (beta_Nmax + beta_Vmax) / 1.2;
                }
                else
                {
                    if (results != null)
                    {
                        results.VCTSOF.Alpha = 1.5d;
                        results.VCTSOF.Beta = Math.Pow(beta_Nmax, 1.5) + Math.Pow(beta_Vmax, 1.5);
                    }
                    beta = Math.Pow(beta_Nmax, 1.5) + Math.Pow(beta_Vmax, 1.5);
                }
            }
            else
            {
                if (results != null)
                    results.VCTSOF.Relevant = false;
            }
            // When exactly one of tension and shear supplementary reinforcement is present, the
            // result becomes N^(2/3) + V^(2/3) instead. For the same ratios that is 0.711 + 0.630
            // = 1.341.
            if (Position.Basement.IsSupplementaryReinforced && !Position.Basement.IsSupplementaryReinforcedShear ||
                !Position.Basement.IsSupplementaryReinforced && Position.Basement.IsSupplementaryReinforcedShear)
            {
                if (beta_Nmax > 0 && beta_Vmax > 0)
                {
                    if (results != null)
                    {
                        results.VCTSOF.Relevant = true;
                        results.VCTSOF.NBeta = beta_Nmax;
                        results.VCTSOF.VBeta = beta_Vmax;
                        results.VCTSOF.Alpha = 2d / 3;
                        results.VCTSOF.Beta = Math.Pow(beta_Nmax, 2d / 3) + Math.Pow(beta_Vmax, 2d / 3);
                    }
                    beta = Math.Pow(beta_Nmax, 2d / 3) + Math.Pow(beta_Vmax, 2d / 3);
                }
            }
            return beta;
        }

        #region Shear 5.2.3.1, 

        /// <summary>
        /// Cases the v_ed.
        /// </summary>
        /// <param name="sCase">The s case.</param>
        /// <param name="dVedx">The d vedx.</param>
        /// <param name="dVedy">The d vedy.</param>
        /// <param name="dMt">The d mt.</param>
        /// <param name="midAnchorGr">The mid anchor gr.</param>
        /// <param name="anchorRect">The anchor rect.</param>
        /// <param name="results">The results.</param>
        /// <param name="dVed">The d ved.</param>
        /// <param name="dAlphaV">The d alpha v.</param>
        /// <param name="ev">The ev.</param>
        public void Ved_ConcreteEdgeBreakout(string sCase, double dVedx, double dVedy, double dMt,
                                            Vector midAnchorGr, Rect anchorRect, IResults results,
                                            out double dVed, out double dAlphaV, out double ev)
        {
            // For the edge named in sCase, sums over all anchors the shear components pushing
            // toward that edge. It sums the components along the edge only for anchors on the
            // matching side of anchorRect. From these it returns the resultant dVed, its angle
            // dAlphaV, and the eccentricity ev of the normal force from the mean position of those
            // side anchors. Any other sCase gives 0 for all three.
            try
            {
                double dVedxSum = 0d, dVedySum = 0d, dMxSum = 0d, dMySum = 0d, dXForceMomentMax = 0d, dY1 = 0d, dX1 = 0d, dYForceMomentMax = 0d;
                double dex = 0d, dey = 0d;
                int nAncCount = Position.Geometry.AnchorPts.Count;
                double dVedx1, dVedy1;
                int cnt = 0;
                for (int I = 0; I < nAncCount; I++)
                {
                    dVedx1 = results.RSVedxList[I];
                    dVedy1 = results.RSVedyList[I];
                    switch (sCase)
                    {
                        case "C1":
                            if (dVedx1 > 0)
                            {
                                dVedxSum += dVedx1;
                                dMySum += dVedx1 * Position.Geometry.AnchorPts[I].Y;
                            }
                            // An anchor is on the side when its X lies within epsilon of
                            // anchorRect.Right. cnt counts those anchors for the mean Y below.
                            if (Math.Abs(Position.Geometry.AnchorPts[I].X - anchorRect.Right) < epsilon)
                            {
                                dVedySum += dVedy1;
                                dMxSum += dVedy1 * Position.Geometry.AnchorPts[I].X;
                                dX1 += anchorRect.Right;
                                dYForceMomentMax += Position.Geometry.AnchorPts[I].Y;
                                cnt++;
                            }
                            break;
                        case "C2":
                            if (dVedy1 < 0)
                            {
                                dVedySum += dVedy1;
                                dMxSum += dVedy1 * Position.Geometry.AnchorPts[I].X;
                            }
                            if (Math.Abs(Position.Geometry.AnchorPts[I].Y - anchorRect.Bottom) < epsilon)
                            {
                                dVedxSum += dVedx1;
                                dMySum += dVedx1 * Position.Geometry.AnchorPts[I].Y;
                                dY1 += anchorRect.Top;
                                dXForceMomentMax += Position.Geometry.AnchorPts[I].X;
                                cnt++;
                            }
                            break;
                        case "C3":
                            if (dVedx1 < 0)
                            {
                                dVedxSum += dVedx1; // negative here
                                dMySum += dVedx1 * Position.Geometry.AnchorPts[I].Y;
                            }
                            if (Math.Abs(Position.Geometry.AnchorPts[I].X - anchorRect.Left) < epsilon)
                            {
                                dVedySum += dVedy1;
                                dMxSum += dVedy1 * Position.Geometry.AnchorPts[I].X;
                                dX1 += anchorRect.Left;
                                dYForceMomentMax += Position.Geometry.AnchorPts[I].Y;
                                cnt++;
                            }
                            break;
                        case "C4":
                            if (dVedy1 > 0)
                            {
                                dVedySum += dVedy1;
                                dMxSum += dVedy1 * Position.Geometry.AnchorPts[I].X;
                            }
                            if (Math.Abs(Position.Geometry.AnchorPts[I].Y - anchorRect.Top) < epsilon)
                            {
                                dVedxSum += dVedx1;
                                dMySum += dVedx1 * Position.Geometry.AnchorPts[I].Y;
                                dY1 += anchorRect.Bottom;
                                dXForceMomentMax += Position.Geometry.AnchorPts[I].X;
                                cnt++;
                            }
                            break;
                        default:
                            break;
                    }
                }

                // Each eccentricity is a moment sum over a force sum, and 0 when the force sum is
                // 0.
                dex = dVedySum != 0 ? dMxSum / dVedySum : 0;
                dey = dVedxSum != 0 ? dMySum / dVedxSum : 0;

                // A sum pointing away from the edge is set to 0 after the eccentricities have used
                // it, so it adds nothing to dVed.
                if ((sCase == "C1" && dVedxSum < 0) || (sCase == "C3" && dVedxSum > 0))
                    dVedxSum = 0;
                if ((sCase == "C2" && dVedySum > 0) || (sCase == "C4" && dVedySum < 0))
                    dVedySum = 0;

                dVed = Math.Sqrt(Math.Pow(dVedxSum, 2) + Math.Pow(dVedySum, 2));
                switch (sCase)
                {
                    case "C1":
                    case "C3":
                        // For C1 with side anchors at Y 0 and 100 carrying x shears 6 and 2 and no
                        // y shear: dVedxSum 8, dey 200 / 8 = 25 and mean Y 50, so ev = 25 × cos 0
                        // = 25 and dVed 8. A zero normal sum with a nonzero parallel sum gives an
                        // angle of π/2 through Atan of infinity.
                        dAlphaV = Math.Abs(Math.Atan(dVedySum / dVedxSum));
                        ev = Math.Abs(dey - dYForceMomentMax / cnt) * Math.Cos(dAlphaV);
                        break;
                    case "C2":
                    case "C4":
                        dAlphaV = Math.Abs(Math.Atan(dVedxSum / dVedySum));
                        ev = Math.Abs(dex - dXForceMomentMax / cnt) * Math.Cos(dAlphaV);
                        break;
                    default:
                        dAlphaV = 0d;
                        ev = 0d;
                        break;
                }
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Cases the v_rkc.
        /// </summary>
        /// <param name="sCase">The s case.</param>
        /// <param name="c1">The c1.</param>
        /// <param name="c2">The c2.</param>
        /// <param name="h1">The h1.</param>
        /// <param name="fckcube">The fckcube.</param>
        /// <param name="dAcV0">The d ac v0.</param>
        /// <param name="dAcV">The d ac v.</param>
        /// <param name="dAlphaV">The d alpha v.</param>
        /// <param name="ev">The ev.</param>
        /// <param name="Anchor">The anchor.</param>
        /// <param name="results">The results.</param>
        /// <param name="dVrkc">The d vrkc.</param>
        public void Vrkc_ConcreteEdgeBreakout(string sCase, double c1, double c2, double h1, double fckcube, double dAcV0, double dAcV,
                                        double dAlphaV, double ev, IGarsarixAnchor Anchor, IResults results,
                                        out double dVrkc)
        {
            // Computes VRk1 × A_cV / A_cV0 × psi_sv × psi_hv × psi_ecv × psi_alphav × psi_rev for
            // distance c1, side distance c2 and depth h1. It returns the result through dVrkc and
            // stores every factor in the VCEF arrays at index 0 to 3 for C1 to C4. The Lf stored
            // in VCEF is the anchor's, except under CENTS, where four thread-length pairs of the
            // listed bolt types get fixed values.
            try
            {
                results.VCEF.Lf = Anchor.Lf;
                if (Position.Common.DesignCode == EDesignCode.CENTS)
                {
                    //ANCHORS WITH REDUCED EMBEDMENT DEPTH IN S.S
                    if ((int)Anchor.AnchorType <= (int)EAnchorType.BOLT_1988_A4_80_BOLT_A4 &&
                        (int)Anchor.AnchorType >= (int)EAnchorType.BOLT_1988_GV ||
                        Anchor.AnchorType == EAnchorType.BOLT_1985_GV && Anchor.Thread == "M12")
                    {
                        // The key is the thread and the length in mm without decimals, so M16 with
                        // 220 gives M16x220. Pairs not listed keep the anchor's Lf.
                        string thicklen = $"{Anchor.Thread}x{Anchor.Length[Linear.mm]:F0}";
                        switch (thicklen)
                        {
                            case "M12x150":
                                results.VCEF.Lf = 124;
                                break;
                            case "M16x220":
                                results.VCEF.Lf = 168;
                                break;
                            case "M20x270":
                                results.VCEF.Lf = 208;
                                break;
                            case "M24x320":
                                results.VCEF.Lf = 256;
                                break;
                        }
                    }
                }
                // For example, Lf 96, Dnom 12 and c1 100 give alpha_v = 0.1 × sqrt(0.96) = 0.098
                // and beta_v = 0.1 × 0.12^0.2 = 0.065.
                double alpha_v = 0.1 * Math.Pow((results.VCEF.Lf / c1), 0.5);
                double beta_v = 0.1 * Math.Pow((Anchor.Dnom / c1), 0.2);
                double VRk1 = 1.6 * Math.Pow(Anchor.Dnom, alpha_v) * Math.Pow(results.VCEF.Lf, beta_v) * Math.Sqrt(fckcube) * Math.Pow(c1, 1.5) / 1000;
                // Under fire the base value drops to 25 %, or to 20 % for R120.
                if (this.Position.Loads.ActiveLoad.Type == ELoadType.FIRE)
                {
                    if (Position.Loads.ActiveLoad.Fireload.Duration != FireDuration.R120)
                        VRk1 *= 0.25;
                    else
                        VRk1 *= 0.2;
                }

                // psi_sv = 0.7 + 0.3 × c2 / (1.5 c1), capped at 1. A negative c2, such as the -1
                // passed when no side edge is flagged, also gives 1. For example, c2 90 with c1
                // 100 gives 0.88.
                double psi_sv = 0.7 + 0.3 * c2 / (1.5 * c1);
                if (psi_sv > 1 || c2 < 0) psi_sv = 1d;

                // psi_hv is sqrt(1.5 c1 / h1) but never below 1, so c1 100 with h1 120 gives
                // 1.118, and h1 of at least 1.5 c1 gives 1.
                double psi_hv = Math.Pow(1.5 * c1 / h1, 0.5);
                if (psi_hv < 1) psi_hv = 1d;

                // psi_ecv is 1 / (1 + 2 ev / (3 c1)), capped at 1, so ev 25 with c1 100 gives
                // 0.857.
                double psi_ecv = 1 / (1 + 2 * ev / (3 * c1));
                if (psi_ecv > 1) psi_ecv = 1d;

                // psi_alphav grows from 1 at an angle of 0 to 1 / 0.4 = 2.5 at π/2, where the load
                // runs along the edge.
                double psi_alphav = Math.Sqrt(1d / (Math.Pow(Math.Cos(dAlphaV), 2) + Math.Pow(0.4 * Math.Sin(dAlphaV), 2)));
                if (psi_alphav < 1) psi_alphav = 1d;

                double psi_rev = 1d;
                // psi_rev is 1.4 in uncracked concrete. In cracked concrete, EdgeReinforcement 1
                // gives 1.2, 2 gives 1.4 and any other value gives 1.0.
                if (Position.Basement.IsCracked)
                {
                    if (Position.Basement.EdgeReinforcement == 1)
                        psi_rev = 1.2;
                    else if (Position.Basement.EdgeReinforcement == 2)
                        psi_rev = 1.4;
                    else
                        psi_rev = 1.0;
                }
                else
                    psi_rev = 1.4;

                dVrkc = VRk1 * dAcV / dAcV0 * psi_sv * psi_hv * psi_ecv * psi_alphav * psi_rev;

                // An sCase other than C1 to C4 writes to index 0.
                int index = 0;
                switch (sCase)
                {
                    case "C1":
                        index = 0;
                        break;
                    case "C2":
                        index = 1;
                        break;
                    case "C3":
                        index = 2;
                        break;
                    case "C4":
                        index = 3;
                        break;
                }

                results.VCEF.VRkc[index] = dVrkc;
                results.VCEF.VRkc0[index] = VRk1;
                results.VCEF.A_cV[index] = dAcV;
                results.VCEF.A_cV0[index] = dAcV0;
                results.VCEF.Alpha_v[index] = alpha_v;
                results.VCEF.Beta_v[index] = beta_v;
                results.VCEF.C_1[index] = c1;
                results.VCEF.C2[index] = c2;
                results.VCEF.Hc[index] = h1;
                results.VCEF.EcV[index] = ev;
                results.VCEF.Psi_alphav[index] = psi_alphav;
                results.VCEF.Psi_ecv[index] = psi_ecv;
                results.VCEF.Psi_hv[index] = psi_hv;
                results.VCEF.Psi_rev[index] = psi_rev;
                results.VCEF.Psi_sv[index] = psi_sv;
            }
            catch (Exception)
            {
                throw;
            }

        }
        #endregion

    }
}
