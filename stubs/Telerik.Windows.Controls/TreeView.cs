// Stand-in for the tree view of Telerik UI for WPF (not served here): a WPF TreeView whose items
// can show check boxes bound to their CheckState and raise Checked and Unchecked.
using System;
using System.Globalization;
using System.Windows;
using System.Windows.Automation;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Data;

namespace Telerik.Windows
{
    public class RadRoutedEventArgs : RoutedEventArgs
    {
        public RadRoutedEventArgs(RoutedEvent routedEvent, object source) : base(routedEvent, source)
        {
        }
    }
}

namespace Telerik.Windows.Controls
{
    public enum OptionListType
    {
        CheckList
    }

    public class RadTreeView : TreeView
    {
        public static readonly RoutedEvent CheckedEvent =
            EventManager.RegisterRoutedEvent("Checked", RoutingStrategy.Bubble, typeof(EventHandler<RadRoutedEventArgs>), typeof(RadTreeView));

        public static readonly RoutedEvent UncheckedEvent =
            EventManager.RegisterRoutedEvent("Unchecked", RoutingStrategy.Bubble, typeof(EventHandler<RadRoutedEventArgs>), typeof(RadTreeView));

        private bool expandPending;

        public RadTreeView()
        {
            ItemContainerGenerator.StatusChanged += (sender, e) =>
            {
                if (expandPending && ItemContainerGenerator.Status == GeneratorStatus.ContainersGenerated)
                    ExpandAll();
            };
        }

        /// <summary>Raised when an item is checked; the item is the original source.</summary>
        public event EventHandler<RadRoutedEventArgs> Checked
        {
            add { AddHandler(CheckedEvent, value); }
            remove { RemoveHandler(CheckedEvent, value); }
        }

        public event EventHandler<RadRoutedEventArgs> Unchecked
        {
            add { AddHandler(UncheckedEvent, value); }
            remove { RemoveHandler(UncheckedEvent, value); }
        }

        /// <summary>Whether the items show check boxes.</summary>
        public bool IsOptionElementsEnabled { get; set; }

        /// <summary>
        /// This stub stores ItemsOptionListType but never reads it, so items always get check
        /// boxes. Telerik's RadTreeView reads it and can show radio buttons for an option list
        /// instead.
        /// </summary>
        public OptionListType ItemsOptionListType { get; set; }

        /// <summary>Whether a check box can also be indeterminate.</summary>
        public bool IsTriStateMode { get; set; }

        /// <summary>The selected top-level item; setting it selects that item.</summary>
        public new object SelectedItem
        {
            get { return base.SelectedItem; }
            set
            {
                TreeViewItem container = ItemContainerGenerator.ContainerFromItem(value) as TreeViewItem;
                if (container != null)
                    container.IsSelected = true;
            }
        }

        /// <summary>Expands every item, once the items have their containers.</summary>
        public void ExpandAll()
        {
            expandPending = ItemContainerGenerator.Status != GeneratorStatus.ContainersGenerated;
            if (expandPending)
                return;
            foreach (object item in Items)
            {
                TreeViewItem container = ItemContainerGenerator.ContainerFromItem(item) as TreeViewItem;
                if (container != null)
                    container.ExpandSubtree();
            }
        }

        protected override DependencyObject GetContainerForItemOverride()
        {
            return new RadTreeViewItem();
        }

        protected override bool IsItemItsOwnContainerOverride(object item)
        {
            return item is RadTreeViewItem;
        }

        protected override void PrepareContainerForItemOverride(DependencyObject element, object item)
        {
            base.PrepareContainerForItemOverride(element, item);
            ((RadTreeViewItem)element).ShowOptionElement(this);
        }
    }

    public class RadTreeViewItem : TreeViewItem
    {
        public static readonly DependencyProperty CheckStateProperty =
            DependencyProperty.Register("CheckState", typeof(ToggleState), typeof(RadTreeViewItem),
                new FrameworkPropertyMetadata(ToggleState.Off, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, OnCheckStateChanged));

        private RadTreeView tree;

        public ToggleState CheckState
        {
            get { return (ToggleState)GetValue(CheckStateProperty); }
            set { SetValue(CheckStateProperty, value); }
        }

        protected override DependencyObject GetContainerForItemOverride()
        {
            return new RadTreeViewItem();
        }

        protected override bool IsItemItsOwnContainerOverride(object item)
        {
            return item is RadTreeViewItem;
        }

        protected override void PrepareContainerForItemOverride(DependencyObject element, object item)
        {
            base.PrepareContainerForItemOverride(element, item);
            ((RadTreeViewItem)element).ShowOptionElement(tree);
        }

        /// <summary>
        /// Puts a check box bound to CheckState before the header when the tree shows option
        /// elements.
        /// </summary>
        internal void ShowOptionElement(RadTreeView tree)
        {
            this.tree = tree;
            if (!tree.IsOptionElementsEnabled)
                return;
            // In Telerik's tri-state mode, checking an item also checks its children, and a partly
            // checked parent turns indeterminate. Here tri-state only lets this one box take the
            // third state, and no other item's CheckState changes.
            CheckBox box = new CheckBox { IsThreeState = tree.IsTriStateMode, VerticalAlignment = VerticalAlignment.Center, Margin = new Thickness(0, 0, 4, 0) };
            box.SetBinding(ToggleButton.IsCheckedProperty, new Binding("CheckState") { Source = this, Mode = BindingMode.TwoWay, Converter = new ToggleStateConverter() });
            StackPanel header = new StackPanel { Orientation = Orientation.Horizontal };
            header.Children.Add(box);
            header.Children.Add(new ContentPresenter { Content = Header, ContentTemplate = HeaderTemplate });
            Header = header;
            HeaderTemplate = null;
        }

        private static void OnCheckStateChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            RadTreeViewItem item = (RadTreeViewItem)d;
            ToggleState state = (ToggleState)e.NewValue;
            if (state != ToggleState.Indeterminate)
                item.RaiseEvent(new RadRoutedEventArgs(state == ToggleState.On ? RadTreeView.CheckedEvent : RadTreeView.UncheckedEvent, item));
        }

        /// <summary>On is a checked box, Off an empty one, Indeterminate neither.</summary>
        private sealed class ToggleStateConverter : IValueConverter
        {
            public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
            {
                ToggleState state = (ToggleState)value;
                return state == ToggleState.Indeterminate ? (bool?)null : state == ToggleState.On;
            }

            public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
            {
                bool? isChecked = (bool?)value;
                return isChecked == null ? ToggleState.Indeterminate : isChecked.Value ? ToggleState.On : ToggleState.Off;
            }
        }
    }
}
