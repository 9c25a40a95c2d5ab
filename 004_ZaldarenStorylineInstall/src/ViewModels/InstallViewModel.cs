/*
 * Backs the install screen. It holds a sorted list of UI cultures, keeps the selected culture in
 * the shared model, builds the EULA resource name from that culture, and exposes the Install and
 * Quit commands. Install is enabled only while the product is NotPresent and the EULA box is
 * ticked. If a process named Storyline is running, Install plays a sound and shows a modal dialog;
 * otherwise it asks the model to plan an install. Quit just ends the dispatcher loop.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Globalization;
using System.Linq;
using System.Media;
using System.Windows;
using System.Windows.Data;
using System.Windows.Input;
using Zaldaren.Storyline.Install.Models;
using Zaldaren.Storyline.Install.Views;
using Microsoft.Practices.Prism.Commands;
using Microsoft.Practices.Prism.ViewModel;
using Microsoft.Tools.WindowsInstallerXml.Bootstrapper;

namespace Zaldaren.Storyline.Install.ViewModels
{
    internal sealed class InstallViewModel : NotificationObject
    {
        private readonly ICommand installCommand;
        private readonly ICommand quitCommand;
        private readonly CollectionView cultures;
        private bool agreedToEULA;
        private readonly BootstrapperApplicationModel bootstrapperApplicationModel;

        public ICommand InstallCommand
        {
            get { return installCommand; }
        }

        public ICommand QuitCommand
        {
            get { return quitCommand; }
        }

        public CollectionView Cultures
        {
            get { return cultures; }
        }

        public string Culture
        {
            get { return bootstrapperApplicationModel.Culture; }
            set
            {
                if (bootstrapperApplicationModel.Culture != value)
                {
                    bootstrapperApplicationModel.Culture = value;
                    RaisePropertyChanged(() => Culture);
                    // Eula is derived from Culture, so both are announced to keep the shown
                    // licence in step with the selection.
                    RaisePropertyChanged(() => Eula);
                }
            }
        }

        public bool AgreedToEULA
        {
            get { return agreedToEULA; }
            set
            {
                if (agreedToEULA != value)
                {
                    agreedToEULA = value;
                    RaisePropertyChanged(() => AgreedToEULA);
                    // DelegateCommand does not re-check CanExecute on its own, so the change is
                    // raised explicitly on the dispatcher thread to enable or disable Install.
                    BootstrapperApplication.Dispatcher.Invoke(new Action(() => ((DelegateCommand) InstallCommand).RaiseCanExecuteChanged()));
                }
            }
        }

        public string Eula
        {
            // Example: culture "de-DE" gives resource name
            // "Zaldaren.Storyline.Install.EULA.de-DE".
            get { return string.Format("Zaldaren.Storyline.Install.EULA.{0}", Culture); }
        }

        public InstallViewModel(MainViewModel mainViewModel, BootstrapperApplicationModel bootstrapperApplicationModel)
        {
            this.bootstrapperApplicationModel = bootstrapperApplicationModel;

            installCommand = new DelegateCommand(() =>
            {
                if (Process.GetProcessesByName("Storyline").Any())
                {
                    SystemSounds.Asterisk.Play();
                    new MessageView().ShowDialog();
                }
                else
                {
                    bootstrapperApplicationModel.PlanAction(LaunchAction.Install);
                }
            }, () => mainViewModel.State == InstallState.NotPresent && AgreedToEULA);
            quitCommand = new DelegateCommand(() => BootstrapperApplication.Dispatcher.InvokeShutdown(), () => true);

            var cultureList = new List<CultureInfo>
                {
                    new CultureInfo("en-US"),
                    new CultureInfo("fr-FR"),
                    new CultureInfo("de-DE"),
                    new CultureInfo("zh-CN"),
                    new CultureInfo("es")
                };

            // Sorting by DisplayName under the current culture sets the list order, and item 0 of
            // that order is the fallback choice below.
            cultureList.Sort((x, y) => string.Compare(x.DisplayName, y.DisplayName, StringComparison.CurrentCulture));
            cultures = new CollectionView(cultureList);

            // A default is chosen only when the model has no culture yet; an existing value is
            // kept.
            if (string.IsNullOrEmpty(Culture))
            {
                // Contains uses CultureInfo equality, so an installed culture such as es-MX does
                // not match es and falls back to the first sorted entry.
                Culture = cultures.Contains(CultureInfo.InstalledUICulture)
                    ? CultureInfo.InstalledUICulture.Name
                    : ((CultureInfo) cultures.GetItemAt(0)).Name;
            }
        }
    }
}
