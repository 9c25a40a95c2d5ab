/*
 * Provides the uninstall command. It is enabled only while the main view model reports the product
 * as Present. If a process named Storyline is running, it plays a sound and shows a modal message
 * instead of acting; otherwise it asks the shared model to plan an uninstall.
 */
using System.Linq;
using System.Media;
using System.Windows.Input;
using Zaldaren.Storyline.Install.Models;
using Zaldaren.Storyline.Install.Views;
using Microsoft.Practices.Prism.Commands;
using Microsoft.Practices.Prism.ViewModel;
using Microsoft.Tools.WindowsInstallerXml.Bootstrapper;

namespace Zaldaren.Storyline.Install.ViewModels
{
    internal sealed class UninstallViewModel : NotificationObject
    {
        private readonly ICommand uninstallCommand;

        public ICommand UninstallCommand
        {
            get { return uninstallCommand; }
        }

        public UninstallViewModel(MainViewModel mainViewModel, BootstrapperApplicationModel bootstrapperApplicationModel)
        {
            uninstallCommand = new DelegateCommand(() =>
            {
                // GetProcessesByName matches names without the .exe extension, so this finds
                // running storyline.exe instances.
                if (System.Diagnostics.Process.GetProcessesByName("Storyline").Any())
                {
                    SystemSounds.Asterisk.Play();
                    new MessageView().ShowDialog();
                }
                else
                {
                    bootstrapperApplicationModel.PlanAction(LaunchAction.Uninstall);
                }
            }, () => mainViewModel.State == InstallState.Present);
        }
    }
}
