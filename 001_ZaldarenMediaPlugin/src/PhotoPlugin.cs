using System.Collections.Generic;
using Zaldaren.Media.Data;
using Zaldaren.Media.Plugin.Properties;

namespace Zaldaren.Media.Plugin
{
    /// <summary>
    /// This plugin searches photos.
    /// </summary>
    public sealed class PhotoPlugin : PluginBase, IPhotoPlugin
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="PhotoPlugin"/> class.
        /// </summary>
        public PhotoPlugin()
        {
            this.Index = 0;
            this.Name = "Photos";

            // Extensions are lowercase with a leading dot; JPEG and TIFF appear under every listed
            // spelling.
            List<string> exts = new System.Collections.Generic.List<string>();
            // Listed below are the photo types.
            exts.Add(".jpg");
            exts.Add(".jpeg");
            exts.Add(".jpe");
            exts.Add(".jfif");
            exts.Add(".gif");
            exts.Add(".bmp");
            exts.Add(".wmf");
            exts.Add(".emf");
            exts.Add(".png");
            exts.Add(".tiff");
            exts.Add(".tif");
            exts.Add(".ico");

            this.SupportedExts = exts;
            this.Icon = Zaldaren.Media.Plugin.Properties.Resources.Icon;
            this.SearchString = "Find a photo";

            // The preview also serves as this plugin's zoom control.
            this.PreviewZoom = new PhotoPreview();
        }
    }
}
