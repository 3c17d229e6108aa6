/*
 * Runs the design checks for a fastening in concrete and stores each check's inputs and
 * utilisation in an IResults object. Start runs Calculate on a BackgroundWorker and keeps the
 * dispatcher pumping until the worker ends. MultiDesign runs the same chain for each candidate
 * anchor on a fresh results object and keeps the anchors whose utilisations all stay within the
 * permitted maximum. Each check returns a ratio of design load to design resistance. The tension
 * and shear maxima then feed a steel interaction and an interaction for the other failure modes.
 * The checks share state through fields: the edge flags, which several methods set from
 * Position.Geometry.Edges and later ones read; VRkcp_Mt, which carries per-anchor pry-out
 * resistances to the edge check; and VRSSF.Edge in the results, which excludes one edge. The call
 * order in Calculate and MultiDesign therefore matters.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Diagnostics;
using System.Globalization;
using System.Threading;
using System.Windows;
using System.Windows.Threading;
using GARSARIX.Contracts;
using GARSARIX.Services;
using GeoLib;
using SellaVia.Data;
using SellaVia.Log;
using SellaVia.Measurement;

namespace GARSARIX.Calculation
{
	/// <summary>
	/// Several members used here are not declared in this file, among them Position, activLoad,
	/// backgroundWorker, fckcyl, anchorRect, anchorCoords, SminY and the four edge flags. They
	/// carry state from one call to the next, so a method's result can depend on which methods ran
	/// before it on the same instance.
	/// </summary>
	class CalculationEN_1992_4   : CalculationBase,  ICalculationEN_1992_4
	{
        /// <summary>
        /// Start captures the culture on the calling thread, and backgroundWorker_DoWork applies it
        /// to the worker thread. Each Start overwrites it.
        /// </summary>
        CultureInfo cultureInfo;
        /// <summary>
        /// This one absolute threshold decides whether a force, moment or utilisation counts as
        /// zero. Its meaning follows the unit of the value compared: kN for anchor forces, N·mm for
        /// My in CalculateTensionForceFromMy, and plain ratios elsewhere.
        /// </summary>
        double TOLERANCE = 0.001;
        /// <summary>
        /// ConcretePryOutFailure fills this list with one pry-out resistance per anchor, in grid
        /// order, and only when the torsion moment Mz is non-zero. ConcreteEdgeFailure reads it by
        /// anchor index in its torsion reduction, so pry-out must run first on the same instance.
        /// </summary>
        private List<double> VRkcp_Mt = new List<double>();

        /// <summary>
        /// The three worker events are subscribed once per instance. Repeated Start calls then
        /// reuse the same handlers and do not add more.
        /// </summary>
        public CalculationEN_1992_4() : base()
        {
            // DoWork runs on a thread-pool thread, so everything it calls must not touch UI
            // objects directly.
            this.backgroundWorker.DoWork += new DoWorkEventHandler(backgroundWorker_DoWork);
            // BackgroundWorker raises ProgressChanged and RunWorkerCompleted through the
            // synchronization context that was current when RunWorkerAsync was called. From Start
            // on the UI thread, they therefore arrive on that thread.
            this.backgroundWorker.ProgressChanged += new ProgressChangedEventHandler(backgroundWorker_ProgressChanged);
            this.backgroundWorker.RunWorkerCompleted += new RunWorkerCompletedEventHandler(backgroundWorker_RunWorkerCompleted);
        }

        public override bool IsSuccessful
        {
            get
            {
                if (Position != null)
                {
                    // A run that has ended, was neither cancelled nor cleared since, and left no
                    // error message on the position.
                    return !isBusy && !isCleared && !isCanceled && Position.Results.IsInputValid;
                }
                // Without a position there is nothing to judge, so the run counts as not
                // successful.
                return false;
            }
        }
        /// <summary>
        /// Startet die Berechnung.
        /// </summary>
        public override void Start()
        {
            try
            {
                // A second Start while a run is active returns at once. The earlier run continues
                // and no new run is queued.
                if (IsBusy)
                    return;
                // This removes a stopped-calculation error left by an earlier run, so it does not
                // carry into this one.
                Position.Results.RemoveMsg(EValidationMessageType.Error, EValidationMessageID.STOPPEDCALCULATIONS, "");
                // The caller's culture is captured so that the worker thread parses and formats
                // numbers the same way.
                cultureInfo = Thread.CurrentThread.CurrentCulture;
                // The busy flag is raised before Clear and fireStarted, so listeners of the start
                // event already see a running calculation.
                isBusy = true;
                // Cancellation from an earlier run is reset here. Calculate reads isCanceled and
                // would otherwise return at once.
                isCanceled = false;

                Clear();
                this.fireStarted();
                // RunWorkerAsync returns immediately, and the work itself runs in
                // backgroundWorker_DoWork on another thread.
                this.backgroundWorker.RunWorkerAsync();

                // This blocks until the worker ends, while pumping the dispatcher at Background
                // priority so the UI keeps processing. It returns early once cancellation is
                // pending. Without an Application there is no pumping and the loop only spins.
                while (backgroundWorker.IsBusy)
                {
                    if (!this.backgroundWorker.CancellationPending)
                        Application.Current
                            ?.Dispatcher.Invoke(DispatcherPriority.Background, new Action(delegate { }));
                    else
                    {
                        // Once cancellation is pending, the loop exits while the worker may still
                        // be running. Start then returns before RunWorkerCompleted fires.
                        Debug.WriteLine("CancellationPending = TRUE");
                        break;
                    }
                }
            }
            catch (Exception e)
            {
                // A failure in Start is logged together with the position's data XML, and the
                // exception is not rethrown. Start returns normally, so callers learn of the error
                // only through the log and the calculation state.
                IDataElementService svc = ApplicationServices.getService<IDataElementService>();
                LogWriter.Write(ELogType.Error, e, svc.Root.GetDataXML((IDataXMLValues)Position));
            }
        }

        protected void backgroundWorker_DoWork(object sender, DoWorkEventArgs e)
        {
            try
            {
                // Progress 5 is reported before any work, so listeners can show that the run has
                // begun.
                backgroundWorker.ReportProgress(5);
                // Background threads do not inherit the caller's culture, so it is copied here.
                Thread.CurrentThread.CurrentCulture = this.cultureInfo;
                // The UI culture is set too, so any text the checks produce uses the same language
                // settings as the caller.
                Thread.CurrentThread.CurrentUICulture = this.cultureInfo;
                if (this.backgroundWorker.CancellationPending)
                {
                    // With e.Cancel set, RunWorkerCompleted sees Cancelled as true, and no further
                    // check runs.
                    e.Cancel = true;
                    return;
                }
                if (this.backgroundWorker.CancellationPending)
                {
                    e.Cancel = true;
                    return;
                }
                // Calculate reports progress 15 itself, after it prepares the loads and before the
                // first check.
                Calculate();
                // Progress 80 marks the end of all checks, and 100 follows only if no cancellation
                // arrived in the meantime.
                this.backgroundWorker.ReportProgress(80);
                if (this.backgroundWorker.CancellationPending)
                {
                    e.Cancel = true;
                    return;
                }
                // 100 is the last report before the worker returns and RunWorkerCompleted fires.
                this.backgroundWorker.ReportProgress(100);
            }
            catch (Exception ex)
            {
                // Only the message and the inner exception survive. The stack of ex itself is not
                // kept.
                throw new Exception(ex.Message, ex.InnerException);
            }
        }

        /// <summary>
        /// Worker progress is forwarded unchanged to this calculation's own listeners.
        /// </summary>
        private void backgroundWorker_ProgressChanged(object sender, ProgressChangedEventArgs e)
        {
            // The event arguments are passed on as they are, so listeners receive the same
            // percentage.
            this.fireProgressChanged(e);
        }

        /// <summary>
        /// The BackgroundWorker delivers any exception thrown in DoWork as e.Error here instead of
        /// throwing it.
        /// </summary>
        private void backgroundWorker_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            // Busy is cleared before listeners are notified, so a handler may start a new
            // calculation.
            this.isBusy = false;
            this.isCleared = e.Error != null; // a run that failed leaves no results
            // Listeners are told the run has ended before the error is logged, so they react even
            // when the log write is slow.
            this.fireCalculated();
            if (e.Error != null)
            {
                // Only failed runs are logged, with the exception and the position's data XML.
                // Cancelled runs are not logged.
                IDataElementService svc = ApplicationServices.getService<IDataElementService>();
                LogWriter.Write(ELogType.Error, e.Error, svc.Root.GetDataXML((IDataXMLValues)Position));
            }
        }

        /// <summary>
        /// Maskiert Anführungszeichen in Werten, die in eine Datenbankabfrage eingesetzt werden.
        /// </summary>
        private static string SqlValue(string value)
        {
            // Values are placed inside double-quoted literals, so embedded quotes are doubled.
            // Null becomes an empty value.
            return value == null ? string.Empty : value.Replace("\"", "\"\"");
        }

        /// <summary>
        ///  Erforderliche Werte werden berechnet und die Ergebnisse ins Results-Objekt in CalculationBase-Klasse gelegt
        /// </summary>
        private void Calculate()
        {
            try
            {
                // Progress starts at 5, matching the value DoWork reported, and moves on by 10 to
                // 15.
                double ProgressStart1 = 10.0;
                double CurrentProgress = 5.0;

                // Start sets isCanceled to false before the worker runs. This return happens only
                // if it has become true since.
                if (isCanceled) return;

                // initCalc must run before activLoad is read. Every check below uses activLoad for
                // its partial factors.
                initCalc();
                // With no active load, the run is cancelled and no check runs. Position.Results is
                // not cleared on this path.
                if (activLoad == null)
                {
                    Cancel();
                    return;
                }
                // Earlier results are cleared so values from a previous run cannot mix with this
                // one.
                Position.Results.Clear();

                // 5 + 10 gives 15, which is reported as an integer.
                CurrentProgress += ProgressStart1;
                backgroundWorker.ReportProgress((int)CurrentProgress);

                // The loads are distributed first, because every check below reads the per-anchor
                // lists and maxima, such as RSNedList, RSVedxList and RSNedBoltMax, from the same
                // results object.
                GetTensileLoadAndShearLoadOfAnchor(Position.Results);

                // Four table keys are derived from the anchor type. ftype comes from SteelType for
                // the steel tension table. mtype is passed to pull-out, shearfailure selects the
                // steel shear rows, and shearType becomes the tension key in fire.
                string ftype = SteelType(Position.GarsarixAnchor.AnchorType), mtype, shearfailure, shearType = "";

                // Types not listed fall to default and use the key "Bolt" for all three. Several
                // types share keys, for example both T-FIXX types use "T-FIXX" for shear.
                switch (Position.GarsarixAnchor.AnchorType)
                {
                    case EAnchorType.TFIXX_GV:
                        mtype = "T-FIXX-GV";
                        shearfailure = "T-FIXX";
                        shearType = "T-FIXX";
                        break;
                    case EAnchorType.TFIXX_A4:
                        mtype = "T-FIXX-A4";
                        shearfailure = "T-FIXX";
                        shearType = "T-FIXX-A4";
                        break;
                    case EAnchorType.PLATE_1980_GV:
                    case EAnchorType.PLATE_1980_FV:
                        mtype = "Plate";
                        shearfailure = "Bolt";
                        shearType = "Bolt";
                        break;
                    case EAnchorType.PLATE_1980_A4_80:
                        mtype = "Plate";
                        shearfailure = "Bolt-A4-80";
                        shearType = "Bolt-A4-80";
                        break;
                    case EAnchorType.BOLT_1988_A4_50:
                        mtype = "Bolt";
                        shearfailure = "Bolt-A4-50";
                        shearType = "Bolt-A4-50";
                        break;
                    case EAnchorType.BOLT_1988_A4_80:
                    case EAnchorType.BOLT_1988_A4_80_BOLT_A4:
                        mtype = "Bolt";
                        shearfailure = "Bolt-A4-80";
                        shearType = "Bolt-A4-80";
                        break;
                    case EAnchorType.HAB_H:
                        mtype = "HAB";
                        shearfailure = "HAB";
                        shearType = "HAB";
                        break;
                    case EAnchorType.TWS_GV:
                        mtype = "TWS-GV";
                        shearfailure = "TWS";
                        shearType = "TWS-GV";
                        break;
                    default:
                        mtype = "Bolt";
                        shearfailure = "Bolt";
                        shearType = "Bolt";
                        break;
                }

                // Free rotation is switched off before SteelShearFailureOfFastener, which reads it
                // for αM. This needs stand-off with free rotation, a non-empty layout and
                // RSEpsilonB > 0.
                if (Position != null && Position.Geometry.IsStandOff && Position.Geometry.IsFreeRotate &&
                    Position.Geometry.AnchorGroupLayoutNr != AnchorGroupLayout.Anchor_0 && Position.Results.RSEpsilonB > 0)
                    Position.Geometry.SetIsFreeRotateInternal(false);

                // In fire the steel tension lookup uses the shear type key.
                string anchorCheckMethod = Position.Loads.ActiveLoad.Type == ELoadType.FIRE ? shearType : ftype;

                // Stahlversagen unter Zug
                double VRkNsGroup;
                // The return is a utilisation ratio, not a resistance. Here it feeds only the
                // steel interaction at the end, not beta_Ns.
                VRkNsGroup = SteelFailureOfFastener(Position.GarsarixAnchor, anchorCheckMethod, Position.ScrewStrengthClass, Position.Results);
                // PullOutFailureOfFastener sets this by ref to NRk,p. It is kept so splitting can
                // use it as its reference resistance.
                double dNRkp = 0.0;
                // Herausziehen
                double VRkpGroup = PullOutFailureOfFastener(Position.GarsarixAnchor, mtype, ref dNRkp, Position.Results);

                // Betonausbruch
                double dNRkc_cp = 0.0;
                // ConcreteConeFailure takes this as ref. It is passed on to the pry-out check
                // together with s_cr_N and psi_ecn_.
                double dA_cN_cp = 0.0;
                // The cone check returns its critical spacing here, possibly reduced for narrow
                // members or enlarged for fire. Pry-out uses it for the shear eccentricity
                // factors.
                double s_cr_N = 0.0;
                // The cone check writes its eccentricity factor back. Pry-out divides its own cone
                // resistance by this value before it applies the shear eccentricity.
                double psi_ecn_ = 1.0;
                // Must run before SplittingFailure and GetAcNForAnchorInTension, because it sets
                // the edge flag fields they read.
                double VRkcGroup = ConcreteConeFailure(Position.GarsarixAnchor, ref dNRkc_cp, ref dA_cN_cp, ref s_cr_N, ref psi_ecn_, Position.Results);
                // Psi_c is applied to the pull-out value before that value becomes the reference
                // for splitting.
                dNRkp *= Position.Results.VPOF.Psi_c;
                // Spalten
                double VRks_pGroup = SplittingFailure(Position.GarsarixAnchor, dNRkp, Position.Results);
                // Stahlversagen Bewehrung
                double Nsu = 0.0;
                // Both reinforcement results stay 0 when the member has no tension reinforcement,
                // so they cannot raise beta_Ns.
                double Nau = 0.0;
                // The anchorage check reads VRTSF results only indirectly. Both checks read
                // RSNedBoltMax, so the order between them does not matter.
                if (Position.Basement.IsSupplementaryReinforced)
                {
                    // This is the steel failure of the tension reinforcement, as a ratio of
                    // tension to the bars' design resistance.
                    Nsu = ReinforcementSteelFailure(Position.Results);
                    // This is the bond failure of the tension reinforcement. GetFbd supplies the
                    // bond stress from the concrete class.
                    Nau = ReinforcementAnchorageFailure(Position.GarsarixAnchor, Position.Results);
                }
                // Herausbrechen von Anker mit Kopfbolzen
                double VRkcpGroup = BlowOutFailure(Position.GarsarixAnchor, Position.Results);
                // Querlast ohne Hebelarm, Stahlversagen des Befestigungsmittels
                double VRksGroup = SteelShearFailureOfFastener(Position.GarsarixAnchor, shearfailure, Position.ScrewStrengthClass, Position.Results);
                // Betonausbruch auf der lastabgewandten Seite
                double VRkcp = ConcretePryOutFailure(Position.GarsarixAnchor, s_cr_N, psi_ecn_, dA_cN_cp, Position.Results);
                // Randbetonausbruch durch Querlast
                ConcreteEdgeFailure(Position.GarsarixAnchor, Position.Results);
                // Stahlversagen der sekundaren Bewehrung
                double Vsu = 0.0;
                // Vau keeps 0 on this path; the shear reinforcement anchorage below fills its
                // result record.
                double Vau = 0.0;
                // Both shear reinforcement checks run only when the member has shear
                // reinforcement. Otherwise VRSSF.Edge keeps whatever the results hold after Clear.
                if (Position.Basement.IsSupplementaryReinforcedShear)
                {
                    // This runs after ConcreteEdgeFailure, because it reads VCEF.Beta to choose
                    // DecisiveCase. It also runs before the anchorage check, which needs
                    // VRSSF.NEdre and VRSSF.Relevant.
                    Vsu = SteelFailureOfSupplementaryReinforcement(Position.Results);
                    // Versagen der Verankerung der sekundaren Bewehrung
                    AnchorageFailureOfSupplementaryReinforcement(Position.Results);
                }

                // Steel is left out here and enters the separate steel interaction.
                double beta_Ns = Math.Max(0, VRkpGroup);
                // The concrete cone enters beta_Ns here. Some branches below drop it when tension
                // reinforcement takes its place.
                beta_Ns = Math.Max(beta_Ns, VRkcGroup);
                beta_Ns = Math.Max(beta_Ns, VRks_pGroup);
                beta_Ns = Math.Max(beta_Ns, VRkcpGroup);

                // beta_Vs collects the largest shear utilisation of the non-steel modes, starting
                // from 0, so negative or NaN values do not raise it.
                double beta_Vs = 0.0;
                // Edge codes from the shear reinforcement map to Beta slots: 1 to C1 [0], 8 to C2
                // [1], 2 to C3 [2], 4 to C4 [3]. The edge carried by reinforcement is skipped.
                if (Position.Results.VCEF.Beta[0] > beta_Vs && Position.Results.VRSSF.Edge != 1)
                    beta_Vs = Position.Results.VCEF.Beta[0];
                // Slot 1 is the bottom edge C2. It is skipped when the shear reinforcement check
                // reported edge code 8.
                if (Position.Results.VCEF.Beta[1] > beta_Vs && Position.Results.VRSSF.Edge != 8)
                    beta_Vs = Position.Results.VCEF.Beta[1];
                if (Position.Results.VCEF.Beta[2] > beta_Vs && Position.Results.VRSSF.Edge != 2)
                    beta_Vs = Position.Results.VCEF.Beta[2];
                if (Position.Results.VCEF.Beta[3] > beta_Vs && Position.Results.VRSSF.Edge != 4)
                    beta_Vs = Position.Results.VCEF.Beta[3];

                // Beta_Vh is the lever-arm check that ConcreteEdgeFailure writes. It stays at its
                // prior value when no lever-arm case applies.
                beta_Vs = Math.Max(beta_Vs, Position.Results.VCEF.Beta_Vh);
                // The pry-out utilisation joins the shear maximum whatever the edges.
                beta_Vs = Math.Max(beta_Vs, VRkcp);
                // Zusatzbewehrung fuer Zug und/oder Querlast
                if (Position.Basement.IsSupplementaryReinforced && Position.Basement.IsSupplementaryReinforcedShear)
                {
                    // With both kinds of reinforcement, the concrete cone leaves the tension side
                    // and edge breakout leaves the shear side. The reinforcement checks replace
                    // them. Example: cone 0.9, pull-out 0.4 and Nsu 0.6 give beta_Ns 0.6 instead
                    // of 0.9.
                    beta_Ns = Math.Max(0, VRkpGroup);
                    beta_Ns = Math.Max(beta_Ns, VRks_pGroup);
                    beta_Ns = Math.Max(beta_Ns, VRkcpGroup);
                    beta_Ns = Math.Max(beta_Ns, Nsu);
                    beta_Ns = Math.Max(beta_Ns, Nau);

                    beta_Vs = VRkcp;
                    beta_Vs = Math.Max(beta_Vs, Vsu);
                    beta_Vs = Math.Max(beta_Vs, Vau);
                }
                else if (Position.Basement.IsSupplementaryReinforced && !Position.Basement.IsSupplementaryReinforcedShear)
                {
                    // With tension reinforcement only, the cone is replaced by Nsu and Nau. The
                    // shear side keeps edge breakout, Beta_Vh and pry-out.
                    beta_Ns = Math.Max(0, VRkpGroup);
                    beta_Ns = Math.Max(beta_Ns, VRks_pGroup);
                    beta_Ns = Math.Max(beta_Ns, VRkcpGroup);
                    beta_Ns = Math.Max(beta_Ns, Nsu);
                    beta_Ns = Math.Max(beta_Ns, Nau);

                    beta_Vs = Math.Max(beta_Vs, Position.Results.VCEF.Beta_Vh);
                    beta_Vs = Math.Max(beta_Vs, VRkcp);
                }
                else if (!Position.Basement.IsSupplementaryReinforced && Position.Basement.IsSupplementaryReinforcedShear)
                {
                    // With shear reinforcement only, the tension side keeps the cone. On the shear
                    // side, edge breakout and Beta_Vh give way to pry-out and the two
                    // reinforcement values.
                    beta_Ns = Math.Max(0, VRkpGroup);
                    beta_Ns = Math.Max(beta_Ns, VRkcGroup);
                    beta_Ns = Math.Max(beta_Ns, VRks_pGroup);
                    beta_Ns = Math.Max(beta_Ns, VRkcpGroup);

                    beta_Vs = VRkcp;
                    beta_Vs = Math.Max(beta_Vs, Vsu);
                    beta_Vs = Math.Max(beta_Vs, Vau);
                }

                // The steel interaction uses only the steel tension and steel shear ratios. Its
                // return value is not used here, because the method writes VCTSSF itself.
                CombinedTensionShearSteelFailure(VRkNsGroup, VRksGroup, Position.Results);
                // The other-failure interaction gets the maxima chosen above and writes VCTSOF,
                // including which exponent governed.
                CombinedTensionShearOtherFailure(beta_Ns, beta_Vs, Position.Results);
            }
            catch (Exception e)
            {
                // Only the message and the inner exception are kept. DoWork wraps the exception
                // again, and RunWorkerCompleted receives the result as e.Error.
                throw new Exception(e.Message, e.InnerException);
            }
        }

        /// <summary>
        /// Bemisst alle verfügbaren Anker und sammelt die geeigneten.
        /// </summary>
        /// <param name="availableAnchor">Verfügbarer anker. Ausgewählte von dem Anwender</param>
        /// <param name="suitableAnchors">Anker, die Verwendet werden können</param>
        /// <param name="resultsList">Ergebnisliste für jeden Anker</param>
        public override void MultiDesign(List<IGarsarixAnchor> availableAnchor, ref List<IGarsarixAnchor> suitableAnchors,
           ref List<IResults> resultsList, ref List<string> screwClassList, ref List<string> utilizationList)
        {
            // Each candidate anchor is designed on its own fresh results object, so
            // Position.Results is not changed by the checks.
            try
            {

                // initCalc supplies activLoad. Without an active load the method returns early,
                // and the ref lists may still be null.
                initCalc();
                if (activLoad == null)
                {
                    // The caller's lists are left exactly as passed on this early return.
                    return;
                }
                // Null lists are created here so the caller gets them back through ref.
                // screwClassList is not created and must not be null.
                if (suitableAnchors == null)
                    suitableAnchors = new List<IGarsarixAnchor>();
                if (resultsList == null)
                    resultsList = new List<IResults>();
                if (utilizationList == null)
                    utilizationList = new List<string>();
                // PermittedMaxUtilisation is in percent. Example: 95 gives 0.95. Each check
                // discards the anchor as soon as one utilisation exceeds it.
                double permittedMaxUtilisationPercent = Position.Results.PermittedMaxUtilisation / 100.0;
                // Anchors are tried in the order given, and suitable ones are appended in that
                // order with matching indices across all four output lists.
                for (int i = 0; i < availableAnchor.Count; i++)
                {
                    // The candidate anchor replaces Position.GarsarixAnchor in most checks. The
                    // reinforcement checks still read the position's own data.
                    IGarsarixAnchor anker = availableAnchor[i];
                    // This holds the largest utilisation among checks marked relevant. It becomes
                    // the text stored in utilizationList.
                    double maxAnchorUtilisation = 0.0;
                    // These pre-filters discard an anchor before any design. The filters are:
                    // minimum edge distance against each existing edge, minimum spacing, Hnom plus
                    // cover within the thickness, and plate distances R1/R2 of at least 1.2·Df.
                    // The edge flags here are those last set on the calculation.
                    if (rightEdgeC1 && anker.Cmin > Position.Geometry.C1[Linear.mm])
                        continue;
                    // A rejected anchor is skipped without a results entry, so the output lists
                    // stay aligned.
                    if ((bottomEdgeC2 && anker.Cmin > Position.Geometry.C2[Linear.mm])
                        || (leftEdgeC3 && anker.Cmin > Position.Geometry.C3[Linear.mm])
                        || (topEdgeC4 && anker.Cmin > Position.Geometry.C4[Linear.mm]))
                        continue;
                    // An anchor whose minimum spacing Smin exceeds SminY is skipped. SminY is read
                    // as it is at this point, before any check of this loop.
                    if (anker.Smin > SminY)
                        continue;
                    // Example: Hnom 80 plus cover 30 gives 110. In a member 100 thick the anchor
                    // is skipped.
                    if (anker.Hnom + Position.Basement.Cnom[Linear.mm] >
                        Position.Basement.Thickness[Linear.mm])
                        continue;
                    // Example: Df 14 gives a limit of 16.8, so R1 = 15 rejects the anchor. An R1
                    // or R2 of 0 does not trigger this filter.
                    if (((Position.Geometry.R1[Linear.mm] > 0) && (Position.Geometry.R1[Linear.mm] < anker.Df*1.2)) ||
                        (Position.Geometry.R2[Linear.mm] > 0 && Position.Geometry.R2[Linear.mm] < anker.Df*1.2))
                        continue;

                    // Design
                    IResults newResults = ApplicationServices.getService<IFactoryService>().createResults();

                    // Zugkraefte und Querkraefte der Anker
                    GetTensileLoadAndShearLoadOfAnchor(newResults);
                    // Unlike Calculate, the tension table key here is ftype for every load type,
                    // including fire.
                    string ftype = SteelType(anker.AnchorType);
                    string mtype;
                    string screwClass;
                    string shearfailure;
                    // Besides the table keys, this switch adapts the screw class to the anchor
                    // material. Example: class "A4-70" with PLATE_1980_GV becomes "8.8", and class
                    // "10.9" with TFIXX_A4 becomes "A4-80".
                    switch (anker.AnchorType)
                    {
                        case EAnchorType.TFIXX_GV:
                        {
                            mtype = "T-FIXX-GV";
                            shearfailure = "T-FIXX";
                            // The first two characters pick the steel family, so
                            // ScrewStrengthClass must have at least two characters. Stainless "A4"
                            // classes are replaced by 8.8 for galvanised types, and non-A4 classes
                            // by A4-80 for stainless types.
                            screwClass = Position.ScrewStrengthClass.Substring(0, 2) == "A4" ? "8.8" : Position.ScrewStrengthClass;
                            break;
                        }
                        case EAnchorType.TFIXX_A4:
                        {
                            mtype = "T-FIXX-A4";
                            shearfailure = "T-FIXX";
                            // A stainless class given by the user is kept for the stainless type.
                            // Any other class is replaced by "A4-80".
                            screwClass = Position.ScrewStrengthClass.Substring(0, 2) == "A4" ? Position.ScrewStrengthClass : "A4-80";
                            break;
                        }
                        case EAnchorType.PLATE_1980_GV:
                        case EAnchorType.PLATE_1980_FV:
                        {
                            mtype = "Plate";
                            shearfailure = "Bolt";
                            screwClass = Position.ScrewStrengthClass.Substring(0, 2) == "A4" ? "8.8" : Position.ScrewStrengthClass;
                            break;
                        }
                        case EAnchorType.PLATE_1980_A4_80:
                        {
                            mtype = "Plate";
                            shearfailure = "Bolt-A4-80";
                            // This type uses "A4-80" whatever the user chose.
                            screwClass = "A4-80";
                            break;
                        }
                        case EAnchorType.BOLT_1988_A4_50:
                        {
                            mtype = "Bolt";
                            shearfailure = "Bolt-A4-50";
                            // The rule is the same as for TFIXX_A4: A4 classes are kept, and
                            // anything else becomes "A4-80".
                            screwClass = Position.ScrewStrengthClass.Substring(0, 2) == "A4" ? Position.ScrewStrengthClass : "A4-80";
                            break;
                        }
                        case EAnchorType.BOLT_1988_A4_80:
                        case EAnchorType.BOLT_1988_A4_80_BOLT_A4:
                        {
                            mtype = "Bolt";
                            shearfailure = "Bolt-A4-80";
                            // Both A4-80 bolt types use the fixed class "A4-80" regardless of the
                            // user's choice.
                            screwClass = "A4-80";
                            break;
                        }
                        case EAnchorType.HAB_H:
                        {
                            mtype = "HAB";
                            shearfailure = "HAB";
                            // HAB_H uses the fixed class key "WB" in both steel tables.
                            screwClass = "WB";
                            break;
                        }
                        case EAnchorType.TWS_GV:
                        {
                            mtype = "TWS-GV";
                            shearfailure = "TWS";
                            // For TWS_GV an A4 class is replaced by "5.6" rather than "8.8".
                            screwClass = Position.ScrewStrengthClass.Substring(0, 2) == "A4" ? "5.6" : Position.ScrewStrengthClass;
                            break;
                        }
                        default:
                        {
                            mtype = "Bolt";
                            shearfailure = "Bolt";
                            // Unlisted types use the galvanised rule, so an A4 class becomes
                            // "8.8".
                            screwClass = Position.ScrewStrengthClass.Substring(0, 2) == "A4" ? "8.8" : Position.ScrewStrengthClass;
                            break;
                        }
                    }

                    // Free rotation is switched off before the steel shear check, because that
                    // check takes αM from IsFreeRotate.
                    if (Position != null && Position.Geometry.IsStandOff && Position.Geometry.IsFreeRotate &&
                        Position.Geometry.AnchorGroupLayoutNr != AnchorGroupLayout.Anchor_0 && newResults.RSEpsilonB > 0)
                        Position.Geometry.SetIsFreeRotateInternal(false);

                    // The adapted screwClass is used both here and in the steel shear check, so
                    // both tables are read for the same class.
                    double VRkNsGroup = SteelFailureOfFastener(anker, ftype, screwClass, newResults);
                    // A utilisation above the limit rejects the anchor at once, and the checks
                    // after it are not run. A NaN ratio compares false and does not reject.
                    if (VRkNsGroup > permittedMaxUtilisationPercent) continue;


                    // Only relevant checks raise the reported utilisation. A check with no load
                    // can still reject the anchor through its returned ratio.
                    if (newResults.VSTF.Relevant)
                        maxAnchorUtilisation = Math.Max(VRkNsGroup, maxAnchorUtilisation);
                    // Pull-out fills this with NRk,p by ref, and it is scaled by Psi_c before
                    // splitting.
                    double dNRkp = 0.0;

                    // mtype selects the pull-out variant. Only the anchor's AH and the concrete
                    // data enter the value.
                    double VRkPGroup = PullOutFailureOfFastener(anker, mtype, ref dNRkp, newResults);
                    if (VRkPGroup > permittedMaxUtilisationPercent) continue;

                    if (newResults.VPOF.Relevant)
                        maxAnchorUtilisation = Math.Max(VRkPGroup, maxAnchorUtilisation);

                    // Betonausbruch
                    double dNRkc_cp = 0.0;
                    // As in Calculate, these ref values carry cone data on to the pry-out check.
                    double dA_cN_cp = 0.0;
                    double s_cr_N = 0.0;
                    double psi_ecn_ = 1.0;
                    // This also sets the four edge flags for this anchor from the geometry, and
                    // splitting relies on them.
                    double VRkCGroup = ConcreteConeFailure(anker, ref dNRkc_cp, ref dA_cN_cp, ref s_cr_N, ref psi_ecn_,
                        newResults);
                    // In fire, and when the member has no tension reinforcement, this ratio can
                    // reject the anchor. Otherwise the cone returns 0.
                    if (VRkCGroup > permittedMaxUtilisationPercent) continue;

                    if (newResults.VCCF.Relevant)
                        maxAnchorUtilisation = Math.Max(VRkCGroup, maxAnchorUtilisation);

                    // Psi_c comes from this anchor's results. Pull-out writes it only when it is
                    // relevant.
                    dNRkp *= newResults.VPOF.Psi_c;
                    // Spalten
                    double VRks_pGroup = SplittingFailure(anker, dNRkp, newResults);
                    // Splitting returns 0 when it is skipped for cracked concrete with splitting
                    // reinforcement, so it cannot reject then.
                    if (VRks_pGroup > permittedMaxUtilisationPercent) continue;

                    if (newResults.VSPF.Relevant)
                        maxAnchorUtilisation = Math.Max(VRks_pGroup, maxAnchorUtilisation);

                    // These stay 0 without tension reinforcement, so they cannot raise beta_Ns
                    // below.
                    double Nsu = 0.0;
                    double Nau = 0.0;
                    // Stahlversagen Bewehrung
                    if (Position.Basement.IsSupplementaryReinforced)
                    {
                        Nsu = ReinforcementSteelFailure(newResults);
                        // The steel check of the reinforcement can reject the anchor before the
                        // anchorage check runs.
                        if (Nsu > permittedMaxUtilisationPercent) continue;

                        // Verankerung der Bewehrung
                        Nau = ReinforcementAnchorageFailure(Position.GarsarixAnchor, newResults);
                        // The anchorage check gets the position's anchor, not the candidate.
                        if (Nau > permittedMaxUtilisationPercent) continue;

                        // Anchorage and steel of the reinforcement each raise the reported
                        // utilisation only when marked relevant.
                        if (newResults.VRTAF.Relevant)
                            maxAnchorUtilisation = Math.Max(Nau, maxAnchorUtilisation);
                        if (newResults.VRTSF.Relevant)
                            maxAnchorUtilisation = Math.Max(Nsu, maxAnchorUtilisation);
                    }
                    // Herausbrechen von Anker mit Kopfbolzen
                    double VRkcpGroup = BlowOutFailure(anker, newResults);
                    // Blow-out sets the edge flags again from the geometry. It returns 0 when no
                    // tensioned anchor lies within 0.5·hef of an edge.
                    if (VRkcpGroup > permittedMaxUtilisationPercent) continue;

                    // VBOF.Relevant is set only if some edge carried tension, so a 0 return leaves
                    // the maximum unchanged.
                    if (newResults.VBOF.Relevant)
                        maxAnchorUtilisation = Math.Max(VRkcpGroup, maxAnchorUtilisation);

                    // Querlast ohne Hebelarm, Stahlversagen des Befestigungsmittels
                    double VRksGroup = SteelShearFailureOfFastener(anker, shearfailure, screwClass,
                        newResults);
                    // With a lever arm this is the larger of the bending check and the pure shear
                    // check, because the method returns VSSF.Beta.
                    if (VRksGroup > permittedMaxUtilisationPercent) continue;

                    // VSSF.Relevant is set in either branch of the steel shear check when shear is
                    // present.
                    if (newResults.VSSF.Relevant)
                        maxAnchorUtilisation = Math.Max(VRksGroup, maxAnchorUtilisation);

                    // Betonausbruch auf der lastabgewandten Seite
                    double VRkcp = ConcretePryOutFailure(anker, s_cr_N, psi_ecn_, dA_cN_cp, newResults);
                    // Pry-out uses s_cr_N and psi_ecn_ from this anchor's cone check. Under
                    // torsion it also refills VRkcp_Mt.
                    if (VRkcp > permittedMaxUtilisationPercent) continue;

                    // Pry-out marks itself relevant only when its governing shear is above the
                    // tolerance.
                    if (newResults.VCPF.Relevant)
                        maxAnchorUtilisation = Math.Max(VRkcp, maxAnchorUtilisation);
                    // Randbetonausbruch durch Querlast
                    double VRkC = ConcreteEdgeFailure(anker, newResults);
                    // ConcreteEdgeFailure returns the largest edge utilisation, so it can be
                    // compared with the limit directly.
                    if (VRkC > permittedMaxUtilisationPercent) continue;

                    // VCEF.Relevant follows the shear of the last edge evaluated, as the edge
                    // method notes.
                    if (newResults.VCEF.Relevant)
                        maxAnchorUtilisation = Math.Max(VRkC, maxAnchorUtilisation);

                    // These stay 0 without shear reinforcement, so they do not raise beta_Vs
                    // below.
                    double Vsu = 0.0;
                    // Vau is the returned anchorage ratio lb,min/lb,d.
                    double Vau = 0.0;
                    // Both checks need shear reinforcement. The anchorage check reads VRSSF from
                    // the steel check just before it.
                    if (Position.Basement.IsSupplementaryReinforcedShear)
                    {
                        //Stahlversagen die sekundare Bewehrung
                        Vsu = SteelFailureOfSupplementaryReinforcement(newResults);
                        // The shear reinforcement steel check also sets VRSSF.Edge and
                        // VCEF.DecisiveCase on newResults.
                        if (Vsu > permittedMaxUtilisationPercent) continue;

                        // Relevance here requires shear toward an edge, an edge bit set, shear
                        // reinforcement and a load type other than fire.
                        if (newResults.VRSSF.Relevant)
                            maxAnchorUtilisation = Math.Max(Vsu, maxAnchorUtilisation);

                        //Versagen der Verankerung der sekundaren Bewehrung
                        Vau = AnchorageFailureOfSupplementaryReinforcement(newResults);
                        // The anchorage ratio lb,min/lb,d stays at or below 1 whenever lb,d is
                        // positive, so it seldom rejects.
                        if (Vau > permittedMaxUtilisationPercent) continue;

                        // The anchorage check is relevant only if the steel check was.
                        if (newResults.VRSAF.Relevant)
                            maxAnchorUtilisation = Math.Max(Vau, maxAnchorUtilisation);
                    }

                    // Unlike Calculate, this first tension maximum already includes both
                    // reinforcement values, which stay 0 when absent.
                    double beta_Ns = Math.Max(0, VRkPGroup);
                    beta_Ns = Math.Max(beta_Ns, VRkCGroup);
                    beta_Ns = Math.Max(beta_Ns, VRks_pGroup);
                    beta_Ns = Math.Max(beta_Ns, VRkcpGroup);
                    beta_Ns = Math.Max(beta_Ns, Nsu);
                    beta_Ns = Math.Max(beta_Ns, Nau);

                    // Here beta_Vs starts from the edge maximum held in VRkC. It is then raised by
                    // pry-out and the shear reinforcement values.
                    double beta_Vs = 0.0;
                    // VRkC is reused from here on as the largest edge utilisation. Edges carried
                    // by supplementary reinforcement are excluded.
                    VRkC = 0.0;

                    // Slot 0 is the right edge C1, skipped when the reinforcement reported edge
                    // code 1. Slot 2 is the left edge with code 2, and slot 3 the top edge with
                    // code 4.
                    if (newResults.VCEF.Beta[0] > VRkC && newResults.VRSSF.Edge != 1)
                        VRkC = newResults.VCEF.Beta[0];
                    if (newResults.VCEF.Beta[1] > VRkC && newResults.VRSSF.Edge != 8)
                        VRkC = newResults.VCEF.Beta[1];
                    if (newResults.VCEF.Beta[2] > VRkC && newResults.VRSSF.Edge != 2)
                        VRkC = newResults.VCEF.Beta[2];
                    if (newResults.VCEF.Beta[3] > VRkC && newResults.VRSSF.Edge != 4)
                        VRkC = newResults.VCEF.Beta[3];

                    // Beta_Vh from the lever-arm case is not part of the shear maximum here,
                    // unlike in Calculate.
                    beta_Vs = VRkC;
                    beta_Vs = Math.Max(beta_Vs, VRkcp);
                    beta_Vs = Math.Max(beta_Vs, Vsu);
                    beta_Vs = Math.Max(beta_Vs, Vau);

                    // Zusatzbewehrung fuer Zug und/oder Querlast
                    if (Position.Basement.IsSupplementaryReinforced && Position.Basement.IsSupplementaryReinforcedShear)
                    {
                        // With both reinforcements, the cone and edge breakout are replaced by the
                        // reinforcement checks, as in Calculate.
                        beta_Ns = Math.Max(0, VRkPGroup);
                        beta_Ns = Math.Max(beta_Ns, VRks_pGroup);
                        beta_Ns = Math.Max(beta_Ns, VRkcpGroup);
                        beta_Ns = Math.Max(beta_Ns, Nsu);
                        beta_Ns = Math.Max(beta_Ns, Nau);

                        beta_Vs = VRkcp;
                        beta_Vs = Math.Max(beta_Vs, Vsu);
                        beta_Vs = Math.Max(beta_Vs, Vau);
                    }
                    else if (Position.Basement.IsSupplementaryReinforced && !Position.Basement.IsSupplementaryReinforcedShear)
                    {
                        // With tension reinforcement only, the shear side uses edge breakout and
                        // pry-out. Vsu and Vau are left out because they are 0 in this branch
                        // anyway.
                        beta_Ns = Math.Max(0, VRkPGroup);
                        beta_Ns = Math.Max(beta_Ns, VRks_pGroup);
                        beta_Ns = Math.Max(beta_Ns, VRkcpGroup);
                        beta_Ns = Math.Max(beta_Ns, Nsu);
                        beta_Ns = Math.Max(beta_Ns, Nau);

                        beta_Vs = VRkC;
                        beta_Vs = Math.Max(beta_Vs, VRkcp);
                    }
                    else if (!Position.Basement.IsSupplementaryReinforced && Position.Basement.IsSupplementaryReinforcedShear)
                    {
                        // With shear reinforcement only, the tension side keeps the cone and the
                        // shear side drops edge breakout.
                        beta_Ns = Math.Max(0, VRkPGroup);
                        beta_Ns = Math.Max(beta_Ns, VRkCGroup);
                        beta_Ns = Math.Max(beta_Ns, VRks_pGroup);
                        beta_Ns = Math.Max(beta_Ns, VRkcpGroup);

                        beta_Vs = VRkcp;
                        beta_Vs = Math.Max(beta_Vs, Vsu);
                        beta_Vs = Math.Max(beta_Vs, Vau);
                    }

                    // The steel interaction writes VCTSSF and returns βN² + βV², even when both
                    // ratios are not positive.
                    var VCTSSFGroup = CombinedTensionShearSteelFailure(VRkNsGroup, VRksGroup, newResults);
                    // The other-failure interaction is first marked not relevant, because this
                    // results object may still carry a value from the steel call just before.
                    newResults.VCTSOF.Relevant = false;
                    // The quadratic steel sum is tested even when VCTSSF ends up not relevant, for
                    // example with a lever arm.
                    if (VCTSSFGroup > permittedMaxUtilisationPercent) continue;

                    // Only a relevant steel interaction raises the reported utilisation.
                    if (newResults.VCTSSF.Relevant)
                        maxAnchorUtilisation = Math.Max(VCTSSFGroup, maxAnchorUtilisation);

                    // The design loop also includes steel utilisations in the other-failure
                    // interaction.
                    beta_Ns = Math.Max(beta_Ns, VRkNsGroup);
                    // Steel shear joins the shear maximum here, so the other-failure interaction
                    // in the design loop also covers steel.
                    beta_Vs = Math.Max(beta_Vs, VRksGroup);
                    // The interaction writes VCTSOF and returns the governing sum. It returns 0
                    // when one of the two maxima is not positive.
                    var VCTSOFGroup = CombinedTensionShearOtherFailure(beta_Ns, beta_Vs, newResults);

                    // This is the last filter, and an anchor that passes it is accepted.
                    if (VCTSOFGroup > permittedMaxUtilisationPercent) continue;

                    // With exponent 2/3 the interaction can exceed both single ratios. Example:
                    // 0.6 and 0.5 give about 1.34, which then also sets the reported maximum.
                    if (newResults.VCTSOF.Relevant)
                        maxAnchorUtilisation = Math.Max(VCTSOFGroup, maxAnchorUtilisation);

                    // The four lists grow together, so index i of each list refers to the same
                    // accepted anchor.
                    suitableAnchors.Add(anker);
                    // This results object is the one each check wrote into, and it is kept for
                    // display of that anchor.
                    resultsList.Add(newResults);
                    // The screw class actually used for this anchor is stored. It may differ from
                    // the user's choice after the material adaptation above.
                    screwClassList.Add(screwClass);
                    // The utilisation is stored as text with two decimals in the current culture.
                    utilizationList.Add(maxAnchorUtilisation.ToString("0.00"));
                }

            }
            catch (Exception e)
            {
                // As in Calculate, only the message and the inner exception are passed on.
                throw new Exception(e.Message, e.InnerException);
            }

        }

        /// <summary>
        /// Zugkraft je Anker aus der Normalkraft
        /// </summary>
        public double CalculateAnchorTensionForces()
        {
            // Any exception, for example a missing load, is traced and turned into NaN, so callers
            // must test for NaN.
            try
            {
                // Example: Nd 40 kN over 4 anchors gives 10 kN per anchor, in kN because Nd is
                // read in kN.
                double dFAnchorTension;
                // Nd is shared equally among the anchors. With no anchors the double division
                // gives an infinite value, not an exception.
                dFAnchorTension = (activLoad.Nd[Pointload.kN]) / Position.Geometry.AnchorPts.Count;

                // Zugkraefte infolge My
                List<double> lPureTension = new List<double>();
                CalculateTensionForceFromMy(lPureTension);
                return dFAnchorTension;
            }
            catch (Exception exc)
            {
                // The exception message goes to the trace listeners only. Nothing is logged or
                // shown to the user.
                Trace.WriteLine("Unexpected Exception in CalculateAnchorTensionForces: " + exc.Message);
                // NaN propagates through any arithmetic that uses it, so the caller's later sums
                // also become NaN.
                return Double.NaN;
            }
        }

        // Due to My
        public void CalculateTensionForceFromMy(List<double> TsList)
        {
            // My is read in N·mm, so the forces added to TsList come out in N.
            double My = activLoad.My[PointMoment.Nmm];
            // Moments below the tolerance add nothing, and the list stays empty.
            if (Math.Abs(My) < TOLERANCE) return;

            // At least one anchor point is needed. The rectangle starts as the first point and
            // grows to enclose all of them.
            Rect recAnchorGroup = new Rect(Position.Geometry.AnchorPts[0], Position.Geometry.AnchorPts[0]);
            // Find rectangle of anchor group in order to differentiate top and bottom
            for (int i = 1; i < Position.Geometry.AnchorPts.Count; i++)
            {
                // Rect.Union with a point enlarges the rectangle in place, so after the loop it
                // spans the whole group.
                recAnchorGroup.Union(Position.Geometry.AnchorPts[i]);
            }
            // l is reused as a scratch value in every loop below.
            double l;
            // Abstaende der Anker von der Drehachse
            List<double> tr = new List<double>();
            // The lever arm of each anchor is measured from the compressed plate edge, which is
            // the group rectangle side plus R1. That side is the right one for positive My and the
            // left one otherwise.
            for (int i = 0; i < Position.Geometry.AnchorPts.Count; i++)
            {
                // Example: anchors at x 0 and 200 with R1 50 and positive My. The compressed edge
                // is at 250, so the levers are 250 and 50.
                if (My > 0)
                    l = -(Position.Geometry.AnchorPts[i].X - (recAnchorGroup.Right + Position.Geometry.R1[Linear.mm]));
                else
                    l = Position.Geometry.AnchorPts[i].X - recAnchorGroup.Left + Position.Geometry.R1[Linear.mm];
                // tr keeps the order of AnchorPts, so TsList entries match the anchors by index.
                tr.Add(l);
            }

            // Lage der Nulllinie iterativ bestimmen
            double neutralAxisDepth = 0;
            // The search below stops at this depth, so the neutral axis never goes past the group
            // width plus R1.
            double width = recAnchorGroup.Width + Position.Geometry.R1[Linear.mm];
            // This constant and the two after it are fixed. They do not come from the anchor or
            // the concrete of the position.
            double EModAnchor /*in [N/mm²] **/= 210000;
            double EModConcrete /*in [N/mm²] **/= 30500;
            double boltArea = 84;
            // The compressed strip is taken as tall as the group height plus R2 on both sides.
            double Height = recAnchorGroup.Height + 2 * Position.Geometry.R2[Linear.mm];
            // This is the target ratio of the search. Example: height 300 gives
            // 300·30500/(2·210000·84) ≈ 0.259.
            double FRSLinK = (Height * EModConcrete) / (2 * EModAnchor * boltArea);
            // The loop runs at least once, so the depth is at least 0.1 even for a very small
            // target.
            do
            {
                // The depth grows in steps of 0.1 mm, which limits its precision to that step.
                neutralAxisDepth = neutralAxisDepth + 0.1;
                double sum = 0;
                for (int j = 0; j < tr.Count; j++)
                {
                    l = tr[j];
                    // Only anchors farther than the trial depth from the compressed edge are in
                    // tension and count.
                    if (neutralAxisDepth < l)
                        sum += l - neutralAxisDepth;
                }

                // sum/x² falls as x grows, and the search stops at the first depth where it has
                // dropped to the target. Example: levers 250 and 50 with target 0.259 stop at x ≈
                // 30.4, where 239.2/924.16 ≈ 0.2588.
                if ((sum / (neutralAxisDepth * neutralAxisDepth)) - FRSLinK < 0.00001)
                {
                    // If no depth satisfies the test, the loop ends by its width limit instead,
                    // with the depth at or just past the width.
                    break;
                }
            } while (neutralAxisDepth < width);


            // FRSLinK is reused for a new quantity, the moment divided by the anchor axial
            // stiffness term. This value takes the moment from the first point load.
            FRSLinK = Position.Loads.Pointloads[0].My[PointMoment.Nmm] / (EModAnchor * boltArea);
            double FRSSum2 = 0;
            // The sum is over tensioned anchors of (l − x/3)·(l/x − 1). Example: levers 250 and 50
            // with x 30.4 give about 1732.8 + 25.7 ≈ 1758.5.
            for (int i = 0; i < tr.Count; i++)
            {
                l = tr[i];
                if (neutralAxisDepth < l)
                    FRSSum2 += (l - (neutralAxisDepth / 3)) * (l / neutralAxisDepth - 1);
            }

            // With no anchor beyond the depth, FRSSum2 stays 0 and this fraction is infinite or
            // NaN. The loop below still adds only 0.0 in that case.
            double fraction = FRSLinK / FRSSum2;
            for (int i = 0; i < tr.Count; i++)
            {
                // Example: My 10·10⁶ N·mm with the sum 1758.5 gives about 41 kN for the lever 250
                // and 3.7 kN for the lever 50.
                l = tr[i];
                // Anchors beyond the neutral axis get a force proportional to their distance past
                // it. Anchors inside the compression zone get 0.
                if (neutralAxisDepth < l)
                    TsList.Add((l - neutralAxisDepth) / neutralAxisDepth * fraction * EModAnchor * boltArea);
                else
                    TsList.Add(0.0);
            }
        }
        /// <summary>
        /// Berechnet den Bemessungswert der Verbundspannung fbd
        /// </summary>
        /// <param name="bondcondition">Verbundbedingung: 1 = maessiger Verbund</param>
        /// <returns>Bemessungswert der Verbundspannung</returns>
        public double GetFbd(int bondcondition)
        {
            double dFbd;
            // betaBed is 1 for good bond and becomes 0.7 only for bond code 1.
            double betaBed = 1.0;
            // eta2 is fixed at 1 here, so the bar diameter does not change fbd.
            double eta2 = 1.0;
            // The partial factor on bond is 1.2 for the EXTRAORDINARY load type and 1.5 for all
            // others, fire included.
            double gamma = activLoad.Type == ELoadType.EXTRAORDINARY ? 1.2 : 1.5;

            // Only code 1 reduces the bond, so any other code, including unexpected ones, keeps
            // 1.0.
            if (bondcondition == 1)
                betaBed = 0.7;
            // The two characters after the first are read as fck, so "C30/37" gives 30. A class
            // with three digits would be cut to two. This follows the current culture, which Start
            // copies to the worker thread.
            double _beton = double.Parse(Position.Basement.Concrete.Substring(1, 2));
            // fctm = 0.3·fck^(2/3). Example: 30 gives ≈ 2.90, fctk ≈ 2.03, and fbd = 2.25·2.03/1.5
            // ≈ 3.04. Poor bond (code 1) multiplies by 0.7, giving ≈ 2.13.
            double fctm = 0.3 * Math.Pow(_beton, 2.0 / 3.0);
            // The cap at 60 is applied after the power formula. It affects only the logarithmic
            // branch, where 80 gives 2.12·ln(7.8) ≈ 4.36.
            if (_beton > 60.0)
                _beton = 60.0;
            // Above C50 the logarithmic formula applies, with fck capped at 60. Example: 55 gives
            // 2.12·ln(7.3) ≈ 4.21.
            if (_beton > 50.0)
                fctm = 2.12 * Math.Log(1.0 + ((_beton + 8.0) / 10.0));
            // The characteristic tensile strength is taken as 0.7·fctm.
            double fctk = 0.7 * fctm;
            // The result is in N/mm². Example: fck 30 gives 2.25·2.028/1.5 ≈ 3.041.
            dFbd = (2.25 * betaBed * eta2 * fctk) / gamma;
            // The bond stress is rounded to three decimals before it is used, for example 3.0413
            // becomes 3.041.
            dFbd = Math.Round(dFbd, 3);
            return dFbd;

        }

        /// <summary>
        /// Berechnung des Stahlversagens von Befestigungsmitteln unter Zug
        /// </summary>
        /// <param name="anchor">Anker</param>
        /// <param name="ScrewStrengthClass">Schraubenklasse</param>
        /// <param name="results">Ergebnisse</param>
        /// <returns>Ausnutzung Neds/(NRks/GammaMs)</returns>
        public double SteelFailureOfFastener(IGarsarixAnchor anchor, string sType, string ScrewStrengthClass, IResults results)
        {
            if (results == null)
                throw new ArgumentNullException("results");

            // With no matching table row, NRks stays 0 and the factor stays 1.
            double dNRks = 0.0, dGammaMs = 1.0;
            // The thread designation of the anchor is the M key of both tables.
            string M = anchor.Thread;

            // In fire the resistance and factor come from the fire table, keyed by fire duration,
            // and no screw class is used.
            if (Position.Loads.ActiveLoad.Type == ELoadType.FIRE)
            {
                // The enum name of the duration is the FRD key, for example "R120" for
                // FireDuration.R120.
                string fireDuration = Position.Loads.ActiveLoad.Fireload.Duration.ToString();
                // The values go through SqlValue, so a quote in a key cannot end the literal
                // early.
                string query = "select * from TAB_F_Rks_fi where TYP = \"" + SqlValue(sType) + "\" AND M = \"" + SqlValue(M) + "\" AND FRD = \"" + SqlValue(fireDuration) + "\"";
                // Only the first returned row is used, even if several rows match.
                DataTable dt = ((IDataBaseConnection)DataBaseService).readDataTable(query, "TAB_F_Rks_fi");
                if (dt != null && dt.Rows.Count > 0)
                {
                    // The (double) cast unboxes the column. A column stored as another numeric
                    // type throws InvalidCastException.
                    dNRks = (double)dt.Rows[0]["F_Rks_fi"];
                    dGammaMs = (double)dt.Rows[0]["GammaMs_fi"];
                }
            }
            else
            {
                // Outside fire the key also includes the screw class, so a class that is missing
                // from the table leaves NRks at 0.
                string query = "select * from TAB_N_Rks where TYP = \"" + SqlValue(sType) + "\" AND M = \"" + SqlValue(M) + "\" AND Screw_Class = \"" + SqlValue(ScrewStrengthClass) + "\"";
                DataTable dt = ((IDataBaseConnection)DataBaseService).readDataTable(query, "TAB_N_Rks");
                if (dt != null && dt.Rows.Count > 0)
                {
                    // The characteristic tension resistance is read from the column named
                    // "N_Rk,s".
                    dNRks = (double)dt.Rows[0]["N_Rk,s"];
                    // Load type Dead uses GammaMs_Ex from the table, and other types use GammaMs.
                    dGammaMs = Position.Loads.ActiveLoad.Type == ELoadType.EXTRAORDINARY
                        ? (double) dt.Rows[0]["GammaMs_Ex"]
                        : (double) dt.Rows[0]["GammaMs"];
                }
            }
            // The check uses RSNedBoltMax from the results, as filled when the loads were
            // distributed.
            double Neds = results.RSNedBoltMax;
            // With no matching row NRks stays 0, so the ratio is infinite, or NaN when Neds is
            // zero.
            double betaN = Neds/(dNRks/dGammaMs);
            // Below the tolerance the check is not relevant, and Beta is not written, so VSTF.Beta
            // keeps any earlier value.
            if (Math.Abs(Neds) < TOLERANCE)
            {
                results.VSTF.Relevant = false;
                results.VSTF.NRks = dNRks;
                results.VSTF.GammaMs = dGammaMs;
            }
            else
            {
                // A negative Neds passes the tolerance test and gives a negative ratio, which no
                // limit rejects.
                results.VSTF.Relevant = true;
                results.VSTF.Neds = Neds;
                results.VSTF.NRks = dNRks;
                results.VSTF.GammaMs = dGammaMs;
                results.VSTF.Verification();
                results.VSTF.Beta = betaN;
            }
            // The ratio is returned even when not relevant. Example: Neds 20 with NRks 60 and γ
            // 1.5 gives 20/40 = 0.5.
            return betaN;
        }

        /// <summary>
        /// Berechnung des Herausziehens von Befestigungsmitteln
        /// </summary>
        /// <param name="anchor">Anker</param>
        /// <param name="sType">Anker-Plattentyp</param>
        /// <param name="dNRkp">Charakteristischer Widerstand gegen Herausziehen</param>
        /// <param name="results">Ergebnisse</param>
        /// <returns>Ausnutzung beta = Nedp/(NRkp/GammaM_p)</returns>
        public double PullOutFailureOfFastener(IGarsarixAnchor anchor, string sType, ref double dNRkp, IResults results)
        {
            // A null results object is rejected before any value is computed.
            if (results == null)
                throw new ArgumentNullException("results");

            // The partial factor is 1.2 for load type Dead and 1.5 otherwise. In fire it is 1.0.
            double dGammaM_p = activLoad.Type == ELoadType.EXTRAORDINARY ? 1.2 : 1.5, Psi_c = 1.0;
            // k8 is 7.5 for cracked concrete or fire and 10.5 otherwise. Example: uncracked, AH
            // 500 and fck 30 give 157.5 kN.
            double k8 = Position.Basement.IsCracked || Position.Loads.ActiveLoad.Type == ELoadType.FIRE ? 7.5 : 10.5;
            // NRk,p = k8·AH·fck in kN. Example: AH 500 mm², fck 30 and cracked concrete give
            // 7.5·500·30/1000 = 112.5 kN. The ref value is later scaled by Psi_c and passed to the
            // splitting check.
            dNRkp = k8 * anchor.AH * fckcyl / 1000;

            // The reduced value in fire is also what the ref parameter returns, so splitting uses
            // the fire-reduced pull-out resistance.
            if (Position.Loads.ActiveLoad.Type == ELoadType.FIRE)
            {
                // In fire the resistance is scaled by 0.2 for 120 minutes and by 0.25 otherwise.
                if (Position.Loads.ActiveLoad.Fireload.Duration == FireDuration.R120)
                    dNRkp = dNRkp * 0.2;
                else
                    dNRkp = dNRkp * 0.25;
                // In fire the partial factor is 1.0, so only the reduced resistance limits the
                // anchor.
                dGammaM_p = 1.0;
            }

            // Pull-out uses RSNedBoltMax as its load, the same value as the steel tension check.
            double Nedp = results.RSNedBoltMax;
            // Example: Nedp 20 kN with NRk,p 112.5 and γ 1.5 gives 20/75 ≈ 0.27.
            double betaN = Nedp/(dNRkp/dGammaM_p);

            // Psi_c and the other results are written only when pull-out is relevant. Callers
            // multiply by VPOF.Psi_c even when it is not written.
            if (Math.Abs(Nedp) < TOLERANCE)
                results.VPOF.Relevant = false;
            else
            {
                // Psi_c is written as the local value 1.0, so the caller's scaling by VPOF.Psi_c
                // does not change dNRkp on this path.
                results.VPOF.Relevant = true;
                results.VPOF.Nedp = Nedp;
                results.VPOF.NRkp = dNRkp;
                results.VPOF.Psi_c = Psi_c;
                results.VPOF.GammaMp = dGammaM_p;
                results.VPOF.Beta = betaN;
            }
            // The ratio is returned whether or not the check is relevant.
            return betaN;
        }

        /// <summary>
        /// Berechnung des Betonausbruchs unter Zug
        /// </summary>
        /// <param name="anchor">Anker</param>
        /// <param name="dNRkc_cp">Charakteristischer Widerstand des Befestigungsmittels</param>
        /// <param name="A_cN_cp">Projizierte Fläche des Ausbruchkörpers</param>
        /// <param name="s_crN">Ergebnis: charakteristischer Achsabstand des Befestigungsmittels</param>
        /// <param name="psi_ecn">Ergebnis: Faktor zur Berücksichtigung exzentrischer Lasten</param>
        /// <param name="results">Ergebnisse</param>
        /// <returns>Ausnutzung beta = Nedc/(NRkc/GammaM_c)</returns>
        public double ConcreteConeFailure(IGarsarixAnchor anchor, ref double dNRkc_cp, ref double A_cN_cp, ref double s_crN, ref double psi_ecn, IResults results)
        {
            if (results == null)
                throw new ArgumentNullException("results");

            // Zugkraft der Anker
            double Nedc = 0.0;
            // hef may be reduced below the anchor's value for members with three or more close
            // edges.
            double hef, GammaM_c, Psi_re_n, k1, C_cr_N;
            // Only positive entries, that is tensioned anchors, count. Example: [10, 5, −3] gives
            // Nedc = 15.
            for (int i = 0; i < results.RSNedList.Count; i++)
            {
                if (results.RSNedList[i] > 0)
                    Nedc += results.RSNedList[i];
            }

            // The partial factor is 1.2 for the EXTRAORDINARY load type and 1.5 otherwise. Fire
            // sets it to 1.0 further down.
            GammaM_c = activLoad.Type == ELoadType.EXTRAORDINARY ? 1.2 : 1.5;
            // psi_ecn is reset before use, so an earlier ref value does not enter the product.
            psi_ecn = 1.0;

            // Randabstand Ccr,N = 1,5 hef
            // Achsabstand Scr,N = 2*Ccr,N = 3 hef
            k1 = Position.Basement.IsCracked || Position.Loads.ActiveLoad.Type == ELoadType.FIRE ? 8.9 : 12.7;
            // Example: hef 100 gives s_cr,N 300 and c_cr,N 150 before any reduction.
            s_crN = 3 * anchor.Hef;
            C_cr_N = 1.5 * anchor.Hef;

            // These sorted lists of distinct rounded coordinates are built here but not read later
            // in this method.
            List<double> uniqueXs = new List<double>();
            List<double> uniqueYs = new List<double>();
            // The copy of the points is what the smax helper receives, so the geometry list is not
            // changed.
            List<Point> anchorPoints = new List<Point>(Position.Geometry.AnchorPts);

            for (int i = 0; i < Position.Geometry.AnchorPts.Count; i++)
            {
                if (!(uniqueXs.Contains(Math.Round(Position.Geometry.AnchorPts[i].X, 2, MidpointRounding.AwayFromZero))))
                    uniqueXs.Add(Math.Round(Position.Geometry.AnchorPts[i].X, 2, MidpointRounding.AwayFromZero));
                if (!(uniqueYs.Contains(Math.Round(Position.Geometry.AnchorPts[i].Y, 2, MidpointRounding.AwayFromZero))))
                    uniqueYs.Add(Math.Round(Position.Geometry.AnchorPts[i].Y, 2, MidpointRounding.AwayFromZero));
            }
            uniqueXs.Sort();
            uniqueYs.Sort();

            // These flags are kept as fields. SplittingFailure and GetAcNForAnchorInTension read
            // them, so this method must run before both.
            topEdgeC4 = (Position.Geometry.Edges & 4) == 4;
            // Edges is a bit mask: 1 left, 2 right, 4 top, 8 bottom. This mapping is the same in
            // every method that reads it.
            bottomEdgeC2 = (Position.Geometry.Edges & 8) == 8;
            leftEdgeC3 = (Position.Geometry.Edges & 1) == 1;
            rightEdgeC1 = (Position.Geometry.Edges & 2) == 2;

            // cminmax ends as the largest of the edge distances closer than c_cr,N, and count says
            // how many such edges there are.
            double cminmax = 0.0;
            int count = 0;
            // The first test assigns instead of taking a maximum. This gives the same result
            // because cminmax starts at 0.
            if (topEdgeC4 && Position.Geometry.C4[Linear.mm] < C_cr_N)
            {
                cminmax = Position.Geometry.C4[Linear.mm];
                count++;
            }
            if (bottomEdgeC2 && Position.Geometry.C2[Linear.mm] < C_cr_N)
            {
                cminmax = Math.Max(Position.Geometry.C2[Linear.mm], cminmax);
                count++;
            }
            if (leftEdgeC3 && Position.Geometry.C3[Linear.mm] < C_cr_N)
            {
                cminmax = Math.Max(Position.Geometry.C3[Linear.mm], cminmax);
                count++;
            }
            if (rightEdgeC1 && Position.Geometry.C1[Linear.mm] < C_cr_N)
            {
                cminmax = Math.Max(Position.Geometry.C1[Linear.mm], cminmax);
                count++;
            }
            // smax is computed with the edge flags just set, so the edge layout decides whether
            // the horizontal or the vertical spacing governs.
            double smax = GetSmaxOfAnchorGroupeInTension(anchorPoints, results);

            // With three or more edges closer than c_cr,N, a reduced hef is used: max(cmax/ccr,
            // smax/scr)·hef. Example: hef 150, ccr 225 and cmax 150 give hef' = 100.
            if (count >= 3)
            {
                // cminmax is capped at c_cr,N, so the reduced hef cannot exceed the anchor's hef.
                cminmax = Math.Min(cminmax, C_cr_N);
                hef = cminmax / C_cr_N * anchor.Hef;
                // For a group, the largest spacing can raise the reduced hef again. Example: hef
                // 150, smax 300 and s_cr 450 give 100.
                if (Position.Geometry.AnchorPts.Count > 1)
                {
                    smax = Math.Min(smax, s_crN);
                    hef = Math.Max(hef, smax / s_crN * anchor.Hef);
                }
                // Both critical distances follow the reduced hef, so the areas and the edge factor
                // below use it too.
                s_crN = 3.0 * hef;
                C_cr_N = 1.5 * hef;
            }
            else
                hef = anchor.Hef;
            // In fire the critical distances grow to 4·hef and 2·hef.
            if (Position.Loads.ActiveLoad.Type == ELoadType.FIRE)
            {
                // The fire enlargement replaces any reduction of the critical distances but keeps
                // the reduced hef.
                s_crN = 4.0 * hef;
                C_cr_N = 2.0 * hef;
            }

            // The area of one unaffected cone. Example: s_cr,N 300 gives 90 000 mm².
            double A_cN_cp0 = s_crN * s_crN;
            // beta stays 0 when the check is switched off below.
            double beta = 0.0;
            // The projected area is built from tensioned anchors only, with the edge flags set
            // above and the critical distances just fixed.
            double A_cN = GetAcNForAnchorInTension(C_cr_N, s_crN, results);
            // NRk,c0 = k1·√fck·hef^1.5 in kN. Example: cracked concrete, fck 25 and hef 100 give
            // 8.9·5·1000/1000 = 44.5 kN.
            double NRkc0 = k1 * Math.Sqrt(fckcyl) * Math.Pow(hef, 1.5) / 1000;

            // Im Brandfall wird N0Rkc abgemindert
            if (Position.Loads.ActiveLoad.Type == ELoadType.FIRE)
            {
                // In fire, hef/200 (or 0.8·hef/200 for 120 minutes) scales the value, never above
                // 1. Example: hef 100 gives 0.5.
                NRkc0 = Position.Loads.ActiveLoad.Fireload.Duration != FireDuration.R120 ? Math.Min((hef / 200.0) * NRkc0, NRkc0) // 30 und 60 Minuten
                    : Math.Min((0.8 * hef / 200.0) * NRkc0, NRkc0); // 120 Minuten
                // In fire the partial factor is 1.0 for the cone.
                GammaM_c = 1.0;
            }

            // c_min is the smallest existing edge distance, capped at c_cr,N. Sides without an
            // edge do not lower it.
            double c_min = rightEdgeC1 ? Math.Min(Position.Geometry.C1[Linear.mm], C_cr_N) : C_cr_N;
            c_min = bottomEdgeC2 ? Math.Min(Position.Geometry.C2[Linear.mm], c_min) : c_min;
            c_min = leftEdgeC3 ? Math.Min(Position.Geometry.C3[Linear.mm], c_min) : c_min;
            c_min = topEdgeC4 ? Math.Min(Position.Geometry.C4[Linear.mm], c_min) : c_min;
            // The edge factor is at most 1 because c_min is capped at c_cr,N. Example: c 75 with
            // c_cr 150 gives 0.85.
            double Psi_s_n = 0.7 + 0.3 * c_min / C_cr_N;

            // The length used for the surface reinforcement factor is capped at 100.
            double dL_e = anchor.Hef < 100.0 ? anchor.Hef : 100.0;

            // Any non-zero Reinforcement code applies the reduction. Only code 0 leaves the factor
            // at 1.
            if (Position.Basement.Reinforcement == 0)
                Psi_re_n = 1.0;
            else
            {
                // With surface reinforcement the factor is 0.5 + min(hef,100)/200, which lies
                // between 0.5 and 1.
                Psi_re_n = 0.5 + dL_e / 200;
            }
            // Example: eccentricity 50 with s_cr 300 gives 1/(1 + 100/300) = 0.75.
            double Psi_ec1_n = Math.Min(1 / (1 + 2 * (Math.Abs(results.RSeNx) / s_crN)), 1.0);
            double Psi_ec2_n = Math.Min(1 / (1 + 2 * (Math.Abs(results.RSeNy) / s_crN)), 1.0);
            // The product is also returned to the caller by ref, and pry-out later divides by it.
            psi_ecn = Psi_ec1_n * Psi_ec2_n;

            // Z1 is the distance between the results points RSRTFPt and RSRCFPt, and it only
            // enters Psi_m.
            double Z1 = Math.Sqrt(Math.Pow(results.RSRTFPt.X - results.RSRCFPt.X, 2) +
                Math.Pow(results.RSRTFPt.Y - results.RSRCFPt.Y, 2));
            double Psi_m = 1.0;
            // Any non-zero moment about x or y enables the Psi_m test, whatever its size.
            if ((Math.Abs(Position.Loads.ActiveLoad.Mx[PointMoment.kNm]) > 0) || Math.Abs(Position.Loads.ActiveLoad.My[PointMoment.kNm]) > 0)
            {
                // Psi_m applies only under a bending moment, with every edge at least 1.5·hef
                // away. The compression force must be at least 0.8 of the group tension, or the
                // ratio must be undefined, and the internal lever must be shorter than 1.5·hef.
                // Then Psi_m = max(1, 2 − z/(1.5·hef)).
                if (c_min >= 1.5 * anchor.Hef && !(Math.Abs(results.RSNedCon / results.RSNedGroup) < 0.8) &&
                    Z1 / anchor.Hef < 1.5)
                    Psi_m = Math.Max(1.0, 2 - (Z1 / (1.5 * anchor.Hef)));
            }

            // Example: NRk,c0 44.5 with an area ratio of 1.333 and all factors 1 gives 59.3 kN.
            // With Nedc 30 and γ 1.5 the ratio is 30/39.6 ≈ 0.76.
            double NRkc = NRkc0 * (A_cN / A_cN_cp0) * Psi_s_n * Psi_re_n * psi_ecn * Psi_m;

            // With tension reinforcement outside fire, the cone check is switched off and returns
            // 0. The reinforcement checks take its place.
            if ((!Position.Basement.IsSupplementaryReinforced || Position.Loads.ActiveLoad.Type == ELoadType.FIRE) && Nedc > 0)
            {
                // The outer test only needs Nedc > 0, so a tension smaller than the tolerance
                // still reaches the inner branch and is marked not relevant.
                beta = Nedc / (NRkc / GammaM_c);
                if (Math.Abs(Nedc) < TOLERANCE)
                {
                    results.VCCF.Relevant = false;
                    results.VCCF.NRkc0 = NRkc0;
                    results.VCCF.A_cN = A_cN;
                    results.VCCF.A_cN0 = A_cN_cp0;
                    results.VCCF.C_crN = C_cr_N;
                    results.VCCF.S_crN = s_crN;
                    results.VCCF.Cmin = c_min;
                    results.VCCF.Hef = hef;
                    results.VCCF.K_cr = k1;
                    results.VCCF.Psi_ren = Psi_re_n;
                    results.VCCF.Psi_sn = Psi_s_n;
                }
                else
                {
                    results.VCCF.Relevant = true;
                    results.VCCF.Nedc = Nedc;
                    results.VCCF.NRkc = NRkc;
                    results.VCCF.NRkc0 = NRkc0;
                    results.VCCF.GammaMc = GammaM_c;
                    results.VCCF.A_cN = A_cN;
                    results.VCCF.A_cN0 = A_cN_cp0;
                    results.VCCF.C_crN = C_cr_N;
                    results.VCCF.S_crN = s_crN;
                    results.VCCF.Cmin = c_min;
                    // The eccentricity recorded is the x value when it is non-zero, and otherwise
                    // the y value.
                    results.VCCF.EcN = ((Math.Abs(results.RSeNx) > 0) ? Math.Abs(results.RSeNx) : Math.Abs(results.RSeNy));
                    results.VCCF.Hef = hef;
                    results.VCCF.K_cr = k1;
                    results.VCCF.Psi_ecn = psi_ecn;
                    results.VCCF.Psi_ren = Psi_re_n;
                    results.VCCF.Psi_sn = Psi_s_n;
                    results.VCCF.Psi_mn = Psi_m;
                    results.VCCF.Beta = beta;
                }
            }
            else
            {
                // When the check is off, the cone data are still recorded for display, but Beta
                // and Nedc are not written.
                results.VCCF.Relevant = false;
                results.VCCF.NRkc0 = NRkc0;
                results.VCCF.A_cN = A_cN;
                results.VCCF.A_cN0 = A_cN_cp0;
                results.VCCF.C_crN = C_cr_N;
                results.VCCF.S_crN = s_crN;
                results.VCCF.Cmin = c_min;
                results.VCCF.Hef = hef;
                results.VCCF.K_cr = k1;
                results.VCCF.Psi_ren = Psi_re_n;
                results.VCCF.Psi_sn = Psi_s_n;
            }
            // Without tension, or with tension reinforcement outside fire, this returns 0.
            return beta;
        }

        /// <summary>
        /// Berechnung des Spaltversagens
        /// </summary>
        /// <param name="anchor">Anker</param>
        /// <param name="dNRkp">Referenzwert des charakteristischen Widerstands</param>
        /// <param name="results">Ergebnisse</param>
        /// <returns>Ausnutzung beta= Ned,sp/(NRksp/GammaM_sp)</returns>
        public double SplittingFailure(IGarsarixAnchor anchor, double dNRkp, IResults results)
        {
            if (results == null)
                throw new ArgumentNullException("results");

            // betaN stays 0 whenever the check is skipped.
            double betaN = 0.0, GammaM_sp, s_crsp, C_crsp, C_crsp_group;
            double k0;

            // The whole check is skipped for cracked concrete with splitting reinforcement, and 0
            // is returned.
            if (!(Position.Basement.IsSplittingReinforced && Position.Basement.IsCracked))
            {
            // The partial factor is 1.2 for the EXTRAORDINARY load type and 1.5 for all others,
            // fire included.
            GammaM_sp = activLoad.Type == ELoadType.EXTRAORDINARY ? 1.2 : 1.5;

            // c_cr,sp = 1.5·hef, and groups use 1.2 times that. Example: hef 100 gives 150, or 180
            // for a group.
            s_crsp = 3 * anchor.Hef;
            C_crsp = 1.5 * anchor.Hef;
            // r0 plays the role of hef in this check, and it is reduced like hef in the cone
            // check.
            double r0 = anchor.Hef;
            C_crsp_group = C_crsp;
            // A group uses the larger distance, so its anchors count as near an edge sooner than a
            // single anchor does.
            if (Position.Geometry.AnchorPts.Count > 1)
                C_crsp_group = 1.2 * C_crsp_group;

            double Cmin = rightEdgeC1 ? Math.Min(Position.Geometry.C1[Linear.mm], C_crsp_group) : C_crsp_group;
            Cmin = bottomEdgeC2 ? Math.Min(Position.Geometry.C2[Linear.mm], Cmin) : Cmin;
            Cmin = leftEdgeC3 ? Math.Min(Position.Geometry.C3[Linear.mm], Cmin) : Cmin;
            Cmin = topEdgeC4 ? Math.Min(Position.Geometry.C4[Linear.mm], Cmin) : Cmin;

            // The count of close edges is taken against the single-anchor distance c_cr,sp, not
            // the group value.
            int count = 0;
            double cminmax = 0.0;
            if (topEdgeC4 && Position.Geometry.C4[Linear.mm] < C_crsp)
            {
                cminmax = Position.Geometry.C4[Linear.mm];
                count++;
            }
            if (bottomEdgeC2 && Position.Geometry.C2[Linear.mm] < C_crsp)
            {
                cminmax = Math.Max(Position.Geometry.C2[Linear.mm], cminmax);
                count++;
            }
            if (leftEdgeC3 && Position.Geometry.C3[Linear.mm] < C_crsp)
            {
                cminmax = Math.Max(Position.Geometry.C3[Linear.mm], cminmax);
                count++;
            }
            if (rightEdgeC1 && Position.Geometry.C1[Linear.mm] < C_crsp)
            {
                cminmax = Math.Max(Position.Geometry.C1[Linear.mm], cminmax);
                count++;
            }
    
            List<double> uniqueXs = new List<double>();
            List<double> uniqueYs = new List<double>();
            List<Point> anchorPoints = new List<Point>(Position.Geometry.AnchorPts);

            for (int i = 0; i < Position.Geometry.AnchorPts.Count; i++)
            {
                if (!(uniqueXs.Contains(Math.Round(Position.Geometry.AnchorPts[i].X, 2, MidpointRounding.AwayFromZero))))
                    uniqueXs.Add(Math.Round(Position.Geometry.AnchorPts[i].X, 2, MidpointRounding.AwayFromZero));
                if (!(uniqueYs.Contains(Math.Round(Position.Geometry.AnchorPts[i].Y, 2, MidpointRounding.AwayFromZero))))
                    uniqueYs.Add(Math.Round(Position.Geometry.AnchorPts[i].Y, 2, MidpointRounding.AwayFromZero));
            }
            uniqueXs.Sort();
            uniqueYs.Sort();

            // These are the numbers of distinct columns and rows after rounding to two decimals.
            int numCols = uniqueXs.Count;
            int numRows = uniqueYs.Count;

            // The outer bounds of the member are placed at the given edge distances, or at c_cr,sp
            // from the outer rows where there is no edge. This line needs at least one anchor
            // point.
            double leftBound = uniqueXs[0] - (leftEdgeC3
                ? Position.Geometry.C3[Linear.mm]
                : C_crsp_group);
            // Example: anchors at x 0 and 200, hef 100, a left edge of 60 and no right edge. The
            // bounds are −60 and 380, using the group distance 180.
            double rightBound = uniqueXs[numCols - 1] + (rightEdgeC1
                ? Position.Geometry.C1[Linear.mm]
                : C_crsp_group);

            double topBound = uniqueYs[0] - (topEdgeC4
                ? Position.Geometry.C4[Linear.mm]
                : C_crsp_group);
            double bottomBound = uniqueYs[numRows - 1] + (bottomEdgeC2
                ? Position.Geometry.C2[Linear.mm]
                : C_crsp_group);

            // Kleinster Abstand der gezogenen Anker zu den Raendern
            double Evc1 = C_crsp_group;
            // Each distance starts at the group distance, so sides without an edge or a tensioned
            // anchor end at that value.
            double Evc2 = C_crsp_group;
            double Evc3 = C_crsp_group;
            double Evc4 = C_crsp_group;

            // Only tensioned anchors decide the smallest edge distance. RSNedList must be aligned
            // with the anchor points.
            for (int i = 0; i < anchorPoints.Count; i++)
            {
                // Compressed or unloaded anchors are left out, so only tensioned anchors can make
                // splitting relevant.
                if (results.RSNedList[i] <= 0)
                    continue;
                Evc1 = Math.Min(Evc1, Math.Abs(anchorPoints[i].X - rightBound));
                Evc2 = Math.Min(Evc2, Math.Abs(anchorPoints[i].Y - bottomBound));
                Evc3 = Math.Min(Evc3, Math.Abs(anchorPoints[i].X - leftBound));
                Evc4 = Math.Min(Evc4, Math.Abs(anchorPoints[i].Y - topBound));
            }

            // Continuing the example: the anchor at x 0 is 60 from the left bound, so Cmin is 60.
            Cmin = Math.Min(Evc1, C_crsp_group);
            Cmin = Math.Min(Evc2, Cmin);
            Cmin = Math.Min(Evc3, Cmin);
            Cmin = Math.Min(Evc4, Cmin);


            // Splitting is checked only if some tensioned anchor lies closer than c_cr,sp to a
            // bound. For T_FIXX, T_FIXXUP and TWS it is also checked when the member is thinner
            // than 2·hef.
            if (C_crsp_group - Cmin > TOLERANCE || ((anchor.AnchorType == EAnchorType.TFIXX_GV || anchor.AnchorType == EAnchorType.TFIXX_A4 || anchor.AnchorType == EAnchorType.TWS_GV) && Position.Basement.Thickness[Linear.mm] < 2 * anchor.Hef))
            {
                // smax comes from tensioned anchors and only matters when three or more edges are
                // close.
                double smax = GetSmaxOfAnchorGroupeInTension(anchorPoints, results);
                if (count >= 3)
                {
                    // The reduction works as in the cone check, with the splitting distances in
                    // place of the cone ones.
                    cminmax = Math.Min(cminmax, C_crsp);
                    r0 = cminmax / C_crsp * anchor.Hef;
                    if (Position.Geometry.AnchorPts.Count > 1)
                    {
                        smax = Math.Min(smax, s_crsp);
                        r0 = Math.Max(r0, smax / s_crsp * anchor.Hef);
                    }
                    s_crsp = 3.0 * r0;
                    C_crsp = 1.5 * r0;
                }
                else
                    r0 = anchor.Hef;

                // The reference area uses s_cr,sp, possibly reduced, not the larger group
                // distance.
                double A_cN_cp0 = s_crsp * s_crsp;
   
                // The projected area uses the same edge flags and tensioned anchors as the cone
                // area, but with the splitting distances.
                double A_cN_cp = GetAcNForAnchorInTension(C_crsp, s_crsp, results);

                // k0 is 8.9 for cracked concrete or fire and 12.7 otherwise, as for the cone.
                k0 = Position.Basement.IsCracked || Position.Loads.ActiveLoad.Type == ELoadType.FIRE ? 8.9 : 12.7;

                // Example: cracked concrete, fck 25 and r0 100 give 44.5 kN.
                double NRk0 = k0 * Math.Sqrt(fckcyl) * Math.Pow(r0, 1.5) / 1000;

                // The basic splitting resistance is the smaller of the pull-out value passed in
                // and the cone value for hef.
                double NorRkc0 = Math.Min(dNRkp, NRk0); // N0RKp

                // Cmin comes from the group distances, and the factor is capped at 1. Example:
                // Cmin 60 with c_cr,sp 150 gives 0.82.
                double dPsi_s_n = Math.Min(1.0, 0.7 + 0.3 * Cmin / C_crsp);

                double Psi_re_n;
                if (Position.Basement.Reinforcement == 0)
                    Psi_re_n = 1.0;
                else
                {
                    // Unlike the cone check, the full hef is used here, capped so the factor stays
                    // at most 1. Example: hef 60 gives 0.8.
                    Psi_re_n = Math.Min(0.5 + anchor.Hef / 200, 1.0);
                }

                // The eccentricity factors use the tension eccentricities and s_cr,sp as the
                // reference.
                double Psi_ec1_n = Math.Min(1 / (1 + 2 * (Math.Abs(results.RSeNx) / s_crsp)), 1.0);
                double Psi_ec2_n = Math.Min(1 / (1 + 2 * (Math.Abs(results.RSeNy) / s_crsp)), 1.0);
                double Psi_ecn_ = Psi_ec1_n * Psi_ec2_n;

                // hmin is the nominal depth plus cover, or 2·hef for the T-FIXX and TWS types,
                // matching the thickness condition above.
                double hmin = anchor.Hnom + Position.Basement.Cnom[Linear.mm];
                if (anchor.AnchorType == EAnchorType.TFIXX_GV || anchor.AnchorType == EAnchorType.TFIXX_A4 || anchor.AnchorType == EAnchorType.TWS_GV)
                    hmin = 2 * anchor.Hef;
                // The member thickness limits the thickness factor through (h/hmin)^(2/3).
                double h = Position.Basement.Thickness[Linear.mm];

                // The thickness factor is clamped to between 1 and min((h/hmin)^(2/3), 2).
                // Example: c 100, hef 100 and hmin 200 give (250/200)^(2/3) ≈ 1.16.
                double Psi_hsp = Math.Max(1.0, Math.Pow((1.5 * Cmin + anchor.Hef) / hmin, 2.0 / 3.0));
                Psi_hsp = Math.Min(Math.Pow(h / hmin, 2.0 / 3.0), Psi_hsp);
                Psi_hsp = Math.Min(2.0, Psi_hsp);
                // Every factor multiplies the smaller of the pull-out and cone reference values.
                double dNRkc_sp = NorRkc0 * (A_cN_cp / A_cN_cp0) * dPsi_s_n * Psi_re_n * Psi_ecn_ * Psi_hsp;

                // The splitting load is the sum of all tensions, the same total as Nedc in the
                // cone check.
                double NedspGroup = 0;
                for (int i = 0; i < results.RSNedList.Count; i++)
                {
                    if (results.RSNedList[i] > 0)
                        NedspGroup += results.RSNedList[i];
                }
                // Example: total tension 30 with NRk,sp 40 and γ 1.5 gives 30/26.7 ≈ 1.13.
                betaN = NedspGroup / (dNRkc_sp / GammaM_sp);

                if ((Math.Abs(NedspGroup) < TOLERANCE))
                    results.VSPF.Relevant = false;
                else
                {
                    results.VSPF.Relevant = true;
                    results.VSPF.Nedsp = NedspGroup;
                    results.VSPF.NRksp = dNRkc_sp;
                    results.VSPF.NRk0 = NorRkc0;
                    results.VSPF.GammaMsp = GammaM_sp;
                    results.VSPF.A_cN = A_cN_cp;
                    results.VSPF.A_cN0 = A_cN_cp0;
                    results.VSPF.Hef = r0;
                    results.VSPF.C_crsp = C_crsp;
                    results.VSPF.S_crsp = s_crsp;
                    results.VSPF.Psi_ecn = Psi_ecn_;
                    results.VSPF.Psi_ren = Psi_re_n;
                    results.VSPF.Psi_sn = dPsi_s_n;
                    results.VSPF.Psi_hsp = Psi_hsp;
                    results.VSPF.Beta = betaN;
                }
            }
            else
            {
                // Not relevant because no tensioned anchor is close to a bound. r0 and c_cr,sp are
                // still recorded.
                results.VSPF.Relevant = false;
                results.VSPF.Hef = r0;
                results.VSPF.C_crsp = C_crsp;
            }
            }
            else
            {
                // The skipped case records nothing but the relevance flag.
                results.VSPF.Relevant = false;
            }
            // 0 is returned whenever splitting was skipped.
            return betaN;
        }

        /// <summary>
        /// Berechnung des Herausbrechen von Anker mit Kopfbolzen
        /// </summary>
        /// <param name="anchor">Anker</param>
        /// <param name="results">Ergebnisse</param>
        /// <returns>Maximale Ausnutzung beta</returns>
        public double BlowOutFailure(IGarsarixAnchor anchor, IResults results)
        {
            if (results == null)
                throw new ArgumentNullException("results");

            // betaN keeps the largest ratio over the four edges.
            double betaN = 0.0;

            double hef = anchor.Hef;

            // The flags are set from the Edges bit mask: 1 left (C3), 2 right (C1), 4 top (C4), 8
            // bottom (C2). Later checks read these fields, so the order of calls matters.
            topEdgeC4 = (Position.Geometry.Edges & 4) == 4;
            bottomEdgeC2 = (Position.Geometry.Edges & 8) == 8;
            leftEdgeC3 = (Position.Geometry.Edges & 1) == 1;
            rightEdgeC1 = (Position.Geometry.Edges & 2) == 2;
            // These hold the values of whichever edge block runs last, and each block sets them
            // before use.
            double NRkcb0, Psi_snb, Psi_gnb, Psi_ecnb;
            // An absent edge gets MaxValue, so Math.Min over side distances ignores it.
            double C1 = rightEdgeC1 ? Position.Geometry.C1[Linear.mm] : double.MaxValue;
            double C2 = bottomEdgeC2 ? Position.Geometry.C2[Linear.mm] : double.MaxValue;
            double C3 = leftEdgeC3 ? Position.Geometry.C3[Linear.mm] : double.MaxValue;
            double C4 = topEdgeC4 ? Position.Geometry.C4[Linear.mm] : double.MaxValue;

            // N_Cb1..4 hold each edge's reference area (4·c)². SumA_cN1..4 accumulate the tension
            // of the anchors along that edge.
            double N_Cb1 = 0.0, N_Cb2 = 0.0, N_Cb3 = 0.0, N_Cb4 = 0.0;
            double SumA_cN1 = 0.0, SumA_cN2 = 0.0, SumA_cN3 = 0.0, SumA_cN4 = 0.0;
            int C1count = 0, C2count = 0, C3count = 0, C4count = 0;
            // h2 is the member depth beyond the head level, thickness minus hef. The breakout
            // depth uses at most 2·c of it.
            double h2 = Position.Basement.Thickness[Linear.mm] - anchor.Hef;
            // The breakout depth is 2·c plus the concrete below the head, limited to 2·c. The
            // width along the edge comes from Spmax.
            double ccone1 = rightEdgeC1 ? (2 * C1 + Math.Min(h2, 2 * C1)) : double.MaxValue;
            // Example: c 40 and h2 200 give 80 + min(200, 80) = 160.
            double ccone2 = bottomEdgeC2 ? (2 * C2 + Math.Min(h2, 2 * C2)) : double.MaxValue;
            double ccone3 = leftEdgeC3 ? (2 * C3 + Math.Min(h2, 2 * C3)) : double.MaxValue;
            double ccone4 = topEdgeC4 ? (2 * C4 + Math.Min(h2, 2 * C4)) : double.MaxValue;
            
            double AH = anchor.AH;
        
            // For each edge, spacing holds the largest gap between neighbouring anchors along it,
            // and Spmax the summed width of the breakout body.
            double spacingC1 = 0.0, spacingC2 = 0.0, spacingC3 = 0.0, spacingC4 = 0.0, Spmaxc1 = 0.0, Spmaxc2 = 0.0, Spmaxc3 = 0.0, Spmaxc4 = 0.0;

            List<double> uniqueXs = new List<double>();
            List<double> uniqueYs = new List<double>();
            List<Point> anchorPoints = new List<Point>(Position.Geometry.AnchorPts);

            for (int i = 0; i < Position.Geometry.AnchorPts.Count; i++)
            {
                if (!(uniqueXs.Contains(Math.Round(Position.Geometry.AnchorPts[i].X, 2, MidpointRounding.AwayFromZero))))
                    uniqueXs.Add(Math.Round(Position.Geometry.AnchorPts[i].X, 2, MidpointRounding.AwayFromZero));
                if (!(uniqueYs.Contains(Math.Round(Position.Geometry.AnchorPts[i].Y, 2, MidpointRounding.AwayFromZero))))
                    uniqueYs.Add(Math.Round(Position.Geometry.AnchorPts[i].Y, 2, MidpointRounding.AwayFromZero));
            }
            uniqueXs.Sort();
            uniqueYs.Sort();

            // This copy shrinks together with anchorPoints, so index k stays aligned between them.
            List<double> TempNedList = new List<double>(results.RSNedList);

            // The grid is walked by column and then by row. Each cell is matched to at most one
            // anchor, which is then removed.
            for (int i = 0; i < uniqueXs.Count; i++)
            {
                for (int j = 0; j < uniqueYs.Count; j++)
                {
                    for (int k = 0; k < anchorPoints.Count; k++)
                    {

                        // Only tensioned anchors count. An anchor is dropped from both lists
                        // together once matched, which keeps their indices aligned.
                        if (TempNedList[k] <= 0)
                            continue;
                        // Anchors are matched to the rounded grid coordinates within
                        // CalculationBase.epsilon.
                        if (Math.Abs(anchorPoints[k].X - uniqueXs[i]) < CalculationBase.epsilon && Math.Abs(anchorPoints[k].Y - uniqueYs[j]) < CalculationBase.epsilon)
                        {
                            // linker Rand
                            if (i == 0 && (leftEdgeC3 && C3 < 0.5 * hef))
                            {
                                SumA_cN3 += TempNedList[k];
                                C3count++;
                                // Example: c 40 with no top edge and rows at 0 and 100. The first
                                // anchor adds 80 + min(80, 50) = 130 and the last adds 50 + 80 =
                                // 130, so the width is 260.
                                if (j == 0)
                                {
                                    Spmaxc3 += Math.Min(2 * C3, topEdgeC4 ? C4 : 2 * C3);

                                    // A single-row column adds its full reach on both sides,
                                    // limited by any bottom edge.
                                    if (uniqueYs.Count > j + 1)
                                        Spmaxc3 += Math.Min(2 * C3, (uniqueYs[j + 1] - uniqueYs[j]) / 2);
                                    else
                                        Spmaxc3 += Math.Min(2 * C3, bottomEdgeC2 ? C2 : 2 * C3);
                                }
                                else if (j == uniqueYs.Count - 1)
                                {
                                    Spmaxc3 += Math.Min(2 * C3, (uniqueYs[j] - uniqueYs[j - 1]) / 2);
                                    Spmaxc3 += Math.Min(2 * C3, bottomEdgeC2 ? C2 : 2 * C3);
                                }
                                else
                                {
                                    Spmaxc3 += Math.Min(2 * C3, (uniqueYs[j] - uniqueYs[j - 1]) / 2);
                                    Spmaxc3 += Math.Min(2 * C3, (uniqueYs[j + 1] - uniqueYs[j]) / 2);
                                }

                                // Only gaps to the previous row are counted, so the first row adds
                                // no spacing.
                                spacingC3 = (j > 0 && j < uniqueYs.Count) ? Math.Max(uniqueYs[j] - uniqueYs[j - 1], spacingC3) : spacingC3;
                                // The reference area is the same for every anchor on this edge.
                                // Assigning it again on each match changes nothing.
                                N_Cb3 = Math.Pow(4.0 * C3, 2.0);
                            }
                            // rechter Rand
                            if (i == uniqueXs.Count - 1 && (rightEdgeC1 && C1 < 0.5 * hef))
                            {
                                // The right column mirrors the left one, with C1 and the right
                                // edge flag.
                                SumA_cN1 += TempNedList[k];
                                C1count++;
                                if (j == 0)
                                {
                                    Spmaxc1 += Math.Min(2 * C1, topEdgeC4 ? C4 : 2 * C1);
                                    if (uniqueYs.Count > j + 1)
                                        Spmaxc1 += Math.Min(2 * C1, (uniqueYs[j + 1] - uniqueYs[j]) / 2);
                                    else
                                        Spmaxc1 += Math.Min(2 * C1, bottomEdgeC2 ? C2 : 2 * C1);
                                }
                                else if (j == uniqueYs.Count - 1)
                                {
                                    Spmaxc1 += Math.Min(2 * C1, (uniqueYs[j] - uniqueYs[j - 1]) / 2);
                                    Spmaxc1 += Math.Min(2 * C1, bottomEdgeC2 ? C2 : 2 * C1);
                                }
                                else
                                {
                                    Spmaxc1 += Math.Min(2 * C1, (uniqueYs[j] - uniqueYs[j - 1]) / 2);
                                    Spmaxc1 += Math.Min(2 * C1, (uniqueYs[j + 1] - uniqueYs[j]) / 2);
                                }
                                spacingC1 = (j > 0 && j < uniqueYs.Count) ? Math.Max(uniqueYs[j] - uniqueYs[j - 1], spacingC1) : spacingC1;
                                N_Cb1 = Math.Pow(4.0 * C1, 2.0);
                            }
                            // oberer Rand
                            if (j == 0 && (topEdgeC4 && C4 < 0.5 * hef))
                            {
                                // Top and bottom edges sum along the columns instead of the rows,
                                // and use the side edges C3 and C1 as their limits.
                                SumA_cN4 += TempNedList[k];
                                C4count++;
                                if (i == 0)
                                {
                                    Spmaxc4 += Math.Min(2 * C4, leftEdgeC3 ? C3 : 2 * C4);

                                    if (uniqueXs.Count > i + 1)
                                        Spmaxc4 += Math.Min(2 * C4, (uniqueXs[i + 1] - uniqueXs[i]) / 2);
                                    else
                                        Spmaxc4 += Math.Min(2 * C4, rightEdgeC1 ? C1 : 2 * C4);
                                }
                                else if (i == uniqueXs.Count - 1)
                                {
                                    Spmaxc4 += Math.Min(2 * C4, (uniqueXs[i] - uniqueXs[i - 1]) / 2);
                                    Spmaxc4 += Math.Min(2 * C4, rightEdgeC1 ? C1 : 2 * C4);
                                }
                                else
                                {
                                    Spmaxc4 += Math.Min(2 * C4, (uniqueXs[i] - uniqueXs[i - 1]) / 2);
                                    Spmaxc4 += Math.Min(2 * C4, (uniqueXs[i + 1] - uniqueXs[i]) / 2);
                                }
                                spacingC4 = (i > 0 && i < uniqueXs.Count) ? Math.Max(uniqueXs[i] - uniqueXs[i - 1], spacingC4) : spacingC4;
                                N_Cb4 = Math.Pow(4.0 * C4, 2.0);
                            }
                            // unterer Rand
                            if (j == uniqueYs.Count - 1 && (bottomEdgeC2 && C2 < 0.5 * hef))
                            {
                                SumA_cN2 += TempNedList[k];
                                C2count++;
                                if (i == 0)
                                {
                                    Spmaxc2 += Math.Min(2 * C2, leftEdgeC3 ? C3 : 2 * C2);
                                    if (uniqueXs.Count > i + 1)
                                        Spmaxc2 += Math.Min(2 * C2, (uniqueXs[i + 1] - uniqueXs[i]) / 2);
                                    else
                                        Spmaxc2 +=  Math.Min(2 * C2, rightEdgeC1 ? C1 : 2 * C2);
                                }
                                else if (i == uniqueXs.Count - 1)
                                {
                                    Spmaxc2 += Math.Min(2 * C2, (uniqueXs[i] - uniqueXs[i - 1]) / 2);
                                    Spmaxc2 +=  Math.Min(2 * C2, rightEdgeC1 ? C1 : 2 * C2);
                                }
                                else
                                {
                                    Spmaxc2 += Math.Min(2 * C2, (uniqueXs[i] - uniqueXs[i - 1]) / 2);
                                    Spmaxc2 += Math.Min(2 * C2, (uniqueXs[i + 1] - uniqueXs[i]) / 2);
                                }
                                spacingC2 = (i > 0 && i < uniqueXs.Count) ? Math.Max(uniqueXs[i] - uniqueXs[i - 1], spacingC2) : spacingC2;
                                N_Cb2 = Math.Pow(4.0 * C2, 2.0);
                            }
                            // The matched anchor is removed so it cannot match another cell. The
                            // break then goes on to the next cell.
                            anchorPoints.RemoveAt(k);
                            TempNedList.RemoveAt(k);
                            break;
                        }
                    }
                }
            }
                
             
            // The partial factor is 1.2 for the EXTRAORDINARY load type and 1.5 otherwise. It is
            // not changed for fire here.
            double gammaM_c = activLoad.Type == ELoadType.EXTRAORDINARY ? 1.2 : 1.5;

            // The flag stays false unless some edge block records a tension above the tolerance.
            results.VBOF.Relevant = false;

            // This k8 of 8.7 or 12.2 belongs to blow-out and differs from the pull-out factor with
            // the same name.
            double k8 = Position.Basement.IsCracked ? 8.7 : 12.2;
            // The uncracked factor is fixed at 1, so the crack state enters only through k8.
            double Psi_ucr_n = 1.0;

            #region "rightEdgeC1"
            // An edge is checked only if it exists, lies closer than 0.5·hef and carries summed
            // tension.
            if ((rightEdgeC1) && (C1 < 0.5 * hef) && (SumA_cN1 > 0))
            {
                // NRk,cb0 = k·c·√AH·√fck in kN. Example: c 40, AH 400, fck 25 and cracked concrete
                // give 8.7·40·20·5/1000 ≈ 34.8 kN.
                NRkcb0 = k8 * C1 * Math.Sqrt(AH) * Math.Sqrt(fckcyl) / 1000.0;
                // Example: width 260 and depth 160 give 41 600 against a reference of (4·40)² = 25
                // 600, a ratio of about 1.63.
                double A_cN = Spmaxc1 * ccone1;
                // Absent edges hold MaxValue, so Math.Min picks the one existing side edge.
                // Example: C4 60 with c 40 gives 0.7 + 0.3·60/80 = 0.925.
                double cSide = (bottomEdgeC2 || topEdgeC4) ? Math.Min(C2, C4) : 2.0 * C1;
                Psi_snb = Math.Min(0.7 + 0.3 * cSide / (2.0 * C1), 1.0);
                // The spacing is capped at 4·c, so the group factor cannot fall below 1 from a
                // large spacing.
                spacingC1 = Math.Min(spacingC1, 4.0 * C1);
                // This is the group factor. Example: 2 anchors 80 apart with c 40 give 1.414 −
                // 0.414·0.5 ≈ 1.21. Values below 1 are raised to 1.
                Psi_gnb = Math.Sqrt(C1count) + (1.0 - Math.Sqrt(C1count)) * spacingC1 / (4.0 * C1);
                if (Psi_gnb < 1.0)
                    Psi_gnb = 1.0;

                // The eccentricity factors use 4·c as the reference length. Example: e 20 with c
                // 40 gives 1/(1 + 40/160) = 0.8.
                double Psi_ecn1b = 1.0 / (1.0 + 2.0 * Math.Abs(results.RSeNx) / (4.0 * C1));
                double Psi_ecn2b = 1.0 / (1.0 + 2.0 * Math.Abs(results.RSeNy) / (4.0 * C1));
                Psi_ecnb = Psi_ecn1b * Psi_ecn2b;

                // A0 is (4·c)². Example: c 40 gives 25 600 mm².
                double NRkcb1 = NRkcb0 * (A_cN / N_Cb1) * Psi_snb * Psi_gnb * Psi_ecnb * Psi_ucr_n;

                // betaN keeps the larger of this edge's ratio and any edge checked before.
                betaN = Math.Max(betaN, SumA_cN1 / (NRkcb1 / gammaM_c));
                // Slot 0 holds the right edge, 1 the bottom, 2 the left and 3 the top.
                if (Math.Abs(SumA_cN1) > TOLERANCE)
                {
                    results.VBOF.Relevant = true;
                    results.VBOF.Nedcb[0] = SumA_cN1;
                    results.VBOF.NRkcb[0] = NRkcb1;
                    results.VBOF.NRkcb0[0] = NRkcb0;
                    results.VBOF.GammaMc = gammaM_c;
                    results.VBOF.A_cN[0] = A_cN;
                    results.VBOF.A_cN0[0] = N_Cb1;
                    results.VBOF.Psi_ecnb[0] = Psi_ecnb;
                    results.VBOF.Psi_gnb[0] = Psi_gnb;
                    results.VBOF.Psi_snb[0] = Psi_snb;
                    results.VBOF.Psi_ucrn[0] = k8;
                    results.VBOF.Beta[0] = SumA_cN1 / (NRkcb1 / gammaM_c);
                }
            }
            #endregion
            #region "bottomEdgeC2"
            // The bottom edge mirrors the right one, sums along the columns, and writes slot 1.
            if ((bottomEdgeC2) && (C2 < 0.5 * hef) && (SumA_cN2 > 0))
            {
                NRkcb0 = k8 * C2 * Math.Sqrt(AH) * Math.Sqrt(fckcyl) / 1000.0;
                double A_cN = Spmaxc2 * ccone2;
                // The side edges for the bottom edge are left and right. Absent ones are MaxValue
                // and drop out of Math.Min.
                double cSide = (leftEdgeC3 || rightEdgeC1) ? Math.Min(C1, C3) : 2.0 * C2;
                Psi_snb = Math.Min(0.7 + 0.3 * cSide / (2.0 * C2), 1.0);
                spacingC2 = Math.Min(spacingC2, 4.0 * C2);
                Psi_gnb = Math.Sqrt(C2count) + (1.0 - Math.Sqrt(C2count)) * spacingC2 / (4.0 * C2);
                if (Psi_gnb < 1.0)
                    Psi_gnb = 1.0;

                double Psi_ecn1b = 1.0 / (1.0 + 2.0 * Math.Abs(results.RSeNx) / (4.0 * C2));
                double Psi_ecn2b = 1.0 / (1.0 + 2.0 * Math.Abs(results.RSeNy) / (4.0 * C2));
                Psi_ecnb = Psi_ecn1b * Psi_ecn2b;

                double NRkcb2 = NRkcb0 * (A_cN / N_Cb2) * Psi_snb * Psi_gnb * Psi_ecnb * Psi_ucr_n;

                betaN = Math.Max(betaN, SumA_cN2 / (NRkcb2 / gammaM_c));
                if (Math.Abs(SumA_cN2) > TOLERANCE)
                {
                    results.VBOF.Relevant = true;
                    results.VBOF.Nedcb[1] = SumA_cN2;
                    results.VBOF.NRkcb[1] = NRkcb2;
                    results.VBOF.NRkcb0[1] = NRkcb0;
                    results.VBOF.GammaMc = gammaM_c;
                    results.VBOF.A_cN[1] = A_cN;
                    results.VBOF.A_cN0[1] = N_Cb2;
                    results.VBOF.Psi_ecnb[1] = Psi_ecnb;
                    results.VBOF.Psi_gnb[1] = Psi_gnb;
                    results.VBOF.Psi_snb[1] = Psi_snb;
                    results.VBOF.Psi_ucrn[1] = k8;
                    results.VBOF.Beta[1] = SumA_cN2 / (NRkcb2 / gammaM_c);
                }
            }
            #endregion
            #region "leftEdgeC3"
            // The left edge uses the left column and writes slot 2.
            if ((leftEdgeC3) && (C3 < 0.5 * hef) && (SumA_cN3 > 0))
            {
                NRkcb0 = k8 * C3 * Math.Sqrt(AH) * Math.Sqrt(fckcyl) / 1000.0;
                double A_cN = Spmaxc3 * ccone3;
                double cSide = (bottomEdgeC2 || topEdgeC4) ? Math.Min(C2, C4) : 2.0 * C3;
                Psi_snb = Math.Min(0.7 + 0.3 * cSide / (2.0 * C3), 1.0);
                spacingC3 = Math.Min(spacingC3, 4.0 * C3);
                Psi_gnb = Math.Sqrt(C3count) + (1.0 - Math.Sqrt(C3count)) * spacingC3 / (4.0 * C3);
                if (Psi_gnb < 1.0)
                    Psi_gnb = 1.0;

                double Psi_ecn1b = 1.0 / (1.0 + 2.0 * Math.Abs(results.RSeNx) / (4.0 * C3));
                double Psi_ecn2b = 1.0 / (1.0 + 2.0 * Math.Abs(results.RSeNy) / (4.0 * C3));
                Psi_ecnb = Psi_ecn1b * Psi_ecn2b;

                double NRkcb3 = NRkcb0 * (A_cN / N_Cb3) * Psi_snb * Psi_gnb * Psi_ecnb * Psi_ucr_n;

                betaN = Math.Max(betaN, SumA_cN3 / (NRkcb3 / gammaM_c));
                if (Math.Abs(SumA_cN3) > TOLERANCE)
                {
                    results.VBOF.Relevant = true;
                    results.VBOF.Nedcb[2] = SumA_cN3;
                    results.VBOF.NRkcb[2] = NRkcb3;
                    results.VBOF.NRkcb0[2] = NRkcb0;
                    results.VBOF.GammaMc = gammaM_c;
                    results.VBOF.A_cN[2] = A_cN;
                    results.VBOF.A_cN0[2] = N_Cb3;
                    results.VBOF.Psi_ecnb[2] = Psi_ecnb;
                    results.VBOF.Psi_gnb[2] = Psi_gnb;
                    results.VBOF.Psi_snb[2] = Psi_snb;
                    results.VBOF.Psi_ucrn[2] = k8;
                    results.VBOF.Beta[2] = SumA_cN3 / (NRkcb3 / gammaM_c);
                }
            }
        #endregion
        #region "topEdgeC4"
            // The top edge uses the first row and writes slot 3.
            if ((topEdgeC4) && (C4 < 0.5 * hef) && (SumA_cN4 > 0))
            {
                NRkcb0 = k8 * C4 * Math.Sqrt(AH) * Math.Sqrt(fckcyl) / 1000.0;
                double A_cN = Spmaxc4 * ccone4;
                double cSide = (leftEdgeC3 || rightEdgeC1) ? Math.Min(C1, C3) : 2.0 * C4;
                Psi_snb = Math.Min(0.7 + 0.3 * cSide / (2.0 * C4), 1.0);
                spacingC4 = Math.Min(spacingC4, 4.0 * C4);
                Psi_gnb = Math.Sqrt(C4count) + (1.0 - Math.Sqrt(C4count)) * spacingC4 / (4.0 * C4);
                if (Psi_gnb < 1.0)
                    Psi_gnb = 1.0;

                double Psi_ecn1b = 1.0 / (1.0 + 2.0 * Math.Abs(results.RSeNx) / (4.0 * C4));
                double Psi_ecn2b = 1.0 / (1.0 + 2.0 * Math.Abs(results.RSeNy) / (4.0 * C4));
                Psi_ecnb = Psi_ecn1b * Psi_ecn2b;

                double NRkcb4 = NRkcb0 * (A_cN / N_Cb4) * Psi_snb * Psi_gnb * Psi_ecnb * Psi_ucr_n;

                betaN = Math.Max(betaN, SumA_cN4 / (NRkcb4 / gammaM_c));
                if (Math.Abs(SumA_cN4) >TOLERANCE)
                {
                    results.VBOF.Relevant = true;
                    results.VBOF.Nedcb[3] = SumA_cN4;
                    results.VBOF.NRkcb[3] = NRkcb4;
                    results.VBOF.NRkcb0[3] = NRkcb0;
                    results.VBOF.GammaMc = gammaM_c;
                    results.VBOF.A_cN[3] = A_cN;
                    results.VBOF.A_cN0[3] = N_Cb4;
                    results.VBOF.Psi_ecnb[3] = Psi_ecnb;
                    results.VBOF.Psi_gnb[3] = Psi_gnb;
                    results.VBOF.Psi_snb[3] = Psi_snb;
                    results.VBOF.Psi_ucrn[3] = k8;
                    results.VBOF.Beta[3] = SumA_cN4 / (NRkcb4 / gammaM_c);
                }
            }
            #endregion
            // The largest edge ratio is returned, or 0 if no edge qualified.
            return betaN;
        }
        /// <summary>
        /// Berechnet AcN für die Ankergruppe
        /// </summary>
        /// <param name="c_crN">Charakteristischer Randabstand</param>
        /// <param name="s_crN">Charakteristischer Achsabstand</param>
        /// <param name="results">Ergebnisse</param>
        /// <param name="bInTesion">True: nur Anker unter Zug berücksichtigen.</param>
        /// <param name="bInShear">True: nur Anker unter Querkraft berücksichtigen.</param>
        /// <returns>Projizierte Fläche</returns>
        public double GetAcNForAnchorInTension(double c_crN, double s_crN, IResults results, bool bInTesion = true, bool bInShear = false)
        {
            List<double> uniqueXs = new List<double>();
            List<double> uniqueYs = new List<double>();
            List<Point> anchorPoints = new List<Point>(Position.Geometry.AnchorPts);

            for (int i = 0; i < Position.Geometry.AnchorPts.Count; i++)
            {
                if (!(uniqueXs.Contains(Math.Round(Position.Geometry.AnchorPts[i].X, 2, MidpointRounding.AwayFromZero))))
                    uniqueXs.Add(Math.Round(Position.Geometry.AnchorPts[i].X, 2, MidpointRounding.AwayFromZero));
                if (!(uniqueYs.Contains(Math.Round(Position.Geometry.AnchorPts[i].Y, 2, MidpointRounding.AwayFromZero))))
                    uniqueYs.Add(Math.Round(Position.Geometry.AnchorPts[i].Y, 2, MidpointRounding.AwayFromZero));
            }
            uniqueXs.Sort();
            uniqueYs.Sort();

            // A side without an edge uses c_crN as its distance.
            double Canker1 = rightEdgeC1 ? Position.Geometry.C1[Linear.mm] : c_crN;
            // Unlike the blow-out check, an absent edge here is treated as lying exactly at c_crN.
            double Canker2 = bottomEdgeC2 ? Position.Geometry.C2[Linear.mm] : c_crN;
            double Canker3 = leftEdgeC3 ? Position.Geometry.C3[Linear.mm] : c_crN;
            double Canker4 = topEdgeC4 ? Position.Geometry.C4[Linear.mm] : c_crN;
            // This is the fallback area, the sum of non-overlapping tributary rectangles.
            double dA_cA1 = 0.0;

            // One rectangle per qualifying anchor goes into this list for the union.
            List<C2DPolyBase> recList = new List<C2DPolyBase>();
            for (int i = 0; i < uniqueXs.Count; i++)
            {
                // exLeft and exRight are the column's distance from the outer columns. With the
                // edge distance, they bound how far a rectangle may reach.
                double exLeft = uniqueXs[i] - uniqueXs[0];
                double exRight = uniqueXs[uniqueXs.Count - 1] - uniqueXs[i];
                for (int j = 0; j < uniqueYs.Count; j++)
                {
                    double eyTop = uniqueYs[j] - uniqueYs[0];
                    double eyBottom = uniqueYs[uniqueYs.Count - 1] - uniqueYs[j];
                    for (int k=0; k < anchorPoints.Count; k++)
                    {
                        // By default only tensioned anchors take part. With bInTesion false and
                        // bInShear true, only sheared anchors do.
                        if (results.RSNedList[k] <= 0 && bInTesion)
                            continue;
                        // With the default arguments this test does nothing. Pry-out passes true
                        // here and false above.
                        if (results.RSVedList[k] <= 0 && bInShear)
                            continue;
                        // Each grid cell matches at most one anchor, and the break after adding
                        // its rectangle moves on to the next cell.
                        if (Math.Abs(anchorPoints[k].X - uniqueXs[i]) < CalculationBase.epsilon && Math.Abs(anchorPoints[k].Y - uniqueYs[j]) < CalculationBase.epsilon)
                        {
                            // Ausdehnung des Ausbruchkörpers je Richtung
                            double CcnXL, CcnXR, CcnYt, CcnYb;
                            // Anteile für die Rechteckfläche je Richtung
                            double sXL, sXR, sYt, sYb;

                            // Each anchor's rectangle reaches c_crN (or the edge) on outer sides
                            // and s_crN/2 toward neighbours. Example: two anchors 100 apart with
                            // s_cr 300 and no edges give a union of 400·300 = 120 000 mm², against
                            // A0 of 90 000.
                            if (i == 0)
                            {
                                // Example: a single anchor, c_crN 150 and a left edge at 80 give
                                // 80 + 150 across and 300 high, an area of 69 000.
                                CcnXL = Math.Min(c_crN, Canker3);
                                sXL = CcnXL;
                            }
                            else
                            {
                                // An inner column reaches half the critical spacing toward the
                                // outside, but never beyond the edge on that side.
                                CcnXL = Math.Min(s_crN / 2, exLeft + Canker3);
                                // The tributary share toward the left neighbour is half the gap,
                                // capped at s_crN/2.
                                sXL = Math.Min(s_crN / 2, (uniqueXs[i] - uniqueXs[i - 1]) / 2);
                            }

                            if (i == uniqueXs.Count - 1)
                            {
                                CcnXR = Math.Min(c_crN, Canker1);
                                sXR = CcnXR;
                            }
                            else
                            {
                                // This mirrors the left reach for the right side, with C1.
                                CcnXR = Math.Min(s_crN / 2, exRight + Canker1);
                                sXR = Math.Min(s_crN / 2, (uniqueXs[i + 1] - uniqueXs[i]) / 2);
                            }

                            //Abstand Oben unten
                            if (j == 0)
                            {
                                // Smaller Y is treated as the top, so the top reach goes toward
                                // decreasing Y.
                                CcnYt = Math.Min(c_crN, Canker4);
                                sYt = CcnYt;
                            }
                            else
                            {
                                CcnYt = Math.Min(s_crN / 2, eyTop + Canker4);
                                sYt = Math.Min(s_crN / 2, (uniqueYs[j] - uniqueYs[j - 1]) / 2);
                            }

                            if (j == uniqueYs.Count - 1)
                            {
                                CcnYb = Math.Min(c_crN, Canker2);
                                sYb = CcnYb;
                            }
                            else
                            {
                                CcnYb = Math.Min(s_crN / 2, eyBottom + Canker2);
                                sYb = Math.Min(s_crN / 2, (uniqueYs[j + 1] - uniqueYs[j]) / 2);
                            }

                            // dA_cA1 adds tributary rectangles that do not overlap. It serves as
                            // the area if the polygon union cannot be resolved.
                            dA_cA1 += (sXL + sXR) * (sYt + sYb);
                            // The corners run from top-left through bottom-left and bottom-right
                            // to top-right.
                            C2DPoint start = new C2DPoint(anchorPoints[k].X - CcnXL, anchorPoints[k].Y - CcnYt);
                            C2DPoint end = new C2DPoint(anchorPoints[k].X - CcnXL, anchorPoints[k].Y + CcnYb);
                            C2DPoint end2 = new C2DPoint(anchorPoints[k].X + CcnXR, anchorPoints[k].Y + CcnYb);
                            C2DPoint end3 = new C2DPoint(anchorPoints[k].X + CcnXR, anchorPoints[k].Y - CcnYt);

                            List<C2DPoint> points = new List<C2DPoint>(4);
                            points.Add(start);
                            points.Add(end);
                            points.Add(end2);
                            points.Add(end3);

                            C2DPolygon gPoly = new C2DPolygon(points, true);
                            // Overlapping rectangles are kept as they are. The union below merges
                            // them.
                            recList.Add(gPoly);
                            break;
                        }
                    }
                }
            }

            // Überlappende Flächen vereinigen
            C2DHoledPolyBaseSet holedPolyBaseSet = new C2DHoledPolyBaseSet();
            // The rectangles are handed to the polygon set, which then merges any that overlap.
            holedPolyBaseSet.ExtractAllOf(recList);

            var gridAreaMerge = new CGrid();

            // The first union uses the library's dynamic grid handling of near-degenerate
            // geometry.
            gridAreaMerge.DegenerateHandling = CGrid.eDegenerateHandling.DynamicGrid;
            holedPolyBaseSet.UnifyProgressive(gridAreaMerge);

            // If the first union reports degenerate geometry, the union is retried on a 0.01 grid
            // with pre-merging. If that also fails, the tributary sum is returned.
            if (gridAreaMerge.DegenerateErrors != 0)
            {
                // The retry snaps to a 0.01 grid, which can resolve edges that only nearly
                // coincide.
                gridAreaMerge.SetGridSize(0.01);
                gridAreaMerge.DegenerateHandling = CGrid.eDegenerateHandling.PreDefinedGrid;
                gridAreaMerge.ResetDegenerateErrors();
                holedPolyBaseSet.UnifyProgressive(gridAreaMerge);
            }
            if (gridAreaMerge.DegenerateErrors != 0)
            {
                // With no qualifying anchor no rectangle is added, and this fallback is 0.
                return dA_cA1;
            }
            else
            {
                double A_cN = 0;
                // The area is summed over the disjoint merged polygons.
                for (int i = 0; i < holedPolyBaseSet.Count; i++)
                {
                    var hPoly = new C2DHoledPolygon(holedPolyBaseSet[i].Rim);
                    // Only the outer rim of each merged polygon is counted, so holes inside the
                    // union add to the area.
                    A_cN += hPoly.GetArea();
                }
                // Continuing the two-anchor example, 120 000 is returned. The cone check then
                // divides it by 90 000.
                return A_cN;
            }

        }

        /// <summary>
        /// Berechnet smax der Ankergruppe, die unter Zug beansprucht wird.
        /// </summary>
        /// <param name="anchorpoints"></param>
        /// <returns></returns>
        public double GetSmaxOfAnchorGroupeInTension(List<System.Windows.Point> anchorpoints, IResults results = null)
        {
            // Without an explicit results object, the loads of Position.Results decide which
            // anchors are tensioned.
            if (results == null)
                results = this.Position.Results;

            // Both spacings stay 0 if no two tensioned anchors share a column or a row.
            double smaxX = 0.0, smaxY = 0.0;

            // RSNedList must be index-aligned with the anchor points. Only tensioned pairs in the
            // same column (smaxY) or the same row (smaxX) count. Each anchor takes only its first
            // partner in each direction.
            for (int i = 0; i < anchorpoints.Count; i++)
            {
                if (results.RSNedList[i] <= 0)
                    continue;
                bool bSameY = false, bSameX = false;
                for (int j = i + 1; j < anchorpoints.Count; j++)
                {
                    // The coordinates must match within TOLERANCE, without the rounding used for
                    // the grids. Example: (0,0), (0,150) and (100,0) all tensioned give smaxY 150
                    // and smaxX 100.
                    if ((!bSameX) && Math.Abs(anchorpoints[j].X - anchorpoints[i].X) < TOLERANCE && results.RSNedList[j] > 0)
                    {
                        smaxY = Math.Max(smaxY, Math.Abs(anchorpoints[j].Y - anchorpoints[i].Y));
                        bSameX = true;
                    }
                    if ((!bSameY) && Math.Abs(anchorpoints[j].Y - anchorpoints[i].Y) < TOLERANCE && results.RSNedList[j] > 0)
                    {
                        smaxX = Math.Max(smaxX, Math.Abs(anchorpoints[j].X - anchorpoints[i].X));
                        bSameY = true;
                    }
                    // Only the nearest partner in list order is taken, not the farthest, so list
                    // order can change the result.
                    if (bSameY && bSameX)
                        break;
                }
            }

            // With edges on top and bottom plus a side, the vertical spacing governs. With edges
            // on both sides plus top or bottom, the horizontal spacing governs. Otherwise the
            // larger one governs.
            if (topEdgeC4 && bottomEdgeC2 && (leftEdgeC3 || rightEdgeC1))
                return smaxY;
            else
                if ((topEdgeC4 || bottomEdgeC2) && (leftEdgeC3 && rightEdgeC1))
                return smaxX;
            else
                return Math.Max(smaxX, smaxY);
        }

        /// <summary>
        /// Berechnet smax der Ankergruppe, die unter Querkraft beansprucht wird.
        /// </summary>
        /// <param name="anchorpoints"></param>
        /// <returns></returns>
        public double GetSmaxOfAnchorGroupeInShear(List<System.Windows.Point> anchorpoints, IResults results = null)
        {
            // By default the shear loads of Position.Results decide which anchors take part.
            if (results == null)
                results = this.Position.Results;

            // smax stays 0 when no pair of sheared anchors shares a row or a column.
            double smax = 0.0;

            // This returns the largest spacing between sheared anchors sharing a row or a column,
            // in either direction. With no such pair it returns 0.
            for (int i = 0; i < anchorpoints.Count; i++)
            {
                if (results.RSVedList[i] <= 0)
                    continue;
                bool bSameY = false, bSameX = false;
                for (int j = i + 1; j < anchorpoints.Count; j++)
                {
                    // The flag names are swapped compared with the tension helper. Since both
                    // spacings feed one maximum, this does not change the result.
                    if ((!bSameY) && Math.Abs(anchorpoints[j].X - anchorpoints[i].X) < TOLERANCE && results.RSVedList[j] > 0)
                    {
                        smax = Math.Max(smax, Math.Abs(anchorpoints[j].Y - anchorpoints[i].Y));
                        bSameY = true;
                    }
                    if ((!bSameX) && Math.Abs(anchorpoints[j].Y - anchorpoints[i].Y) < TOLERANCE && results.RSVedList[j] > 0)
                    {
                        smax = Math.Max(smax, Math.Abs(anchorpoints[j].X - anchorpoints[i].X));
                        bSameX = true;
                    }
                    if (bSameX && bSameY)
                        break;
                }
            }

            // The edge layout does not choose a direction here, unlike the tension helper.
            return smax;
        }

        /// <summary>
        /// Betonausbruchwiderstand für den Nachweis des Betonausbruchs auf der lastabgewandten Seite
        /// </summary>
        /// <param name="anchor">Anker</param>
        /// <param name="results">Ergebnisse</param>
        /// <returns>Widerstand NRkc</returns>
        public double ConcreteConeFailureResistanceforPryout(IGarsarixAnchor anchor, IResults results)
        {
            // This is the same cone model as ConcreteConeFailure, but the area uses anchors loaded
            // in shear (bInShear) and smax is taken from the sheared anchors. Psi_m is not
            // applied.
            double hef;
            // k1 is 8.9 for cracked concrete or fire and 12.7 otherwise, as in the tension cone.
            double k1 = Position.Basement.IsCracked || Position.Loads.ActiveLoad.Type == ELoadType.FIRE ? 8.9 : 12.7;

            // Randabstand Ccr,N = 1,5 hef
            // Achsabstand Scr,N = 2*Ccr,N = 3 hef
            double S_cr_N = 3.0 * anchor.Hef;
            double c_cr_N = 1.5 * anchor.Hef;

            List<double> uniqueXs = new List<double>();
            List<double> uniqueYs = new List<double>();
            List<Point> anchorPoints = new List<Point>(Position.Geometry.AnchorPts);

            for (int i = 0; i < Position.Geometry.AnchorPts.Count; i++)
            {
                if (!(uniqueXs.Contains(Math.Round(Position.Geometry.AnchorPts[i].X, 2, MidpointRounding.AwayFromZero))))
                    uniqueXs.Add(Math.Round(Position.Geometry.AnchorPts[i].X, 2, MidpointRounding.AwayFromZero));
                if (!(uniqueYs.Contains(Math.Round(Position.Geometry.AnchorPts[i].Y, 2, MidpointRounding.AwayFromZero))))
                    uniqueYs.Add(Math.Round(Position.Geometry.AnchorPts[i].Y, 2, MidpointRounding.AwayFromZero));
            }
            uniqueXs.Sort();
            uniqueYs.Sort();

            // The edge flags are set again here, so this method can be called without the tension
            // cone.
            topEdgeC4 = (Position.Geometry.Edges & 4) == 4;
            bottomEdgeC2 = (Position.Geometry.Edges & 8) == 8;
            leftEdgeC3 = (Position.Geometry.Edges & 1) == 1;
            rightEdgeC1 = (Position.Geometry.Edges & 2) == 2;

            double cminmax = 0.0;
            int count = 0;
            if (topEdgeC4 && Position.Geometry.C4[Linear.mm] < c_cr_N)
            {
                cminmax = Position.Geometry.C4[Linear.mm];
                count++;
            }
            if (bottomEdgeC2 && Position.Geometry.C2[Linear.mm] < c_cr_N)
            {
                cminmax = Math.Max(Position.Geometry.C2[Linear.mm], cminmax);
                count++;
            }
            if (leftEdgeC3 && Position.Geometry.C3[Linear.mm] < c_cr_N)
            {
                cminmax = Math.Max(Position.Geometry.C3[Linear.mm], cminmax);
                count++;
            }
            if (rightEdgeC1 && Position.Geometry.C1[Linear.mm] < c_cr_N)
            {
                cminmax = Math.Max(Position.Geometry.C1[Linear.mm], cminmax);
                count++;
            }

            // The spacing comes from the sheared anchors and is used only when three or more edges
            // are close.
            double smax = GetSmaxOfAnchorGroupeInShear(anchorPoints, results);
            if (count >= 3)
            {
                cminmax = Math.Min(cminmax, c_cr_N);
                hef = cminmax / c_cr_N * anchor.Hef;
                if (Position.Geometry.AnchorPts.Count > 1)
                {
                    smax = Math.Min(smax, S_cr_N);
                    hef = Math.Max(hef, smax / S_cr_N * anchor.Hef);
                }
                S_cr_N = 3.0 * hef;
                c_cr_N = 1.5 * hef;
            }
            else
                hef = anchor.Hef;

            // In fire the critical distances become 4·hef and 2·hef, based on the possibly reduced
            // hef.
            if (Position.Loads.ActiveLoad.Type == ELoadType.FIRE)
            {
                S_cr_N = 4.0 * hef;
                c_cr_N = 2.0 * hef;
            }

            // Example: s_cr,N 300 gives a reference area of 90 000 mm².
            double A_cN_cp0 = S_cr_N * S_cr_N;

            // The projected area is built from anchors with positive shear, and tension is
            // ignored.
            double dA_cN_cp = GetAcNForAnchorInTension(c_cr_N, S_cr_N, results, false, true);
            double NRkc0 = k1 * Math.Sqrt(fckcyl) * Math.Pow(hef, 1.5) / 1000;
            // The fire reduction matches the tension cone. The partial factor is not handled here,
            // because only the resistance is returned.
            if (Position.Loads.ActiveLoad.Type == ELoadType.FIRE)
            {
                if (Position.Loads.ActiveLoad.Fireload.Duration == FireDuration.R120)
                    NRkc0 = Math.Min(0.8 * hef / 200 * NRkc0, NRkc0);
                else
                    NRkc0 = Math.Min(hef / 200*NRkc0, NRkc0);
            }

            double c_min = rightEdgeC1 ? Math.Min(Position.Geometry.C1[Linear.mm], c_cr_N) : c_cr_N;
            c_min = bottomEdgeC2 ? Math.Min(Position.Geometry.C2[Linear.mm], c_min) : c_min;
            c_min = leftEdgeC3 ? Math.Min(Position.Geometry.C3[Linear.mm], c_min) : c_min;
            c_min = topEdgeC4 ? Math.Min(Position.Geometry.C4[Linear.mm], c_min) : c_min;

            // c_min is capped at c_cr,N, so this factor lies between 0.7 and 1.
            double Psi_s_n = 0.7 + 0.3 * c_min / c_cr_N;

            double dL_e = anchor.Hef < 100.0 ? anchor.Hef : 100.0;
            double Psi_re_n;
            // Any non-zero Reinforcement code applies the surface reinforcement factor.
            if (Position.Basement.Reinforcement == 0)
                Psi_re_n = 1.0;
            else
            {
                Psi_re_n = 0.5 + dL_e / 200;
            }

            double Psi_ec1_n, Psi_ec2_n;

            // The tension eccentricities of the results are used, not the shear ones. The caller
            // removes this factor again with its own division.
            Psi_ec1_n = Math.Min(1 / (1 + 2 * (Math.Abs(results.RSeNx) / S_cr_N)), 1.0);
            Psi_ec2_n = Math.Min(1 / (1 + 2 * (Math.Abs(results.RSeNy) / S_cr_N)), 1.0);

            double psi_ecn = Psi_ec1_n * Psi_ec2_n;

            // Psi_m is absent from this product, unlike the tension cone.
            double NRkc = NRkc0 * (dA_cN_cp / A_cN_cp0) * Psi_s_n * Psi_re_n * psi_ecn;

            // Only the geometry data are recorded. Relevance, Beta and the shear values are set by
            // the caller.
            results.VCPF.NRkc0 = NRkc0;
            results.VCPF.A_cN = dA_cN_cp;
            results.VCPF.A_cN0 = A_cN_cp0;
            results.VCPF.C_crN = c_cr_N;
            results.VCPF.S_crN = S_cr_N;
            results.VCPF.Cmin = c_min;
            results.VCPF.Hef = hef;
            results.VCPF.Psi_ren = Psi_re_n;
            results.VCPF.Psi_sn = Psi_s_n;

            // This is a resistance in kN, not a utilisation.
            return NRkc;
        }


        /// <summary>
        ///Berechnung des Betonausbruchs auf der lastabgewandten Seite (Pry-out)
        /// </summary>
        /// <param name="anchor">Anker</param>
        /// <param name="results">Ergebnisse</param>
        /// <returns></returns>
        public double ConcretePryOutFailure(IGarsarixAnchor anchor, double s_crN, double psi_ecn, double A_cN_cp, IResults results)
        {
            if (results == null)
                throw new ArgumentNullException("results");

            // These sums give the group shear components and their moments about the axes, for the
            // eccentricities below.
            double Vedx = 0.0, Vedy = 0.0, sumyVedx = 0.0, sumxVedy = 0.0;
            // RSVedxList and RSVedyList must hold at least as many entries as anchorCoords.
            for (int i = 0; i < anchorCoords.Count; i++)
            {
                Vedx += results.RSVedxList[i];
                Vedy += results.RSVedyList[i];

                // Shear along x is weighted by y and shear along y by x, so dividing by the totals
                // gives the line of action of each component.
                sumyVedx += (results.RSVedxList[i] * anchorCoords[i].Y);
                sumxVedy += (results.RSVedyList[i] * anchorCoords[i].X);
            }

            // Example: Vx 6 and Vy 8 give a resultant of 10.
            double Vedsum = Math.Sqrt(Math.Pow(Vedx, 2) + Math.Pow(Vedy, 2));

            // Under a torsion moment, every anchor is checked with its own tributary cone, using
            // hef from the cone check for a single anchor. The per-anchor resistances go into
            // VRkcp_Mt in grid order for the edge check.
            if (Math.Abs(Position.Loads.ActiveLoad.Mz[PointMoment.kNm]) > TOLERANCE)
            {
                List<double> uniqueXs = new List<double>();
                List<double> uniqueYs = new List<double>();
                List<Point> anchorPoints = new List<Point>(Position.Geometry.AnchorPts);

                for (int i = 0; i < Position.Geometry.AnchorPts.Count; i++)
                {
                    if (!(uniqueXs.Contains(Math.Round(Position.Geometry.AnchorPts[i].X, 2, MidpointRounding.AwayFromZero))))
                        uniqueXs.Add(Math.Round(Position.Geometry.AnchorPts[i].X, 2, MidpointRounding.AwayFromZero));
                    if (!(uniqueYs.Contains(Math.Round(Position.Geometry.AnchorPts[i].Y, 2, MidpointRounding.AwayFromZero))))
                        uniqueYs.Add(Math.Round(Position.Geometry.AnchorPts[i].Y, 2, MidpointRounding.AwayFromZero));
                }
                uniqueXs.Sort();
                uniqueYs.Sort();

                double psiFactor = 1.0;
                // A group keeps the anchor's hef. A single anchor takes hef from its cone result,
                // so the cone check must run first.
                double hef2 = anchor.Hef;
                if (Position.Geometry.AnchorPts.Count == 1)
                    hef2 = results.VCCF.Hef;

                // The factor is 8.9 for cracked concrete or fire and 12.7 otherwise.
                double k8 = Position.Basement.IsCracked || Position.Loads.ActiveLoad.Type == ELoadType.FIRE ? 8.9 : 12.7;
                    // The s_crN passed in is replaced, so the cone's value is not used on this
                    // torsion path.
                    s_crN = 3.0 * hef2;
                    double C_cr_N2 = 1.5 * hef2;
                    if (Position.Loads.ActiveLoad.Type == ELoadType.FIRE)
                    {
                        s_crN = 4.0 * hef2;
                        C_cr_N2 = 2.0 * hef2;
                    }
                    // k3 is the anchor's own pry-out factor.
                    double k3 = anchor.K3;

                    // k3 is reduced to 75 % when supplementary shear reinforcement is present.
                    if (Position.Basement.IsSupplementaryReinforcedShear)
                        k3 = k3 * 0.75;

                    // The partial factor is 1.2 for the EXTRAORDINARY load type and 1.5 otherwise.
                    // Fire sets 1.0 inside the loop.
                    double gamaM_cp = activLoad.Type == ELoadType.EXTRAORDINARY ? 1.2 : 1.5; 

                    // This holds the largest per-anchor ratio found so far.
                    double NedcbSum1 = 0.0;
                    double A_cN_cp0 = s_crN * s_crN;

                    double s_c1;
                    double s_c2;
                    double s_c3;
                    double s_c4;
                    // Absent edges are taken at the critical distance, so they do not reduce the
                    // tributary area.
                    double C_right = rightEdgeC1 ? Position.Geometry.C1[Linear.mm] : C_cr_N2;
                    double C_bottom = bottomEdgeC2 ? Position.Geometry.C2[Linear.mm] : C_cr_N2;
                    double C_left = leftEdgeC3 ? Position.Geometry.C3[Linear.mm] : C_cr_N2;
                    double C_top = topEdgeC4 ? Position.Geometry.C4[Linear.mm] : C_cr_N2;

                    // The list is rebuilt from scratch on each torsion evaluation.
                    VRkcp_Mt.Clear();
                    for (int i = 0; i < uniqueXs.Count; i++)
                    {
                        for (int j = 0; j < uniqueYs.Count; j++)
                        {
                            for (int k2 = 0; k2 < anchorPoints.Count; k2++)
                            {
                                // The smallest outer distance of this anchor, capped at the
                                // critical distance, feeds its edge factor.
                                double C_cmin2 = C_cr_N2;
                                if (Math.Abs(anchorPoints[k2].X - uniqueXs[i]) < CalculationBase.epsilon &&
                                    Math.Abs(anchorPoints[k2].Y - uniqueYs[j]) < CalculationBase.epsilon)
                                {
                                    // Outer sides reach to the edge or the critical distance.
                                    // Inner sides reach half the gap, capped at s_crN/2.
                                    if (i == 0)
                                    {
                                        s_c1 = Math.Min(C_cr_N2, C_left);
                                        C_cmin2 = Math.Min(C_cmin2, s_c1);
                                    }
                                    else
                                        s_c1 = Math.Min(s_crN/2, (uniqueXs[i] - uniqueXs[i - 1])/2);

                                    if (i == uniqueXs.Count - 1)
                                    {
                                        s_c2 = Math.Min(C_cr_N2, C_right);
                                        C_cmin2 = Math.Min(C_cmin2, s_c2);
                                    }
                                    else
                                        s_c2 = Math.Min(s_crN/2, (uniqueXs[i + 1] - uniqueXs[i])/2);

                                    if (j == 0)
                                    {
                                        s_c3 = Math.Min(C_cr_N2, C_top);
                                        C_cmin2 = Math.Min(C_cmin2,s_c3);
                                    }
                                    else
                                        s_c3 = Math.Min(s_crN/2, (uniqueYs[j] - uniqueYs[j - 1])/2);

                                    if (j == uniqueYs.Count - 1)
                                    {
                                        s_c4 = Math.Min(C_cr_N2, C_bottom);
                                        C_cmin2 = Math.Min(C_cmin2, s_c4);
                                    }
                                    else
                                        s_c4 = Math.Min(s_crN/2, (uniqueYs[j + 1] - uniqueYs[j])/2);

                                    // Example: two anchors at x 0 and 100, hef 100 and no edges.
                                    // Each gets (150 + 50)·300 = 60 000 against 90 000, a ratio of
                                    // about 0.67.
                                    double A_cN_cp2 = (s_c1 + s_c2)*(s_c3 + s_c4);
                                    
                                    // The basic cone resistance is the same for every anchor,
                                    // since it depends only on hef2 and the concrete.
                                    double NRkc02 = k8*Math.Sqrt(fckcyl)*Math.Pow(hef2,1.5)/1000;
                                    if (Position.Loads.ActiveLoad.Type == ELoadType.FIRE)
                                    {
                                        NRkc02 = Position.Loads.ActiveLoad.Fireload.Duration != FireDuration.R120
                                            ? Math.Min(hef2/200*NRkc02, NRkc02)
                                            : Math.Min(0.8*hef2/200*NRkc02, NRkc02);

                                        gamaM_cp = 1.0;
                                    }
                                    // C_cmin2 is at most the critical distance, so this factor
                                    // lies between 0.7 and 1.
                                    double Psi_s_n2 = 0.7 + 0.3*C_cmin2/C_cr_N2;

                                    double L_e2 = anchor.Hef < 100.0 ? anchor.Hef : 100.0;
                                    double Psi_re_n2;
                                    if (Position.Basement.Reinforcement == 0)
                                        Psi_re_n2 = 1.0;
                                    else
                                    {
                                        Psi_re_n2 = 0.5 + L_e2/200;
                                    }

                                    // psiFactor is always 1, so eccentricity does not reduce the
                                    // per-anchor torsion case.
                                    double k = NRkc02*(A_cN_cp2/A_cN_cp0)*Psi_s_n2*Psi_re_n2*psiFactor;
                                    // The shear of this anchor comes from RSVedList by its
                                    // original index. anchorPoints is not shortened here, so k2
                                    // still matches.
                                    Vedsum = results.RSVedList[k2];
                                    // Example: k3 2 with a cone value of 29.7 gives 59.4 kN. A
                                    // shear of 10 and γ 1.5 give 10/39.6 ≈ 0.25.
                                    double dNRkc3 = k3*k;
                                    double anchorBeta = Vedsum/(dNRkc3/gamaM_cp);
                                    // Resistances are added in grid order, column by column, one
                                    // per matched anchor.
                                    VRkcp_Mt.Add(dNRkc3);
                                    // Ties also replace, so the last anchor with the largest ratio
                                    // fills VCPF.
                                    if (anchorBeta >= NedcbSum1)
                                    {
                                        NedcbSum1 = anchorBeta;
                                        // Relevance follows the shear of the governing anchor.
                                        if (Math.Abs(Vedsum) < TOLERANCE)
                                            results.VCPF.Relevant = false;
                                        else
                                        {
                                            results.VCPF.Relevant = true;
                                            results.VCPF.Vedcp = Vedsum;
                                            results.VCPF.VRkcp = dNRkc3;
                                            results.VCPF.GammaMcp = gamaM_cp;
                                            results.VCPF.Evc1 = 0;
                                            results.VCPF.Evc2 = 0;
                                            results.VCPF.K3 = k3;
                                            results.VCPF.Psi_evc1 = 1.0;
                                            results.VCPF.Psi_evc2 = 1.0;
                                            results.VCPF.NRkc = k;
                                            results.VCPF.Beta = NedcbSum1;
                                            results.VCPF.NRkc0 = NRkc02;
                                            results.VCPF.A_cN = A_cN_cp2;
                                            results.VCPF.A_cN0 = A_cN_cp0;
                                            results.VCPF.C_crN = C_cr_N2;
                                            results.VCPF.S_crN = s_crN;
                                            results.VCPF.Cmin = C_cmin2;
                                            results.VCPF.Hef = hef2;
                                            results.VCPF.Psi_ren = Psi_re_n2;
                                            results.VCPF.Psi_sn = Psi_s_n2;
                                        }
                                    }
                                    // One anchor per grid cell, as in the other grid walks.
                                    break;
                                }
                            }
                        }
                    }
                    // The largest per-anchor ratio is returned, or 0 when no anchor point is
                    // matched.
                    return NedcbSum1;

            }
            else
            {
                // If the shear components cancel to zero, the largest single anchor shear is used
                // instead.
                if (Math.Abs(Vedsum) < CalculationBase.epsilon)
                    Vedsum = results.RSVedBoltMax;

                // These are the eccentricities of the shear resultant. Example: shear 10 kN at y =
                // 50 and 10 kN at y = −50 gives Evc1 = 0. A one-sided 20 kN at y = 50 gives Evc1 =
                // 50, so with s_cr 300 the factor is 1/(1 + 100/300) = 0.75.
                double Evc1 = Math.Abs(Vedx) > 0.00001 ? sumyVedx / Vedx : 0.0;
                // A component below 0.00001 has no defined line of action, so its eccentricity is
                // 0 and its factor 1.
                double Evc2 = Math.Abs(Vedy) > 0.00001 ? sumxVedy / Vedy : 0.0;
                // These factors use the s_crN handed over from the cone check, including any
                // reduction or fire enlargement.
                double psi_evc1 = 1.0 / (1.0 + 2.0 * Math.Abs(Evc1) / s_crN);
                double psi_evc2 = 1.0 / (1.0 + 2.0 * Math.Abs(Evc2) / s_crN);

                // k3 is reduced to 75 % when supplementary shear reinforcement is present, the
                // same rule as on the torsion path.
                double k3 = anchor.K3;

                if (Position.Basement.IsSupplementaryReinforcedShear)
                    k3 = k3 * 0.75;
                // Betonausbruchwiderstand
                double k = ConcreteConeFailureResistanceforPryout(anchor, results);
                // The cone resistance already contains the tension eccentricity factor. Dividing
                // by psi_ecn removes it, and the shear eccentricity product, capped at 1, is
                // applied instead.
                double VRkc = k3 * k / psi_ecn;

                // This is the cone value without the tension eccentricity. The shear eccentricity
                // is applied to it next.
                double dNRkc = k/psi_ecn;
                // The variable now holds the shear eccentricity product, and the parameter's value
                // is no longer needed.
                psi_ecn = psi_evc1 * psi_evc2;
                // The factors are each at most 1, so the cap leaves them unchanged. Example: k 40,
                // psi_ecn 0.75 and k3 2 give 106.7, and with shear factors of 0.75 the result is
                // 80.
                VRkc *= psi_ecn > 1.0 ? 1.0 : psi_ecn;
                dNRkc *= psi_ecn > 1.0 ? 1.0 : psi_ecn;

                // The partial factor is 1.2 for the EXTRAORDINARY load type and 1.5 otherwise.
                // Fire sets 1.0 just below.
                double gamaM_cp = activLoad.Type == ELoadType.EXTRAORDINARY ? 1.2 : 1.5; 

                if (Position.Loads.ActiveLoad.Type == ELoadType.FIRE)
                    gamaM_cp = 1.0;

                // Example: shear 20 with VRkc 80 and γ 1.5 gives 20/53.3 = 0.375.
                double beta = Vedsum / (VRkc / gamaM_cp);
                if (Math.Abs(Vedsum) < TOLERANCE)
                    results.VCPF.Relevant = false;
                else
                {
                    results.VCPF.Relevant = true;
                    results.VCPF.Vedcp = Vedsum;
                    results.VCPF.VRkcp = VRkc;
                    results.VCPF.GammaMcp = gamaM_cp;
                    results.VCPF.Evc1 = Evc1;
                    results.VCPF.Evc2 = Evc2;
                    results.VCPF.K3 = k3;
                    results.VCPF.Psi_evc1 = psi_evc1;
                    results.VCPF.Psi_evc2 = psi_evc2;
                    results.VCPF.NRkc = dNRkc;
                    // This is the same value as beta, stored for display.
                    results.VCPF.Beta = Vedsum / (VRkc / gamaM_cp);

                }

                // The ratio is returned whether or not the check is relevant.
                return beta;
            }
        }
        /// <summary>
        /// Stahlversagen der Rückhängebewehrung unter Querlast
        /// </summary>
        /// <param name="results">Ergebnisse</param>
        /// <returns>Ausnutzung beta=NEd,re/(NRk,re/GammaM s,re)</returns>
        public double SteelFailureOfSupplementaryReinforcement(IResults results)
        {
            if (results == null)
                throw new ArgumentNullException("results");

            // The steel factor is 1.0 for the EXTRAORDINARY load type and 1.15 otherwise.
            double dGammaM_re = activLoad.Type == ELoadType.EXTRAORDINARY ? 1.0 : 1.15;
            double k5 = 0.5;
            // Only half the leg area counts (k5 0.5). Example: 2 legs of ds 10 with fyk 500 give
            // 0.5·2·78.5·500/1000 ≈ 39.3 kN.
            double dAs_re = System.Math.PI * Math.Pow(Position.SupReS.ReS_Ds, 2) / 4.0;
            // The leg count and the diameter come from the shear reinforcement data of the
            // position.
            int nLegs_re = Position.SupReS.ReS_Count;
            // fyk is capped at 600 before it enters the resistance.
            double dfsk = Math.Min(Position.SupReS.ReS_Fyk, 600);
            double NRks = k5 * nLegs_re * dAs_re * dfsk / 1000;

            // Cnom is taken to the bar axis, that is cover plus ds/2. The lever arm of the
            // internal couple is z = 0.85·e1, where e1 is limited to 2·hef and to twice each edge
            // distance. The tie force is (Cnom/z + 1)·V. Example: Cnom 35 and e1 200 give z 170
            // and a factor ≈ 1.21.
            double Cnom = (Position.Basement.Cnom[Linear.mm] + (Position.SupReS.ReS_Ds / 2.0));  // Achse des Bewehrungsstabes
            // The lever start e1 is the member thickness less the cover to the bar axis.
            double e1 = Position.Basement.Thickness[Linear.mm] - Cnom;
            e1 = Math.Min(e1, 2 * Position.GarsarixAnchor.Hef);

            // This ends as the largest tie force over all edges and anchors.
            double VRks_Re = 0.0;
            // After the loops, at most one flag is true, because each later edge that raises the
            // maximum clears the earlier ones.
            bool bLEdge = false, bREdge = false;
            bool bTEdge = false, bBEdge = false;

            // This uses the last point, so at least one anchor point is needed.
            int nAncG = Position.Geometry.AnchorPts.Count; 

            // Only positive Vx, acting toward the right edge, loads the reinforcement at that
            // edge.
            if (rightEdgeC1)
            {
                // The last anchor point is taken as the rightmost and bottommost, and the first as
                // the leftmost and topmost. The point list must be ordered that way.
                double C1AG = Position.Geometry.AnchorPts[nAncG - 1].X + Position.Geometry.C1[Linear.mm];
                for (int i = 0; i < results.RSVedxList.Count; i++)
                {
                    if (results.RSVedxList[i] > 0)
                    {
                        // Example: last anchor at x 200 and C1 100 put the edge at 300. An anchor
                        // at x 0 then has CL = 300.
                        double CL = C1AG - Position.Geometry.AnchorPts[i].X;
                        // e1 is not reset between anchors or edges, so it carries the smallest 2·c
                        // seen so far.
                        e1 = Math.Min(e1, 2.0 * CL);
                        // Example: e1 200 gives z 170. With Cnom 35 the factor is about 1.21, so a
                        // shear of 10 gives a tie force of about 12.1.
                        double ax = 0.85 * e1;

                        // Whichever edge last raises the maximum decides the edge code: 1 right, 2
                        // left, 4 top, 8 bottom. Later edges clear the flags of earlier ones.
                        if (VRks_Re < ((Cnom / ax) + 1.0) * System.Math.Abs(results.RSVedxList[i]))
                        {
                            bREdge = true;
                            results.VRSSF.C1 = CL;
                            results.VRSSF.VEd = System.Math.Abs(results.RSVedxList[i]);
                        }
                        VRks_Re = Math.Max(VRks_Re, ((Cnom / ax) + 1.0) * System.Math.Abs(results.RSVedxList[i]));
                    }
                }
            }
            // Negative Vx acts toward the left edge, which lies C3 left of the first point.
            if (leftEdgeC3)
            {
                double C3AG = Position.Geometry.AnchorPts[0].X - Position.Geometry.C3[Linear.mm];
                for (int i = 0; i < results.RSVedxList.Count; i++)
                {
                    if (results.RSVedxList[i] < 0)
                    {
                        double CR = Position.Geometry.AnchorPts[i].X - C3AG;
                        e1 = Math.Min(e1, 2.0 * CR);
                        double ax = 0.85 * e1;
                        if (VRks_Re < ((Cnom / ax) + 1.0) * System.Math.Abs(results.RSVedxList[i]))
                        {
                            bLEdge = true;
                            bREdge = false;
                            results.VRSSF.C1 = CR;
                            results.VRSSF.VEd = System.Math.Abs(results.RSVedxList[i]);
                        }
                        VRks_Re = Math.Max(VRks_Re, ((Cnom / ax) + 1.0) * System.Math.Abs(results.RSVedxList[i]));
                    }
                }
            }

            // Negative Vy counts for the bottom edge, which lies C2 beyond the last point's Y.
            if (bottomEdgeC2)
            {
                double C5AG = Position.Geometry.AnchorPts[nAncG - 1].Y + Position.Geometry.C2[Linear.mm];

                for (int i = 0; i < results.RSVedyList.Count; i++)
                {
                    if (results.RSVedyList[i] < 0)
                    {
                        double CB = C5AG - Position.Geometry.AnchorPts[i].Y;
                        e1 = Math.Min(e1, 2.0 * CB);
                        double ax = 0.85 * e1;
                        if (VRks_Re < ((Cnom / ax) + 1.0) * System.Math.Abs(results.RSVedyList[i]))
                        {
                            bBEdge = true;
                            bLEdge = false;
                            bREdge = false;
                            results.VRSSF.C1 = CB;
                            results.VRSSF.VEd = System.Math.Abs(results.RSVedyList[i]);
                        }
                        VRks_Re = Math.Max(VRks_Re, ((Cnom / ax) + 1.0) * System.Math.Abs(results.RSVedyList[i]));
                    }
                }
            }
            // Positive Vy counts for the top edge, which lies C4 before the first point's Y.
            if (topEdgeC4)
            {
                double C7AG = Position.Geometry.AnchorPts[0].Y - Position.Geometry.C4[Linear.mm];

                for (int i = 0; i < results.RSVedyList.Count; i++)
                {
                    if (results.RSVedyList[i] > 0)
                    {
                        double CT = Position.Geometry.AnchorPts[i].Y - C7AG;
                        e1 = Math.Min(e1, 2.0 * CT);
                        double ax = 0.85 * e1;
                        if (VRks_Re < ((Cnom / ax) + 1.0) * System.Math.Abs(results.RSVedyList[i]))
                        {
                            bTEdge = true;
                            bBEdge = false;
                            bLEdge = false;
                            bREdge = false;
                            results.VRSSF.C1 = CT;
                            results.VRSSF.VEd = System.Math.Abs(results.RSVedyList[i]);
                        }
                        VRks_Re = Math.Max(VRks_Re, ((Cnom / ax) + 1.0) * System.Math.Abs(results.RSVedyList[i]));
                    }
                }
            }

            // Example: a tie force of 12.1 with NRk 39.3 and γ 1.15 gives 12.1/34.2 ≈ 0.35.
            double beta = VRks_Re / (NRks / dGammaM_re);
            // In fire, with no edges, or with no shear reinforcement, the check is off and Edge is
            // 0. Edge 0 excludes no edge in the later edge-breakout selections.
            if (System.Math.Abs(VRks_Re) < TOLERANCE || !Position.Basement.IsSupplementaryReinforcedShear || Position.Geometry.Edges == 0 || Position.Loads.ActiveLoad.Type == ELoadType.FIRE)
            {
                // Even when not relevant, the resistance and factor are stored so they can be
                // displayed.
                results.VRSSF.Relevant = false;
                results.VRSSF.NRkre = NRks;
                results.VRSSF.GammaMsre = dGammaM_re;
                results.VRSSF.C1 = 0.0;
                results.VRSSF.Edge = 0;
                results.VRSSF.Beta = 0.0;
            }
            else
            {
                results.VRSSF.Relevant = true;
                results.VRSSF.NEdre = VRks_Re;
                results.VRSSF.NRkre = NRks;
                results.VRSSF.GammaMsre = dGammaM_re;
                results.VRSSF.Ds = Position.SupReS.ReS_Ds;
                results.VRSSF.Fyk = dfsk;
                results.VRSSF.k6 = 0.5;
                results.VRSSF.LegNum = nLegs_re;
                results.VRSSF.Beta = beta;
                // The single set flag becomes the edge code that later edge selections skip.
                if (bBEdge)
                    results.VRSSF.Edge = 8;
                else if (bTEdge)
                    results.VRSSF.Edge = 4;
                else if (bLEdge)
                    results.VRSSF.Edge = 2;
                else if (bREdge)
                    results.VRSSF.Edge = 1;
            }

            // Runs after ConcreteEdgeFailure. It picks the decisive edge among those whose shear
            // is not carried by this reinforcement.
            if (results.VCEF != null && results.VCEF.Relevant)
            {
                // -1 means that no edge qualified.
                int edge = -1;
                // maxBeta tracks the largest utilisation of the edges not excluded by the
                // reinforcement.
                double maxBeta = 0.0;

                // The slot order is right, bottom, left, top, and each slot is paired with its
                // reinforcement edge code.
                if (results.VCEF.Beta[0] > maxBeta && results.VRSSF.Edge != 1)
                {
                    edge = 0;
                    maxBeta = results.VCEF.Beta[0];
                }
                if (results.VCEF.Beta[1] > maxBeta && results.VRSSF.Edge != 8)
                {
                    edge = 1;
                    maxBeta = results.VCEF.Beta[1];
                }
                if (results.VCEF.Beta[2] > maxBeta && results.VRSSF.Edge != 2)
                {
                    edge = 2;
                    maxBeta = results.VCEF.Beta[2];
                }
                if (results.VCEF.Beta[3] > maxBeta && results.VRSSF.Edge != 4)
                {
                    edge = 3;
                }

                // DecisiveCase gets the slot index 0 to 3 of the governing edge, or −1.
                results.VCEF.DecisiveCase = edge;
            }
            // The ratio is returned whether or not the check is relevant.
            return beta;
        }
        /// <summary>
        /// Verankerungsversagen der Rückhängebewehrung unter Querlast
        /// </summary>
        /// <param name="results">Ergebnisse</param>
        /// <returns>Ausnutzung der Verankerungslänge</returns>
        public double AnchorageFailureOfSupplementaryReinforcement(IResults results)
        {
            if (results == null)
                throw new ArgumentNullException("results");

            // The factor is 1.0 for the EXTRAORDINARY load type and 1.15 otherwise.
            double dGammaM_re = activLoad.Type == ELoadType.EXTRAORDINARY ? 1.0 : 1.15;
            // As in the steel check, only half of the bar area counts.
            double k5 = 0.5;
            double alpha = 1.0;

            // Bemessungswert der Verbundspannung
            double fbd = GetFbd(Position.SupReS.ReS_Bond);
            double Ds = Position.SupReS.ReS_Ds;
            int nLegs_re = Position.SupReS.ReS_Count;
            // Shape code 0 reduces the anchorage length with alpha 0.7. Any other code keeps 1.0.
            if (Position.SupReS.ReS_Shape == 0)
                alpha = 0.7;

            double dAs_re = System.Math.PI * Math.Pow(Position.SupReS.ReS_Ds, 2) / 4.0;
            // fyk is capped at 600, as in the steel check.
            double dfsk = Math.Min(Position.SupReS.ReS_Fyk, 600);

            // As,req is derived from the tie force of the shear reinforcement check, so that check
            // must run first.
            double Asrqd = results.VRSSF.NEdre * dGammaM_re * 1000 / dfsk;
            // Example: 2 legs of ds 10 give 0.5·2·78.5 = 78.5 mm².
            double As = k5 * nLegs_re * dAs_re;
            // Example: tie force 12.06, fyk 500, γ 1.15 and fbd 3.041 give As,req 27.7. lb,rqd is
            // then 2.5·143.0·27.7/78.5 ≈ 126.
            double lbRqd = Ds / 4.0 * dfsk / (dGammaM_re * fbd) * Asrqd / As;
            double lbd = alpha * lbRqd;
            // The minimum length takes 0.3·lb,rqd without alpha. Continuing the example: max(37.8,
            // 100, 100) = 100.
            double lbMin = Math.Max(0.3 * lbRqd, 10.0 * Ds);
            lbMin = Math.Max(lbMin, 100.0);
            // Continuing the example: lb,d = max(0.7·126 = 88, 100) = 100, so the ratio is 1.
            lbd = Math.Max(lbd, lbMin);

            // Anchorage is checked only for a relevant steel check with shear reinforcement
            // present.
            if (!results.VRSSF.Relevant || ! Position.Basement.IsSupplementaryReinforcedShear)
            {
                results.VRSAF.Relevant = false;
                results.VRSAF.Beta = 0;
            }
            else
            {
                // Relevant results are written here. The length test below can then flag a
                // too-long anchorage.
                results.VRSAF.Relevant = true;
                // The returned ratio is lb,min/lb,d. lbd is raised to at least lb,min, so the
                // ratio never exceeds 1.
                results.VRSAF.Beta = lbMin / lbd;
                results.VRSAF.Alpha = alpha;
                results.VRSAF.As = dAs_re;
                results.VRSAF.Asrqd = Asrqd;
                results.VRSAF.Ds = Ds;
                results.VRSAF.Fbd = fbd;
                results.VRSAF.Fyk = dfsk;
                results.VRSAF.Lbrqd = lbRqd;
                results.VRSAF.LegNum = nLegs_re;
                // The flag is reset before the switch, so an edge code without a matching case
                // leaves it false.
                results.VRSAF.LdbTooLong = false;
                switch (results.VRSSF.Edge)
                {
                    // The anchorage length is measured across the member toward the opposite edge.
                    // Edge code 1 (right) uses the left bit and C3, code 2 uses the right bit and
                    // C1, and so on.
                    case 1:
                        // Example: group width 200, C3 100 and cover 30 leave 270. A design length
                        // of 300 sets the flag.
                        if ((Position.Geometry.Edges & 1) == 1 && anchorRect.Width + Position.Geometry.C3[Linear.mm] - Position.Basement.Cnom[Linear.mm] < lbd)
                            results.VRSAF.LdbTooLong = true;
                        break;
                    case 2:
                        if ((Position.Geometry.Edges & 2) == 2 && anchorRect.Width + Position.Geometry.C1[Linear.mm] - Position.Basement.Cnom[Linear.mm] < lbd)
                            results.VRSAF.LdbTooLong = true;
                        break;
                    case 4:
                        // Code 4 (top) measures toward the bottom edge with C2 and the group
                        // height.
                        if ((Position.Geometry.Edges & 8) == 8 && anchorRect.Height + Position.Geometry.C2[Linear.mm] - Position.Basement.Cnom[Linear.mm] < lbd)
                            results.VRSAF.LdbTooLong = true;
                        break;
                    case 8:
                        if ((Position.Geometry.Edges & 4) == 4 && anchorRect.Height + Position.Geometry.C4[Linear.mm] - Position.Basement.Cnom[Linear.mm] < lbd)
                            results.VRSAF.LdbTooLong = true;
                        break;
                    // Code 3 and code 0 make no length test.
                    case 3:
                        break;
                }
            }
            // The same ratio is returned whether or not the check is relevant.
            return lbMin / lbd;
        }

        /// <summary>
        /// Stahlversagen der Rückhängebewehrung unter Zug
        /// </summary>
        /// <param name="results">Ergebnisse</param>
        /// <returns>Ausnutzung beta = NEd/(NRk,re/GammaMs,re)</returns>
        public double ReinforcementSteelFailure(IResults results)
        {
            if (results == null)
                throw new ArgumentNullException("results");

            // The factor is 1.0 for the EXTRAORDINARY load type and 1.15 otherwise.
            double dGammaM_re = activLoad.Type == ELoadType.EXTRAORDINARY ? 1.0 : 1.15;
            double dAs_re = System.Math.PI * Math.Pow(Position.SupReT.ReT_Ds, 2) / 4.0;
            int nLegs_re = Position.SupReT.ReT_Count;
            double dfsk = Math.Min(Position.SupReT.ReT_Fyk, 600);
            // Here the full bar area is used without the 0.5 factor used for shear. Example: 2
            // legs of ds 12 with fyk 500 give 2·113.1·500/1000 ≈ 113 kN. fyk is capped at 600.
            double NRks = nLegs_re * dAs_re * dfsk / 1000;
            // Example: tension 30 with NRk 113.1 and γ 1.15 gives 30/98.3 ≈ 0.31.
            double betaN = results.RSNedBoltMax / (NRks / dGammaM_re);

            // Not relevant without tension or without tension reinforcement. The resistance is
            // still recorded.
            if (System.Math.Abs(results.RSNedBoltMax) < TOLERANCE || ! Position.Basement.IsSupplementaryReinforced )
            {
                results.VRTSF.Relevant = false;
                results.VRTSF.NRkre = NRks;
                results.VRTSF.GammaMsre = dGammaM_re;
                results.VRTSF.Beta = 0;
            }
            else
            {
                results.VRTSF.Relevant = true;
                results.VRTSF.Nedre = results.RSNedBoltMax;
                results.VRTSF.NRkre = NRks;
                results.VRTSF.GammaMsre = dGammaM_re;
                results.VRTSF.LegNum = nLegs_re;
                results.VRTSF.Ds = Position.SupReT.ReT_Ds;
                results.VRTSF.As = dAs_re;
                // The stored fyk is the value as entered, while the resistance used the capped
                // value.
                results.VRTSF.Fyk = Position.SupReT.ReT_Fyk;
                results.VRTSF.Beta = betaN;
            }

            // The ratio is returned whether or not the check is relevant.
            return betaN;
        }

        /// <summary>
        /// Verankerungsversagen der Rückhängebewehrung unter Zug
        /// </summary>
        /// <param name="results"></param>
        /// <returns>Ausnutzung beta = NEd/NRd,a</returns>
        public double ReinforcementAnchorageFailure(IGarsarixAnchor anchor, IResults results)
        {
            if (results == null)
                throw new ArgumentNullException("results");

            // This alpha enters only the bond resistance NRd,a, not the required length below.
            double alpha = 0.7;
            // k5 is 1 here, so the full bond resistance is used.
            double k5 = 1.0;
            // The factor is 1.0 for the EXTRAORDINARY load type and 1.15 otherwise.
            double dGammaM_re = activLoad.Type == ELoadType.EXTRAORDINARY ? 1.0 : 1.15;
            // The bond condition code of the tension reinforcement picks the bond stress.
            double fbd = GetFbd(Position.SupReT.ReT_Bond);

            double Ds = Position.SupReT.ReT_Ds;
            double DH, R;
            // The position supplies the bond length L1 and fills DH and R, which are only
            // recorded.
            double L1 = Position.SupReTAnchorageLength(out DH, out R);
            int nLegs_re = Position.SupReT.ReT_Count;

            // This is the bond resistance over length L1: NRd,a = n·L1·π·ds·fbd/α/k5 in kN.
            // Example: 2 legs, L1 200, ds 10, fbd 3.04 and α 0.7 give 2·200·31.4·3.04/0.7/1000 ≈
            // 54.6 kN.
            double NRda = nLegs_re * L1 * System.Math.PI * Ds * fbd / alpha / k5 / 1000;
            double Neda = results.RSNedBoltMax;
            // Example: tension 30 with NRd,a 54.6 gives 0.55. This is already a design ratio, so
            // no partial factor is applied here.
            double beta = Neda / NRda;

            // The first alpha of 0.7 applies only to NRd,a. The alpha here, which depends on
            // shape, drives the required anchorage length.
            alpha = 1.0;
            if (Position.SupReT.ReT_Shape == 0)
                alpha = 0.7;
            double dAs_re = System.Math.PI * Math.Pow(Position.SupReT.ReT_Ds, 2) / 4.0;
            double dfsk = Math.Min(Position.SupReT.ReT_Fyk, 600);

            // Example: tension 30, γ 1.15 and fyk 500 give As,req = 69 mm².
            double Asrqd = Neda * 1000 * dGammaM_re / dfsk;
            // Here all legs count in full, unlike the 0.5 factor of the shear reinforcement.
            double As = nLegs_re * dAs_re;
            // lb,rqd = ds/4 · fyd/fbd · As,req/As. Example: ds 10, fyk 500, γ 1.15, fbd 3.04 and a
            // full As give 2.5·434.8/3.04 ≈ 358 mm.
            double lbRqd = Ds / 4.0 * dfsk / (dGammaM_re * fbd) * Asrqd / As;
            // Continuing the example: As,req/As = 69/157, so lb,rqd ≈ 157. With shape 0, lb,d ≈
            // 110.
            double lbd = alpha * lbRqd;
            // The minimum anchorage length is max(0.3·α·lb,rqd, 10·ds, 100 mm).
            double lbMin = Math.Max(0.3 * alpha * lbRqd, 10.0 * Ds);
            // Unlike the shear version, alpha enters the minimum here, and the floor of 100 still
            // applies.
            lbMin = Math.Max(lbMin, 100.0);
            lbd = Math.Max(lbd, lbMin);

            // Not relevant without tension or without tension reinforcement. NRd,a is still
            // stored.
            if (System.Math.Abs(Neda) < TOLERANCE || ! Position.Basement.IsSupplementaryReinforced)
            {
                results.VRTAF.Relevant = false;
                results.VRTAF.NRda = NRda;
                results.VRTAF.Beta = 0;
            }
            else
            {
                results.VRTAF.Relevant = true;
                results.VRTAF.Neda = Neda;
                results.VRTAF.NRda = NRda;
                results.VRTAF.Beta = beta;
                results.VRTAF.Alpha = alpha;
                results.VRTAF.As = dAs_re;
                results.VRTAF.Asrqd = Asrqd;
                results.VRTAF.Ds = Ds;
                results.VRTAF.DH = DH;
                results.VRTAF.R = R;
                results.VRTAF.Fbd = fbd;
                results.VRTAF.Fyk = dfsk;
                results.VRTAF.L1 = L1;
                results.VRTAF.Lbrqd = lbRqd;
                results.VRTAF.LegNum = nLegs_re;
                // The member depth left after both covers and L1 must hold the design anchorage
                // length, or LdbTooLong is set.
                results.VRTAF.LdbTooLong = Position.Basement.Thickness[Linear.mm] - (Position.Basement.Cnom[Linear.mm]*2) - L1 < Math.Max(lbd, lbMin);

            }

            // The ratio is returned whether or not the check is relevant.
            return beta;
        }

        /// <summary>
        /// Stahlversagen des Befestigungsmittels unter Querlast ohne bzw. mit Hebelarm
        /// </summary>
        /// <param name="anchor">Anker</param>
        /// <param name="sType">Typ für die Tabellenabfrage</param>
        /// <param name="ScrewStrengthClass">Schraubenklasse</param>
        /// <param name="results">Ergebnisse</param>
        /// <returns>Ausnutzung beta</returns>
        public double SteelShearFailureOfFastener(IGarsarixAnchor anchor, string sType, string ScrewStrengthClass, IResults results)
        {
            if (results == null)
                throw new ArgumentNullException("results");

            // All steel shear values stay at these defaults when no table row matches.
            double dVRks = 0.0;
            double dMRks0 = 0.0;
            double dGammaMs = 1.0;
            double dGammaMsLever = 1.0;
            // betaV is assigned on each path before use.
            double betaV;

            // In fire both shear resistance and bending resistance come from the fire table, and
            // the fire partial factor is used for both.
            if (Position.Loads.ActiveLoad.Type == ELoadType.FIRE)
            {
                // As in steel tension, the fire row is keyed by type, thread and duration name.
                string fireDuration = Position.Loads.ActiveLoad.Fireload.Duration.ToString();
                string query = "select * from TAB_F_Rks_fi where TYP = \"" + SqlValue(sType) + "\" AND M = \"" + SqlValue(anchor.Thread) + "\" AND FRD = \"" + SqlValue(fireDuration) + "\"";
                DataTable dt = ((IDataBaseConnection)DataBaseService).readDataTable(query, "TAB_F_Rks_fi");
                if (dt != null && dt.Rows.Count > 0)
                {
                    dVRks = (double)dt.Rows[0]["F_Rks_fi"];
                    dGammaMs = (double)dt.Rows[0]["GammaMs_fi"];
                    dMRks0 = (double)dt.Rows[0]["M_Rks_0_fi"];
                    // In fire the lever-arm factor is the same fire factor, since the fire table
                    // has no separate one.
                    dGammaMsLever = (double)dt.Rows[0]["GammaMs_fi"];
                }
            }
            else
            {
                // The table values are unboxed with (double). A column stored as another numeric
                // type throws InvalidCastException. No matching row leaves every resistance at 0,
                // so the utilisation becomes infinite.
                string query = "select * from TAB_V_Rks where TYP = \"" + SqlValue(sType) + "\" AND M = \"" + SqlValue(anchor.Thread) + "\" AND Screw_Class = \"" + SqlValue(ScrewStrengthClass) + "\"";
                // Outside fire the row is keyed by type, thread and screw class.
                DataTable dt = ((IDataBaseConnection)DataBaseService).readDataTable(query, "TAB_V_Rks");
                if (dt != null && dt.Rows.Count > 0)
                {
                    dVRks = (double)dt.Rows[0]["V_Rks"];
                    dGammaMs = (double)dt.Rows[0]["GammaMs"];
                    dMRks0 = (double)dt.Rows[0]["M_Rks_0"];
                    // The lever-arm factor is read from its own column outside fire.
                    dGammaMsLever = (double)dt.Rows[0]["GammaMs_Lever"];
                }
            }

            // k7 is fixed at 1 and only scales the shear resistance without lever.
            double k7 = 1.0;
            // RSVedBoltMax is the shear used for the check without lever. With a lever, each
            // anchor's resultant is checked instead.
            double Veds = results.RSVedBoltMax;
            // With stand-off and a positive lever, the shear resistance comes from bending. MRk,s
            // = MRk,s0·(1 − NEd/NRd,s), which drops to 0 once tension uses the full steel
            // resistance. VRk,s,M = αM·MRk,s/l, with αM = 1 for free rotation and 2 for restraint.
            if (Position.Geometry.IsStandOff && Position.Geometry.Lever[Linear.mm] > 0)
            {
                // Querlast mit Hebelarm
                string M = anchor.Thread;
                // The tension resistance is read again here, because the bending resistance is
                // reduced by the tension used.
                double dNRks = 0.0;
                double dGammaMsN = 1.0;
                if (Position.Loads.ActiveLoad.Type == ELoadType.FIRE)
                {
                    string fireDuration = Position.Loads.ActiveLoad.Fireload.Duration.ToString();
                    string query = "select * from TAB_F_Rks_fi where TYP = \"" + SqlValue(sType) + "\" AND M = \"" + SqlValue(anchor.Thread) + "\" AND FRD = \"" + SqlValue(fireDuration) + "\"";
                    DataTable dt = ((IDataBaseConnection)DataBaseService).readDataTable(query, "TAB_F_Rks_fi");
                    if (dt != null && dt.Rows.Count > 0)
                    {
                        dNRks = (double)dt.Rows[0]["F_Rks_fi"];
                        dGammaMsN = (double)dt.Rows[0]["GammaMs_fi"];
                    }
                }
                else
                {
                    string query = "select * from TAB_N_Rks where TYP = \"" + SqlValue(sType) + "\" AND M = \"" + SqlValue(M) + "\" AND Screw_Class = \"" + SqlValue(ScrewStrengthClass) + "\"";
                    DataTable dt = ((IDataBaseConnection)DataBaseService).readDataTable(query, "TAB_N_Rks");
                    if (dt != null && dt.Rows.Count > 0)
                    {
                        dNRks = (double)dt.Rows[0]["N_Rk,s"];
                        dGammaMsN = Position.Loads.ActiveLoad.Type == ELoadType.EXTRAORDINARY
                            ? (double)dt.Rows[0]["GammaMs_Ex"]
                            : (double)dt.Rows[0]["GammaMs"];
                    }
                }

                // reduction keeps its last value across anchors. With no tension resistance found
                // it stays 1, so MRks equals MRks0.
                double reduction = 1.0;
                // Only a strictly larger ratio replaces the recorded values.
                double maxBeta = 0.0;
                // RSVedxList, RSVedyList and RSNedList must be index-aligned with AnchorPts.
                for (int i = 0; i < Position.Geometry.AnchorPts.Count; i++)
                {
                    // Example: Vx 3 and Vy 4 give a resultant shear of 5.
                    double Ved = Math.Sqrt(Math.Pow(results.RSVedxList[i], 2.0) + Math.Pow(results.RSVedyList[i], 2.0));
                    // One resultant shear is appended per anchor on each call, so RSVedList grows
                    // with every lever-arm evaluation on the same results.
                    results.RSVedList.Add(Ved);
                    double Ned = results.RSNedList[i];
                    if (Math.Abs(dNRks) > TOLERANCE)
                        reduction = 1.0 - Ned / (dNRks / dGammaMsN);
                    double MRks = reduction <= 0 ? 0.0 : dMRks0 * reduction;
                    double alphaM = Position.Geometry.IsFreeRotate ? 1.0 : 2.0;
                    // Example: MRks0 120 with reduction 0.5 gives 60. With αM 2 and lever 40 the
                    // resistance is 3, and a shear of 5 with γ 1.25 gives 5/2.4 ≈ 2.08.
                    double VRksLever = alphaM * MRks / Position.Geometry.Lever[Linear.mm];
                    // A non-positive bending resistance gives utilisation MaxValue, so the anchor
                    // always fails this check.
                    if (VRksLever <= 0)
                        betaV = double.MaxValue;
                    else
                        betaV = Ved / (VRksLever / dGammaMsLever);
                    if (betaV > maxBeta)
                    {
                        // VSSF records the anchor with the largest bending ratio.
                        results.VSSF.Relevant = true;
                        results.VSSF.Veds = Ved;
                        // A non-positive lever resistance is stored as 0, while its ratio stays
                        // MaxValue.
                        results.VSSF.VRks = VRksLever <= 0 ? 0.0 : VRksLever;
                        results.VSSF.GammaMs = dGammaMsLever;
                        results.VSSF.AlphaM = alphaM;
                        results.VSSF.Lever = Position.Geometry.Lever[Linear.mm];
                        results.VSSF.MRks = MRks;
                        results.VSSF.MRks0 = dMRks0;
                        results.VSSF.Neds = Ned;
                        // The design tension resistance is recorded so the reduction can be
                        // traced.
                        results.VSSF.Nrds = dNRks / dGammaMsN;
                        results.VSSF.Beta = betaV;
                        maxBeta = betaV;
                    }
                }
                // If no anchor produced a positive ratio, the check is not relevant, and the
                // resistance without lever is shown instead.
                if (maxBeta <= 0)
                {
                    results.VSSF.Relevant = false;
                    results.VSSF.VRks = dVRks;
                    results.VSSF.GammaMs = dGammaMsLever;
                }
                // The values without lever are stored for the lever-arm edge check, which reads
                // them.
                results.VSSF.VRks_nolever = dVRks;
                results.VSSF.GammaMs_nolever = dGammaMs;
                // The reported Beta is at least the check without lever, so a short lever can
                // never give a lower utilisation than pure shear.
                results.VSSF.Beta = Math.Max(results.VSSF.Beta, Veds / (k7 * dVRks / dGammaMs));
            }
            else
            {
                // Querlast ohne Hebelarm
                betaV = Veds / (k7 * dVRks / dGammaMs);
                // Below the tolerance the check is not relevant and Beta is not written.
                if (Math.Abs(Veds) < TOLERANCE)
                {
                    results.VSSF.Relevant = false;
                    results.VSSF.VRks = dVRks;
                    results.VSSF.GammaMs = dGammaMs;
                }
                else
                {
                    // Example: shear 8 with VRk,s 30 and γ 1.25 gives 8/24 ≈ 0.33.
                    results.VSSF.Relevant = true;
                    results.VSSF.Veds = Veds;
                    results.VSSF.VRks = dVRks;
                    results.VSSF.GammaMs = dGammaMs;
                    results.VSSF.Beta = betaV;
                }
            }
            // The stored Beta is returned. When the check is not relevant and Beta was not
            // written, this is whatever VSSF.Beta already held.
            return results.VSSF.Beta;
        }

        /// <summary>
        /// Interaktion Zug und Querlast bei Stahlversagen
        /// </summary>
        /// <param name="beta_Ns">Beta zu Zug</param>
        /// <param name="beta_Vs">Beta zu Querkraft</param>
        /// <param name="results">Ergebnisse</param>
        /// <returns>Ausnutzung der Interaktion</returns>
        public double CombinedTensionShearSteelFailure(double  beta_Ns, double beta_Vs, IResults results)
        {
            if (results == null)
                throw new ArgumentNullException("results");

            // This is the steel interaction βN² + βV². Example: 0.6 and 0.5 give 0.36 + 0.25 =
            // 0.61. The sum is returned even when the check is marked not relevant.
            double CTSSF = Math.Pow(beta_Ns, 2.0) + Math.Pow(beta_Vs, 2.0);

            // Both ratios must be positive for the interaction to be relevant. The sum is still
            // returned.
            if (beta_Ns > 0 && beta_Vs > 0)
            {
                results.VCTSSF.Relevant = true;
                results.VCTSSF.NBeta = beta_Ns;
                results.VCTSSF.VBeta = beta_Vs;
                // Alpha records the exponent used, here 2.
                results.VCTSSF.Alpha = 2.00;
                results.VCTSSF.Beta = Math.Pow(beta_Ns, 2.0) + Math.Pow(beta_Vs, 2.0);
            }
            else
                results.VCTSSF.Relevant = false;
            // With a lever arm, tension is already part of the reduced bending resistance in the
            // shear check. The quadratic interaction is therefore not reported.
            if (Position.Geometry.IsStandOff && Position.Geometry.Lever[Linear.mm] > 0)
                results.VCTSSF.Relevant = false;

            // The quadratic sum is returned even when the check is not relevant.
            return CTSSF;
        }

        /// <summary>
        /// Interaktion Zug und Querlast bei den übrigen Versagensarten
        /// </summary>
        /// <param name="beta_Nmax">Maximaler Beta zu Zug</param>
        /// <param name="beta_Vmax">Maximaler Beta zu Querkraft</param>
        /// <param name="results">Ergebnisse</param>
        /// <returns>Ausnutzung der Interaktion</returns>
        public double CombinedTensionShearOtherFailure(double beta_Nmax, double beta_Vmax, IResults results)
        {
            if (results == null)
                throw new ArgumentNullException("results");

            // COF stays 0 when one of the two maxima is not positive.
            double COF = 0.0;
            // Only positive maxima on both sides make an interaction.
            if (beta_Nmax > 0 && beta_Vmax > 0)
            {
                results.VCTSOF.Relevant = true;
                results.VCTSOF.NBeta = beta_Nmax;
                results.VCTSOF.VBeta = beta_Vmax;

                // The smaller of the linear form (βN+βV)/1.2 and βN^1.5 + βV^1.5 is taken.
                // Example: 0.6 and 0.5 give 0.917 against 0.818, so exponent 1.5 governs.
                if (((beta_Nmax + beta_Vmax) / 1.2) < (Math.Pow(beta_Nmax, 1.5) + Math.Pow(beta_Vmax, 1.5)))
                {
                    // Alpha 1.0 records that the linear form governed.
                    results.VCTSOF.Alpha = 1.0;
                    results.VCTSOF.Beta = (beta_Nmax + beta_Vmax) / 1.2;
                    COF = (beta_Nmax + beta_Vmax) / 1.2;
                }
                else
                {
                    // Alpha 1.5 records the power form.
                    results.VCTSOF.Alpha = 1.5;
                    results.VCTSOF.Beta = Math.Pow(beta_Nmax, 1.5) + Math.Pow(beta_Vmax, 1.5);
                    COF = Math.Pow(beta_Nmax, 1.5) + Math.Pow(beta_Vmax, 1.5);
                }
            }
            else
            {
                // Not relevant when tension or shear is absent.
                results.VCTSOF.Relevant = false;
            }

            // When supplementary reinforcement exists for only one of tension or shear, the
            // exponent is 2/3. Example: 0.6^(2/3) + 0.5^(2/3) ≈ 0.711 + 0.630 = 1.34.
            if (Position.Basement.IsSupplementaryReinforced && !Position.Basement.IsSupplementaryReinforcedShear ||
            !Position.Basement.IsSupplementaryReinforced && Position.Basement.IsSupplementaryReinforcedShear)
            {
                // This replaces the result set above, but only when both maxima are positive.
                if (beta_Nmax > 0 && beta_Vmax > 0)
                {
                    results.VCTSOF.Relevant = true;
                    results.VCTSOF.NBeta = beta_Nmax;
                    results.VCTSOF.VBeta = beta_Vmax;

                    // Alpha 2/3 records the reduced exponent.
                    results.VCTSOF.Alpha = 2.0 / 3.0;
                    results.VCTSOF.Beta = Math.Pow(beta_Nmax, 2.0 / 3.0) + Math.Pow(beta_Vmax, 2.0 / 3.0);
                    COF = Math.Pow(beta_Nmax, 2.0 / 3.0) + Math.Pow(beta_Vmax, 2.0 / 3.0);
                }
            }

            // The governing interaction sum is returned, or 0.
            return COF;
        }

        /// <summary>
        /// Randbetonbruch durch Querlast
        /// </summary>
        /// <param name="anchor">Anker</param>
        /// <param name="results">Ergebnisse</param>
        /// <returns>Maximale Ausnutzung</returns>
        public double ConcreteEdgeFailure(IGarsarixAnchor anchor, IResults results)
        {
            if (results == null)
                throw new ArgumentNullException("results");

            // VRkc first receives each edge's resistance and at the end becomes the largest edge
            // utilisation.
            double VRkc = 0.0;
            // A1..A4 are the widths along the right, bottom, left and top edges, in that order.
            double A1 = 0.0, A2 = 0.0, A3 = 0.0, A4 = 0.0;
            // Pzmax = min(10·hef, 60·d) stands in as the edge distance wherever there is no edge.
            // Example: hef 100 and d 12 give min(1000, 720) = 720.
            double Pzmax = Math.Min(anchor.Hef * 10.0, anchor.Dnom * 60.0);
            
            // With no edge bit set, edge breakout cannot occur and the check is switched off.
            if ((Position.Geometry.Edges & 2) != 2 && (Position.Geometry.Edges & 8) != 8 && (Position.Geometry.Edges & 1) != 1 && (Position.Geometry.Edges & 4) != 4)
            {
                // With no edge bit set the method returns 0, and only the two flags are written.
                results.VCEF.Relevant = false;
                results.VCEF.UnconservativeCase = false;
            }
            else
            {
                double C1_Rand, C2_Rand, C3_Rand, C4_Rand;
                // The reference rectangles start empty and take only anchors with a zero hole
                // offset in their direction, or all anchors when holes are to be filled.
                Rect anchorRectX = Rect.Empty;
                Rect anchorRectY = Rect.Empty;
                // These record the gap between the outer row or column and its neighbour. The
                // narrow-member rule uses them for groups.
                double cminusc1_2 = 0.0, cminusc2_2 = 0.0, cminusc3_2 = 0.0, cminusc4_2 = 0.0;
                // HolePts must be index-aligned with AnchorPts.
                for (int i = 0; i < Position.Geometry.AnchorPts.Count; i++)
                {
                    // Only anchors whose hole offset is zero in that direction span the reference
                    // rectangle, unless holes are to be filled, in which case all anchors count.
                    // The edge distance is then taken from that rectangle plus the given c.
                    if (Math.Abs(Position.Geometry.HolePts[i].X) < 0.00001 || Position.IsToFillHoles)
                    {
                        if (anchorRectX.IsEmpty)
                            anchorRectX = new Rect(Position.Geometry.AnchorPts[i], Position.Geometry.AnchorPts[i]);
                        else
                            anchorRectX.Union(Position.Geometry.AnchorPts[i]);
                    }
                    if (Math.Abs(Position.Geometry.HolePts[i].Y) < 0.00001 || Position.IsToFillHoles)
                    {
                        if (anchorRectY.IsEmpty)
                            anchorRectY = new Rect(Position.Geometry.AnchorPts[i], Position.Geometry.AnchorPts[i]);
                        else
                            anchorRectY.Union(Position.Geometry.AnchorPts[i]);
                    }
                }

                // Example: anchorRect.Right 200 with reference right side 150 and C1 100 gives
                // 150. Missing edges use Pzmax.
                C1_Rand = rightEdgeC1 ? (Math.Abs(anchorRect.Right - anchorRectX.Right) + Position.Geometry.C1[Linear.mm]) : Pzmax;
                C2_Rand = bottomEdgeC2 ? (Math.Abs(anchorRect.Bottom - anchorRectY.Bottom) + Position.Geometry.C2[Linear.mm]) : Pzmax;
                C3_Rand = leftEdgeC3 ? (Math.Abs(anchorRect.Left - anchorRectX.Left) + Position.Geometry.C3[Linear.mm]) : Pzmax;
                C4_Rand = topEdgeC4 ? (Math.Abs(anchorRect.Top - anchorRectY.Top) + Position.Geometry.C4[Linear.mm]) : Pzmax;

                double CstarcritR = Position.Basement.Thickness[Linear.mm];
                // The critical depth for each edge is min(member thickness, 1.5·c).
                double c1crit = Math.Min(Position.Basement.Thickness[Linear.mm], 1.5 * C1_Rand);
                // Example: thickness 200 with C2_Rand 100 gives min(200, 150) = 150.
                double c2crit = Math.Min(Position.Basement.Thickness[Linear.mm], 1.5 * C2_Rand);
                double c3crit = Math.Min(Position.Basement.Thickness[Linear.mm], 1.5 * C3_Rand);
                double c4crit = Math.Min(Position.Basement.Thickness[Linear.mm], 1.5 * C4_Rand);

                List<double> uniqueXs = new List<double>();
                List<double> uniqueYs = new List<double>();
                List<Point> anchorPoints = new List<Point>(Position.Geometry.AnchorPts);

                for (int i = 0; i < Position.Geometry.AnchorPts.Count; i++)
                {
                    if (!(uniqueXs.Contains(Math.Round(Position.Geometry.AnchorPts[i].X, 2, MidpointRounding.AwayFromZero))))
                        uniqueXs.Add(Math.Round(Position.Geometry.AnchorPts[i].X, 2, MidpointRounding.AwayFromZero));
                    if (!(uniqueYs.Contains(Math.Round(Position.Geometry.AnchorPts[i].Y, 2, MidpointRounding.AwayFromZero))))
                        uniqueYs.Add(Math.Round(Position.Geometry.AnchorPts[i].Y, 2, MidpointRounding.AwayFromZero));
                }
                uniqueXs.Sort();
                uniqueYs.Sort();

                // The grid walk runs by column and then by row, and each cell matches at most one
                // anchor.
                for (int j = 0; j < uniqueXs.Count; j++)
                {
                    for (int k = 0; k < uniqueYs.Count; k++)
                    {
                        for (int i = 0; i < anchorPoints.Count; i++)
                        {
                            if (Math.Abs(anchorPoints[i].X - uniqueXs[j]) < CalculationBase.epsilon && Math.Abs(anchorPoints[i].Y - uniqueYs[k]) < CalculationBase.epsilon)
                            {
                                // With more than 4 anchors, the outer rows collect width even on
                                // sides without an edge. A1..A4 are the widths of the breakout
                                // body along each edge. Each anchor adds at most 1.5·c per side,
                                // or half the spacing to its neighbour.
                                if (j == 0 && (leftEdgeC3 || Position.Geometry.AnchorPts.Count > 4))
                                {
                                    // Example for the left edge: C3_Rand 100 and a top edge 60
                                    // give 60. A single row without a bottom edge adds 150, so A3
                                    // is 210.
                                    if (k == 0)
                                    {
                                        A3 += Math.Min(1.5 * C3_Rand, topEdgeC4 ? Position.Geometry.C4[Linear.mm] : 1.5 * C3_Rand);

                                        if (uniqueYs.Count > k + 1)
                                            A3 += Math.Min(1.5 * C3_Rand, (uniqueYs[k + 1] - uniqueYs[k]) / 2);
                                        else
                                            A3 += Math.Min(1.5 * C3_Rand, bottomEdgeC2 ? Position.Geometry.C2[Linear.mm] : 1.5 * C3_Rand);
                                    }
                                    else
                                    {
                                        if (k == uniqueYs.Count - 1)
                                        {
                                            A3 += Math.Min(1.5 * C3_Rand, (uniqueYs[k] - uniqueYs[k - 1]) / 2);
                                            A3 += Math.Min(1.5 * C3_Rand, bottomEdgeC2 ? Position.Geometry.C2[Linear.mm] : 1.5 * C3_Rand);
                                        }
                                        else
                                        {
                                            A3 += Math.Min(1.5 * C3_Rand, (uniqueYs[k] - uniqueYs[k - 1]) / 2);
                                            A3 += Math.Min(1.5 * C3_Rand, (uniqueYs[k + 1] - uniqueYs[k]) / 2);
                                        }
                                    }

                                    // The gap from the first column to the second is recorded for
                                    // the narrow-member rule of the top and bottom edges.
                                    if (uniqueXs.Count > j + 1)
                                        cminusc3_2 = uniqueXs[j + 1] - uniqueXs[j];
                                }
                                // The right column mirrors the left one, with C1_Rand.
                                if (j == uniqueXs.Count - 1 && (rightEdgeC1 || Position.Geometry.AnchorPts.Count > 4))
                                {
                                    if (k == 0)
                                    {
                                        A1 += Math.Min(1.5 * C1_Rand, topEdgeC4 ? Position.Geometry.C4[Linear.mm] : 1.5 * C1_Rand);

                                        if (uniqueYs.Count > k + 1)
                                            A1 += Math.Min(1.5 * C1_Rand, (uniqueYs[k + 1] - uniqueYs[k]) / 2);
                                        else
                                            A1 += Math.Min(1.5 * C1_Rand, bottomEdgeC2 ? Position.Geometry.C2[Linear.mm] : 1.5 * C1_Rand);
                                    }
                                    else
                                    {
                                        if (k == uniqueYs.Count - 1)
                                        {
                                            A1 += Math.Min(1.5 * C1_Rand, (uniqueYs[k] - uniqueYs[k - 1]) / 2);
                                            A1 += Math.Min(1.5 * C1_Rand, bottomEdgeC2 ? Position.Geometry.C2[Linear.mm] : 1.5 * C1_Rand);
                                        }
                                        else
                                        {
                                            A1 += Math.Min(1.5 * C1_Rand, (uniqueYs[k] - uniqueYs[k - 1]) / 2);
                                            A1 += Math.Min(1.5 * C1_Rand, (uniqueYs[k + 1] - uniqueYs[k]) / 2);
                                        }
                                    }

                                    if (j > 0)
                                        cminusc1_2 = uniqueXs[j] - uniqueXs[j - 1];
                                }
                                // The top row sums along the columns, limited by the side edges C3
                                // and C1.
                                if (k == 0 && (topEdgeC4 || Position.Geometry.AnchorPts.Count > 4))
                                {
                                    if (j == 0)
                                    {
                                        A4 += Math.Min(1.5 * C4_Rand, leftEdgeC3 ? Position.Geometry.C3[Linear.mm] : 1.5 * C4_Rand);

                                        if (uniqueXs.Count > j + 1)
                                            A4 += Math.Min(1.5 * C4_Rand, (uniqueXs[j + 1] - uniqueXs[j]) / 2);
                                        else
                                            A4 += Math.Min(1.5 * C4_Rand, rightEdgeC1 ? Position.Geometry.C1[Linear.mm] : 1.5 * C4_Rand);
                                    }
                                    else 
                                    {
                                        if (j == uniqueXs.Count - 1)
                                        {
                                            A4 += Math.Min(1.5 * C4_Rand, (uniqueXs[j] - uniqueXs[j - 1]) / 2);
                                            A4 += Math.Min(1.5 * C4_Rand, rightEdgeC1 ? Position.Geometry.C1[Linear.mm] : 1.5 * C4_Rand);
                                        }
                                        else
                                        {
                                            A4 += Math.Min(1.5 * C4_Rand, (uniqueXs[j] - uniqueXs[j - 1]) / 2);
                                            A4 += Math.Min(1.5 * C4_Rand, (uniqueXs[j + 1] - uniqueXs[j]) / 2);
                                        }
                                    }

                                    if (uniqueYs.Count > k + 1)
                                        cminusc4_2 = uniqueYs[k + 1] - uniqueYs[k];
                                }
                                // The bottom row mirrors the top, with C2_Rand.
                                if (k == uniqueYs.Count - 1 && (bottomEdgeC2 || Position.Geometry.AnchorPts.Count > 4))
                                {
                                    if (j == 0)
                                    {
                                        A2 += Math.Min(1.5 * C2_Rand, leftEdgeC3 ? Position.Geometry.C3[Linear.mm] : 1.5 * C2_Rand);

                                        if (uniqueXs.Count > j + 1)
                                            A2 += Math.Min(1.5 * C2_Rand, (uniqueXs[j + 1] - uniqueXs[j]) / 2);
                                        else
                                            A2 += Math.Min(1.5 * C2_Rand, rightEdgeC1 ? Position.Geometry.C1[Linear.mm] : 1.5 * C2_Rand);
                                    }
                                    else
                                    {
                                        if (j == uniqueXs.Count - 1)
                                        {
                                            A2 += Math.Min(1.5 * C2_Rand, (uniqueXs[j] - uniqueXs[j - 1]) / 2);
                                            A2 += Math.Min(1.5 * C2_Rand, rightEdgeC1 ? Position.Geometry.C1[Linear.mm] : 1.5 * C2_Rand);
                                        }
                                        else
                                        {
                                            A2 += Math.Min(1.5 * C2_Rand, (uniqueXs[j] - uniqueXs[j - 1]) / 2);
                                            A2 += Math.Min(1.5 * C2_Rand, (uniqueXs[j + 1] - uniqueXs[j]) / 2);
                                        }
                                    }

                                    if (k > 0)
                                        cminusc2_2 = uniqueYs[k] - uniqueYs[k - 1];
                                }

                                // Each matched anchor is removed so that it adds width only once,
                                // even if rounded coordinates match twice.
                                anchorPoints.RemoveAt(i);
                                // The break moves on to the next grid cell.
                                break;
                            }
                        }
                        
                    }
                }  
              
                // betam holds the largest edge ratio so far.
                double betam = 0.0;
                double Ved = 0.0;
                // The partial factor is 1.2 for the EXTRAORDINARY load type and 1.5 otherwise.
                // Fire sets it to 1.0.
                double gammaM_c = activLoad.Type == ELoadType.EXTRAORDINARY ? 1.2 : 1.5;
                
                if (Position.Loads.ActiveLoad.Type == ELoadType.FIRE)
                    gammaM_c = 1.0;

                // The check starts as not relevant. Each edge whose ratio raises betam sets it
                // again.
                results.VCEF.Relevant = false;
                // The group shear and the torsion moment come from the active load. Mz is read in
                // kN·mm.
                double Vedx = Position.Loads.ActiveLoad.Vx[Pointload.kN];
                double Vedy = Position.Loads.ActiveLoad.Vy[Pointload.kN];
                double eTM = activLoad.Mz[PointMoment.kNmm];
                // The value stored as UnconservativeCase comes from this local, which nothing in
                // this method sets to true.
                bool conserativeCase = false;
                
                results.VCEF.UnconservativeCase = false;
                // rechter Rand
                if (rightEdgeC1 && (Vedx > 0 || Math.Abs(Vedy) > TOLERANCE || Math.Abs(eTM) > TOLERANCE))
                {
                    // The angle and eccentricity of this edge come from the helper below.
                    double Alpha_V, ev;

                    // The helper sums the shear acting toward the right edge over all anchors,
                    // plus the parallel shear of the anchors on the right side of anchorRect.
                    Ved_ConcreteEdgeBreakout("C1", Vedx, Vedy, eTM, midAnchorGr, anchorRect, results, out Ved, out Alpha_V, out ev);

                    // The effective edge distance starts as the real one. It changes only in a
                    // narrow member.
                    double Cminusc1 = C1_Rand;
                    // This is the narrow-member rule. If both side edges and the thickness all lie
                    // within 1.5·c1, c1 is replaced by max(side distance, c1crit)/1.5, and for
                    // groups also by at least the spacing divided by 3. Example: c2 = c4 = 150
                    // with h 200 and c1 200 gives c1crit 200, so c' = 200/1.5 ≈ 133.
                    if (bottomEdgeC2 && topEdgeC4 && (Math.Max(C2_Rand, C4_Rand) <= 1.5 * C1_Rand) && (Position.Basement.Thickness[Linear.mm] <= 1.5 * C1_Rand))
                    {
                        // Example: c2 = c4 = 150, thickness 200 and c1 200 give a critical depth
                        // of 200, so c' = 200/1.5 ≈ 133.
                        if (Position.Geometry.AnchorPts.Count == 1)
                            Cminusc1 = Math.Max(Math.Max(C2_Rand, C4_Rand), c1crit) / 1.5;
                        else
                        {
                            Cminusc1 = Math.Max(Math.Max(C2_Rand, C4_Rand), c1crit) / 1.5;
                            // For groups, c' is at least a third of the larger outer spacing.
                            // Example: spacing 450 gives 150.
                            Cminusc1 = Math.Max(Cminusc1, Math.Max(cminusc2_2, cminusc4_2) / 3.0);
                        }
                    }

                    // -1 marks the absence of any side edge. The resistance method then sets the
                    // side factor to 1.
                    double cminusc2 = -1;
                    if (!bottomEdgeC2 && topEdgeC4)
                        cminusc2 = C4_Rand;
                    else if (bottomEdgeC2 && topEdgeC4)
                        cminusc2 = Math.Min(C2_Rand, C4_Rand);
                    else if (bottomEdgeC2 && !topEdgeC4)
                        cminusc2 = C2_Rand;

                    // A_cV0 = 4.5·c1². Example: c1 100 gives 45 000 mm², which is compared against
                    // A_cV = width · critical depth.
                    double dA_cV0 = 4.5 * Cminusc1 * Cminusc1;
                    // Example: A1 300 with critical depth 150 gives 45 000, the same as A0 for c
                    // 100, so the ratio is 1.
                    double dA_cV = A1 * c1crit;

                    // The resistance method also fills slot 0 of the VCEF arrays.
                    Vrkc_ConcreteEdgeBreakout("C1", Cminusc1, cminusc2,
                        c1crit, fckcyl, dA_cV0, dA_cV, Alpha_V, ev, anchor, results, out VRkc);

                    // The ratio is stored for this edge even if it does not become the maximum.
                    results.VCEF.Ved[0] = Ved;
                    results.VCEF.Beta[0] = Ved / (VRkc / gammaM_c);
                    if (Ved / (VRkc / gammaM_c) > betam)
                    {
                        betam = results.VCEF.Beta[0];
                        results.VCEF.UnconservativeCase = conserativeCase;
                        results.VCEF.Relevant = true;
                        // The real edge distance is recorded only when this edge governs so far.
                        results.VCEF.C1[0] = C1_Rand;
                    }
                }

                Vedx = Position.Loads.ActiveLoad.Vx[Pointload.kN];
                Vedy = Position.Loads.ActiveLoad.Vy[Pointload.kN];

                // unterer Rand
                if (bottomEdgeC2 && (Math.Abs(Vedx) > TOLERANCE || Vedy < 0 || Math.Abs(eTM) > TOLERANCE))
                {
                    // The bottom edge is checked for negative Vy, any Vx, or torsion, and it
                    // writes slot 1.
                    double Alpha_V, ev;
                    Ved_ConcreteEdgeBreakout("C2", Vedx, Vedy, eTM, midAnchorGr, anchorRect, results, out Ved, out Alpha_V, out ev);

                    double Cminusc2 = C2_Rand;
                    // The narrow-member rule for the bottom edge looks at the left and right
                    // edges.
                    if (rightEdgeC1 && leftEdgeC3 && (Math.Max(C1_Rand, C3_Rand) <= 1.5 * C2_Rand) && (Position.Basement.Thickness[Linear.mm] <= 1.5 * C2_Rand))
                    {
                        if (Position.Geometry.AnchorPts.Count == 1)
                            Cminusc2 = Math.Max(Math.Max(C1_Rand, C3_Rand), c2crit) / 1.5;
                        else
                        {
                            Cminusc2 = Math.Max(Math.Max(C1_Rand, C3_Rand), c2crit) / 1.5;
                            Cminusc2 = Math.Max(Cminusc2, Math.Max(cminusc1_2, cminusc3_2) / 3.0);
                        }
                    }
                    // The side distance comes from the left and right edges, or is −1 when neither
                    // exists.
                    double cminusc1 = -1;
                    if (!rightEdgeC1 && leftEdgeC3)
                        cminusc1 = C3_Rand;
                    else if (leftEdgeC3 && rightEdgeC1)
                        cminusc1 = Math.Min(C1_Rand, C3_Rand);
                    else if (rightEdgeC1 && !leftEdgeC3)
                        cminusc1 = C1_Rand;

                    // The reference area is 4.5·c², with c possibly reduced.
                    double dA_cV0 = 4.5 * Cminusc2 * Cminusc2;
                    double dA_cV = A2 * c2crit;

                    Vrkc_ConcreteEdgeBreakout("C2", Cminusc2, cminusc1, c2crit,
                        fckcyl, dA_cV0, dA_cV, Alpha_V, ev, anchor, results, out VRkc);

                    // Slot 1 always receives the shear and the ratio, even if another edge
                    // governs.
                    results.VCEF.Ved[1]= Ved;
                    results.VCEF.Beta[1] = Ved / (VRkc / gammaM_c);

                    if (Ved / (VRkc / gammaM_c) > betam)
                    {
                        betam = results.VCEF.Beta[1];
                        results.VCEF.UnconservativeCase = conserativeCase;
                        results.VCEF.Relevant = true;
                        results.VCEF.C1[1]= C2_Rand;
                    }
                }

                Vedx = Position.Loads.ActiveLoad.Vx[Pointload.kN];
                Vedy = Position.Loads.ActiveLoad.Vy[Pointload.kN];

                // linker Rand
                if (leftEdgeC3 && (Vedx < 0 || Math.Abs(Vedy) > TOLERANCE || Math.Abs(eTM) > TOLERANCE))
                {
                    // The left edge is checked for negative Vx, any Vy, or torsion, and it writes
                    // slot 2.
                    double Alpha_V, ev;
                    Ved_ConcreteEdgeBreakout("C3", Vedx, Vedy, eTM, midAnchorGr, anchorRect, results, out Ved, out Alpha_V, out ev);

                    double Cminusc3 = C3_Rand;
                    if (bottomEdgeC2 && topEdgeC4 && (Math.Max(C2_Rand, C4_Rand) <= 1.5 * C3_Rand) && (Position.Basement.Thickness [Linear.mm] <= 1.5 * C3_Rand))
                    {
                        if (Position.Geometry.AnchorPts.Count == 1)
                            Cminusc3 = Math.Max(Math.Max(C2_Rand, C4_Rand), c3crit) / 1.5;
                        else
                        {
                            Cminusc3 = Math.Max(Math.Max(C2_Rand, C4_Rand), c3crit) / 1.5;
                            Cminusc3 = Math.Max(Cminusc3, Math.Max(cminusc2_2, cminusc4_2) / 3.0);
                        }
                    }
                    double cminusc2 = -1;
                    if (!bottomEdgeC2 && topEdgeC4)
                        cminusc2 = C4_Rand;
                    else if (bottomEdgeC2 && topEdgeC4)
                        cminusc2 = Math.Min(C2_Rand, C4_Rand);
                    else if (bottomEdgeC2 && !topEdgeC4)
                        cminusc2 = C2_Rand;

                    double dA_cV0 = 4.5 * Cminusc3 * Cminusc3;
                    double dA_cV = A3 * c3crit;

                    Vrkc_ConcreteEdgeBreakout("C3", Cminusc3, cminusc2, c3crit,
                        fckcyl, dA_cV0, dA_cV, Alpha_V, ev, anchor, results, out VRkc);

                    results.VCEF.Ved[2]= Ved;
                    results.VCEF.Beta[2] = Ved / (VRkc / gammaM_c);
                    if (Ved / (VRkc / gammaM_c) > betam)
                    {
                        betam = results.VCEF.Beta[2];
                        results.VCEF.UnconservativeCase = conserativeCase;
                        results.VCEF.Relevant = true;
                        results.VCEF.C1[2]= C3_Rand;
                    }
                }

                Vedx = Position.Loads.ActiveLoad.Vx[Pointload.kN];
                Vedy = Position.Loads.ActiveLoad.Vy[Pointload.kN];

                // oberer Rand
                if (topEdgeC4 && (Math.Abs(Vedx) > TOLERANCE || (Vedy > 0) || Math.Abs(eTM) > TOLERANCE))
                {
                    // The top edge is checked for positive Vy, any Vx, or torsion, and it writes
                    // slot 3.
                    double Alpha_V, ev;
                    Ved_ConcreteEdgeBreakout("C4", Vedx, Vedy, eTM, midAnchorGr, anchorRect, results, out Ved, out Alpha_V, out ev);

                    double Cminusc4 = C4_Rand;
                    if (rightEdgeC1 && leftEdgeC3 && (Math.Max(C1_Rand, C3_Rand) <= 1.5 * C4_Rand) &&
                        (Position.Basement.Thickness[Linear.mm] <= 1.5 * C4_Rand))
                    {
                        if (Position.Geometry.AnchorPts.Count == 1)
                            Cminusc4 = Math.Max(Math.Max(C1_Rand, C3_Rand), c4crit) / 1.5;
                        else
                        {
                            Cminusc4 = Math.Max(Math.Max(C1_Rand, C3_Rand), c4crit) / 1.5;
                            Cminusc4 = Math.Max(Cminusc4, Math.Max(cminusc1_2, cminusc3_2) / 3.0);
                        }
                    }
                    double cminusc2 = -1;
                    if (!rightEdgeC1 && leftEdgeC3)
                        cminusc2 = C3_Rand;
                    else if (rightEdgeC1 && leftEdgeC3)
                        cminusc2 = Math.Min(C1_Rand, C3_Rand);
                    else if (rightEdgeC1 && !leftEdgeC3)
                        cminusc2 = C1_Rand;

                    double dA_cV0 = 4.5 * Cminusc4 * Cminusc4;
                    double dA_cV = A4 * c4crit;

                    Vrkc_ConcreteEdgeBreakout("C4", Cminusc4, cminusc2, c4crit,
                        fckcyl, dA_cV0, dA_cV, Alpha_V, ev, anchor, results, out VRkc);

                    results.VCEF.Ved[3] = Ved;
                    results.VCEF.Beta[3] = Ved / (VRkc / gammaM_c);

                    if (Ved / (VRkc / gammaM_c) > betam)
                    {
                        betam = results.VCEF.Beta[3];
                        results.VCEF.UnconservativeCase = conserativeCase;
                        results.VCEF.Relevant = true;
                        results.VCEF.C1[3]= C4_Rand;
                    }
                }

                // Abminderung bei Torsionsmoment fuer Gruppen mit 2 oder 4 Ankern
                if ((Math.Abs(activLoad.Mz[PointMoment.kNmm]) > TOLERANCE) && (Position.Geometry.AnchorPts.Count == 2 || Position.Geometry.AnchorPts.Count == 4))
                {
                    // Each index keeps the last anchor that meets its test, or −1. Two indices of
                    // a pair show anchors on one side turning in opposite directions.
                    int minc11 = -1, minc12 = -1, minc13 = -1, minc14 = -1, minc21 = -1, minc22 = -1, minc23 = -1, minc24 = -1;
                    // anchorCoords, RSVedxList and RSVedyList must share indices.
                    for (int l = 0; l < anchorCoords.Count ; l++)
                    {
                        double dAx = results.RSVedxList[l];
                        double dAy = results.RSVedyList[l];

                        // minc13 and minc14 are anchors with X ≥ 0 and shear of either sign along
                        // x. They form the right-edge pair.
                        if (dAx > 0 && anchorCoords[l].X >= 0)
                            minc13 = l;
                        if (dAx < 0 && anchorCoords[l].X >= 0)
                            minc14 = l;

                        // minc11 and minc12 are anchors with X ≤ 0. They form the left-edge pair.
                        if (dAx < 0 && anchorCoords[l].X <= 0)
                            minc11 = l;
                        if (dAx > 0 && anchorCoords[l].X <= 0)
                            minc12 = l;

                        // minc21 and minc22 are anchors with Y ≥ 0 and shear along y. They are
                        // used for the top edge.
                        if (dAy > 0 && anchorCoords[l].Y >= 0)
                            minc21 = l;
                        if (dAy < 0 && anchorCoords[l].Y >= 0)
                            minc22 = l;

                        // minc23 and minc24 are anchors with Y ≤ 0. They are used for the bottom
                        // edge.
                        if (dAy < 0 && anchorCoords[l].Y <= 0)
                            minc23 = l;
                        if (dAy > 0 && anchorCoords[l].Y <= 0)
                            minc24 = l;

                      }
                    
                    // The reduction is considered only if both anchors of the pair were found.
                    if (rightEdgeC1 && minc13 >= 0 && minc14 >= 0)
                    {
                        // The pair's distance across the load decides whether the two breakout
                        // bodies can interact.
                        double C3CdiffLR = Math.Abs(anchorCoords[minc13].Y - anchorCoords[minc14].Y);
                        // The neighbouring edge slot is the bottom one, index 1, when the anchor
                        // lies at positive Y, and the top one, index 3, otherwise.
                        int C3CindexExtreeme = anchorCoords[minc14].Y > 0 ? 1 : 3;

                        // VRkcp_Mt is filled by ConcretePryOutFailure only under torsion. Pry-out
                        // must therefore run before this method, or the list is empty or stale.
                        if (VRkcp_Mt[minc14] > 0 && (results.VCEF.VRkc[0] / VRkcp_Mt[minc14]) > 0.7 && (1.5 * anchor.Hef + 1.5 * results.VCEF.C_1[0]) >= C3CdiffLR)
                            results.VCEF.VRkcp2[0] = VRkcp_Mt[minc14];
                        else if (results.VCEF.VRkc[C3CindexExtreeme] > 0 && (results.VCEF.VRkc[0] / results.VCEF.VRkc[C3CindexExtreeme]) > 0.7 && (1.5 * results.VCEF.C_1[0]) >= C3CdiffLR)
                            results.VCEF.VRkc2[0] = results.VCEF.VRkc[C3CindexExtreeme];
                        // Either comparison resistance being positive triggers the 0.8 reduction
                        // of this edge.
                        if (results.VCEF.VRkc2[0] > 0 || results.VCEF.VRkcp2[0] > 0)
                        {
                            // Reducing VRkc by 0.8 and dividing Beta by 0.8 keep the two
                            // consistent. Example: Beta 0.8 becomes 1.0.
                            results.VCEF.VRkc[0] = results.VCEF.VRkc[0] * 0.8;
                            results.VCEF.Beta[0] = results.VCEF.Beta[0] / 0.8;
                            betam = Math.Max(results.VCEF.Beta[0], betam);
                            results.VCEF.C1[0] = C1_Rand;
                        }
                    }
                    if (bottomEdgeC2 && minc23 >= 0 && minc24 >= 0)
                    {
                        // For the bottom edge, the pair's X distance is used, and the neighbouring
                        // slot is right (0) or left (2).
                        double C4CdiffTD = Math.Abs(anchorCoords[minc23].X - anchorCoords[minc24].X);
                        int C4CindexExtreme = anchorCoords[minc24].X > 0 ? 0 : 2;

                        if (VRkcp_Mt[minc24] > 0 && (results.VCEF.VRkc[1] / VRkcp_Mt[minc24]) > 0.7 && (1.5 * anchor.Hef + 1.5 * results.VCEF.C_1[1]) >= C4CdiffTD)
                            results.VCEF.VRkcp2[1] = VRkcp_Mt[minc24];
                        else if (results.VCEF.VRkc[C4CindexExtreme] > 0 && (results.VCEF.VRkc[1] / results.VCEF.VRkc[C4CindexExtreme]) > 0.7 && (1.5 * results.VCEF.C_1[1]) >= C4CdiffTD)
                            results.VCEF.VRkc2[1] = results.VCEF.VRkc[C4CindexExtreme];
                        if (results.VCEF.VRkc2[1] > 0 || results.VCEF.VRkcp2[1] > 0)
                        {
                            results.VCEF.VRkc[1] = results.VCEF.VRkc[1] * 0.8;
                            results.VCEF.Beta[1] = results.VCEF.Beta[1] / 0.8;
                            betam = Math.Max(results.VCEF.Beta[1], betam);
                            results.VCEF.C1[1] = C2_Rand;
                        }
                    }
                    // The left edge uses the pair with X ≤ 0 and its Y distance.
                    if (leftEdgeC3 && minc11 >= 0 && minc12 >= 0)
                    {
                        double C1CdiffLR = Math.Abs(anchorCoords[minc11].Y - anchorCoords[minc12].Y);
                        int C1CindexExtreme = anchorCoords[minc12].Y > 0 ? 1 : 3;

                        if (VRkcp_Mt[minc12] > 0 && (results.VCEF.VRkc[2] / VRkcp_Mt[minc12]) > 0.7 && (1.5 * anchor.Hef + 1.5 * results.VCEF.C_1[2]) >= C1CdiffLR)
                            results.VCEF.VRkcp2[2] = VRkcp_Mt[minc12];
                        else if (results.VCEF.VRkc[C1CindexExtreme] > 0 && (results.VCEF.VRkc[2] / results.VCEF.VRkc[C1CindexExtreme]) > 0.7 && (1.5 * results.VCEF.C_1[2]) >= C1CdiffLR)
                            results.VCEF.VRkc2[2] = results.VCEF.VRkc[C1CindexExtreme];
                        if (results.VCEF.VRkc2[2] > 0 || results.VCEF.VRkcp2[2] > 0)
                        {
                            results.VCEF.VRkc[2] = results.VCEF.VRkc[2] * 0.8;
                            results.VCEF.Beta[2] = results.VCEF.Beta[2] / 0.8;
                            betam = Math.Max(results.VCEF.Beta[2], betam);
                            results.VCEF.C1[2] = C3_Rand;
                        }
                    }
                    // The top edge uses the pair with Y ≥ 0 and its X distance.
                    if (topEdgeC4 && minc21 >= 0 && minc22 >= 0)
                    {
                        double C2CdiffTD = Math.Abs(anchorCoords[minc21].X - anchorCoords[minc22].X);
                        int C2CindexExtreme = anchorCoords[minc22].X > 0 ? 0 : 2;

                        if (VRkcp_Mt[minc22] > 0 && (results.VCEF.VRkc[3] / VRkcp_Mt[minc22]) > 0.7 && (1.5 * anchor.Hef + 1.5 * results.VCEF.C_1[3]) >= C2CdiffTD)
                            results.VCEF.VRkcp2[3] = VRkcp_Mt[minc22];
                        else if (results.VCEF.VRkc[C2CindexExtreme] > 0 && (results.VCEF.VRkc[3] / results.VCEF.VRkc[C2CindexExtreme]) > 0.7 && (1.5 * results.VCEF.C_1[3]) >= C2CdiffTD)
                            results.VCEF.VRkc2[3] = results.VCEF.VRkc[C2CindexExtreme];
                        if (results.VCEF.VRkc2[3] > 0 || results.VCEF.VRkcp2[3] > 0)
                        {
                            results.VCEF.VRkc[3] = results.VCEF.VRkc[3] * 0.8;
                            results.VCEF.Beta[3] = results.VCEF.Beta[3] / 0.8;
                            betam = Math.Max(results.VCEF.Beta[3], betam);
                            results.VCEF.C1[3] = C4_Rand;
                        }
                    }
                }

                // The return value is the largest edge utilisation, not a resistance.
                VRkc = betam;
                // Ved here holds the value from the last edge evaluated, so relevance follows that
                // edge.
                if (Math.Abs(Ved) < TOLERANCE)
                    results.VCEF.Relevant = false;
                else
                {
                    // The common values of the edge records are stored once for all slots.
                    results.VCEF.Relevant = true;
                    results.VCEF.GammaMce = gammaM_c;
                    results.VCEF.Dnom = anchor.Dnom;
                    results.VCEF.Lf = anchor.Lf;
                }

                // Querlast mit Hebelarm
                if (Position.Geometry.IsStandOff && Position.Geometry.Lever[Linear.mm] > 0)
                {
                    if ((rightEdgeC1 && (Vedx > 0 || Math.Abs(Vedy) > TOLERANCE || Math.Abs(eTM) > TOLERANCE)) && C1_Rand < Pzmax ||
                        (bottomEdgeC2 && (Math.Abs(Vedx) > TOLERANCE || Vedy < 0 || Math.Abs(eTM) > TOLERANCE)) && C2_Rand < Pzmax ||
                        (leftEdgeC3 && (Vedx < 0 || Math.Abs(Vedy) > TOLERANCE || Math.Abs(eTM) > TOLERANCE)) && C3_Rand < Pzmax ||
                        (topEdgeC4 && (Math.Abs(Vedx) > TOLERANCE || Vedy > 0 || Math.Abs(eTM) > TOLERANCE)) && C4_Rand < Pzmax)
                    {
                        // Only the layouts Anchor_0 and Anchor_1 get the lever-arm edge
                        // evaluation.
                        if (Position.Geometry.AnchorGroupLayoutNr == AnchorGroupLayout.Anchor_0 ||
                            Position.Geometry.AnchorGroupLayoutNr == AnchorGroupLayout.Anchor_1)
                        {

                            // a3 is fixed at 0, so it changes neither a6 nor the lever in VRdhM.
                            double a3 = 0;
                            // The thread text after its first character is parsed as the nominal
                            // diameter, for example "M12" gives 12. If parsing fails, Dnom keeps
                            // the hef/6 start value.
                            double Dnom = anchor.Hef / 6;

                            if (double.TryParse(anchor.Thread.Substring(1), out double threadDnom)) Dnom = threadDnom;
                            // Ds is capped at hef.
                            double Ds = Math.Min(anchor.Hef, 6 * Dnom);
                            // The stand-off lever of the geometry is the l of both lever-arm
                            // resistances.
                            double l = Position.Geometry.Lever[Linear.mm];
                            // This is the reduction for shear with lever arm. Example: hef 100 and
                            // d 12 give Ds = min(100, 72) = 72. With lever 50 that gives a6 =
                            // 72/122 ≈ 0.59.
                            double a6 = (Ds - a3) / (l + Ds);

                            // Minc stays −1 when no edge qualifies. The edge resistance is then
                            // left out.
                            int Minc = -1;
                            double betaMinc = 0.0;
                            // With shear reinforcement, any shear along x excludes the right and
                            // left edges, and any shear along y excludes the bottom and top.
                            bool CheckRSVedxSSF = Position.Basement.IsSupplementaryReinforcedShear && Math.Abs(Vedx) > TOLERANCE;
                            bool CheckRSVedySSF = Position.Basement.IsSupplementaryReinforcedShear && Math.Abs(Vedy) > TOLERANCE;

                            // The decisive edge skips any edge whose shear is taken by
                            // supplementary reinforcement. It also skips every edge in a direction
                            // that has shear while that reinforcement is present.
                            if (results.VCEF.Beta[0] > betaMinc && results.VRSSF.Edge != 1 && !CheckRSVedxSSF)
                            {
                                Minc = 0;
                                betaMinc = results.VCEF.Beta[0];
                            }
                            if (results.VCEF.Beta[1] > betaMinc && results.VRSSF.Edge != 8 && !CheckRSVedySSF)
                            {
                                Minc = 1;
                                betaMinc = results.VCEF.Beta[1];
                            }
                            if (results.VCEF.Beta[2] > betaMinc && results.VRSSF.Edge != 2 && !CheckRSVedxSSF)
                            {
                                Minc = 2;
                                betaMinc = results.VCEF.Beta[2];
                            }
                            if (results.VCEF.Beta[3] > betaMinc && results.VRSSF.Edge != 4 && !CheckRSVedySSF)
                            {
                                Minc = 3;
                                betaMinc = results.VCEF.Beta[3];
                            }

                            // The smallest design resistance is taken from shear without lever and
                            // from pry-out. The pry-out value is divided by K3, which turns it
                            // back into a cone resistance. This reads VSSF and VCPF, so steel
                            // shear and pry-out must be computed before this method.
                            double VRkLess = Math.Min(results.VSSF.VRks_nolever / results.VSSF.GammaMs_nolever, results.VCPF.VRkcp / results.VCPF.K3 / results.VCPF.GammaMcp);

                            // The decisive edge's design resistance VRkc/γ competes with the steel
                            // and pry-out values.
                            double vrkc_8 = Minc >= 0 ? results.VCEF.VRkc[Minc] / gammaM_c : VRkLess;
                            VRkLess = Math.Min(vrkc_8, VRkLess);
                            // Example: a6 0.59 with VRdmin 20 gives VRdh 11.8.
                            results.VCEF.VRdh = a6 * VRkLess;
                            // Example: αM 2, MRks 60, lever 40 and γ 1.25 give 2.4.
                            results.VCEF.VRdhM = results.VSSF.AlphaM * results.VSSF.MRks / (l + a3) / results.VSSF.GammaMs;
                            results.VCEF.A3 = a3;
                            // The group shear resultant is checked against both lever-arm
                            // resistances.
                            results.VCEF.SumVed = Math.Sqrt(Math.Pow(Vedx, 2.0) + Math.Pow(Vedy, 2.0));
                            results.VCEF.VRdmin = VRkLess;
                            // Beta_Vh is the larger of the two lever-arm checks. Calculate and
                            // MultiDesign then use it as one more shear utilisation.
                            results.VCEF.Beta_Vh = Math.Max(results.VCEF.SumVed / results.VCEF.VRdh,
                                results.VCEF.SumVed / results.VCEF.VRdhM);
                        }
                        else
                        {
                            // Anchor layouts other than Empty or Single are not evaluated here.
                            // They are flagged as unconservative, with Beta_Vh 0.
                            results.VCEF.UnconservativeCase = true;
                            results.VCEF.Beta_Vh = 0.0;
                        }
                    }
                }
            }            
            // The largest edge ratio is returned, or 0 when there is no edge.
            return VRkc;
        }

        /// <summary>
        /// Bemessungsquerlast, Lastwinkel und Exzentrizität für den Randbetonbruch
        /// </summary>
        public void Ved_ConcreteEdgeBreakout(string sCase, double dVedx, double dVedy, double dMt, Vector midAnchorGroup,
            Rect anchorgrRect, IResults results, out double dVed, out double dAlphaV, out double ev)
        {
            double sumVx = 0.0, sumVy = 0.0, sumVxY = 0.0, sumVyX = 0.0;
            // The per-anchor shear lists must hold at least this many entries.
            int numAnchors = Position.Geometry.AnchorPts.Count;

            // These sums give the mean position of the edge row, for the eccentricity.
            double sumEdgeX = 0.0, sumEdgeY = 0.0;
            int edgeCount = 0;
            for (int j = 0; j < numAnchors; j++)
            {
                double dVxAnchor = results.RSVedxList[j];
                double dVyAnchor = results.RSVedyList[j];

                // For each edge, two things are summed. Shear components pointing toward the edge
                // are summed over all anchors. Parallel components are summed only for anchors on
                // the group rectangle side nearest that edge. The edge reference coordinates of
                // those anchors are also summed, for the eccentricity.
                switch (sCase)
                {
                    // For C1, positive Vx acts toward the right edge, and parallel shear counts
                    // only for anchors on the right side of the group rectangle.
                    case "C1":
                    {
                        if (dVxAnchor > 0.00)
                        {
                            sumVx += dVxAnchor;
                            sumVxY += dVxAnchor * Position.Geometry.AnchorPts[j].Y;
                        }
                        if (Math.Abs(Position.Geometry.AnchorPts[j].X - anchorgrRect.Right) < CalculationBase.epsilon)
                        {
                            sumVy += dVyAnchor;
                            sumVyX += dVyAnchor * Position.Geometry.AnchorPts[j].X;
                            // The edge row's X is always the rectangle's right side, so only the Y
                            // sum matters for ev.
                            sumEdgeX += anchorgrRect.Right;
                            sumEdgeY += Position.Geometry.AnchorPts[j].Y;
                            edgeCount++;
                        }
                        break;
                    }
                    // For C2, negative Vy counts toward the edge, and the parallel shear comes
                    // from anchors on the bottom side.
                    case "C2":
                    {
                        if (dVyAnchor < 0.00)
                        {
                            sumVy += dVyAnchor;
                            sumVyX += dVyAnchor * Position.Geometry.AnchorPts[j].X;
                        }
                        if (Math.Abs(Position.Geometry.AnchorPts[j].Y - anchorgrRect.Bottom) <
                            CalculationBase.epsilon)
                        {
                            sumVx += dVxAnchor;
                            sumVxY += dVxAnchor * Position.Geometry.AnchorPts[j].Y;
                            sumEdgeY += anchorgrRect.Top;
                            sumEdgeX += Position.Geometry.AnchorPts[j].X;
                            edgeCount++;
                        }
                        break;
                    }
                    // For C3, negative Vx counts, and the parallel shear comes from anchors on the
                    // left side.
                    case "C3":
                    {
                        if (dVxAnchor < 0.00)
                        {
                            sumVx += dVxAnchor;
                            sumVxY += dVxAnchor * Position.Geometry.AnchorPts[j].Y;
                        }
                        if (Math.Abs(Position.Geometry.AnchorPts[j].X - anchorgrRect.Left) < CalculationBase.epsilon)
                        {
                            sumVy += dVyAnchor;
                            sumVyX += dVyAnchor * Position.Geometry.AnchorPts[j].X;
                            sumEdgeX += anchorgrRect.Left;
                            sumEdgeY += Position.Geometry.AnchorPts[j].Y;
                            edgeCount++;
                        }
                        break;
                    }
                    // For C4, positive Vy counts, and the parallel shear comes from anchors on the
                    // top side.
                    case "C4":
                    {
                        if (dVyAnchor > 0.00)
                        {
                            sumVy += dVyAnchor;
                            sumVyX += dVyAnchor * Position.Geometry.AnchorPts[j].X;
                        }
                        if (Math.Abs(Position.Geometry.AnchorPts[j].Y - anchorgrRect.Top) < CalculationBase.epsilon)
                        {
                            sumVx += dVxAnchor;
                            sumVxY += dVxAnchor * Position.Geometry.AnchorPts[j].Y;
                            sumEdgeY += anchorgrRect.Bottom;
                            sumEdgeX += Position.Geometry.AnchorPts[j].X;
                            edgeCount++;
                        }

                        break;
                    }
                }
            }

            // Each lever arm is the force-weighted mean position of the shear components. With no
            // force on an axis the lever arm is 0, which avoids dividing by zero.
            double eX = Math.Abs(sumVy) < TOLERANCE ? 0 : sumVyX / sumVy;
            // Example for C1: anchors (200, 0) and (200, 100) with Vx 10 each give eY 50. The edge
            // row's mean Y is also 50, so ev is 0. With Vx 20 and 0, eY is 0 and ev is 50·cos α.
            double eY = Math.Abs(sumVx) < TOLERANCE ? 0 : sumVxY / sumVx;
        
            // Components that point away from this edge are set to zero, so only load acting
            // toward the edge counts toward Ved.
            if ((sumVx < 0.00 && sCase == "C1") || (sumVx > 0.00 && sCase == "C3"))
                sumVx = 0.00;

            // The same clipping for the components along y, for the bottom and top edges.
            if ((sumVy > 0.00 && sCase == "C2") || (sumVy < 0.00 && sCase == "C4"))
                sumVy = 0.00;

            // Example: toward-edge shear 20 with parallel shear 5 gives a Ved of about 20.6.
            dVed = Math.Sqrt(Math.Pow(sumVx, 2.0) + Math.Pow(sumVy, 2.0));

            if (sCase == "C1" || sCase == "C3")
            {
                // When sumVx is zero, Atan receives an infinite ratio and the angle becomes π/2.
                // When both sums are zero the angle is NaN. edgeCount of zero also turns ev into
                // NaN.
                dAlphaV = Math.Abs(Math.Atan(sumVy / sumVx));
                // Continuing the example: α = atan(5/20) ≈ 14°. An offset of 50 gives ev ≈ 48.5.
                ev = Math.Abs(eY - sumEdgeY / edgeCount) * Math.Cos(dAlphaV);
            }
            else
                if (sCase == "C2" || sCase == "C4")
            {
                // For the bottom and top edges the roles of x and y swap.
                dAlphaV = Math.Abs(Math.Atan(sumVx / sumVy));
                ev = Math.Abs(eX - sumEdgeX / edgeCount) * Math.Cos(dAlphaV);
            }
            else
            {
                // An unknown case gives an angle and an eccentricity of 0.
                dAlphaV = 0.00;
                ev = 0.00;
            }
        }
        /// <summary>
        /// Berechnet den Widerstand VRkc gegen Randbetonbruch für einen Rand
        /// </summary>
        /// <param name="sCase">Rand: C1, C2, C3 oder C4</param>
        /// <param name="c1">Randabstand in Lastrichtung</param>
        /// <param name="c2">Randabstand quer zur Lastrichtung</param>
        /// <param name="h1">Bauteildicke</param>
        /// <param name="fck">Betondruckfestigkeit</param>
        /// <param name="dAlphaV">Lastwinkel</param>
        /// <param name="ev">Exzentrizität</param>
        public void Vrkc_ConcreteEdgeBreakout(string sCase, double c1, double c2, double h1,double fck, double dAcV0, double dAcV, double dAlphaV, double ev,
            IGarsarixAnchor Anchor, IResults results,out double dVrkc)
        {
            int caseIndex = 0;
            // These are the exponents of the edge-breakout formula. Example: lf 96, d 12, c1 100
            // gives alpha_v = 0.1·√0.96 ≈ 0.098 and beta_v = 0.1·0.12^0.2 ≈ 0.065.
            double alpha_v = 0.1*Math.Pow(Anchor.Lf / c1, 0.5);
            // This exponent depends on the nominal diameter over c1, while the one above uses the
            // length over c1.
            double beta_v = 0.1 * Math.Pow(Anchor.Dnom / c1, 0.2);
            // k9 is 1.7 for cracked concrete and 2.4 otherwise. Fire does not change it here.
            double k9 = Position.Basement.IsCracked ? 1.7 : 2.4;
            // This is the basic edge resistance in kN. With the values above, fck 25 and cracked
            // concrete (k9 1.7): 1.7·12^0.098·96^0.065·5·100^1.5/1000 ≈ 1.7·1.28·1.35·5 ≈ 14.6 kN.
            double dVRkc_Del = k9 * Math.Pow(Anchor.Dnom, alpha_v) * Math.Pow(Anchor.Lf, beta_v) *
                                     Math.Sqrt(fck) * Math.Pow(c1, 1.5) / 1000.0;

            // The fire reduction applies to the basic value only. The partial factor for fire is
            // set by the caller.
            if (Position.Loads.ActiveLoad.Type == ELoadType.FIRE)
            {
                // In fire the basic value is scaled by 0.2 for 120 minutes and by 0.25 for every
                // other duration.
                if (Position.Loads.ActiveLoad.Fireload.Duration == FireDuration.R120)
                    dVRkc_Del *= 0.2;
                else
                    dVRkc_Del *= 0.25;
            }

            // c2 of -1 means no side edge, and the factor is forced to 1. Example: c2 = 75 and c1
            // = 100 gives 0.7 + 0.3·75/150 = 0.85.
            double psi_sn = 0.7 + 0.3*(c2/(1.5*c1));
            // The cap keeps the factor at most 1 when the side distance reaches 1.5·c1.
            if (psi_sn > 1.0 || c2 < 0.0)
                psi_sn = 1.0;
            // The thickness factor is never below 1. Example: c1 200 and h1 200 gives √1.5 ≈ 1.22.
            double psi_hv = Math.Pow(1.5 * c1 / h1, 0.5);
            // A member thicker than 1.5·c1 gives a factor below 1, which is raised to 1.
            if (psi_hv < 1.0)
                psi_hv = 1.0;
            // Example: ev 50 with c1 100 gives 1/(1 + 100/300) = 0.75.
            double psi_ecv = 1 / (1 + 2 * ev / (3 * c1));
            if (psi_ecv > 1.0)
                psi_ecv = 1.0;

            // The load-angle factor is 1 for load perpendicular to the edge and rises to 2 at 90°.
            // Values below 1 cannot occur, so the clamp only guards rounding.
            double psi_av = Math.Pow(1 / (Math.Pow((Math.Cos(dAlphaV)),2) + Math.Pow((0.5 * (Math.Sin(dAlphaV))),2)), 0.5);
            // Example: at 30° the value is 1/√(0.75 + 0.0625) ≈ 1.11.
            if (psi_av < 1.0)
                psi_av = 1.0;
            
            // psi_re_v is set on every branch before use.
            double psi_re_v;

            // The factor 1.4 applies only to cracked concrete or fire. It also needs edge
            // reinforcement code 2 or reinforcement code 1, and hef of at least 2.5 times the
            // cover.
            if (Position.Basement.IsCracked || Position.Loads.ActiveLoad.Type == ELoadType.FIRE)
            {
                // Edge reinforcement code 2 or reinforcement code 1 qualifies, together with hef
                // at least 2.5 times the cover.
                if (
                    (Position.Basement.EdgeReinforcement == 2 || Position.Basement.Reinforcement== 1)
                    && (Anchor.Hef >= 2.5 * Position.Basement.Cnom[Linear.mm]))
                    psi_re_v = 1.4;
                else psi_re_v = 1.0;
            }
            else
                psi_re_v = 1.0;
            // Example: a basic value of 14.6 with an area ratio of 1, a side factor of 0.85 and
            // all other factors 1 gives about 12.4 kN.
            dVrkc = (dVRkc_Del * (dAcV / dAcV0) * psi_sn * psi_hv * psi_ecv * psi_av * psi_re_v);

            // Any other case text leaves caseIndex at 0, so results would be written into the C1
            // slots.
            switch (sCase)
            {
                // The slots are C1 0, C2 1, C3 2, C4 3, matching the caller's Beta slots.
                case "C1":
                    caseIndex = 0;
                    break;
                case "C2":
                    caseIndex = 1;
                    break;
                case "C3":
                    caseIndex = 2;
                    break;
                case "C4":
                    caseIndex = 3;
                    break;
            }

            // Only the slot of this edge is overwritten. The other slots keep their values.
            results.VCEF.VRkc[caseIndex] = dVrkc;
                       results.VCEF.VRkc0[caseIndex]=dVRkc_Del;
                       results.VCEF.A_cV[caseIndex]=dAcV;
                       results.VCEF.A_cV0[caseIndex]=dAcV0;
                       results.VCEF.Alpha_v[caseIndex]=alpha_v;
                       results.VCEF.Beta_v[caseIndex]=beta_v;
                       results.VCEF.C_1[caseIndex]=c1;
                       results.VCEF.C2[caseIndex]=c2;
                       results.VCEF.Hc[caseIndex]=h1;
                       results.VCEF.EcV[caseIndex]=ev;
                       results.VCEF.Psi_alphav[caseIndex]=psi_av;
                       results.VCEF.Psi_ecv[caseIndex]=psi_ecv;
                       results.VCEF.Psi_hv[caseIndex]=psi_hv;
                       results.VCEF.Psi_rev[caseIndex]=psi_re_v;
                       results.VCEF.Psi_sv[caseIndex]=psi_sn;
                       // K9 is a single value, so the last edge evaluated sets it.
                       results.VCEF.K9 = k9;
        }
    }
}
