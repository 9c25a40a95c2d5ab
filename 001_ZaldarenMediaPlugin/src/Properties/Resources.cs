/*
 * Gives strongly typed access to this assembly's embedded resources: a ResourceManager created on
 * first use looks up each named item, using Culture when it is set.
 */
namespace Zaldaren.Media.Plugin.Properties
{
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0")]
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    internal sealed class Resources
    {
        private static global::System.Resources.ResourceManager resourceMan;
        private static global::System.Globalization.CultureInfo resourceCulture;

        [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
        internal Resources()
        {
        }
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Resources.ResourceManager ResourceManager
        {
            get
            {
                // Created once on first access and reused afterwards; the base name must match the
                // embedded resource name in this assembly.
                if (object.ReferenceEquals(resourceMan, null))
                {
                    global::System.Resources.ResourceManager temp = new global::System.Resources.ResourceManager("Zaldaren.Media.Plugin.Properties.Resources", typeof(Resources).Assembly);
                    resourceMan = temp;
                }
                return resourceMan;
            }
        }
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Globalization.CultureInfo Culture
        {
            get
            {
                // Null by default, in which case ResourceManager lookups use the current UI
                // culture.
                return resourceCulture;
            }
            set
            {
                resourceCulture = value;
            }
        }
        internal static byte[] HandGrab
        {
            get
            {
                // Returns the raw cursor file bytes that MediaPictureBox writes to a temporary
                // file; GetObject returns null for a missing name, and the cast throws if the
                // stored object is not a byte array.
                object obj = ResourceManager.GetObject("HandGrab", resourceCulture);
                return ((byte[])(obj));
            }
        }
        internal static byte[] HandOpen
        {
            get
            {
                object obj = ResourceManager.GetObject("HandOpen", resourceCulture);
                return ((byte[])(obj));
            }
        }
        internal static global::System.Drawing.Icon Icon
        {
            get
            {
                // The cast throws InvalidCastException if the stored object is not an Icon.
                object obj = ResourceManager.GetObject("Icon", resourceCulture);
                return ((global::System.Drawing.Icon)(obj));
            }
        }
    }
}
