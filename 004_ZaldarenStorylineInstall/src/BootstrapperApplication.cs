/*
 * Runs the installer UI on a WPF dispatcher. It builds the shared model and the main view model,
 * asks the engine to detect the current state, and shows the main window only in Full or Passive
 * display mode. It then blocks in Dispatcher.Run until a view model calls InvokeShutdown. After
 * that, if an install succeeded and activation was requested, it runs storyline.exe with the
 * serial number. Finally the result code goes to Engine.Quit.
 */
using System.Diagnostics;
using System.Windows.Threading;
using Zaldaren.Storyline.Install.Models;
using Zaldaren.Storyline.Install.ViewModels;
using Zaldaren.Storyline.Install.Views;
using Microsoft.Tools.WindowsInstallerXml.Bootstrapper;

namespace Zaldaren.Storyline.Install
{
    internal sealed class BootstrapperApplication : Microsoft.Tools.WindowsInstallerXml.Bootstrapper.BootstrapperApplication
    {
        public static Dispatcher Dispatcher { get; private set; }

        protected override void Run()
        {
            // The static Dispatcher lets view models marshal work onto this thread and end the
            // loop started below.
            Dispatcher = Dispatcher.CurrentDispatcher;

            var bootstrapperApplicationModel = new BootstrapperApplicationModel(this);
            var mainViewModel = new MainViewModel(bootstrapperApplicationModel);

            Engine.Detect();

            MainView mainView = null;

            if (Command.Display == Display.Full || Command.Display == Display.Passive)
            {
                mainView = new MainView(mainViewModel);
                bootstrapperApplicationModel.SetWindowHandle(mainView);
                mainView.Show();
            }

            Dispatcher.Run();

            if (mainViewModel.LaunchAction == LaunchAction.Install
                && bootstrapperApplicationModel.Activate != 0
                && bootstrapperApplicationModel.FinalResult == 0)
            {
                var process =
                    Process.Start("storyline.exe",
                        "/serial:" + bootstrapperApplicationModel.SerialNumber);
                process.WaitForExit();

                if (process.ExitCode != 0)
                {
                    // A nonzero exit from the activation run turns an otherwise successful result
                    // into a failure code.
                    bootstrapperApplicationModel.FinalResult = 5280;
                }
            }

            Engine.Quit(bootstrapperApplicationModel.FinalResult);
        }
    }
}
