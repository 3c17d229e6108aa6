/*
 * Wraps a delegate as an ICommand whose executable state is an enabled flag, which the caller
 * either sets directly or an optional predicate recomputes on each CanExecute query. Changes to
 * that flag raise CanExecuteChanged, and DisplayText changes raise PropertyChanged for binding.
 * Execute passes its parameter straight to the action.
 */
using System;
using System.ComponentModel;
using System.Windows;
using System.Windows.Input;


namespace GARSARIX.ViewModel
{
    public class ActionCommand : ICommand,INotifyPropertyChanged
    {
        /// <summary>
        /// May be null, in which case Execute does nothing.
        /// </summary>
        private Action<object> action;

        public event PropertyChangedEventHandler PropertyChanged;

        public ActionCommand(Action<object> action) : this(action, null)
        {
        }

        private CanExecuteDelegate canExecute = null;

        public delegate bool CanExecuteDelegate(object parameter);

        private bool enabled = true;
        private string displayText = String.Empty;

        public ActionCommand(Action<object> action, CanExecuteDelegate canExecute)
        {
            this.action = action;
            this.canExecute = canExecute;
        }

        public string DisplayText
        {
            get { return displayText; }
            set { if (displayText != value) { displayText = value; firePropertyChanged("DisplayText"); } }
        }

        public bool Enabled
        {
            get { return this.enabled; }
            // Raises CanExecuteChanged on every assignment, even when the value is unchanged; if a
            // predicate is set, the next CanExecute call overwrites this value.
            set { this.enabled = value; if (this.CanExecuteChanged != null) this.CanExecuteChanged(this, EventArgs.Empty); }
        }

        public bool CanExecute(object parameter)
        {
            if (canExecute != null)
            {
                // Comparing with the previous result means listeners hear of a change only when
                // the predicate's answer flips, for example from true to false.
                var oldEnabled = this.enabled;
                this.enabled = canExecute(parameter);
                if (oldEnabled != this.enabled)
                    if (this.CanExecuteChanged != null)
                        this.CanExecuteChanged(this, EventArgs.Empty);
            }

            return this.enabled;
        }
        public event EventHandler CanExecuteChanged;

        public void Execute(object parameter)
        {
            if (this.action != null)
                this.action(parameter);
        }

        public void RaiseCanExecuteChanged()
        {
            if (this.CanExecuteChanged != null)
            {
                this.CanExecuteChanged.Invoke(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// Does nothing when there are no subscribers.
        /// </summary>
        protected void firePropertyChanged(string propertyName)
        {
            if (PropertyChanged != null)
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
        }
    }

}
