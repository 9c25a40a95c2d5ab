using System;
using Zaldaren.AudioResources.Properties;

namespace Zaldaren.AudioResources.Example {
    internal static class Program {
        private static void Main(string[] args) {
            // Any string by its property, or by its name through the ResourceManager.
            Console.WriteLine(Resources.Title);
            Console.WriteLine(Resources.ApplicationMenuButtonOptions);
            Console.WriteLine(Resources.StatusReady);
            foreach (string name in args) {
                Console.WriteLine(name + ": " + Resources.ResourceManager.GetString(name, Resources.Culture));
            }
            // A format string filled with its values.
            Console.WriteLine(string.Format(Resources.SlideIndexXSlideNameXFilenameX, 3, "Welcome", "narration.wav"));
        }
    }
}
