// Stands in for the host's plug-in contract (Zaldaren.Media.Plugin): PluginBase, PluginPreview,
// IMediaZoom, IMediaPreviewPlayer, IMediaVideoPlayer, the plug-in kind markers and their enums.
// Only the members the plug-ins set, override or implement, plus the two calls the host makes
// into a preview (ShowPreview/StopPreview, which run the preview's protected Show/Stop).
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using Zaldaren.Media.Data;

namespace Zaldaren.Media.Plugin
{
    /// <summary>A category of media the host searches for; the host lists and picks plug-ins by these values.</summary>
    public abstract class PluginBase
    {
        public int Index { get; protected set; }
        public string Name { get; protected set; }
        /// <summary>Lowercase extensions with a leading dot.</summary>
        public List<string> SupportedExts { get; protected set; }
        public PluginIcon Icon { get; protected set; }
        public string SearchString { get; protected set; }
        /// <summary>The preview the host docks in its preview pane.</summary>
        public PluginPreview PreviewZoom { get; protected set; }
    }

    /// <summary>A plug-in's icon: plug-ins hand over either an Icon or a Bitmap.</summary>
    public sealed class PluginIcon
    {
        private PluginIcon(Image image)
        {
            this.Image = image;
        }

        public Image Image { get; }

        public static implicit operator PluginIcon(Icon icon)
        {
            return icon == null ? null : new PluginIcon(icon.ToBitmap());
        }

        public static implicit operator PluginIcon(Image image)
        {
            return image == null ? null : new PluginIcon(image);
        }
    }

    public interface IPhotoPlugin { }
    public interface IVideoPlugin { }
    public interface IAudioPlugin { }

    /// <summary>The control the host shows a search result in.</summary>
    public abstract class PluginPreview : UserControl
    {
        protected abstract void Show(IMetadata metaData);

        protected abstract void Stop();

        public abstract IMediaZoom MediaZoom { get; }

        public void ShowPreview(IMetadata metaData)
        {
            this.Show(metaData);
        }

        public void StopPreview()
        {
            this.Stop();
        }
    }

    public enum PreviewSizeMode
    {
        FitToWindow,
        ActualSize,
        Normal,
        Actual,
        AutoSize,
        PanAndScan
    }

    public interface IMediaZoom
    {
        PreviewSizeMode SizeMode { get; set; }
        float Zoom { get; set; }
        bool SupportsZoom { get; }
        bool SupportsSizeMode { get; }
        event EventHandler SizeModeChanged;
        event EventHandler ZoomChanged;
    }

    public enum PreviewState
    {
        Stopped,
        Playing,
        Paused
    }

    public interface IMediaPreviewPlayer
    {
        void Play();
        void Pause();
        string Text { get; }
        PreviewState PreviewState { get; }
        event EventHandler PreviewStateChanged;
    }

    public enum VideoSize
    {
        FitToWindow,
        Normal,
        DoubleSize
    }

    public interface IMediaVideoPlayer
    {
        VideoSize VideoSize { get; set; }
    }
}
