/*
 * Adapts the video player control to the zoom interface as a fixed preview. It reports
 * pan-and-scan sizing and zero zoom, marks both features unsupported, and discards setter calls
 * and event subscriptions.
 */
using System;
using Zaldaren.Video.UI;

namespace Zaldaren.Media.Plugin
{
    sealed class MediaVideo : VideoPlayer, IMediaZoom
    {
        #region IMediaZoom

        PreviewSizeMode IMediaZoom.SizeMode
        {
            get
            {
                return PreviewSizeMode.PanAndScan;
            }
            set { }
        }
        float IMediaZoom.Zoom
        {
            get { return 0f; }
            set { }
        }
        bool IMediaZoom.SupportsZoom
        {
            get { return false; }
        }
        bool IMediaZoom.SupportsSizeMode
        {
            get { return false; }
        }
        /// <summary>
        /// Handlers added here are dropped, so they are never raised.
        /// </summary>
        event EventHandler IMediaZoom.SizeModeChanged
        {
            add { }
            remove { }
        }
        event EventHandler IMediaZoom.ZoomChanged
        {
            add { }
            remove { }
        }
        #endregion
    }
}
