/*
 * Adds an attached ContextMenu property that installs a menu on a RadPdfViewer and binds the menu
 * to the viewer's CommandDescriptors.
 */
using System.Windows;
using Telerik.Windows.Controls;
using Telerik.Windows.Controls.FixedDocumentViewers;

namespace GARSARIX.Windows.Controls
{
	public static class PdfViewerContextMenuHelper
	{
		public static readonly DependencyProperty ContextMenuProperty =
			DependencyProperty.RegisterAttached("ContextMenu", typeof(RadContextMenu), typeof(PdfViewerContextMenuHelper), new PropertyMetadata(null, (s, e) =>
			{
				// The target must be a RadPdfViewer, since the callback casts it.
				ContextMenuChanged((RadPdfViewer)s, (RadContextMenu)e.NewValue);
			}));

		public static RadContextMenu GetContextMenu(DependencyObject obj)
		{
			return (RadContextMenu)obj.GetValue(ContextMenuProperty);
		}

		public static void SetContextMenu(DependencyObject obj, RadContextMenu value)
		{
			obj.SetValue(ContextMenuProperty, value);
		}

		private static void ContextMenuChanged(RadPdfViewer radPdfViewer, RadContextMenu contextMenu)
		{
			// Turned off so the menu keeps the CommandDescriptors context assigned below instead
			// of inheriting one from the viewer.
			contextMenu.InheritDataContext = false;

			RadContextMenu.SetContextMenu(radPdfViewer, contextMenu);

			contextMenu.DataContext = radPdfViewer.CommandDescriptors;
		}
	}
}
