/*
 * Hosts a Flash control with two jobs. First, it intercepts right-button messages before the base
 * window procedure sees them, and on release it posts a custom message to its own window carrying
 * the click's screen position. Second, it exposes a minimal zoom interface: the size mode is read
 * from the control's scale setting, while zoom and size-mode changes are ignored and reported as
 * unsupported.
 */
using System;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using Zaldaren.Runtime.InteropServices;

namespace Zaldaren.Media.Plugin
{
    sealed class MediaShockwave : AxShockwaveFlashObjects.AxShockwaveFlash, IMediaZoom
    {
        private const int WM_RBUTTONDOWN = 0x0204;
        private const int WM_RBUTTONUP = 0x0205;
        /// <summary>
        /// This message number is posted on right-button release, with wParam set to this control's
        /// handle and lParam packing the screen X and Y.
        /// </summary>
        private const int VIDEOCLICKED = 123;

        protected override void WndProc(ref Message m)
        {
            if ((m.Msg == WM_RBUTTONDOWN) || (m.Msg == WM_RBUTTONUP))
            {
                if (m.Msg == WM_RBUTTONUP)
                {
                    var p = new HandleRef(this, Handle);
                    // LParam packs client X in the low word and Y in the high word, and Point(int)
                    // splits it that way; for example, 0x00320014 gives (20, 50).
                    var point = new Point(m.LParam.ToInt32());
                    var vRes = PointToScreen(point);
                    user32.PostMessage(p, VIDEOCLICKED, this.Handle, new IntPtr(gdi32.MakeLong(vRes.X, vRes.Y)));
                }

                // Both down and up are marked handled without calling the base procedure, so the
                // Flash control's own right-click handling never runs.
                m.Result = IntPtr.Zero;
            }
            else
            {
                base.WndProc(ref m);
            }
        }

        #region IMediaZoom

        PreviewSizeMode IMediaZoom.SizeMode
        {
            get
            {
                if (CtlScale == "ShowAll")
                {
                    return PreviewSizeMode.Actual;
                }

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
