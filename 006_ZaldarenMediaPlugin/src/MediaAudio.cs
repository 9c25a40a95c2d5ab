/*
 * Adapts the sound player to IMediaZoom so audio can be returned where a zoomable preview is
 * expected. It reports AutoSize, a zoom of 0 and no support for zoom or size modes, and ignores
 * every setter.
 */
using System;
using Zaldaren;
using Zaldaren.Media.Data;


namespace Zaldaren.Media.Plugin
{
    sealed class MediaAudio : Zaldaren.Media.SoundPlayer, IMediaZoom
    {
        public MediaAudio()
        {

		}

        PreviewSizeMode IMediaZoom.SizeMode
        {
            get
            {
                return PreviewSizeMode.AutoSize;
            }
            set
            {
                // no op
            }
        }

        float IMediaZoom.Zoom
        {
            get
            {
                return 0f;
            }
            set
            {
                // no op
            }
        }

        bool IMediaZoom.SupportsZoom
        {
            get
            {
                return false;
            }
        }

        bool IMediaZoom.SupportsSizeMode
        {
            get
            {
                return false;
            }
        }

        /// <summary>
        /// Handlers added to either event are discarded, so no size-mode or zoom change is ever
        /// raised from this class.
        /// </summary>
        event EventHandler IMediaZoom.SizeModeChanged
        {
            add
            {
                // no op
            }
            remove
            {
                // no op
            }
        }

        event EventHandler IMediaZoom.ZoomChanged
        {
            add
            {
                // no op
            }
            remove
            {
                // no op
            }
        }
    }
}
