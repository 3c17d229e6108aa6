// Stand-in for the devDept Eyeshot 3D viewport control (a renderer; not available). Model is a
// plain WPF control that holds the scene the program builds (entities, labels, materials), its
// view settings and its toolbar; it renders no 3D scene, so it keeps no view, nothing lies under
// the mouse, the default toolbar buttons do nothing and an image written from it is blank.
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Data;
using System.Windows.Input;
using System.Windows.Media;
using devDept.Eyeshot.Entities;
using devDept.Eyeshot.Labels;
using devDept.Geometry;
using devDept.Graphics;

namespace devDept.Eyeshot
{
    public class Model : System.Windows.Controls.ContentControl, IDisposable
    {
        private readonly OriginSymbol originSymbol = new OriginSymbol();

        public Model()
        {
            Viewports = new List<Viewport>();
            Entities = new EntityList();
            Labels = new LabelList();
            Materials = new List<Material>();
            TextStyles = new List<TextStyle>();
            LineTypes = new List<LinePattern>();
            Backface = new BackfaceSettings();
            Rotate = new RotateSettings();
            Rendered = new RenderedSettings();
            InitializeViewports();
        }

        public List<Viewport> Viewports { get; private set; }

        public EntityList Entities { get; private set; }

        public LabelList Labels { get; private set; }

        public List<Material> Materials { get; private set; }

        public List<TextStyle> TextStyles { get; private set; }

        public List<LinePattern> LineTypes { get; private set; }

        public BackfaceSettings Backface { get; private set; }

        public RotateSettings Rotate { get; private set; }

        public RenderedSettings Rendered { get; private set; }

        public displayType DisplayMode { get; set; }

        public bool ShowCurveDirection { get; set; }

        public bool AutoHideLabels { get; set; }

        public System.Drawing.Color SelectionColor { get; set; }

        /// <summary>The mouse action chosen on the toolbar; None, as the default buttons do nothing.</summary>
        public actionType ActionMode { get; }

        /// <summary>The pixel size of the first viewport; setting it sizes the control too.</summary>
        public System.Drawing.Size Size
        {
            get { return Viewports[0].Size; }
            set
            {
                Viewports[0].Size = value;
                Width = value.Width;
                Height = value.Height;
            }
        }

        /// <summary>The stand-in has no licence to check: it accepts any key.</summary>
        public void Unlock(string licenseKey)
        {
        }

        /// <summary>Creates the viewport with its grid and toolbar, unless there is one.</summary>
        public void InitializeViewports()
        {
            if (Viewports.Count > 0)
                return;
            Viewport viewport = new Viewport(this);
            Viewports.Add(viewport);
            System.Windows.Controls.DockPanel panel = new System.Windows.Controls.DockPanel();
            System.Windows.Controls.DockPanel.SetDock(viewport.ToolBars[0].Panel, System.Windows.Controls.Dock.Top);
            panel.Children.Add(viewport.ToolBars[0].Panel);
            panel.Children.Add(new System.Windows.Controls.Border { Background = Brushes.WhiteSmoke });
            Content = panel;
        }

        /// <summary>Lays the control out at its size, as a window would, so it works unshown.</summary>
        public void CreateControl()
        {
            System.Windows.Size size = new System.Windows.Size(Size.Width, Size.Height);
            Measure(size);
            Arrange(new Rect(size));
        }

        public Grid GetGrid()
        {
            return Viewports[0].Grids.Count > 0 ? Viewports[0].Grids[0] : null;
        }

        public OriginSymbol GetOriginSymbol()
        {
            return originSymbol;
        }

        public CoordinateSystemIcon GetCoordinateSystemIcon()
        {
            return Viewports[0].CoordinateSystemIcon;
        }

        public void Invalidate()
        {
            InvalidateVisual();
        }

        public void SetView(viewType view)
        {
        }

        public void RotateLeft(double degrees)
        {
        }

        public void RotateDown(double degrees)
        {
        }

        public void ZoomFit()
        {
        }

        public void ZoomOut(double percent)
        {
        }

        public void PanDown(double pixels)
        {
        }

        public void SaveView(out Camera savedCamera)
        {
            savedCamera = new Camera();
        }

        /// <summary>The mouse position on the control.</summary>
        public System.Windows.Point GetMousePosition(MouseEventArgs e)
        {
            return e.GetPosition(this);
        }

        /// <summary>The index of the entity under the mouse; -1, as the stand-in draws none.</summary>
        public int GetEntityUnderMouseCursor(System.Drawing.Point mousePosition, bool firstOnly)
        {
            return -1;
        }

        /// <summary>The index of the label under the mouse; -1, as the stand-in draws none.</summary>
        public int GetLabelUnderMouseCursor(System.Drawing.Point mousePosition, bool firstOnly)
        {
            return -1;
        }

        /// <summary>The screen point of a world point in a top view at scale 1 about the control's centre.</summary>
        public Point2D WorldToScreen(Point3D point)
        {
            return new Point2D(ActualWidth / 2 + point.X, ActualHeight / 2 - point.Y);
        }

        protected virtual void OnDoubleClick(EventArgs e)
        {
        }

        protected override void OnMouseDoubleClick(MouseButtonEventArgs e)
        {
            base.OnMouseDoubleClick(e);
            OnDoubleClick(e);
        }

        protected override void OnRenderSizeChanged(SizeChangedInfo sizeInfo)
        {
            base.OnRenderSizeChanged(sizeInfo);
            Viewports[0].Size = new System.Drawing.Size((int)sizeInfo.NewSize.Width, (int)sizeInfo.NewSize.Height);
        }

        public void Dispose()
        {
            Entities.Clear();
            Labels.Clear();
        }
    }

    /// <summary>A view of the scene, with its grids, toolbars and coordinate system icon.</summary>
    public class Viewport
    {
        internal Viewport(Model owner)
        {
            Grids = new List<Grid> { new Grid() };
            ToolBars = new List<ToolBar> { new ToolBar(owner) };
            CoordinateSystemIcon = new CoordinateSystemIcon();
        }

        public List<Grid> Grids { get; private set; }

        public List<ToolBar> ToolBars { get; private set; }

        public CoordinateSystemIcon CoordinateSystemIcon { get; private set; }

        public bool ShowVertices { get; set; }

        public bool SortLabels { get; set; }

        public System.Drawing.Size Size { get; set; }

        /// <summary>
        /// Writes an image of Size times scale pixels. The stand-in renders no scene, so the image
        /// is blank: white, or transparent when asked; fullScene changes nothing.
        /// </summary>
        public void WriteToFileRaster(float scale, string fileName, System.Drawing.Imaging.ImageFormat format, bool transparentBackground, bool fullScene)
        {
            using (System.Drawing.Bitmap bitmap = new System.Drawing.Bitmap((int)(Size.Width * scale), (int)(Size.Height * scale)))
            {
                using (System.Drawing.Graphics graphics = System.Drawing.Graphics.FromImage(bitmap))
                    graphics.Clear(transparentBackground ? System.Drawing.Color.Transparent : System.Drawing.Color.White);
                bitmap.Save(fileName, format);
            }
        }
    }

    /// <summary>A row of buttons over the viewport; its panel shows them as WPF buttons.</summary>
    public class ToolBar
    {
        public enum positionType
        {
            HorizontalTopLeft
        }

        private readonly Model owner;
        private ToolBarButtonList buttons;

        internal ToolBar(Model owner)
        {
            this.owner = owner;
            Panel = new System.Windows.Controls.StackPanel { Orientation = System.Windows.Controls.Orientation.Horizontal, HorizontalAlignment = HorizontalAlignment.Left };
            ToolBarButtonList defaults = new ToolBarButtonList(this);
            foreach (string name in new[] { "Home", "ZoomWindow", "Zoom", "Pan", "Rotate", "ZoomFit" })
                defaults.Add(new ToolBarButton(null, name, name, ToolBarButton.styleType.PushButton, true));
            Buttons = defaults;
        }

        internal System.Windows.Controls.StackPanel Panel { get; private set; }

        public positionType Position { get; set; }

        /// <summary>Setting the list shows its buttons in place of the old ones.</summary>
        public ToolBarButtonList Buttons
        {
            get { return buttons; }
            set
            {
                buttons = value;
                Panel.Children.Clear();
                foreach (ToolBarButton button in buttons)
                    Panel.Children.Add(button.CreateControl());
            }
        }

        /// <summary>Whether a point of the viewport lies on the toolbar.</summary>
        public bool Contains(System.Drawing.Point point)
        {
            if (!owner.IsAncestorOf(Panel))
                return false;
            Rect bounds = new Rect(Panel.TranslatePoint(new System.Windows.Point(0, 0), owner), Panel.RenderSize);
            return bounds.Contains(new System.Windows.Point(point.X, point.Y));
        }
    }

    public class ToolBarButtonList : List<ToolBarButton>
    {
        public ToolBarButtonList(ToolBar toolBar)
        {
        }
    }

    /// <summary>A toolbar button; Enabled can be bound.</summary>
    public class ToolBarButton : FrameworkElement
    {
        public enum styleType
        {
            PushButton,
            Separator
        }

        public delegate void ClickEventHandler(object sender, EventArgs e);

        public static readonly DependencyProperty EnabledProperty =
            DependencyProperty.Register("Enabled", typeof(bool), typeof(ToolBarButton), new PropertyMetadata(true));

        private readonly ImageSource image;
        private readonly styleType style;

        public ToolBarButton(ImageSource image, string name, string toolTip, styleType style, bool visible)
        {
            this.image = image;
            this.style = style;
            Name = name;
            ToolTip = toolTip;
            Visibility = visible ? Visibility.Visible : Visibility.Collapsed;
        }

        public event ClickEventHandler Click;

        public bool Enabled
        {
            get { return (bool)GetValue(EnabledProperty); }
            set { SetValue(EnabledProperty, value); }
        }

        /// <summary>The WPF control that shows the button on the toolbar panel.</summary>
        internal UIElement CreateControl()
        {
            if (style == styleType.Separator)
                return new System.Windows.Controls.Separator { Visibility = Visibility };
            System.Windows.Controls.Button button = new System.Windows.Controls.Button
            {
                Content = image != null ? (object)new System.Windows.Controls.Image { Source = image, Width = 24, Height = 24 } : Name,
                ToolTip = ToolTip,
                Visibility = Visibility
            };
            button.SetBinding(IsEnabledProperty, new Binding("Enabled") { Source = this });
            button.Click += (sender, e) => Click?.Invoke(this, EventArgs.Empty);
            return button;
        }
    }

    public class Grid
    {
        public bool Visible { get; set; }

        public bool AutoSize { get; set; }

        public bool AutoStep { get; set; }

        public double Step { get; set; }
    }

    public class CoordinateSystemIcon
    {
        public bool Visible { get; set; }

        public Brush ArrowColorX { get; set; }

        public Brush ArrowColorY { get; set; }
    }

    public class OriginSymbol
    {
        public bool Visible { get; set; }
    }

    /// <summary>A saved view; the stand-in keeps no view.</summary>
    public class Camera
    {
    }

    public class EntityList : List<Entity>
    {
        public void Add(Entity entity, string layerName)
        {
            entity.LayerName = layerName;
            Add(entity);
        }

        public void Add(Entity entity, string layerName, System.Drawing.Color color)
        {
            entity.Color = color;
            entity.ColorMethod = colorMethodType.byEntity;
            Add(entity, layerName);
        }

        public void ClearSelection()
        {
            ForEach(entity => entity.Selected = false);
        }

        /// <summary>The stand-in keeps no geometry, so there are no bounds to update.</summary>
        public void UpdateBoundingBox()
        {
        }
    }

    public class LabelList : List<Label>
    {
        public void ClearSelection()
        {
            ForEach(label => label.Selected = false);
        }
    }

    public class TextStyle
    {
        public TextStyle(string name, string fontFamily, System.Drawing.FontStyle style, double widthFactor)
        {
            Name = name;
        }

        public string Name { get; private set; }
    }

    /// <summary>A named dash pattern: positive entries are dashes, negative ones gaps.</summary>
    public class LinePattern
    {
        public LinePattern(string name, float[] pattern, string description)
        {
            Name = name;
        }

        public string Name { get; private set; }
    }

    public class BackfaceSettings
    {
        public backfaceColorMethodType ColorMethod { get; set; }
    }

    public class RotateSettings
    {
        public rotationCenterType RotationCenter { get; set; }
    }

    public class RenderedSettings
    {
        public float EdgeThickness { get; set; }

        public bool ShowEdges { get; set; }

        public bool PlanarReflections { get; set; }

        public shadowType ShadowMode { get; set; }
    }

    public enum colorMethodType
    {
        byLayer,
        byEntity
    }

    public enum backfaceColorMethodType
    {
        EntityColor
    }

    public enum displayType
    {
        Rendered
    }

    public enum rotationCenterType
    {
        ViewportCenter
    }

    public enum viewType
    {
        Top
    }

    public enum actionType
    {
        None
    }
}

namespace devDept.Eyeshot.Translators
{
    /// <summary>GARSARIX.MergedReport imports this namespace of file translators; it uses none of them.</summary>
    internal static class NamespaceDoc
    {
    }
}

namespace devDept.Eyeshot.Control
{
    /// <summary>GARSARIX.MergedReport imports this namespace of control helpers; it uses none of them.</summary>
    internal static class NamespaceDoc
    {
    }
}
