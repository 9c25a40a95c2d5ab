/*
 * Drives the installer screens as a state machine over the bootstrapper's detect, plan and apply
 * events. Detection chooses the install, uninstall or finished screen and the matching
 * LaunchAction from the storyline package's state and any newer related bundle; then the command
 * line is copied into engine variables and, without the full UI, planning starts at once.
 * PlanComplete starts Apply, ApplyBegin swaps in the progress screen and ApplyComplete records the
 * result. State is shared by the handlers and Close: Cancelled during apply makes the per-package
 * callbacks return Cancel, and Cancelled at plan completion shuts down instead of applying.
 */
namespace Zaldaren.Storyline.Install.ViewModels
{
    using System;
    using System.Windows;
    using Microsoft.Practices.Prism.ViewModel;
    using Models;
    using Microsoft.Tools.WindowsInstallerXml.Bootstrapper;
    using System.IO;


    /// <summary>
    /// Applying is the only state in which Close cancels instead of exiting; DetectedNewer makes
    /// detection skip planning an action.
    /// </summary>
    internal enum InstallState { Initializing, Present, NotPresent, DetectedNewer, Applying, Complete, Cancelled };


    internal sealed class MainViewModel : NotificationObject
    {
        /// <summary>
        /// Compared ordinally with the detected package Id, so it must match exactly, letter case
        /// included.
        /// </summary>
        const string StorylinePackageFileName = "storyline20.msi";

        /// <summary>
        /// Screen bound by MainView; each step replaces it with a new view model.
        /// </summary>
        private NotificationObject contentViewModel;
        private InstallState state;
        private LaunchAction launchAction;

        private readonly BootstrapperApplicationModel bootstrapperApplicationModel;


        public NotificationObject ContentViewModel
        {
            get { return contentViewModel; }
            set
            {
                contentViewModel = value;
                RaisePropertyChanged(() => ContentViewModel);
            }
        }

        internal InstallState State
        {
            get { return this.state; }
            set
            {
                // Change notification fires only on a real transition, so reassigning the same
                // state stays silent.
                if (this.state != value)
                {
                    this.state = value;
                    RaisePropertyChanged(() => State);
                }
            }
        }

        internal LaunchAction LaunchAction
        {
            get { return this.launchAction; }
            private set
            {
                if (this.launchAction != value)
                {
                    this.launchAction = value;
                    RaisePropertyChanged(() => LaunchAction);
                }
            }
        }

        internal MainViewModel(BootstrapperApplicationModel bootstrapperApplicationModel)
        {
            this.bootstrapperApplicationModel = bootstrapperApplicationModel;

            this.State = InstallState.Initializing;
            this.LaunchAction = LaunchAction.Unknown;

            this.RegisterEventHandlers();
        }

        internal void Close()
        {
            // While applying, the dispatcher keeps running and only the flag is set;
            // ExecutePackageBegin and ExecutePackageComplete then hand Cancel to the engine.
            if (this.State != InstallState.Applying)
            {
                Zaldaren.Storyline.Install.BootstrapperApplication.Dispatcher.InvokeShutdown();
            }
            else
            {
                this.State = InstallState.Cancelled;
            }
        }

        private void RegisterEventHandlers()
        {
            this.bootstrapperApplicationModel.BootstrapperApplication.DetectRelatedBundle += DetectRelatedBundle;
            this.bootstrapperApplicationModel.BootstrapperApplication.DetectComplete += DetectComplete;
            this.bootstrapperApplicationModel.BootstrapperApplication.DetectPackageComplete += DetectPackageComplete;
            this.bootstrapperApplicationModel.BootstrapperApplication.ResolveSource += ResolveSource;
            this.bootstrapperApplicationModel.BootstrapperApplication.PlanComplete += PlanComplete;
            this.bootstrapperApplicationModel.BootstrapperApplication.ApplyBegin += ApplyBegin;
            this.bootstrapperApplicationModel.BootstrapperApplication.ApplyComplete += ApplyComplete;
            this.bootstrapperApplicationModel.BootstrapperApplication.ExecutePackageBegin += ExecutePackageBegin;
            this.bootstrapperApplicationModel.BootstrapperApplication.ExecutePackageComplete += ExecutePackageComplete;
        }

        private void DetectRelatedBundle(object sender, DetectRelatedBundleEventArgs e)
        {
            // Downgrade means an installed related bundle is newer; DetectPackageComplete checks
            // this flag afterwards to block the install.
            if (e.Operation == RelatedOperation.Downgrade)
            {
                // Prevent downgrade.
                State = InstallState.DetectedNewer;
            }
        }

        private void DetectComplete(object sender, DetectCompleteEventArgs e)
        {
            // Command-line values overwrite engine variables after detection and before planning.
            ParseCommandLine();

            // Without the full UI, planning starts straight away with the action chosen in
            // DetectPackageComplete.
            if (this.bootstrapperApplicationModel.BootstrapperApplication.Command.Display != Display.Full)
            {
                bootstrapperApplicationModel.PlanAction(this.LaunchAction);
            }
        }

        private void DetectPackageComplete(object sender, DetectPackageCompleteEventArgs e)
        {
            // Only the storyline package decides the screen; detections of other packages are
            // ignored.
            if (e.PackageId.Equals(StorylinePackageFileName, StringComparison.Ordinal))
            {
                // A newer bundle outranks the package state: the action is Unknown and the
                // finished screen shows.
                if (State == InstallState.DetectedNewer)
                {
                    LaunchAction = LaunchAction.Unknown;
                    ContentViewModel = new FinishedViewModel(this, bootstrapperApplicationModel);
                }
                else if (e.State == PackageState.Present || e.State == PackageState.Obsolete)
                {
                    State = InstallState.Present;
                    LaunchAction = LaunchAction.Uninstall;
                    ContentViewModel = new UninstallViewModel(this, bootstrapperApplicationModel);
                }
                else
                {
                    State = InstallState.NotPresent;
                    this.LaunchAction = LaunchAction.Install;
                    ContentViewModel = new InstallViewModel(this, bootstrapperApplicationModel);
                }
            }
        }

        private static void ResolveSource(object sender, ResolveSourceEventArgs e)
        {
            // Download is requested only when the engine supplies a download source; a null or
            // empty one yields Ok.
            e.Result = String.IsNullOrEmpty(e.DownloadSource) ? Result.Ok : Result.Download;
        }

        private void PlanComplete(object sender, PlanCompleteEventArgs e)
        {
            // A cancel recorded before planning ended exits here without applying the plan.
            if (State == InstallState.Cancelled)
            {
                Zaldaren.Storyline.Install.BootstrapperApplication.Dispatcher.InvokeShutdown();
            }
            else
            {
                this.bootstrapperApplicationModel.ApplyAction();
            }
        }

        private void ApplyBegin(object sender, ApplyBeginEventArgs e)
        {
            State = InstallState.Applying;
            ContentViewModel = new ExecuteViewModel(this, bootstrapperApplicationModel);
        }

        private void ApplyComplete(object sender, ApplyCompleteEventArgs e)
        {
            this.State = InstallState.Complete;
            // Status is the engine's HRESULT for the whole apply; zero means success.
            bootstrapperApplicationModel.FinalResult = e.Status;
            
            FinishedViewModel finishedViewModel = new FinishedViewModel(this, bootstrapperApplicationModel);
            // Without the full UI the finished screen is never shown and its FinishCommand runs
            // directly.
            if (this.bootstrapperApplicationModel.BootstrapperApplication.Command.Display != Display.Full)
            {
                finishedViewModel.FinishCommand.Execute(null);
            }
            else
            {
                ContentViewModel = finishedViewModel;
            }
        }

        private void ExecutePackageBegin(object sender, ExecutePackageBeginEventArgs e)
        {
            // Returning Cancel from the per-package callbacks is how a cancel made through Close
            // reaches the engine.
            if (State == InstallState.Cancelled)
            {
                e.Result = Result.Cancel;
            }
        }

        private void ExecutePackageComplete(object sender, ExecutePackageCompleteEventArgs e)
        {
            if (State == InstallState.Cancelled)
            {
                e.Result = Result.Cancel;
            }
        }

        private void ParseCommandLine()
        {
            var commandLineArgs = bootstrapperApplicationModel.BootstrapperApplication.Command.GetCommandLineArgs();
            foreach (var item in commandLineArgs)
            {
                // Prefixes match case-insensitively and each argument is tested against all five,
                // so a repeated key keeps its last value.
                if (item.StartsWith("InstallFolder=", StringComparison.InvariantCultureIgnoreCase))
                {
                    // Splitting with a count of 2 keeps any later '=' in the value. Path.Combine
                    // returns an absolute value unchanged, so "InstallFolder=C:\Apps" stays
                    // C:\Apps, while "InstallFolder=Apps" becomes Apps under the current
                    // directory.
                    bootstrapperApplicationModel.InstallDirectory = Path.Combine(Environment.CurrentDirectory, item.Split("=".ToCharArray(), 2)[1]);
                }

                if (item.StartsWith("AutomaticErrorReporting=", StringComparison.InvariantCultureIgnoreCase))
                {
                    // The value must be True or False in any case; anything else throws
                    // FormatException out of DetectComplete.
                    bootstrapperApplicationModel.AutomaticErrorReporting = bool.Parse(item.Split("=".ToCharArray(), 2)[1]);
                }

                if (item.StartsWith("Culture=", StringComparison.InvariantCultureIgnoreCase))
                {
                    bootstrapperApplicationModel.Culture = item.Split("=".ToCharArray(), 2)[1];
                }

                if (item.StartsWith("Serial=", StringComparison.InvariantCultureIgnoreCase))
                {
                    bootstrapperApplicationModel.SerialNumber = item.Split("=".ToCharArray(), 2)[1];
                    // Passing a serial also sets the numeric Activate variable to 1.
                    bootstrapperApplicationModel.Activate = 1;
                }

                if (item.StartsWith("CheckUpdates=", StringComparison.InvariantCultureIgnoreCase))
                {
                    bootstrapperApplicationModel.CheckUpdates = bool.Parse(item.Split("=".ToCharArray(), 2)[1]);
                }
            }

        }

    }
}
