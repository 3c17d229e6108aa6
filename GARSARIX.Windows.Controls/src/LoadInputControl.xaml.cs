/*
 * A WPF input control that edits loads in a Telerik RadGridView bound to an InputControlViewModel.
 * It keeps the column headers and column visibility in step with view-model properties. When
 * keyboard focus leaves the grid, it pushes edits back to the bound source. A custom keyboard
 * provider makes Enter commit the cell, move on and start editing again. Three value converters
 * map ELoadType to a selector index, a fire flag and a burn image; values they do not recognise
 * fall back to STATIC or the unlit image.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Data;
using System.Windows.Input;
using System.Windows.Media;
using Telerik.Windows.Controls;
using Telerik.Windows.Controls.GridView;
using GARSARIX.Contracts;
using GARSARIX.ViewModel;

namespace GARSARIX.Windows.Controls
{
    public partial class LoadInputControl :
        InputControlBase<InputControlViewModel>
    {
        public LoadInputControl():base()
        {
            InitializeComponent();

            // The grid is registered with the view model and given the Enter-key provider only if
            // a ViewModel exists during construction; otherwise the grid keeps Telerik's default
            // key handling.
            if (ViewModel != null)
            {
                ViewModel.AddGridview2ViewModel(this.m_listView);
                m_listView.KeyboardCommandProvider = new KeyboardCommandProvider(m_listView);
            }
        }

        /// <summary>
        /// The base update runs first, then the three header labels are read again from the view
        /// model.
        /// </summary>
        protected override void OnUpdate(object sender, EventArgs e)
        {
            base.OnUpdate(sender, e);
            GridColumnSelector.Header = ViewModel.ActivLabel;
            GridColumnFire.Header = ViewModel.Firelabel;
            GridColumnLoadType.Header = ViewModel.LoadKatlabel;
        }

        /// <summary>
        /// A change of ActivLabel refreshes all three headers, not just the selector column. A
        /// DesignCode change toggles whether the load-type and fire columns are shown. Position and
        /// all other property names are ignored, and the base handler is not called.
        /// </summary>
        protected override void OnPropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
        {
            switch (e.PropertyName)
            {
                case "Position":
                    break;
                case "ActivLabel":
                    GridColumnSelector.Header = ViewModel.ActivLabel;
                    GridColumnFire.Header = ViewModel.Firelabel;
                    GridColumnLoadType.Header = ViewModel.LoadKatlabel;
                    break;
                case "Common.DesignCode":
                    GridColumnLoadType.IsVisible = ViewModel.IsLoadToadTypeVis;
                    GridColumnFire.IsVisible = ViewModel.IsBurnVis;                    
                    break;
                default:
                    break;
            }
        }


        /// <summary>
        /// Setting Command to null and back makes WPF query CanExecute again, so the button's
        /// enabled state reflects the newly set parameter.
        /// </summary>
        private void refreshButtonCommand(Button target, Object parameter)
        {
            target.CommandParameter = parameter;
            var cmd = target.Command;
            target.Command = null;
            target.Command = cmd;
        }

        /// <summary>
        /// Writes the grid's ItemsSource binding back to its source when the grid itself loses
        /// keyboard focus.
        /// </summary>
        private void m_listView_LostKeyboardFocus(object sender, KeyboardFocusChangedEventArgs e)
        {
            (sender as Control).GetBindingExpression(RadGridView.ItemsSourceProperty).UpdateSource();
        }

        /// <summary>
        /// This handler fires both when focus enters the grid and when it leaves. A pending cell
        /// edit is committed first so the edited value is in the items before the binding is
        /// pushed.
        /// </summary>
        private void m_listView_IsKeyboardFocusWithinChanged(object sender, DependencyPropertyChangedEventArgs e)
        {
            m_listView.CommitEdit();
            (sender as Control).GetBindingExpression(RadGridView.ItemsSourceProperty).UpdateSource();
        }
    }


    /// <summary>
    /// Keeps Telerik's default key commands for every key except Return.
    /// </summary>
    class KeyboardCommandProvider : DefaultKeyboardCommandProvider
    {
        private GridViewDataControl parentGrid;

        public KeyboardCommandProvider(GridViewDataControl grid) : base(grid)
        {
            parentGrid = grid;
        }

        public override IEnumerable<ICommand> ProvideCommandsForKey(Key key)
        {
            // The base command list is built for every key and is returned unchanged for keys
            // other than Return.
            List<ICommand> cmds = base.ProvideCommandsForKey(key).ToList();

            if (key == Key.Return)
            {
                // For Return the defaults are discarded and replaced by three commands run in
                // order. For example, Enter in a cell saves that cell, moves on and opens the next
                // cell in edit mode.
                cmds.Clear();
                cmds.Add(RadGridViewCommands.CommitEdit);
                cmds.Add(RadGridViewCommands.MoveNext);
                cmds.Add(RadGridViewCommands.BeginEdit);
            }
            return cmds;
        }

    }

    /// <summary>
    /// Maps ELoadType to a selector index and back: STATIC is 0, EXTRAORDINARY is 1 and FIRE is 2.
    /// </summary>
    class LoadTypeToIndexConverter : System.Windows.Data.IValueConverter
    {
        static LoadTypeToIndexConverter()
        {
        }

        public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            ELoadType loadType = (ELoadType)value;
            switch (loadType)
            {
                case ELoadType.STATIC:
                    return 0;
                case ELoadType.EXTRAORDINARY:
                    return 1;
                case ELoadType.FIRE:
                    return 2;
                default:
                    // Any other load type shows as index 0.
                    return 0;
            }            
        }

        public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            // Non-integer values and indexes outside 0..2 come back as STATIC; for example, 2
            // gives FIRE and 5 gives STATIC.
            if (value != null &&
                value is Int32)
            {
                int index = (Int32)value;
                switch (index)
                {
                    case 0:
                        return ELoadType.STATIC;
                    case 1:
                        return ELoadType.EXTRAORDINARY;
                    case 2:
                        return ELoadType.FIRE;
                    default:
                        return ELoadType.STATIC;
                }
            }
            return ELoadType.STATIC;
        }
    }


    /// <summary>
    /// Maps a load type to a flag that is true only for FIRE.
    /// </summary>
    class LoadTypeToBooleanConverter : System.Windows.Data.IValueConverter
    {
        static LoadTypeToBooleanConverter()
        {
        }

        public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            ELoadType loadType = (ELoadType)value;

            switch (loadType)
            {
                case ELoadType.FIRE:
                    return true;
                default:
                    return false;
            }
        }

        /// <summary>
        /// The reverse mapping only yields FIRE or STATIC, so an EXTRAORDINARY load becomes STATIC
        /// once its flag is written back as false.
        /// </summary>
        public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            if (value != null &&
                value is Boolean)
            {
                Boolean isFireType = (Boolean)value;
                if (isFireType)
                    return ELoadType.FIRE;
                else
                    return ELoadType.STATIC;
            }
            else
                return ELoadType.STATIC;
        }
    }



    class LoadTypeToImageSourceConverter : System.Windows.Data.IValueConverter
    {
        private static readonly ImageSource BURN = null;
        private static readonly ImageSource BURNOFF = null;

        /// <summary>
        /// Both images are loaded once, from pack resources. If loading throws, the exception is
        /// printed to the console and the images remain null.
        /// </summary>
        static LoadTypeToImageSourceConverter()
        {
            if (LoadTypeToImageSourceConverter.BURN == null ||
                LoadTypeToImageSourceConverter.BURNOFF == null)
            {
                try
                {
                    LoadTypeToImageSourceConverter.BURN = new ImageSourceConverter().ConvertFromString(@"pack://application:,,,/GARSARIX.Windows.Controls;component/Images/burn.png") as ImageSource;
                    LoadTypeToImageSourceConverter.BURNOFF = new ImageSourceConverter().ConvertFromString(@"pack://application:,,,/GARSARIX.Windows.Controls;component/Images/burn-off.png") as ImageSource;

                }
                catch (Exception exception)
                {
                    System.Console.WriteLine(exception);
                }
            }

        }


        /// <summary>
        /// FIRE shows the burn image and every other load type shows the unlit image.
        /// </summary>
        public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            ELoadType loadType = (ELoadType)value;

            switch (loadType)
            {
                case ELoadType.FIRE:
                    return LoadTypeToImageSourceConverter.BURN;
                default:
                    return LoadTypeToImageSourceConverter.BURNOFF;
            }
        }

        public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            // Compares by reference, so only the shared BURN instance converts back to FIRE.
            if (value == LoadTypeToImageSourceConverter.BURN)
                return ELoadType.FIRE;
            else
                return ELoadType.STATIC;
        }
    }

    
    
}
