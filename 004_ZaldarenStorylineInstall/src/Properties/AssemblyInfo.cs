using System.Runtime.CompilerServices;
using Microsoft.Tools.WindowsInstallerXml.Bootstrapper;

// BootstrapperCore's factory creates the class this attribute names.
[assembly: BootstrapperApplication(typeof(Zaldaren.Storyline.Install.BootstrapperApplication))]
[assembly: InternalsVisibleTo("Zaldaren.Tests")]
