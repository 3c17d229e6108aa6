// Stand-in for the docking of Telerik UI for WPF (not served here): split containers docked to
// the sides of a DockPanel around the document host, pane groups as tab controls, panes as tabs.
// Panes cannot be dragged; the layout saved and loaded is which panes are hidden and which tab
// each group shows.
using System;
using System.IO;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Xml.Linq;

namespace Telerik.Windows.Controls
{
    public enum DockState
    {
        DockedLeft,
        DockedRight,
        DockedBottom
    }

    public class RadDocking : DockPanel
    {
        public static readonly DependencyProperty SerializationTagProperty =
            DependencyProperty.RegisterAttached("SerializationTag", typeof(string), typeof(RadDocking), new PropertyMetadata(""));

        private UIElement documentHost;

        public static string GetSerializationTag(DependencyObject element)
        {
            return (string)element.GetValue(SerializationTagProperty);
        }

        public static void SetSerializationTag(DependencyObject element, string value)
        {
            element.SetValue(SerializationTagProperty, value);
        }

        /// <summary>The element that fills the space the docked containers leave.</summary>
        public UIElement DocumentHost
        {
            get { return documentHost; }
            set
            {
                if (documentHost != null)
                    Children.Remove(documentHost);
                documentHost = value;
                Children.Add(value);
            }
        }

        /// <summary>
        /// Writes the layout as XML: each pane group with the index of the tab it shows, and each
        /// pane with its serialization tag (or name) and whether it is hidden.
        /// </summary>
        public void SaveLayout(Stream stream)
        {
            XElement layout = new XElement("RadDocking",
                PaneGroups().Select(group => new XElement("RadPaneGroup",
                    new XAttribute("Name", group.Name),
                    new XAttribute("SelectedIndex", group.SelectedIndex),
                    group.Items.OfType<RadPane>().Select(pane => new XElement("RadPane",
                        new XAttribute("SerializationTag", Key(pane)),
                        new XAttribute("IsHidden", pane.IsHidden))))));
            layout.Save(stream);
        }

        /// <summary>Applies a layout that SaveLayout wrote; groups and panes it does not name stay as they are.</summary>
        public void LoadLayout(Stream stream)
        {
            XElement layout = XElement.Load(stream);
            RadPaneGroup[] groups = PaneGroups();
            foreach (XElement pane in layout.Descendants("RadPane"))
            {
                RadPane match = groups.SelectMany(group => group.Items.OfType<RadPane>()).FirstOrDefault(p => Key(p) == (string)pane.Attribute("SerializationTag"));
                if (match != null)
                    match.IsHidden = (bool)pane.Attribute("IsHidden");
            }
            foreach (XElement group in layout.Elements("RadPaneGroup"))
            {
                RadPaneGroup match = groups.FirstOrDefault(g => g.Name == (string)group.Attribute("Name"));
                // A layout saved before the tabs were laid out holds -1; a group then shows its first tab.
                if (match != null)
                    match.SelectedIndex = Math.Max((int)group.Attribute("SelectedIndex"), 0);
            }
        }

        private static string Key(RadPane pane)
        {
            string tag = GetSerializationTag(pane);
            return string.IsNullOrEmpty(tag) ? pane.Name : tag;
        }

        private RadPaneGroup[] PaneGroups()
        {
            return Children.OfType<RadSplitContainer>().SelectMany(container => container.Children.OfType<RadPaneGroup>()).ToArray();
        }
    }

    /// <summary>Pane groups side by side, docked where InitialPosition says.</summary>
    public class RadSplitContainer : UniformGrid
    {
        private DockState initialPosition;

        public RadSplitContainer()
        {
            Rows = 1;
        }

        public DockState InitialPosition
        {
            get { return initialPosition; }
            set
            {
                initialPosition = value;
                if (value == DockState.DockedBottom)
                {
                    DockPanel.SetDock(this, Dock.Bottom);
                    Height = 150;
                }
                else
                {
                    DockPanel.SetDock(this, value == DockState.DockedLeft ? Dock.Left : Dock.Right);
                    Width = 250;
                }
            }
        }
    }

    /// <summary>Panes as tabs.</summary>
    public class RadPaneGroup : TabControl
    {
    }

    public class RadPane : TabItem
    {
        /// <summary>A hidden pane shows no tab.</summary>
        public bool IsHidden
        {
            get { return Visibility != Visibility.Visible; }
            set { Visibility = value ? Visibility.Collapsed : Visibility.Visible; }
        }
    }
}
