/*
 * Shows results as an input control typed to ResultViewModel, with its layout coming from its
 * markup.
 */
using System.Runtime.CompilerServices;
using System.Windows;
using System.Windows.Controls;
using GARSARIX.ViewModel;

namespace GARSARIX.Windows.Controls
{
    /// <summary>
    /// ResultControl.xaml에 대한 상호 작용 논리
    /// </summary>
    public partial class ResultControl : InputControlBase<ResultViewModel>
    {
        public ResultControl()
        {
            InitializeComponent();
        }
    }
}
