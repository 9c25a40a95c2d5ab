namespace Zaldaren.Storyline.Install.Views
{
    using System.Windows;

    /// <summary>
    /// Interaction logic for EulaView.xaml
    /// </summary>
    internal sealed partial class EulaView : Window
    {
        public EulaView()
        {
            InitializeComponent();
        }
    }
}
