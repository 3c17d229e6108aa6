// Stand-in for the grid view of Telerik UI for WPF (not served here): a WPF DataGrid whose keys
// can be given commands by a keyboard command provider, with template columns that can be hidden.
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Input;
using Telerik.Windows.Controls.GridView;

namespace Telerik.Windows.Controls
{
    public class RadGridView : GridViewDataControl
    {
    }

    /// <summary>A column whose cells show CellTemplate and edit in CellEditingTemplate.</summary>
    public class GridViewColumn : DataGridTemplateColumn
    {
        public bool IsVisible
        {
            get { return Visibility == Visibility.Visible; }
            set { Visibility = value ? Visibility.Visible : Visibility.Collapsed; }
        }
    }

    /// <summary>A column that shows and edits as text the value DataMemberBinding binds.</summary>
    public class GridViewDataColumn : DataGridTextColumn
    {
        public BindingBase DataMemberBinding
        {
            get { return Binding; }
            set { Binding = value; }
        }
    }

    public static class RadGridViewCommands
    {
        public static RoutedCommand CommitEdit
        {
            get { return DataGrid.CommitEditCommand; }
        }

        public static RoutedCommand BeginEdit
        {
            get { return DataGrid.BeginEditCommand; }
        }

        /// <summary>Moves the current cell to the next column, or to the first column of the next row.</summary>
        public static readonly RoutedUICommand MoveNext = new RoutedUICommand("Move next", "MoveNext", typeof(RadGridViewCommands));
    }
}

namespace Telerik.Windows.Controls.GridView
{
    public class GridViewDataControl : DataGrid
    {
        public GridViewDataControl()
        {
            CommandBindings.Add(new CommandBinding(RadGridViewCommands.MoveNext, (sender, e) => MoveToNextCell()));
        }

        /// <summary>Gives the commands a key runs; a key it gives none keeps the grid's own handling.</summary>
        public DefaultKeyboardCommandProvider KeyboardCommandProvider { get; set; }

        protected override void OnKeyDown(KeyEventArgs e)
        {
            List<ICommand> commands = KeyboardCommandProvider == null ? new List<ICommand>() : KeyboardCommandProvider.ProvideCommandsForKey(e.Key).ToList();
            if (commands.Count == 0)
            {
                base.OnKeyDown(e);
                return;
            }
            foreach (ICommand command in commands)
            {
                RoutedCommand routed = command as RoutedCommand;
                if (routed != null)
                    routed.Execute(null, this);
                else
                    command.Execute(null);
            }
            e.Handled = true;
        }

        private void MoveToNextCell()
        {
            DataGridCellInfo cell = CurrentCell;
            if (cell.Column == null)
                return;
            int column = cell.Column.DisplayIndex + 1;
            int row = Items.IndexOf(cell.Item);
            if (column >= Columns.Count)
            {
                column = 0;
                row++;
            }
            if (row < Items.Count)
                CurrentCell = new DataGridCellInfo(Items[row], ColumnFromDisplayIndex(column));
        }
    }

    /// <summary>The commands of the keys; by default none, so every key keeps the grid's own handling.</summary>
    public class DefaultKeyboardCommandProvider
    {
        public DefaultKeyboardCommandProvider(GridViewDataControl grid)
        {
        }

        public virtual IEnumerable<ICommand> ProvideCommandsForKey(Key key)
        {
            return new ICommand[0];
        }
    }
}
