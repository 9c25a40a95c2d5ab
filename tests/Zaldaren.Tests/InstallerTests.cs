// Tests for 004, the Burn bootstrapper application (WPF, BootstrapperCore). Only what runs under
// Mono without WPF: Mono compiles a whole method at once, so Run (it names MainView) and
// DetectPackageComplete (it names InstallViewModel, whose field is WPF's CollectionView) cannot
// run here, nor the Install/Uninstall commands (they name MessageView), nor
// Command.GetCommandLineArgs (it calls shell32). Each test runs in an AppDomain whose
// configuration file is BootstrapperCore.config, as Burn's host loads the application, and plays
// Burn's part: BurnEngine records what the application asks, and the test makes Burn's callbacks.
namespace Zaldaren.Tests
{
    using System;
    using System.Collections.Generic;
    using System.IO;
    using System.Text;
    using System.Windows.Input;
    using Microsoft.Tools.WindowsInstallerXml.Bootstrapper;
    using Xunit;
    using Zaldaren.Storyline.Install.Models;
    using Zaldaren.Storyline.Install.ViewModels;

    /// <summary>
    /// Each test body is a lambda that InBurnHost runs in a separate domain, so an assert failing
    /// inside it comes back as text rather than as an xunit failure.
    /// </summary>
    public class InstallerTests
    {
        /// <summary>
        /// The one package id these tests pass to every per-package callback.
        /// </summary>
        private const string MainPackage = "storyline20.msi";

        [Fact]
        public void BurnHostCreatesTheApplicationNamedByTheAssemblyAttribute()
        {
            // Everything runs inside the domain set up by InBurnHost, where
            // BootstrapperCore.config is the configuration file; the assertion checks that the
            // factory hands back the program's own application class and not some other
            // IBootstrapperApplication.
            InBurnHost(() =>
            {
                var application = CreateApplication(new BurnEngine());

                Assert.IsType<Zaldaren.Storyline.Install.BootstrapperApplication>(application);
            });
        }

        [Fact]
        public void UninstallIsOfferedWhilePresentAndACompletedPlanIsApplied()
        {
            InBurnHost(() =>
            {
                // The engine is kept so the test can read back which requests the application
                // made.
                var engine = new BurnEngine();
                var application = CreateApplication(engine);
                // Model, main view model and uninstall view model are built in this order because
                // each constructor takes the one before it; nothing has been detected yet.
                var model = new BootstrapperApplicationModel((BootstrapperApplication)application);
                var mainViewModel = new MainViewModel(model);
                var uninstall = new UninstallViewModel(mainViewModel, model).UninstallCommand;
                // Until an install state is known, uninstall is not offered.
                Assert.False(uninstall.CanExecute(null));
                // Detection sets this state in the program; DetectPackageComplete cannot run here.
                mainViewModel.State = InstallState.Present;
                // Present is the only change between the two checks, so it alone turns the command
                // on.
                Assert.True(uninstall.CanExecute(null));

                // A zero status tells the application that planning succeeded; the recorded "Apply
                // 0" shows it then asks the engine to apply with a zero parent window, since no
                // window exists here.
                application.OnPlanComplete(0);
                // The asserts that follow expect OnApplyBegin to put the main view model in
                // Applying with an ExecuteViewModel as its content, and the uninstall command to
                // be off again so a second run cannot start.
                application.OnApplyBegin();

                // Exactly one request, and in this order: one Apply, with no Plan, Detect or Quit.
                Assert.Equal(new[] { "Apply 0" }, engine.Calls);
                Assert.Equal(InstallState.Applying, mainViewModel.State);
                Assert.Equal("Uninstalling Storyline 2", ((ExecuteViewModel)mainViewModel.ContentViewModel).Title);
                Assert.False(uninstall.CanExecute(null));
            });
        }

        [Fact]
        public void CancelDuringApplyAnswersCancelToEveryLaterCallback()
        {
            InBurnHost(() =>
            {
                var application = CreateApplication(new BurnEngine());
                var mainViewModel = new MainViewModel(new BootstrapperApplicationModel((BootstrapperApplication)application));
                // OnApplyBegin comes first so that ContentViewModel is the ExecuteViewModel whose
                // cancel command is used.
                application.OnApplyBegin();
                ICommand cancel = ((ExecuteViewModel)mainViewModel.ContentViewModel).CancelCommand;
                // Before the cancel, a progress callback answers Ok, so every Cancel below comes
                // from the command.
                Assert.Equal(Result.Ok, application.OnExecuteProgress(MainPackage, 10, 10));

                cancel.Execute(null);

                // Once used, the command turns itself off.
                Assert.False(cancel.CanExecute(null));
                // Each kind of callback made during apply is checked: cache progress, package
                // begin, execute progress, MSI message, overall progress and package complete.
                Assert.Equal(Result.Cancel, application.OnCacheAcquireProgress(MainPackage, null, 1, 2, 50));
                Assert.Equal(Result.Cancel, application.OnExecutePackageBegin(MainPackage, true));
                Assert.Equal(Result.Cancel, application.OnExecuteProgress(MainPackage, 20, 20));
                Assert.Equal(Result.Cancel, application.OnExecuteMsiMessage(MainPackage, InstallMessage.Info, 0, "", 0, new string[0], 0));
                Assert.Equal(Result.Cancel, application.OnProgress(20, 20));
                Assert.Equal(Result.Cancel, application.OnExecutePackageComplete(MainPackage, 0, ApplyRestart.None, 0));
            });
        }

        [Fact]
        public void ClosingTheWindowWhileApplyingCancelsTheRun()
        {
            InBurnHost(() =>
            {
                var application = CreateApplication(new BurnEngine());
                var mainViewModel = new MainViewModel(new BootstrapperApplicationModel((BootstrapperApplication)application));
                application.OnApplyBegin();

                // Closing during apply does what the cancel command does: the state becomes
                // Cancelled and the next callback answers Cancel.
                mainViewModel.Close();

                Assert.Equal(InstallState.Cancelled, mainViewModel.State);
                Assert.Equal(Result.Cancel, application.OnExecutePackageBegin(MainPackage, true));
            });
        }

        [Fact]
        public void ProgressIsTheMeanOfCacheAndExecuteAndCacheCompleteCountsAsFull()
        {
            InBurnHost(() =>
            {
                var application = CreateApplication(new BurnEngine());
                var mainViewModel = new MainViewModel(new BootstrapperApplicationModel((BootstrapperApplication)application));
                application.OnApplyBegin();
                var execute = (ExecuteViewModel)mainViewModel.ContentViewModel;

                // Progress is the mean of the cache and execute percentages: (61 + 0) / 2 = 30.5,
                // shown as 30.
                application.OnCacheAcquireProgress(MainPackage, null, 61, 100, 61);
                Assert.Equal(30, execute.Progress);
                // (61 + 40) / 2 = 50.5, shown as 50.
                application.OnExecuteProgress(MainPackage, 40, 40);
                Assert.Equal(50, execute.Progress);
                // Cache complete counts the cache side as 100 whatever it last reported: (100 +
                // 40) / 2 = 70.
                application.OnCacheComplete(0);
                Assert.Equal(70, execute.Progress);
            });
        }

        [Fact]
        public void ResolveSourceDownloadsOnlyWhenTheBundleGivesADownloadSource()
        {
            InBurnHost(() =>
            {
                var application = CreateApplication(new BurnEngine());
                // The main view model is built before the callbacks, as in the other tests, though
                // no reference to it is kept.
                new MainViewModel(new BootstrapperApplicationModel((BootstrapperApplication)application));

                // The third argument is the local path and the fourth the download source: with a
                // URL the answer is Download, with null it is Ok.
                Assert.Equal(Result.Download, application.OnResolveSource(MainPackage, MainPackage, @"C:\setup\storyline20.msi", "https://127.0.0.1/storyline20.msi"));
                Assert.Equal(Result.Ok, application.OnResolveSource(MainPackage, MainPackage, @"C:\setup\storyline20.msi", null));
            });
        }

        [Fact]
        public void DowngradeFinishPageSaysANewerVersionIsInstalled()
        {
            InBurnHost(() =>
            {
                var application = CreateApplication(new BurnEngine());
                var model = new BootstrapperApplicationModel((BootstrapperApplication)application);

                // The finished page is built straight after the model, with no detect, plan or
                // apply callback run, and in that state the test expects the downgrade texts and
                // no automatic upload offer.
                var finished = new FinishedViewModel(new MainViewModel(model), model);

                Assert.Equal("Install Canceled", finished.Title);
                Assert.Equal("A newer version of Zaldaren Storyline 2 is already installed.", finished.Message);
                Assert.False(finished.DisplayAutoUpload);
            });
        }

        /// <summary>
        /// Runs one test in a fresh AppDomain whose base is the test assembly's folder and whose
        /// configuration file is BootstrapperCore.config, then fails the calling test with the text
        /// of any exception thrown there.
        /// </summary>
        private static void InBurnHost(CrossAppDomainDelegate test)
        {
            // CodeBase is a file URI; LocalPath turns it into a plain path so its folder can be
            // taken.
            var directory = Path.GetDirectoryName(new Uri(typeof(InstallerTests).Assembly.CodeBase).LocalPath);
            var setup = new AppDomainSetup
            {
                ApplicationBase = directory,
                ConfigurationFile = Path.Combine(directory, "BootstrapperCore.config")
            };
            var domain = AppDomain.CreateDomain("Burn host", null, setup);
            try
            {
                // xunit's assertion exceptions do not cross domains: the failure comes back as text.
                domain.SetData("test", test);
                // The delegate travels by SetData and RunTest reads it back inside the new domain;
                // because RunTest is static, DoCallBack has no instance to carry across.
                domain.DoCallBack(RunTest);
                var failure = (string)domain.GetData("failure");
                // A null failure passes; otherwise the other domain's exception text, stack
                // included, becomes the assertion message.
                Assert.True(failure == null, failure);
            }
            finally
            {
                // Unloading in finally drops the domain and everything loaded into it even when
                // the assertion fails, so no application state carries over into the next test.
                AppDomain.Unload(domain);
            }
        }

        /// <summary>
        /// Runs inside the host domain: any exception is stored as text under "failure", and the
        /// slot stays null when the test returns normally.
        /// </summary>
        private static void RunTest()
        {
            try
            {
                ((CrossAppDomainDelegate)AppDomain.CurrentDomain.GetData("test"))();
            }
            catch (Exception e)
            {
                AppDomain.CurrentDomain.SetData("failure", e.ToString());
            }
        }

        /// <summary>
        /// Builds the application the way the host would, through BootstrapperApplicationFactory,
        /// with the given engine and an empty Command value.
        /// </summary>
        private static IBootstrapperApplication CreateApplication(BurnEngine engine)
        {
            var command = default(Command);
            return new BootstrapperApplicationFactory().Create(engine, ref command);
        }

        /// <summary>
        /// Plays Burn's engine: records the plan and apply requests; no variable is defined.
        /// </summary>
        private sealed class BurnEngine : IBootstrapperEngine
        {
            /// <summary>
            /// Every variable getter returns this, so to the application no variable is defined;
            /// unchecked is needed because the value lies above int's range.
            /// </summary>
            private const int NotFound = unchecked((int)0x80070490);

            /// <summary>
            /// Requests in the order the application made them, each as its name and argument, such
            /// as "Apply 0".
            /// </summary>
            public readonly List<string> Calls = new List<string>();

            public void Plan(LaunchAction action) => Calls.Add("Plan " + action);
            public void Apply(IntPtr hwndParent) => Calls.Add("Apply " + hwndParent);
            public void Detect(IntPtr hwndParent) => Calls.Add("Detect");
            public void Quit(int dwExitCode) => Calls.Add("Quit " + dwExitCode);
            /// <summary>
            /// Log messages are dropped.
            /// </summary>
            public void Log(LogLevel level, string wzMessage) { }
            public int GetVariableNumeric(string wzVariable, out long pllValue) { pllValue = 0; return NotFound; }
            public int GetVariableString(string wzVariable, IntPtr wzValue, ref int pcchValue) => NotFound;
            public int GetVariableVersion(string wzVariable, out long pqwValue) { pqwValue = 0; return NotFound; }

            /// <summary>
            /// Every member from here on throws, so a test that reaches one of these engine calls
            /// fails through RunTest with the call named in the stack.
            /// </summary>
            public void GetPackageCount(out int pcPackages) => throw new NotSupportedException();
            public int FormatString(string wzIn, StringBuilder wzOut, ref int pcchOut) => throw new NotSupportedException();
            public int EscapeString(string wzIn, StringBuilder wzOut, ref int pcchOut) => throw new NotSupportedException();
            public void EvaluateCondition(string wzCondition, out bool pf) => throw new NotSupportedException();
            public void SendEmbeddedError(int dwErrorCode, string wzMessage, int dwUIHint, out int pnResult) => throw new NotSupportedException();
            public void SendEmbeddedProgress(int dwProgressPercentage, int dwOverallProgressPercentage, out int pnResult) => throw new NotSupportedException();
            public void SetUpdate(string wzLocalSource, string wzDownloadSource, long qwValue, UpdateHashType hashType, byte[] rgbHash, int cbHash) => throw new NotSupportedException();
            public void SetLocalSource(string wzPackageOrContainerId, string wzPayloadId, string wzPath) => throw new NotSupportedException();
            public void SetDownloadSource(string wzPackageOrContainerId, string wzPayloadId, string wzUrl, string wzUser, string wzPassword) => throw new NotSupportedException();
            public void SetVariableNumeric(string wzVariable, long llValue) => throw new NotSupportedException();
            public void SetVariableString(string wzVariable, IntPtr wzValue) => throw new NotSupportedException();
            public void SetVariableVersion(string wzVariable, long qwValue) => throw new NotSupportedException();
            public void CloseSplashScreen() => throw new NotSupportedException();
            public int Elevate(IntPtr hwndParent) => throw new NotSupportedException();
            public void LaunchApprovedExe(IntPtr hwndParent, string wzApprovedExeForElevationId, string wzArguments, int dwWaitForInputIdleTimeout) => throw new NotSupportedException();
        }
    }
}
