// Stand-in for the project explorer of the maker's SellaVia.Data.WPF library (not available): the
// elements of the project in a list whose selection is the project's selected element; each name
// is edited in place, and "New" adds an element that the project makes.
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Data;
using System.Windows.Input;
using SellaVia.WPF.Controlls;

namespace SellaVia.Data.WPF
{
    public class ProjectExplorer : UserControl
    {
        public ProjectExplorer(StructureData root)
        {
            ListBox list = new ListBox { ItemsSource = root.Elements };
            list.SetBinding(Selector.SelectedItemProperty, new Binding("SelectedElement") { Source = root, Mode = BindingMode.TwoWay });

            // A name box selects its element when it gets the focus; an edited name marks the
            // project as changed.
            FrameworkElementFactory nameBox = new FrameworkElementFactory(typeof(TextBox));
            nameBox.SetValue(Control.BorderThicknessProperty, new Thickness(0));
            nameBox.SetBinding(TextBox.TextProperty, new Binding("Text") { NotifyOnSourceUpdated = true });
            nameBox.AddHandler(Keyboard.GotKeyboardFocusEvent, new KeyboardFocusChangedEventHandler((sender, e) => list.SelectedItem = ((FrameworkElement)sender).DataContext));
            nameBox.AddHandler(Binding.SourceUpdatedEvent, new System.EventHandler<DataTransferEventArgs>((sender, e) => root.Changed = true));
            list.ItemTemplate = new DataTemplate { VisualTree = nameBox };

            MenuItem newElement = new MenuItem { Header = "New" };
            newElement.Click += (sender, e) =>
            {
                StructureElement element = root.CreateElement();
                root.Elements.Add(element);
                root.SelectedElement = element;
            };
            list.ContextMenu = new ContextMenu();
            list.ContextMenu.Items.Add(newElement);
            Content = list;
        }

        /// <summary>The command that tells of a new language; the stand-in's own texts stay English.</summary>
        public ILanguageChangeCommand LanguageChangeCommand { get; set; }
    }
}
