namespace Zaldaren.Storyline.Install.Views
{
    using System.Windows.Controls;

    /// <summary>
    /// Interaction logic for UninstallView.xaml
    /// </summary>
    internal sealed partial class UninstallView : UserControl
    {
        public UninstallView()
        {
            InitializeComponent();
        }
    }
}
