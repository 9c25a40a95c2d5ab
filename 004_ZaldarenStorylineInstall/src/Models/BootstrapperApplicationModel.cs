/*
 * Wraps the bootstrapper engine's variable store and its Plan, Apply and Log calls behind typed
 * properties, so view models handle install settings as strings, booleans and numbers instead of
 * raw engine variables. Every property reads or writes the engine on each access; nothing is
 * cached here. Absent variables read as null, true or 0 depending on the property. The handle
 * captured by SetWindowHandle is the one later passed to Apply, so it should be set before
 * ApplyAction is reached (MainViewModel calls ApplyAction from PlanComplete).
 */
namespace Zaldaren.Storyline.Install.Models
{
    using System;
    using System.Globalization;
    using System.Windows;
    using System.Windows.Interop;
    using Microsoft.Tools.WindowsInstallerXml.Bootstrapper;

    internal sealed class BootstrapperApplicationModel
    {
        /// <summary>
        /// Engine object whose variable collections and Plan, Apply and Log methods every member
        /// below delegates to.
        /// </summary>
        private readonly BootstrapperApplication bootstrapperApplication;


        /// <summary>
        /// Engine variable names; string and numeric variables live in separate collections, so
        /// Activate is kept as a number while the rest are strings.
        /// </summary>
        const string InstallDirectoryVariableName = "InstallFolder";
        const string AutomaticErrorReportingVariableName = "AutomaticErrorReporting";
        const string CultureVariableName = "CultureName";
        const string SerialNumberName = "SerialNumber";
        const string ActivateName = "Activate";
        const string CheckUpdatesName = "CheckUpdates";


        /// <summary>
        /// Owner window handed to Apply; stays IntPtr.Zero until SetWindowHandle runs.
        /// </summary>
        private IntPtr hWnd;


        /// <summary>
        /// Receives the engine's status in MainViewModel.ApplyComplete; zero until then.
        /// </summary>
        public int FinalResult { get; set; }


        public BootstrapperApplication BootstrapperApplication
        {
            get { return this.bootstrapperApplication; }
        }


        public string InstallDirectory
        {
            get
            {
                // An undefined variable reads as null, so callers can tell unset from set.
                if (bootstrapperApplication.Engine.StringVariables.Contains(BootstrapperApplicationModel.InstallDirectoryVariableName))
                {
                    return this.bootstrapperApplication.Engine.StringVariables[BootstrapperApplicationModel.InstallDirectoryVariableName];
                }
                else
                {
                    return null;
                }
            }
            set
            {
                this.bootstrapperApplication.Engine.StringVariables[BootstrapperApplicationModel.InstallDirectoryVariableName] = value;
            }
        }


        public bool AutomaticErrorReporting
        {
            get
            {
                if (bootstrapperApplication.Engine.StringVariables.
                    Contains(AutomaticErrorReportingVariableName))
                {
                    // bool.Parse accepts True or False in any letter case and throws
                    // FormatException for anything else, such as "1" or "yes".
                    return bool.Parse(this.bootstrapperApplication.Engine.StringVariables[AutomaticErrorReportingVariableName]);
                }
                else
                {
                    // An undefined variable means reporting is on by default.
                    return true;
                }
            }
            set
            {
                // Invariant formatting writes "True" or "False", which the getter's bool.Parse
                // reads back.
                this.bootstrapperApplication.Engine.StringVariables[BootstrapperApplicationModel.AutomaticErrorReportingVariableName] = value.ToString(CultureInfo.InvariantCulture);
            }
        }


        public string Culture
        {
            get
            {
                if (this.bootstrapperApplication.Engine.StringVariables.Contains(BootstrapperApplicationModel.CultureVariableName))
                {
                    return bootstrapperApplication.Engine.StringVariables[BootstrapperApplicationModel.CultureVariableName];
                }
                else
                {
                    return null;
                }
            }
            set { this.bootstrapperApplication.Engine.StringVariables[BootstrapperApplicationModel.CultureVariableName] = value; }
        }


        public string SerialNumber
        {
            get
            {
                if (bootstrapperApplication.Engine.StringVariables.Contains(BootstrapperApplicationModel.SerialNumberName))
                {
                    return this.bootstrapperApplication.Engine.StringVariables[BootstrapperApplicationModel.SerialNumberName];
                }
                else
                {
                    return null;
                }
            }
            set
            {
                this.bootstrapperApplication.Engine.StringVariables[BootstrapperApplicationModel.SerialNumberName] = value;
            }
        }


        public long Activate
        {
            get
            {
                if (bootstrapperApplication.Engine.NumericVariables.Contains(BootstrapperApplicationModel.ActivateName))
                {
                    // Numeric engine variables are 64-bit, hence long; ParseCommandLine sets 1
                    // when a serial is passed, and an absent variable reads as 0.
                    return this.bootstrapperApplication.Engine.NumericVariables[BootstrapperApplicationModel.ActivateName];
                }
                else
                {
                    return 0;
                }
            }
            set
            {
                this.bootstrapperApplication.Engine.NumericVariables[BootstrapperApplicationModel.ActivateName] = value;
            }
        }

        public bool CheckUpdates
        {
            get
            {
                if (bootstrapperApplication.Engine.StringVariables.Contains(CheckUpdatesName))
                {
                    return bool.Parse(this.bootstrapperApplication.Engine.StringVariables[CheckUpdatesName]);
                }
                else
                {
                    // Same default-on rule as AutomaticErrorReporting.
                    return true;
                }
            }
            set
            {
                this.bootstrapperApplication.Engine.StringVariables[BootstrapperApplicationModel.CheckUpdatesName] = value.ToString(CultureInfo.InvariantCulture);
            }
        }

        public BootstrapperApplicationModel(BootstrapperApplication bootstrapperApplication)
        {
            this.bootstrapperApplication = bootstrapperApplication;
            this.hWnd = IntPtr.Zero;
        }

        public void SetWindowHandle(Window view)
        {
            // WindowInteropHelper.Handle is IntPtr.Zero until the window's native handle exists,
            // so this is only useful once the view has been shown.
            this.hWnd = new WindowInteropHelper(view).Handle;
        }

        public void PlanAction(LaunchAction action)
        {
            // Returns before planning finishes; the outcome arrives through the PlanComplete
            // event, which MainViewModel answers by calling ApplyAction.
            bootstrapperApplication.Engine.Plan(action);
        }

        public void ApplyAction()
        {
            bootstrapperApplication.Engine.Apply(hWnd);
        }

        public void LogMessage(string message)
        {
            // Writes at Standard level into the bundle's log.
            bootstrapperApplication.Engine.Log(LogLevel.Standard, message);
        }
    }
}
