/*
 * Wraps an inner element named FlowDocument behind a bindable Document dependency property and
 * forwards every change to it.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;

namespace GARSARIX.Windows.Controls
{
    public partial class FlowDocumentControl : UserControl
    {
        public FlowDocument Document
        {
            get { return (FlowDocument)GetValue(DocumentProperty); }
            set { SetValue(DocumentProperty, value); }
        }

        /// <summary>
        /// The change callback is what copies each new value into the inner element.
        /// </summary>
        public static readonly DependencyProperty
            DocumentProperty = DependencyProperty.Register("Document",
            typeof(FlowDocument), typeof(FlowDocumentControl),
            new PropertyMetadata(OnDocumentChanged));

        public FlowDocumentControl()
        {
            InitializeComponent();
        }

        private static void OnDocumentChanged(DependencyObject d,
            DependencyPropertyChangedEventArgs e)
        {
            FlowDocumentControl owner = (FlowDocumentControl)d;
            // A null value is replaced with a new empty FlowDocument, so the inner element never
            // receives null.
            owner.FlowDocument.Document = (e.NewValue == null) ?
                new FlowDocument() : (FlowDocument)e.NewValue;
        }
    }
}
