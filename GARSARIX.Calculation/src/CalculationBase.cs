/*
 * Shared base for anchor-group calculations. It keeps the application services fetched by
 * InitServices and checks the geometry in Calculate before handing over to the abstract Start.
 * initCalc derives concrete strengths, edge flags, the active load and the anchor-group centroid.
 * GetTensileLoadAndShearLoadOfAnchor then fills the per-anchor forces in an IResults. InitServices
 * must run first, because Position reads the view controller's model, and initCalc must run before
 * the force method, which reads activLoad, midAnchorGr, cgAnchorGr and anchorCoords. attach and
 * detach wire listeners to the events raised by the fire methods.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Windows;
using GARSARIX.Calculation.Resources;
using GARSARIX.Contracts;
using SellaVia.Measurement;

namespace GARSARIX.Calculation {
    /// <summary>
    /// Derived classes supply Start and MultiDesign and use the protected state below, which stays
    /// shared between runs until initCalc refreshes it.
    /// </summary>
    internal abstract class CalculationBase : ICalculationBase, INotifyPropertyChanged {
        #region fields & properties

        public event PropertyChangedEventHandler PropertyChanged;
        /// <summary>
        /// fireCalculated passes null for the result, so handlers cannot rely on this argument.
        /// </summary>
        protected delegate void CalculatedEventHandler(object sender, IResults result);
        protected static double epsilon = 0.01;
        protected bool isCleared = true; // nothing is calculated before the first run
        protected bool isCanceled;
        /// <summary>
        /// First point load flagged active, set by GetActivLoad; null when no load is active.
        /// </summary>
        protected IDesignLoad activLoad;
        /// <summary>
        /// Middle of the anchors' bounding rectangle; for anchors at (0,0), (100,0) and (0,100) it
        /// is (50,50).
        /// </summary>
        protected Vector midAnchorGr;
        /// <summary>
        /// Arithmetic mean of the anchor points; for the same three anchors it is (33.3,33.3), so
        /// it can differ from midAnchorGr.
        /// </summary>
        protected Vector cgAnchorGr;
        protected Rect anchorRect;
        /// <summary>
        /// Cube strength parsed from the concrete class and capped at 60.
        /// </summary>
        protected double fckcube;
        /// <summary>
        /// Cylinder strength parsed from the concrete class and capped at 50.
        /// </summary>
        protected double fckcyl;
        protected IFactoryService factoryService;
        protected IViewController viewController;
        protected IPlusService plus;
        protected BackgroundWorker backgroundWorker;
        protected IApplicationService applicationService;
        protected List<ICalculationServiceListener> calculationServiceListenerList = new List<ICalculationServiceListener>();
        protected bool isBusy = false;
        /// <summary>
        /// Copies of the geometry's Xmin and Ymin, taken in GetCenteroidOfAnchorGroup.
        /// </summary>
        protected double SminX;
        protected double SminY;
        protected List<Point> anchorCoords = new List<Point>(); // alle Ankerkoordinate px- u. y- in [mm] bez. Ankergruppenschwerpunkt
        /// <summary>
        /// The edge flags mirror the bits of Geometry.Edges: 1 is left C3, 2 is right C1, 4 is top
        /// C4 and 8 is bottom C2.
        /// </summary>
        protected bool topEdgeC4 = true;
        protected bool bottomEdgeC2 = true;
        protected bool leftEdgeC3 = true;
        protected bool rightEdgeC1 = true;

        /// <summary>
        /// Called by Calculate only after the geometry and embedment checks pass.
        /// </summary>
        public abstract void Start();
        public abstract void MultiDesign(List<IGarsarixAnchor> availableAnchor, 
                                         ref List<IGarsarixAnchor> suitableAnchors, 
                                         ref List<IResults> resultsList, // erg. aller bemessungen
                                         ref List<String> screwClassList, 
                                         ref List<String> utilizationList);
        protected event CalculatedEventHandler calculatedEvent;
        protected event EventHandler startedEvent;
        protected event EventHandler clearedEvent;
        protected event ProgressChangedEventHandler progressChangedEvent;

        /// <summary>
        /// Cancel depends on both worker settings: CancelAsync needs cancellation support and
        /// ReportProgress needs progress reporting.
        /// </summary>
        protected CalculationBase() {
            backgroundWorker = new BackgroundWorker {
                                                        WorkerReportsProgress = true, 
                                                        WorkerSupportsCancellation = true
                                                    };
        }

        #endregion

        #region methods
        /// <summary>
        /// Must run before any member that reads Position or the Plus service; a failing lookup is
        /// traced and then rethrown unchanged.
        /// </summary>
        public void InitServices(IApplicationService appService) {
            try {
                applicationService = appService;
                viewController = applicationService.GetService<IViewController>();
                factoryService = applicationService.GetService<IFactoryService>();
                plus = applicationService.GetService<IPlusService>();
                DataBaseService = applicationService.GetService<IDataBaseService>();
            }
            catch (Exception e) {
                Trace.WriteLine("Unexpected Exception in InitServices: " + e.Message);
                throw;
            }
        }
        #endregion

        #region ICalculation
        

        /// <summary>
        /// Null when the view's model is not an IPosition; throws if InitServices has not set the
        /// view controller.
        /// </summary>
        public IPosition Position => (viewController.Model as IPosition);

        /// <summary>
        /// False when no Plus service was found.
        /// </summary>
        public bool IsPlusVersionEnabled {
            get {
                return plus != null && plus.Enabled;
            }
        }

        protected IDataBaseService DataBaseService { get; set; }

        public bool IsBusy {
            get {
                return isBusy;
            }
        }
        /// <summary>
        /// Base answer is false; derived calculations override it.
        /// </summary>
        public virtual bool IsSuccessful {
            get {
                return false;
            }
        }

        protected void fireProgressChanged(ProgressChangedEventArgs e) {
            progressChangedEvent?.Invoke(this, e);
        }

        protected void fireCleared() {
            clearedEvent?.Invoke(this, EventArgs.Empty);
        }

        protected void fireStarted() {
            startedEvent?.Invoke(this, EventArgs.Empty);
        }

        protected  void fireCalculated() {
            calculatedEvent?.Invoke(this, null);
        }

        /// <summary>
        /// Acts only while the worker runs and only once while isCanceled is set; it requests
        /// cancellation and reports progress 0 through the worker.
        /// </summary>
        public void Cancel() {
            if(backgroundWorker.IsBusy && !isCanceled) {
                backgroundWorker.CancelAsync();
                backgroundWorker.ReportProgress(0);
                isCanceled = true;
            }
        }

        /// <summary>
        /// The key of the anchor type in the steel tables (their column TYP), the rows of steel
        /// tension and shear; unknown types take the plain "Bolt" rows.
        /// </summary>
        public virtual string SteelType(EAnchorType anchorType) {
            switch(anchorType) {
                case EAnchorType.TFIXX_GV:
                case EAnchorType.TFIXX_A4:
                    return "T-FIXX";
                case EAnchorType.PLATE_1980_A4_80:
                case EAnchorType.BOLT_1988_A4_80:
                case EAnchorType.BOLT_1988_A4_80_BOLT_A4:
                    return "Bolt-A4-80";
                case EAnchorType.BOLT_1988_A4_50:
                    return "Bolt-A4-50";
                case EAnchorType.HAB_H:
                    return "HAB";
                case EAnchorType.TWS_GV:
                    return "TWS";
                default:
                    return "Bolt";
            }
        }

        /// <summary>
        /// Sets the cleared flag, empties the results if a position and results exist, then
        /// notifies cleared listeners.
        /// </summary>
        public void Clear() {
            isCleared = true;
            Position?.Results?.Clear();
          
            fireCleared();
        }

        /// <summary>
        /// The checks read Position, the view controller's model, and do nothing with the position
        /// argument.
        /// </summary>
        public void Calculate(IPosition position) {
            try {
                // No anchors means nothing to calculate, so it returns without starting.
                if(Position.Geometry.AnchorPts.Count == 0) return;
                
                // Because && binds tighter than ||, each edge test counts only when its edge bit
                // is set, and the R1/R2 tests count only for a layout other than 0. Spacing may
                // fall short of Smin by up to 0.01. Example: with Df = 14, R1 must reach 16.8 mm.
                if((Position.Geometry.Edges & 2) == 2 && Position.Geometry.C1[Linear.mm] < Position.GarsarixAnchor.Cmin||
                   (Position.Geometry.Edges & 8) == 8 && Position.Geometry.C2[Linear.mm] < Position.GarsarixAnchor.Cmin ||
                   (Position.Geometry.Edges & 1) == 1 && Position.Geometry.C3[Linear.mm] < Position.GarsarixAnchor.Cmin ||
                   (Position.Geometry.Edges & 4) == 4 && Position.Geometry.C4[Linear.mm] < Position.GarsarixAnchor.Cmin ||
                   Position.Geometry.Xmin - Position.GarsarixAnchor.Smin < -0.01 || Position.Geometry.Ymin - Position.GarsarixAnchor.Smin < -0.01 ||
                   Position.Geometry.R1[Linear.mm] < Position.GarsarixAnchor.Df * 1.2 && Position.Geometry.AnchorGroupLayoutNr != 0 || 
                   Position.Geometry.R2[Linear.mm] < Position.GarsarixAnchor.Df * 1.2 && Position.Geometry.AnchorGroupLayoutNr != 0) {
                    // An out-of-range geometry is still calculated when Plus is enabled; otherwise
                    // it returns silently.
                    if(!IsPlusVersionEnabled) return;
                }

                // Anchor depth plus cover must fit in the slab; with Hnom 100, Cnom 30 and
                // thickness 120, 130 > 120 and nothing starts.
                if(Position.GarsarixAnchor.Hnom + Position.Basement.Cnom[Linear.mm] > Position.Basement.Thickness[Linear.mm]) {
                    return;
                }
                Start();
            }
            catch (Exception ex) {
                // Rethrown as a plain Exception with the same message and the caught exception's
                // inner exception.
                throw new Exception(ex.Message, ex.InnerException);
            }
        }

        /// <summary>
        /// ermitelt fckcube, fckcyl, activ Load
        /// </summary>
        public void initCalc() {
            // FCKcube und FCKzyl ermitteln
            int index = Position.Basement.Concrete.IndexOf("/", StringComparison.Ordinal);
            // The text after "/" gives the cube strength, so "C25/30" yields 30; a failed parse
            // leaves 0.
            double.TryParse(Position.Basement.Concrete.Substring(index + 1), out fckcube);
            if(fckcube >= 60) fckcube = 60;
            // Characters 1 and 2 give the cylinder strength, so "C25/30" yields 25, and "C55/67"
            // ends as 50 and 60 after the caps.
            double.TryParse(Position.Basement.Concrete.Substring(1, 2), out fckcyl);
            if(fckcyl > 50) fckcyl = 50;

            // Fatigue loads override the parsed values with fixed 20 and 25.
            if(Position.Loads.ActiveLoad.Type == ELoadType.FATIGUE) {
                fckcyl = 20d;
                fckcube = 25d;
            }

            topEdgeC4 = (Position.Geometry.Edges & 4) == 4;
            bottomEdgeC2 = (Position.Geometry.Edges & 8) == 8;
            leftEdgeC3 = (Position.Geometry.Edges & 1) == 1;
            rightEdgeC1 = (Position.Geometry.Edges & 2) == 2;

            // Both calls refresh state that GetTensileLoadAndShearLoadOfAnchor reads.
            GetActivLoad();
            GetCenteroidOfAnchorGroup();
        }
        /// <summary>
        /// Takes the first active point load, leaving activLoad null when none is active.
        /// </summary>
        public void GetActivLoad() {
            activLoad = null;
            for(int i = 0; i < Position.Loads.Pointloads.Count; i++) {
                if(Position.Loads.Pointloads[i].IsActiv) {
                    activLoad = Position.Loads.Pointloads[i];
                    break;
                }
            }
        }
        /// <summary>
        /// Does nothing without a position or anchors, which leaves the previous centroid and
        /// coordinates in place.
        /// </summary>
        public void GetCenteroidOfAnchorGroup() {
            if(Position == null || Position.Geometry.AnchorPts.Count == 0) return;
            int n = Position.Geometry.AnchorPts.Count;
            double sumX = 0.0;
            double sumY = 0.0;
            // The rectangle starts as the first point and grows with Union, so after the loop it
            // spans every anchor.
            anchorRect = new Rect(Position.Geometry.AnchorPts[0], Position.Geometry.AnchorPts[0]);
            for(int i = 0; i < n; ++i) {
                sumX += Position.Geometry.AnchorPts[i].X;
                sumY += Position.Geometry.AnchorPts[i].Y;
                anchorRect.Union(Position.Geometry.AnchorPts[i]);
            }
            midAnchorGr.X = (anchorRect.Left + anchorRect.Right) / 2;
            midAnchorGr.Y = (anchorRect.Top + anchorRect.Bottom) / 2;
            cgAnchorGr.X = sumX / n;
            cgAnchorGr.Y = sumY / n;
            anchorCoords.Clear();
            for(int i = 0; i < Position.Geometry.AnchorPts.Count; i++) {
                // Each anchor's offset from the centroid, used later as its torsion lever arm.
                anchorCoords.Add(Position.Geometry.AnchorPts[i] - cgAnchorGr);
            }
            SminX = Position.Geometry.Xmin;
            SminY = Position.Geometry.Ymin;
        }
        /// <summary>
        /// The solver fills the tension side; the code after it splits shear evenly, adds torsion
        /// and records each anchor's resultant shear and the largest one.
        /// </summary>
        public void GetTensileLoadAndShearLoadOfAnchor(IResults results) {
            try {
                // The project's own biaxial solver takes the raw anchor points and turns the loads
                // into N and Nmm itself; its results come in kN, with points about the plate middle
                // and y upwards. The loads act at the plate middle, which is the middle of the
                // anchor group, so that point is given for both its middle and its load point.
                var iterationCalc = new CIterationCalc(DataBaseService);
                iterationCalc.Initialize(Position, activLoad, (Point)midAnchorGr, (Point)midAnchorGr);
                iterationCalc.MainCalculation();
                iterationCalc.GetResultsOfAnchorReactions(results);

                int n = Position.Geometry.AnchorPts.Count;

                // nbx and nby count the anchors that take shear in x and y; with holes left
                // unfilled, an anchor whose hole offset is nonzero in a direction takes none in
                // it.
                int nbx = n;
                int nby = n;
                if(!Position.IsToFillHoles && Position.Geometry.AnchorGroupLayoutNr >= AnchorGroupLayout.Anchor_2_1) {
                    for(int i = 0; i < Position.Geometry.AnchorPts.Count; i++) {
                        if(Math.Abs(Position.Geometry.HolePts[i].X) > 0.00001) nbx--;
                        if(Math.Abs(Position.Geometry.HolePts[i].Y) > 0.00001) nby--;
                    }
                }

                // Example: 4 anchors, 2 with an x offset, and Vx 10 kN give 5 kN to each of the
                // other two.
                double VxPerAnchor = activLoad.Vx[Pointload.kN] / nbx;
                double VyPerAnchor = activLoad.Vy[Pointload.kN] / nby;
                for(int i = 0; i < Position.Geometry.AnchorPts.Count; i++) {
                    if(Position.IsToFillHoles) {
                        results.RSVedxList.Add(VxPerAnchor);
                        results.RSVedyList.Add(VyPerAnchor);
                    }
                    else {
                        results.RSVedxList.Add(Math.Abs(Position.Geometry.HolePts[i].X) < 0.00001 ? VxPerAnchor : 0);
                        results.RSVedyList.Add(Math.Abs(Position.Geometry.HolePts[i].Y) < 0.00001 ? VyPerAnchor : 0);
                    }
                }

                // Torque in kNmm: Mz plus each shear times its mm lever arm between the load point
                // and the centroid, added only when the two points differ.
                double Torque = activLoad.Mz[PointMoment.kNmm];
                if(midAnchorGr != cgAnchorGr) {
                    Torque += activLoad.Vx[Pointload.kN] * (midAnchorGr.Y - cgAnchorGr.Y); // lever arm from Pt to CG 
                    Torque += activLoad.Vy[Pointload.kN] * (midAnchorGr.X - cgAnchorGr.X);
                }
                double squareSumResistanceArms = 0;
                // Skipped for near-zero torque or a single anchor, where there is no lever arm sum
                // to divide by.
                if(Math.Abs(Torque) > 0.0000001 && n > 1) {
                    for(int i = 0; i < Position.Geometry.AnchorPts.Count; i++) {
                        // Anchors fixed in both directions add x²+y², those free in y add only y²,
                        // those free in x add only x², and those free in both add nothing.
                        if(Math.Abs(Position.Geometry.HolePts[i].X) < 0.00001 && Math.Abs(Position.Geometry.HolePts[i].Y) < 0.00001) {
                            // nur gefüllte Löcher bzgl AnchorGrCg
                            squareSumResistanceArms += Math.Pow(anchorCoords[i].X, 2) + Math.Pow(anchorCoords[i].Y, 2);
                        }
                        else if(Math.Abs(Position.Geometry.HolePts[i].X) < 0.00001 && Math.Abs(Position.Geometry.HolePts[i].Y) > 0.00001) {
                            // Such an anchor resists only in x, whose torsion share uses the y
                            // arm.
                            squareSumResistanceArms += Math.Pow(anchorCoords[i].Y, 2);
                        }
                        else if(Math.Abs(Position.Geometry.HolePts[i].X) > 0.00001 && Math.Abs(Position.Geometry.HolePts[i].Y) < 0.00001) {
                            squareSumResistanceArms += Math.Pow(anchorCoords[i].X, 2);
                        }
                    }
                    // Each share is Torque times the arm over the sum; two anchors at x = ±50 mm
                    // under 1000 kNmm give 5000 and ±10 kN in y.
                    if(Position.IsToFillHoles) {
                        for(int i = 0; i < Position.Geometry.AnchorPts.Count; i++) {
                            results.RSVedxList[i] += Torque * anchorCoords[i].Y / squareSumResistanceArms;
                            results.RSVedyList[i] += Torque * anchorCoords[i].X / squareSumResistanceArms;
                        }
                    }
                    else {
                        // With holes left unfilled, torsion shares go only to directions in which
                        // the anchor takes shear.
                        for(int i = 0; i < Position.Geometry.AnchorPts.Count; i++) {
                            if(Math.Abs(Position.Geometry.HolePts[i].X) < 0.00001)
                                results.RSVedxList[i] += Torque * anchorCoords[i].Y / squareSumResistanceArms;
                            if(Math.Abs(Position.Geometry.HolePts[i].Y) < 0.00001)
                                results.RSVedyList[i] += Torque * anchorCoords[i].X / squareSumResistanceArms;
                        }
                    }
                }
                double maxNed = 0;
                for(int i = 0; i < Position.Geometry.AnchorPts.Count; i++) {
                    // Resultant shear per anchor; RSVedBoltMax keeps the largest across the loop.
                    double Ved = Math.Sqrt(Math.Pow(results.RSVedxList[i], 2) + Math.Pow(results.RSVedyList[i], 2));
                    results.RSVedList.Add(Ved);
                    maxNed = Ved >= results.RSVedBoltMax ? results.RSNedList[i] : maxNed;
                    results.RSVedBoltMax = Math.Max(Ved, results.RSVedBoltMax);
                }
            }
            catch(Exception e) {
                // A solver failure for lack of equilibrium is also recorded as a validation error
                // before rethrowing.
                if(e.Message == CalcResource.NoEquilibrium)
                    Position.Results.AddMsg(EValidationMessageType.Error, EValidationMessageID.NOEQUILIBRIUM, e.Message);
                throw new Exception(e.Message, e.InnerException);
            }
        }
        #endregion

        #region IDisposable
        public void Dispose() {
        }
        #endregion

        #region listener

        /// <summary>
        /// Returns false for a client already attached, so no handler is subscribed twice;
        /// otherwise it joins each event whose listener interface the client implements.
        /// </summary>
        public bool attach(ICalculationServiceListener client) {
            if(!calculationServiceListenerList.Contains(client)) {
                calculationServiceListenerList.Add(client);

                ICalculationCalculatedListener calculatedListener = client as ICalculationCalculatedListener;
                if(calculatedListener != null)
                    calculatedEvent += calculatedListener.OnCalculated;
                ICalculationStartedListener startedListener = client as ICalculationStartedListener;
                if(startedListener != null)
                    startedEvent += startedListener.OnStarted;
                ICalculationClearedListener clearedListener = client as ICalculationClearedListener;
                if(clearedListener != null)
                    clearedEvent += clearedListener.OnCleared;
                ICalculationProgressChangedListener progressChangedListener = client as ICalculationProgressChangedListener;
                if(progressChangedListener != null)
                    progressChangedEvent += progressChangedListener.OnProgressChanged;
                return true;
            }
            return false;
        }

        /// <summary>
        /// Mirrors attach, removing the same handlers; the events keep attached clients referenced
        /// until this runs.
        /// </summary>
        public bool detach(ICalculationServiceListener client) {
            if(calculationServiceListenerList.Contains(client)) {
                calculationServiceListenerList.Remove(client);

                ICalculationCalculatedListener calculatedListener = client as ICalculationCalculatedListener;
                if(calculatedListener != null)
                    calculatedEvent -= calculatedListener.OnCalculated;
                ICalculationStartedListener startedListener = client as ICalculationStartedListener;
                if(startedListener != null)
                    startedEvent -= startedListener.OnStarted;
                ICalculationClearedListener clearedListener = client as ICalculationClearedListener;
                if(clearedListener != null)
                    clearedEvent -= clearedListener.OnCleared;
                ICalculationProgressChangedListener progressChangedListener = client as ICalculationProgressChangedListener;
                if(progressChangedListener != null)
                    progressChangedEvent -= progressChangedListener.OnProgressChanged;
                return true;
            }
            return false;
        }
        #endregion
    }
}
