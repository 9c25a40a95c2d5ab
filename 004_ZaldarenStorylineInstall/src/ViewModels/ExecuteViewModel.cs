/*
 * Backs the progress screen. It picks the title from the launch action, subscribes to engine
 * events, and merges the cache and execute percentages into one Progress value. Every handler that
 * answers the engine returns Cancel once the main view model's State is Cancelled, so a cancel
 * takes effect at the engine's next callback. CancelCommand sets that state and is disabled once
 * it holds.
 */
using System.Windows.Input;
using Zaldaren.Storyline.Install.Models;
using Microsoft.Practices.Prism.Commands;
using Microsoft.Practices.Prism.ViewModel;
using Microsoft.Tools.WindowsInstallerXml.Bootstrapper;

namespace Zaldaren.Storyline.Install.ViewModels
{
    internal sealed class ExecuteViewModel : NotificationObject
    {
        private const string InstallingTitle = "Installing Storyline 2";
        private const string UninstallingTitle = "Uninstalling Storyline 2";
        private readonly ICommand cancelCommand;
        private string title;
        /// <summary>
        /// Latest cache-acquire percentage, kept apart from executeProgress so the two phases each
        /// fill half the bar.
        /// </summary>
        private int cacheProgress;
        private int executeProgress;
        private int progress;

        public ICommand CancelCommand
        {
            get { return cancelCommand; }
        }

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

        public int Progress
        {
            get { return progress; }
            set
            {
                // Unlike Title, there is no equality check, so every engine callback raises a
                // change notification.
                progress = value;
                RaisePropertyChanged(() => Progress);
            }
        }

        public ExecuteViewModel(MainViewModel mainViewModel, BootstrapperApplicationModel bootstrapperApplicationModel)
        {
            Title = mainViewModel.LaunchAction == LaunchAction.Install ? InstallingTitle : UninstallingTitle;

            // Returning Cancel here stops the run before planning if the user has already
            // cancelled.
            bootstrapperApplicationModel.BootstrapperApplication.PlanBegin += (sender, args) => args.Result = mainViewModel.State == InstallState.Cancelled ? Result.Cancel : Result.Ok;
            bootstrapperApplicationModel.BootstrapperApplication.ExecuteMsiMessage += (sender, args) => args.Result = mainViewModel.State == InstallState.Cancelled ? Result.Cancel : Result.Ok;
            bootstrapperApplicationModel.BootstrapperApplication.CacheAcquireProgress += (sender, args) =>
            {
                cacheProgress = args.OverallPercentage;
                // Integer average of both phases; for example, cache 60 and execute 0 give 30.
                Progress = (cacheProgress + executeProgress)/2;
                args.Result = mainViewModel.State == InstallState.Cancelled ? Result.Cancel : Result.Ok;
            };
            bootstrapperApplicationModel.BootstrapperApplication.CacheComplete += (sender, args) =>
            {
                // Once caching ends, the cache half counts as fully done; with execute at 40 the
                // bar then shows (100+40)/2 = 70.
                cacheProgress = 100;
                Progress = (cacheProgress + executeProgress)/2;
            };
            bootstrapperApplicationModel.BootstrapperApplication.ExecuteProgress += (sender, args) =>
            {
                executeProgress = args.OverallPercentage;
                Progress = (cacheProgress + executeProgress)/2;
                args.Result = mainViewModel.State == InstallState.Cancelled ? Result.Cancel : Result.Ok;
            };
            bootstrapperApplicationModel.BootstrapperApplication.Progress += (sender, args) => args.Result = mainViewModel.State == InstallState.Cancelled ? Result.Cancel : Result.Ok;

            // The can-execute delegate disables Cancel after State becomes Cancelled, so the
            // cancel can only be set once.
            cancelCommand = new DelegateCommand(() => mainViewModel.State = InstallState.Cancelled, () => mainViewModel.State != InstallState.Cancelled);
        }
    }
}
