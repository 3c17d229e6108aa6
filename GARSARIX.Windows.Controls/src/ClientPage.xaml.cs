/*
 * Keeps the docking layout of the client page across sessions and can return it to its starting
 * arrangement. Right after the XAML is built, the constructor saves the current layout as a string
 * to serve as the default. When the page loads, it applies the layout held in LayoutData. On
 * unload or on demand, it writes the current layout back through LayoutData. The reset command
 * reloads the saved default.
 */
using System;
using System.IO;
using System.Text;
using System.Windows;
using System.Windows.Input;
using SellaVia.Data;
using SellaVia.Measurement;
using GARSARIX.Contracts;
using GARSARIX.ViewModel;
using GARSARIX.Extended;
using GARSARIX.Windows.Commands;
using Telerik.Windows.Controls;
using SellaVia.WPF.Controlls;

namespace GARSARIX.Windows.Controls
{
	/// <summary>
	/// ClientPage.xaml 的互動邏輯
	/// </summary>
	public partial class ClientPage : InputControlBase<ClientPageViewModel>
	{
		LayoutData data;
		String defaultLayoutStr = "";
		public ClientPage()
		{
			this.InitializeComponent();
			// This runs before any stored layout is applied, so the captured string is the layout
			// defined in XAML, which ResetLayout_Executed depends on.
			defaultLayoutStr = SaveLayoutAsString();
			data = new LayoutData();
			// When no layout is stored (empty string), the default is used, so the first load
			// restores the XAML arrangement.
			if (data.Xmllayout == "")
				data.Xmllayout = defaultLayoutStr;
		}
		private String SaveLayoutAsString()
		{
			MemoryStream stream = new MemoryStream();
			Docking.SaveLayout(stream);
			// SaveLayout leaves the position at the end, so the stream is rewound before reading.
			stream.Seek(0, SeekOrigin.Begin);
			StreamReader reader = new StreamReader(stream);
			return reader.ReadToEnd();
		}
		private void LoadLayoutFromString(String layoutStr)
		{
			if (layoutStr == null)
				return;

			try
			{
				// Any pane tagged 2DGraphicPane in the stored layout is loaded as 3DGraphicPane.
				if (layoutStr.Contains("SerializationTag=\"2DGraphicPane\""))
					layoutStr = layoutStr.Replace("SerializationTag=\"2DGraphicPane\"", "SerializationTag=\"3DGraphicPane\"");

				using (Stream stream = new MemoryStream(UTF8Encoding.UTF8.GetBytes(layoutStr)))
				{
					stream.Seek(0, SeekOrigin.Begin);
					Docking.LoadLayout(stream);
				}
			}
			catch (Exception)
			{
			}
		}

		private void ShowProjectExplorer_Executed(object sender, ExecutedRoutedEventArgs e)
		{
			// A hidden pane is shown again, and its layout is then refreshed so it appears at
			// once.
			if (this.ProjectExplorerPane.IsHidden)
				this.ProjectExplorerPane.IsHidden = false;

			this.ProjectExplorerPane.UpdateLayout();
		}

		private void ShowProject_Executed(object sender, ExecutedRoutedEventArgs e)
		{
			if (this.ProjectInfoPane.IsHidden)
				this.ProjectInfoPane.IsHidden = false;

			this.ProjectInfoPane.UpdateLayout();
		}

		public void SavelayoutToFile()
		{
			data.Xmllayout = SaveLayoutAsString();
			data.SaveLayoutToFile();
		}
		public void LayOutSaveAtUnload(Object sender, RoutedEventArgs e)
		{
			data.Xmllayout = SaveLayoutAsString();
			data.SaveLayoutToFile();
		}
		public void LayOutLoadAtLoad(Object sender, RoutedEventArgs e)
		{
			LoadLayoutFromString(data.Xmllayout);
		}
		private void ResetLayout_Executed(object sender, ExecutedRoutedEventArgs e)
		{
			// Both panes are refreshed after the default layout is applied.
			LoadLayoutFromString(defaultLayoutStr);
			this.ProjectExplorerPane.UpdateLayout();
			this.ProjectInfoPane.UpdateLayout();
		}

		private void DrawPane_SizeChanged(object sender, SizeChangedEventArgs e)
		{

		}
		public void ZoomGraphic3d()
		{
			graphic3d.ZoomGraphic3d();
		}
	}
}
