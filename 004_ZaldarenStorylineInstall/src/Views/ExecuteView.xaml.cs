namespace Zaldaren.Storyline.Install.Views
{
    using System.Windows.Controls;

    /// <summary>
    /// Interaction logic for ExecuteView.xaml
    /// </summary>
    internal sealed partial class ExecuteView : UserControl
    {
        public ExecuteView()
        {
            InitializeComponent();
        }
    }
}
