/*
 * Fills the final screen's title, message and error text from the launch action and the model's
 * FinalResult. A successful install (FinalResult 0) turns on the settings registry write and the
 * auto-upload option. A failed install maps known HRESULT codes to readable text and otherwise
 * falls back to a generic message. LaunchAction Unknown is shown as the newer-version case. Finish
 * writes settings if enabled, then calls InvokeShutdown, which lets BootstrapperApplication.Run
 * continue to its activation step and Engine.Quit.
 */
using System.Collections.Generic;
using System.Diagnostics;
using System.Windows.Input;
using Zaldaren.Storyline.Install.Models;
using Microsoft.Practices.Prism.Commands;
using Microsoft.Practices.Prism.ViewModel;
using Microsoft.Tools.WindowsInstallerXml.Bootstrapper;
using Microsoft.Win32;

namespace Zaldaren.Storyline.Install.ViewModels
{
    internal sealed class FinishedViewModel : NotificationObject
    {
        /// <summary>
        /// Registry.SetValue takes a key path that starts with the hive name, so both paths include
        /// HKEY_CURRENT_USER.
        /// </summary>
        private const string RegistrySettingsKey =
            @"HKEY_CURRENT_USER\Software\Zaldaren\Storyline\2.0\Settings";
        private const string RegistryWorkspaceKey =
            @"HKEY_CURRENT_USER\Software\Zaldaren\Storyline\2.0\Workspace";
        private const string AutoUploadErrorDetailsValue = "AutoUploadErrorDetails";
        private const string CurrentCultureValue = "CurrentUICulture";
        private const string CheckUpdatesValue = "CheckUpdates";
        private const string InstallCompleteTitle = "Install Complete";
        private const string InstallFailTitle = "Install Failed";
        private const string InstallSuccessMessage =
            "Zaldaren Storyline 2 was successfully installed.";
        private const string InstallFailureMessage =
            "Zaldaren Storyline 2 failed to install.";

        private const string UninstallCompleteTitle = "Uninstall Complete";
        private const string UninstallFailTitle = "Uninstall Failed";
        private const string UninstallSuccessMessage =
            "Zaldaren Storyline 2 was successfully uninstalled.";
        private const string UninstallFailureMessage =
            "Zaldaren Storyline 2 failed to uninstall.";

        private const string DowngradeTitle = "Install Canceled";
        private const string DowngradeMessage =
            "A newer version of Zaldaren Storyline 2 is already installed.";
        /// <summary>
        /// Right-aligned, eight-digit upper-case hex; a result whose bits are 0x80070005 shows as
        /// "Error: 80070005".
        /// </summary>
        private const string ErrorFormatMessage = "Error: {0,8:X8}";

        private readonly ICommand finishCommand;
        /// <summary>
        /// Private and set only in the constructor; it decides whether Finish writes settings.
        /// </summary>
        private bool modifyRegistry;
        private bool displayAutoUpload;
        private string title;
        private string message;
        private string errorNumber;
        private readonly BootstrapperApplicationModel bootstrapperApplicationModel;

        public ICommand FinishCommand
        {
            get { return finishCommand; }
        }

        private bool ModifyRegistry
        {
            get { return modifyRegistry; }
            set
            {
                if (modifyRegistry != value)
                {
                    modifyRegistry = value;
                    RaisePropertyChanged(() => ModifyRegistry);
                }
            }
        }

        public bool DisplayAutoUpload
        {
            get { return displayAutoUpload; }
            set
            {
                if (displayAutoUpload != value)
                {
                    displayAutoUpload = value;
                    RaisePropertyChanged(() => DisplayAutoUpload);
                }
            }
        }

        /// <summary>
        /// The value lives in the shared model rather than in a field, so the registry write in
        /// Finish uses whatever the model holds.
        /// </summary>
        public bool AutoUpload
        {
            get { return bootstrapperApplicationModel.AutomaticErrorReporting; }
            set
            {
                if (bootstrapperApplicationModel.AutomaticErrorReporting != value)
                {
                    bootstrapperApplicationModel.AutomaticErrorReporting = value;
                    RaisePropertyChanged(() => AutoUpload);
                }
            }
        }

        /// <summary>
        /// A plain auto-property with no change notification; the constructor always starts it
        /// false, and Finish reads it.
        /// </summary>
        public bool Launch { get; set; }

        public string Title
        {
            get { return title; }
            set
            {
                if (title != value)
                {
                    title = value;
                    RaisePropertyChanged(() => Title);
                }
            }
        }

        public string Message
        {
            get { return message; }
            set
            {
                if (message != value)
                {
                    message = value;
                    RaisePropertyChanged(() => Message);
                }
            }
        }

        public string ErrorNumber
        {
            get { return errorNumber; }
            set
            {
                if (errorNumber != value)
                {
                    errorNumber = value;
                    RaisePropertyChanged(() => ErrorNumber);
                }
            }
        }

        /// <summary>
        /// The keys are uint, so lookups cast FinalResult to uint; that cast keeps the sign bit, so
        /// a negative signed HRESULT matches keys such as 0x80070005u.
        /// </summary>
        private Dictionary<uint, string> ErrorMessages = new Dictionary<uint, string>()
        {
            { 0x80070005u, "Access denied. Your antivirus software may be blocking installation. Temporarily disable it and install Storyline again." },
            { 0x80070642u, "Installation cancelled." },
            { 0x80070643u, "The Storyline installation folder contents appear to have been moved, renamed, or deleted." },
            { 0x8007064Du, "This installation package cannot be installed by the Windows Installer service. You must install a Windows service pack that contains a newer version of the Windows Installer service." },
            { 0x80096005u, "The time stamp signer and or certificate could not be verified or is malformed. This may happen because the root certificates need to be updated. Install all available updates to Windows, and try again." },
            { 0x80070002u, "The file could not be found. This may happen when the downloaded installer is corrupt. Try downloading and running the installer again." },
            { 0x80070570u, "Failed to extract all files from container. The installer is corrupt. Download another installation file and try again." },
            { 0x80070070u, "There is not enough disk space to install Zaldaren Storyline. Free up space on your hard drive and try again." }
        };

        public FinishedViewModel(MainViewModel mainViewModel, BootstrapperApplicationModel bootstrapperApplicationModel)
        {
            this.bootstrapperApplicationModel = bootstrapperApplicationModel;

            // Order matters: settings are written first, then the dispatcher loop is told to stop,
            // and then the product may be started.
            finishCommand = new DelegateCommand(() =>
            {
                if (ModifyRegistry)
                {
                    Registry.SetValue(RegistrySettingsKey, AutoUploadErrorDetailsValue, AutoUpload ? "1" : "0");
                    // Culture is the value chosen on the install screen and stored in the shared
                    // model.
                    Registry.SetValue(RegistrySettingsKey, CurrentCultureValue, bootstrapperApplicationModel.Culture);
                    Registry.SetValue(RegistryWorkspaceKey, CheckUpdatesValue, bootstrapperApplicationModel.CheckUpdates);
                }

                // This only queues the end of Dispatcher.Run; the rest of this handler still runs
                // before Run resumes.
                BootstrapperApplication.Dispatcher.InvokeShutdown();

                if (Launch)
                {
                    // The product starts only in Full display mode, not in Passive mode, even when
                    // Launch is true.
                    if (bootstrapperApplicationModel.BootstrapperApplication.Command.Display == Display.Full)
                    {
                        Process.Start("storyline.exe");
                    }
                }
            }, () => true);

            if (mainViewModel.LaunchAction == LaunchAction.Install)
            {
                // The error string is built for every result but is used only when FinalResult is
                // nonzero.
                var error = string.Format(ErrorFormatMessage, bootstrapperApplicationModel.FinalResult);
                // For example, bits 0x80070070 select the disk-space text, while a code not in the
                // table gives InstallFailureMessage.
                var message = !(ErrorMessages.ContainsKey((uint)bootstrapperApplicationModel.FinalResult)) ? InstallFailureMessage : ErrorMessages[(uint)bootstrapperApplicationModel.FinalResult];

                ModifyRegistry = bootstrapperApplicationModel.FinalResult == 0;
                DisplayAutoUpload = bootstrapperApplicationModel.FinalResult == 0;
                Title = bootstrapperApplicationModel.FinalResult == 0 ? InstallCompleteTitle : InstallFailTitle;
                Message = bootstrapperApplicationModel.FinalResult == 0 ? InstallSuccessMessage : message;
                // A failure sets ErrorNumber to the text built above, and success clears it to
                // empty.
                ErrorNumber = bootstrapperApplicationModel.FinalResult == 0 ? string.Empty : string.Format(error);
                Launch = false;
            }
            else if (mainViewModel.LaunchAction == LaunchAction.Unknown)
            {
                ModifyRegistry = false;
                DisplayAutoUpload = false;
                Title = DowngradeTitle;
                Message = DowngradeMessage;
                Launch = false;
            }
            else if (mainViewModel.LaunchAction == LaunchAction.Uninstall)
            {
                ModifyRegistry = false;
                DisplayAutoUpload = false;
                Title = bootstrapperApplicationModel.FinalResult == 0 ? UninstallCompleteTitle : UninstallFailTitle;
                Message = bootstrapperApplicationModel.FinalResult == 0 ? UninstallSuccessMessage : UninstallFailureMessage;
                Launch = false;
            }
        }
    }
}
