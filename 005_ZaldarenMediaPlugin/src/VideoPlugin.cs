/*
 * Sets up the video plugin at index 1, with the file extensions it recognizes, its icon, its
 * search prompt and a video preview for zoom handling.
 */
using System.Collections.Generic;
using Zaldaren.Media.Data;
using Zaldaren.Media.Plugin.Properties;

namespace Zaldaren.Media.Plugin
{
    public sealed class VideoPlugin : PluginBase, IVideoPlugin
    {
        public VideoPlugin()
        {
            Index = 1;
            Name = "Videos";
            SupportedExts = new List<string> { ".flv", ".avi", ".wmv", ".asf", ".mov", ".qt", ".mpg", ".mpe", ".mpeg", ".m1v", ".m2v", ".m4v", ".mp4", ".dv", ".3gp", ".3g2" };
            Icon = Resources.Icon;
            SearchString = "Find a video";
            PreviewZoom = new VideoPreview();
        }
    }
}
