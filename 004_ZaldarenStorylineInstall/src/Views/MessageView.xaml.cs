namespace Zaldaren.Storyline.Install.Views
{
    using System.Windows;

    /// <summary>
    /// Interaction logic for MessageView.xaml
    /// </summary>
    internal sealed partial class MessageView : Window
    {
        public MessageView()
        {
            InitializeComponent();
        }
    }
}
