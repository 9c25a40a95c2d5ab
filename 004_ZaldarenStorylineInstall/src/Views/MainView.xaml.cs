/*
 * Binds the window to MainViewModel, forwards window closing to its Close, and keeps the window
 * centred on the same point when its size changes.
 */
namespace Zaldaren.Storyline.Install.Views
{
    using System.Windows;
    using ViewModels;

    /// <summary>
    /// Interaction logic for MainView.xaml
    /// </summary>
    internal sealed partial class MainView : Window
    {
        public MainView(MainViewModel mainViewModel)
        {
            InitializeComponent();
            DataContext = mainViewModel;

            Closed += (sender, args) => mainViewModel.Close();

            SizeChanged += (sender, args) => {
                                                 if (IsVisible)
                                                 {
                                                     // Half of each size change is added to the position,
                                                     // e.g. width 600 to 500 moves Left right by 50;
                                                     // skipped while hidden so the first layout is not
                                                     // shifted.
                                                     Left += (args.PreviousSize.Width - args.NewSize.Width) / 2;
                                                     Top += (args.PreviousSize.Height - args.NewSize.Height) / 2;
                                                 }
                                             };
        }

    }
}
