using System.Collections.Generic;
using System.ComponentModel;
using GARSARIX.Contracts;

namespace GARSARIX.ViewModel
{
    /// <summary>
    /// The client page: the validation messages of the current position, which its message pane
    /// lists. A new position or new messages are told as "Messages".
    /// </summary>
    public class ClientPageViewModel : ViewModelBase
    {
        public ClientPageViewModel()
        {
            var notifier = ViewController as INotifyPropertyChanged;
            if (notifier != null)
                notifier.PropertyChanged += OnModelChanged;
        }

        /// <summary>A copy of the messages, so that a list shown from it is filled anew.</summary>
        public IList<IValidationMessage> Messages
        {
            get { return Position == null ? new List<IValidationMessage>() : new List<IValidationMessage>(Position.Results.MessageList); }
        }

        private void OnModelChanged(object sender, PropertyChangedEventArgs e)
        {
            if (e.PropertyName == "IModel" || e.PropertyName == "Results.MessageList")
                firePropertyChangedEvent("Messages");
        }
    }
}
