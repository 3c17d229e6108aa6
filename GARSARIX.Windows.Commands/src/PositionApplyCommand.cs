using System;
using System.Linq;
using System.Windows;
using System.Windows.Data;
using System.Windows.Input;
using GARSARIX.Contracts;
using GARSARIX.Services;
using SellaVia.Data;

namespace GARSARIX.Windows.Commands
{
    /// <summary>
    /// Applies the pending input of a position to the project: the value still being typed in the
    /// focused control goes to the position, and a position the project does not hold yet is added
    /// to it. Unless silenced, it then shows the validation messages of the position. Silence stays
    /// as last set.
    /// </summary>
    public class PositionApplyCommand : ICommand
    {
        private bool silence;

        public event EventHandler CanExecuteChanged
        {
            add { }
            remove { }
        }

        public void SetSilence(bool silence)
        {
            this.silence = silence;
        }

        public bool CanExecute(object parameter)
        {
            return parameter is IPosition;
        }

        public void Execute(object parameter)
        {
            var position = parameter as IPosition;
            if (position == null)
                return;
            var focused = Keyboard.FocusedElement as DependencyObject;
            if (focused != null)
            {
                LocalValueEnumerator values = focused.GetLocalValueEnumerator();
                while (values.MoveNext())
                    BindingOperations.GetBindingExpressionBase(focused, values.Current.Property)?.UpdateSource();
            }
            var project = ApplicationServices.getService<IDataElementService>();
            var element = position as StructureElement;
            if (project != null && element != null && !project.Constains(element))
                project.Add(element);
            if (!silence && position.Results.MessageList.Count > 0)
                MessageBox.Show(string.Join(Environment.NewLine, position.Results.MessageList.Select(m => m.Type + ": " + m.Message)), position.Name);
        }
    }
}
