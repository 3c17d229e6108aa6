/*
 * Sets up an Eyeshot 3D viewport with a fixed grid, a rendered display and a rebuilt toolbar, and
 * routes two added toolbar buttons to the apply and calculate commands, both given the model's
 * position. The constructor loads the markup before any viewport setup runs. The toolbar keeps the
 * first six existing buttons, then adds a separator, Apply and Calculate in that order, and the
 * click hookups find the new buttons by index. ZoomGraphic3d rebuilds the scene, frames a fixed
 * angled view and stores that view as the default camera.
 */
using System;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media.Imaging;
using GARSARIX.ViewModel;
using GARSARIX.Windows.Commands;

namespace GARSARIX.Windows.Controls
{
    /// <summary>
    /// GraphicPane3D.xaml에 대한 상호 작용 논리
    /// </summary>
    [Guid("53BFA96E-5844-4D69-BFD1-F505849BBD99")]
    public partial class GraphicPane3D : UserControl
    {
        public GraphicPane3D()
        {
            InitializeComponent();
            // initializeViewport reads viewportLayout1, which exists only after
            // InitializeComponent has loaded the markup, so this order must stay.
            initializeViewport();
        }

        private void initializeViewport()
        {
            try
            {
                viewportLayout1.GetGrid().Visible = true;
                viewportLayout1.GetGrid().AutoSize = true;
                // With AutoStep off, the grid spacing comes from the fixed Step set on the next
                // line.
                viewportLayout1.GetGrid().AutoStep = false;
                viewportLayout1.GetGrid().Step = 50;
                viewportLayout1.Viewports[0].ToolBars[0].Position = devDept.Eyeshot.ToolBar.positionType.HorizontalTopLeft;
                viewportLayout1.Viewports[0].CoordinateSystemIcon.ArrowColorX = System.Windows.Media.Brushes.Green;
                viewportLayout1.Viewports[0].CoordinateSystemIcon.ArrowColorY = System.Windows.Media.Brushes.Blue;
                // The origin symbol is hidden only when the viewport has one.
                if (viewportLayout1.GetOriginSymbol() != null) viewportLayout1.GetOriginSymbol().Visible = false;
                viewportLayout1.DisplayMode = devDept.Eyeshot.displayType.Rendered;
                viewportLayout1.Rotate.RotationCenter = devDept.Eyeshot.rotationCenterType.ViewportCenter;
                viewportLayout1.Rendered.EdgeThickness = 1;
                viewportLayout1.Rendered.ShowEdges = false;
                viewportLayout1.Rendered.PlanarReflections = false;
                viewportLayout1.Viewports[0].ShowVertices = false;
                viewportLayout1.ShowCurveDirection = false;
                viewportLayout1.Viewports[0].SortLabels = true;
                viewportLayout1.AutoHideLabels = true;
                viewportLayout1.SelectionColor = Color.Orange;
                viewportLayout1.Rendered.ShadowMode = devDept.Graphics.shadowType.None;

                // The new list copies only buttons 0 through 5 of the current toolbar, so any
                // later default button is not carried over when the list replaces Buttons.
                devDept.Eyeshot.ToolBarButtonList toolBarButtonList = new devDept.Eyeshot.ToolBarButtonList(viewportLayout1.Viewports[0].ToolBars[0]);
                toolBarButtonList.Add(viewportLayout1.Viewports[0].ToolBars[0].Buttons[0]);
                toolBarButtonList.Add(viewportLayout1.Viewports[0].ToolBars[0].Buttons[1]);
                toolBarButtonList.Add(viewportLayout1.Viewports[0].ToolBars[0].Buttons[2]);
                toolBarButtonList.Add(viewportLayout1.Viewports[0].ToolBars[0].Buttons[3]);
                toolBarButtonList.Add(viewportLayout1.Viewports[0].ToolBars[0].Buttons[4]);
                toolBarButtonList.Add(viewportLayout1.Viewports[0].ToolBars[0].Buttons[5]);
                // The separator lands at index 6, which puts Apply at index 7 and Calculate at
                // index 8.
                toolBarButtonList.Add(new devDept.Eyeshot.ToolBarButton(null, "Separator", "", devDept.Eyeshot.ToolBarButton.styleType.Separator, true));
                string applyLabel = viewportLayout1.model.Apply_label;
                BitmapImage applyPushButtonImage = new BitmapImage(new Uri("pack://application:,,,/GARSARIX.Windows.Controls;component/Images/apply64_black.png"));
                toolBarButtonList.Add(new devDept.Eyeshot.ToolBarButton(applyPushButtonImage, "Apply", applyLabel, devDept.Eyeshot.ToolBarButton.styleType.PushButton, true));
                string calcLabel = viewportLayout1.model.Calculate_label;
                BitmapImage calcPushButtonImage = new BitmapImage(new Uri("pack://application:,,,/GARSARIX.Windows.Controls;component/Images/calculater64.png"));
                toolBarButtonList.Add(new devDept.Eyeshot.ToolBarButton(calcPushButtonImage, "Calculate", calcLabel, devDept.Eyeshot.ToolBarButton.styleType.PushButton, true));
                viewportLayout1.Viewports[0].ToolBars[0].Buttons = toolBarButtonList;
                // Indexes 7 and 8 count six copied buttons plus the separator, so adding or
                // removing a button above shifts both hookups.
                viewportLayout1.Viewports[0].ToolBars[0].Buttons[7].Click += new devDept.Eyeshot.ToolBarButton.ClickEventHandler(ApplyPushButtonClickEventHandler);
                viewportLayout1.Viewports[0].ToolBars[0].Buttons[8].Click += new devDept.Eyeshot.ToolBarButton.ClickEventHandler(CalculatePushButtonClickEventHandler);
                viewportLayout1.setCalcButtonBinding();
                viewportLayout1.Invalidate();
            }
            catch (Exception)
            {
                // Rethrows with the original stack trace, so the constructor fails with the same
                // exception.
                throw;
            }
        }
        /// <summary>
        /// 적용버튼의 기능 정의
        /// </summary>
        public void ApplyPushButtonClickEventHandler(object sender, EventArgs e)
        {
            ((Commands.PositionApplyCommand)CommandProvider.cmdApply).SetSilence(true);
            // Apply and Calculate both pass the model's current Position, and Apply's command is
            // switched to silent just before it runs.
            CommandProvider.cmdApply.Execute(viewportLayout1.model.Position);
        }
        public void CalculatePushButtonClickEventHandler(object sender, EventArgs e)
        {
            CommandProvider.cmdCalculation.Execute(viewportLayout1.model.Position);
        }
        public void ZoomGraphic3d()
        {
            // The rebuild runs before the view steps, so the framing below is computed on the
            // rebuilt scene.
            viewportLayout1.RebuildBasement();

            // Starting from Top gives a fixed base, so each call ends at the same angle (left 30,
            // down 40) whatever the previous view was.
            viewportLayout1.SetView(devDept.Eyeshot.viewType.Top);
            viewportLayout1.RotateLeft(30);
            viewportLayout1.RotateDown(40);
            viewportLayout1.ZoomFit();
            // Zoom out and pan come after ZoomFit, so they adjust the fitted framing instead of
            // being replaced by it.
            viewportLayout1.ZoomOut(20);
            viewportLayout1.PanDown(50);
            viewportLayout1.Focus();

            devDept.Eyeshot.Camera cam = null;
            // The finished view is saved and made the default camera, so returning to the default
            // view restores this angle.
            viewportLayout1.SaveView(out cam);
            viewportLayout1.DefaultViewCamera = cam;
        }
    }
}
