/*
 * Sets up the plugin entry for Shockwave Flash (.swf) files at index 6, with its icon, search
 * prompt and a video preview for zoom handling.
 */
using System.Collections.Generic;
using Zaldaren.Media.Plugin.Properties;

namespace Zaldaren.Media.Plugin
{
    public sealed class FlashPlugin : PluginBase
    {
        public FlashPlugin()
        {
            Index = 6;
            Name = "Flash";
            SupportedExts = new List<string>{".swf"};
            Icon = Resources.Flash;
            SearchString = "Find flash";
            PreviewZoom = new VideoPreview();
        }
    }
}
