// Stand-in for Telerik UI for WPF (not served here): plain WPF controls under the Telerik names,
// with the members GARSARIX uses. They keep the plain WPF look; a theme is kept but not applied.
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Media;
using System.Windows.Markup;
using Telerik.Windows.Controls.FixedDocumentViewers;

[assembly: XmlnsDefinition("http://schemas.telerik.com/2008/xaml/presentation", "Telerik.Windows.Controls")]

namespace Telerik.Windows.Controls
{
    /// <summary>The main window of a ribbon application.</summary>
    public class RadRibbonWindow : Window
    {
        public static bool IsWindowsThemeEnabled { get; set; }
    }

    public class Theme
    {
    }

    public class Windows8Theme : Theme
    {
    }

    /// <summary>Holds the theme of the application; the stand-in applies none.</summary>
    public static class StyleManager
    {
        public static Theme ApplicationTheme { get; set; }
    }

    public static class ChildrenOfTypeExtensions
    {
        /// <summary>Every element of type T below element in the visual tree, depth first.</summary>
        public static IEnumerable<T> ChildrenOfType<T>(this DependencyObject element) where T : DependencyObject
        {
            for (int i = 0; i < VisualTreeHelper.GetChildrenCount(element); i++)
            {
                DependencyObject child = VisualTreeHelper.GetChild(element, i);
                if (child is T)
                    yield return (T)child;
                foreach (T descendant in child.ChildrenOfType<T>())
                    yield return descendant;
            }
        }
    }

    public class RadButton : Button
    {
    }

    public class RadProgressBar : ProgressBar
    {
    }

    /// <summary>A numeric input; the stand-in is a plain text box.</summary>
    public class RadNumericUpDown : TextBox
    {
        /// <summary>The number in the box; null when it holds none.</summary>
        public double? Value
        {
            get { double value; return double.TryParse(Text, out value) ? value : (double?)null; }
            set { Text = value.ToString(); }
        }
    }

    public class RadListBox : ListBox
    {
    }

    public class RadContextMenu : ContextMenu
    {
        /// <summary>Whether the menu takes the data context of the element it belongs to.</summary>
        public bool InheritDataContext { get; set; } = true;

        public static void SetContextMenu(FrameworkElement element, RadContextMenu contextMenu)
        {
            element.ContextMenu = contextMenu;
            if (contextMenu.InheritDataContext)
                contextMenu.SetBinding(DataContextProperty, new Binding("DataContext") { Source = element });
        }
    }

    /// <summary>A viewer of fixed documents, with the commands its menus bind to.</summary>
    public class RadPdfViewer : DocumentViewer
    {
        public RadPdfViewer()
        {
            CommandDescriptors = new CommandDescriptors();
        }

        public CommandDescriptors CommandDescriptors { get; private set; }
    }
}

namespace Telerik.Windows.Controls.FixedDocumentViewers
{
    /// <summary>The commands of a fixed document viewer for menus to bind to; the stand-in offers none.</summary>
    public class CommandDescriptors
    {
    }
}
