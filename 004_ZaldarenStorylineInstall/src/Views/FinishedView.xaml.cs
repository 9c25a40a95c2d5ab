namespace Zaldaren.Storyline.Install.Views
{
    using System.Windows.Controls;

    /// <summary>
    /// Interaction logic for FinishedView.xaml
    /// </summary>
    internal sealed partial class FinishedView : UserControl
    {
        public FinishedView()
        {
            InitializeComponent();
        }
    }
}
