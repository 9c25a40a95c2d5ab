/*
 * Shows the licence text when the install screen's hyperlink is clicked, loading RTF from an
 * embedded resource named by the link into a modal EulaView owned by the enclosing window.
 */
namespace Zaldaren.Storyline.Install.Views
{
    using System;
    using System.Reflection;
    using System.Windows;
    using System.Windows.Controls;
    using System.Windows.Navigation;

    /// <summary>
    /// Interaction logic for InstallView.xaml
    /// </summary>
    internal sealed partial class InstallView : UserControl
    {
        public InstallView()
        {
            InitializeComponent();
        }

        private void Hyperlink_RequestNavigate(object sender, RequestNavigateEventArgs e)
        {
            var eulaView = new EulaView { Owner = Window.GetWindow(this), Title = "Zaldaren EULA"};
            // The Uri string is used verbatim as the manifest resource name, so the link target
            // must equal the embedded resource's full name.
            using (var stream = Assembly.GetExecutingAssembly().GetManifestResourceStream(e.Uri.ToString()))
            {
                eulaView.RichTextBox.Selection.Load(stream, DataFormats.Rtf);
            }

            eulaView.ShowDialog();
        }
    }
}
