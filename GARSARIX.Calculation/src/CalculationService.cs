using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using GARSARIX.Contracts;
using GARSARIX.Services;
using SellaVia.Log;

namespace GARSARIX.Calculation
{
    // Entwurfsentscheidung, dass diese Klasse nicht von CalculationBase erbt. Es existiert die umgekehrte
    // Beziehung, dass CalculationBase einen Verweis besitzt.
    // Jedoch müssen einige CalculationBase Calls an diese Instanz weitergeben werden.
    // Die ViewController benutzen schließlich als IModel eine Position, die von CalculationService geladen wird.
    // Vorteil: flexibler, dass ICalculationService Listener aufnehmen kann, als andersherum.
    internal class CalculationService : ICalculationService, ICalculationClearedListener, ICalculationStartedListener,
                                        ICalculationCalculatedListener, ICalculationProgressChangedListener
    {
        private IViewController                viewController;
        private IApplicationService            applicationService;

        private ICalculationBase               calculationCore;

        private Stopwatch stopWatch = new Stopwatch();
        private readonly List<ICalculationServiceListener>  CalculationServiceListenerList;

        internal static bool CancellationPending;

        public event PropertyChangedEventHandler PropertyChanged;

        private delegate void CalculatedEventHandler(object sender, IResults result);

        private event CalculatedEventHandler   calculatedEvent;
        private event EventHandler             startedEvent;
        private event EventHandler             clearedEvent;
        private event ProgressChangedEventHandler progressChangedEvent;

        public event EventHandler Started;
        public event EventHandler<SellaVia.Services.CalculationEventArgs> Calculated;
        public event EventHandler Cleared;

        public CalculationService()
        {
            stopWatch = new Stopwatch();
            CalculationServiceListenerList = new List<ICalculationServiceListener>();
        }

        public string Name
        {
            get { return GetType().FullName; }
        }

        public void ShowResults()
        {
            // Replays the last outcome to listeners. Because fireCalculated checks
            // CancellationPending, nothing is fired when the last run was cancelled.
            if (IsSuccessful)
            {
                SetCalculationCore();
                fireCalculated();
            }
            else
                fireCleared();
        }

        public bool IsSuccessful
        {
            get 
            {   
                // A core must exist before this is read. Start(), SelectedCalculationCore or a
                // design code change creates one.
                return calculationCore.IsSuccessful;
            }
        }

        public ICalculationBase SelectedCalculationCore
        {
            get
            {
                // The core is created lazily from the position's design code.
                if (calculationCore == null)
                    SetCalculationCore();
                return calculationCore;
            }
        }

        public IApplicationService GetApplicationService
        { 
            get { return applicationService; }
        }

        public IPosition Position
        {
            // Only valid after OnApplicationServiceLoadFinished has set viewController.
            get { return ((SellaVia.Common.IController)viewController).Model as IPosition; }
        }

        #region IDisposable

        public void Dispose()
        {
        }

        #endregion

        #region IApplicationServiceLoaded

        /// <summary>
        /// Alle Services sind geladen, wird von ApplicationService aufgerufen
        /// </summary>
        public void OnApplicationServiceLoadFinished(IApplicationService sender)
        {
            applicationService = sender;
            viewController = sender.GetService<IViewController>();
            ((INotifyPropertyChanged)viewController).PropertyChanged += viewController_PropertyChanged;
        }

        #endregion

        #region IAttachable, Strike Proof:

        public bool attach(ICalculationServiceListener client)
        {
            // The list prevents duplicates, so a listener is subscribed at most once per event. A
            // repeated attach returns false.
            if (CalculationServiceListenerList.Contains(client) == false)
            {
                CalculationServiceListenerList.Add(client);

                // A client may implement several listener interfaces and is subscribed to each one
                // that matches.
                if (client is ICalculationCalculatedListener calculatedListener)
                    calculatedEvent += calculatedListener.OnCalculated;

                if (client is ICalculationStartedListener startedListener)
                    startedEvent += startedListener.OnStarted;

                if (client is ICalculationClearedListener clearedListener)
                    clearedEvent += clearedListener.OnCleared;

                if (client is ICalculationProgressChangedListener progressChangedListener)
                    progressChangedEvent += progressChangedListener.OnProgressChanged;

                return true;
            }
            return false;
        }

        public bool detach(ICalculationServiceListener client)
        {
            if (CalculationServiceListenerList.Contains(client))
            {
                // Mirrors attach, so every event subscription added there is removed here.
                CalculationServiceListenerList.Remove(client);

                if (client is ICalculationCalculatedListener calculatedListener)
                    calculatedEvent -= calculatedListener.OnCalculated;

                if (client is ICalculationStartedListener startedListener)
                    startedEvent -= startedListener.OnStarted;

                if (client is ICalculationClearedListener clearedListener)
                    clearedEvent -= clearedListener.OnCleared;

                if (client is ICalculationProgressChangedListener progressChangedListener)
                    progressChangedEvent -= progressChangedListener.OnProgressChanged;

                return true;
            }
            return false;
        }

        #endregion

        /// <summary>
        /// Gibt den Zustand 'Nicht Berechnet' zurück. Fördert ein Update aller registrierten Clients des Berechnungsservices.
        /// Hinweis: Berechnungswerte werden auch zurückgesetzt. Sind jedoch über die Entscheidung voneiander abhängig!
        /// </summary>
        public void Clear()
        {
            calculationCore?.Clear();
        }

        public bool IsBusy
        {
            // False when no core exists yet, so this is safe to read before the first run.
            get { return calculationCore != null && calculationCore.IsBusy; }
        }

        public void Start()
        {
            try
            {
                // The flag is static, so it is shared by all instances. It is reset before every
                // start so that a previous Cancel() does not suppress this run's completion
                // notice.
                CancellationPending = false;
                SetCalculationCore();
                // A core that is still busy is only cancelled here and no new run begins, so the
                // caller has to call Start() again for fresh results.
                if (calculationCore.IsBusy)
                {
                    // Es war noch eine Berechnung aktiv, d.h. Benutzer beschleunigt die Modellierung im Viewer
                    Cancel();
                    return;
                }
                calculationCore.Calculate(Position);
            }
            catch(Exception e)
            {
                var dataService = ApplicationServices.getService<IDataElementService>();
                LogWriter.Write(ELogType.Error, e, dataService.Root.GetDataXML(Position));
            }
        }

        /// <summary>
        /// bricht eine aktuell laufende Berechnung ab. Hinweis: Es sind die Ergebnisse unbrauchbar.
        /// </summary>
        public void Cancel()
        {
            // The flag is set before the core is cancelled, so a completion notice arriving during
            // or after cancelling is only traced as aborted and not passed on. A core must already
            // exist here.
            CancellationPending = true;
            calculationCore.Cancel();
        }

        // Wird nach Festlegung des Bemessungsmodells in den Berechnungseinstellungen aufgerufen.
        private void SetCalculationCore()
        {
            // Die einzige Stelle im Programm, wo new {CalculationBase} aufgerufen wird:
            
            // 'IsDirty' wird gesetzt, falls OnPropertyChanged('Common.DesignCode') ausgerufen wird,
            // Damit Berechnung und Ansicht im Kapazitätsmodell aktualisiert werden!!!

            switch (Position.Common.DesignCode)
            {
                case EDesignCode.CENTS:
                {
                    // The core is replaced only when its type does not match the design code. The
                    // old core is detached and unsubscribed first, so it can no longer forward
                    // notices once it is dropped. Any other design code leaves the current core,
                    // or null, unchanged.
                    if (! (calculationCore is ICalculationCENTS1992_4))
                    {
                        if (calculationCore != null)
                        {
                            ((CalculationBase)calculationCore).detach(this);
                            ((CalculationBase)calculationCore).PropertyChanged -= CalculationService_PropertyChanged;
                        }
                        // The service attaches itself to the new core, which is how the core's
                        // notices reach the On... handlers below and are passed on.
                        calculationCore = new CalculationCENTS1992_4();
                        ((CalculationBase)calculationCore).InitServices(applicationService);
                        ((CalculationBase)calculationCore).attach(this);
                        ((CalculationBase)calculationCore).PropertyChanged += CalculationService_PropertyChanged;
                    }
                    break;
                }
                case EDesignCode.EN_1992_4:
                {
                    if (! (calculationCore is ICalculationEN_1992_4))
                    {
                        if (calculationCore != null)
                        {
                            ((CalculationBase)calculationCore).detach(this);
                            ((CalculationBase)calculationCore).PropertyChanged -= CalculationService_PropertyChanged;
                        }
                        calculationCore = new CalculationEN_1992_4();
                        ((CalculationBase)calculationCore).InitServices(applicationService);
                        ((CalculationBase)calculationCore).attach(this);
                        ((CalculationBase)calculationCore).PropertyChanged += CalculationService_PropertyChanged;
                    }
                    break;
                }
            }
        }

        void CalculationService_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            firePropertyChanged(e);
        }

        /// <summary>
        /// ViewController feuert hier einog PropertyChanged() Events. ReCalcService muss wissen, ob Neuberechnung
        /// notwendig ist.
        /// </summary>
        /// <remarks>Dieser Event Handler wird in OnApplicationServiceLoadFinished registriert</remarks>
        void viewController_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            var propertyName = e.PropertyName;
            // A name longer than 8 characters starting with "Results." is reduced to "Results", so
            // "Results.Moment" falls into the no-reset group below. "Results." alone, exactly 8
            // characters, is not reduced and falls through to Clear().
            if (propertyName.Length > 8 && propertyName.Substring(0, 8) == "Results.")
                propertyName = "Results";
            
            // "IModel" and the listed names return without clearing. "Common.DesignCode" swaps the
            // core and then still reaches Clear(). Every name not listed clears the results.
            switch (propertyName)
            {
                case "IModel":
                    // Another position may have another design code, and so another core.
                    if (Position != null)
                        SetCalculationCore();
                    return;        // kein Reset notwendig. OnApplicationServiceLoadFinished('IViewService sender') ist vorher erfolgt
                case "Common.DesignCode":
                    SetCalculationCore();
                    break;
                case "Common.Count":
                case "Common.Remark":
                case "Results":
                case "Geometry.XCanvas":
                case "Geometry.ImagePath":
                    return;
            }
            // Delegates to the core. The core's clear notice comes back through OnCleared and
            // reaches listeners via fireCleared.
            Clear();        // setzt Ergebnis zurück, da IsDirty = true  (Reset IsConsistent)
                            // Das feuert einen Cleared Event des Berechnungsservices
                            // oder OnReCalculated der ICalculationClearedListener
        }

        protected virtual void firePropertyChanged<T>(string propertyName, T oldValue, T newValue)
        {
            if (PropertyChanged != null)
                PropertyChanged(this, new PropertyChangedEventArgs<T>(propertyName, oldValue, newValue));
        }

        protected virtual void firePropertyChanged(PropertyChangedEventArgs e)
        {
            if (PropertyChanged != null)
                PropertyChanged(this, e);
        }

        /// <summary>
        /// Feuert Event, Berechnungsfortschritt hat sich geändert.
        /// Wird von cv Controller in bc MessageLayer registriert.
        /// </summary>
        private void fireProgressChanged(ProgressChangedEventArgs e)
        {
            // wird 1x nach dem Zeitintervall als Vorbereitung auf den ersten Wert aufgerufen
            if (progressChangedEvent != null)
                progressChangedEvent(this, e);
        }

        /// <summary>
        /// Feuert Event für: Anzeige wird bereinigt, d. h. Grafikschicht wird geleert.
        /// Wird von cv Controller im bc MessageLayer registriert
        /// </summary>
        private void fireCleared()
        {
            if (viewController != null)
            {
            }

            if (clearedEvent != null)
                clearedEvent(this, EventArgs.Empty);

            if (Cleared != null)
                Cleared(this, EventArgs.Empty);
        }

        private void fireStarted()
        {
            Trace.WriteLine("---- Berechnung gestartet", "Calculation");
            
            // The watch restarts on every start notice and is stopped in fireCalculated, so the
            // time covers one run only.
            stopWatch.Reset();
            stopWatch.Start();
            
            if (startedEvent != null)
                startedEvent(this, EventArgs.Empty);

            if (Started != null)
                Started(this, EventArgs.Empty);
        }

        /// <summary>
        /// Feuert Event, Berechnung ist durchgeführt.
        /// Wird von cv Controller in bc MessageLayer registriert.
        /// </summary>
        private void fireCalculated()
        {
            stopWatch.Stop();
            if (!CancellationPending)
            {
                // For example, 1534 ms gives 1.534 and prints "1.534 s", while 2000 ms prints "2.0
                // s".
                Trace.WriteLine(string.Format("---- Berechnung beendet {0:0.0##} s", stopWatch.ElapsedMilliseconds / 1000f), "Calculation");

                if (calculatedEvent != null)
                    calculatedEvent(this, null);

                if (Calculated != null)
                    Calculated(this, new SellaVia.Services.CalculationEventArgs() { IsSuccessful = IsSuccessful });
            }
            else
            {
                Trace.WriteLine(string.Format("---- Berechnung abgebrochen {0:0.0##} s", stopWatch.ElapsedMilliseconds / 1000f), "Calculation");
            }
        }

        #region Implementation of ICalculationClearedListener

        public void OnCleared(object sender, EventArgs e)
        {
            fireCleared();
        }

        #endregion
        #region Implementation of ICalculationStartedListener

        public void OnStarted(object sender, EventArgs e)
        {
            fireStarted();
        }

        #endregion
        #region Implementation of ICalculationCalculatedListener

        public void OnCalculated(object sender, IResults result)
        {
            fireCalculated();
        }

        #endregion
        #region Implementation of ICalculationProgressChangedListener

        public void OnProgressChanged(object sender, ProgressChangedEventArgs e)
        {
            fireProgressChanged(e);
        }

        #endregion
    }
}
