/*
 * A PictureBox that shows an image in one of two ways: fitted to the padded area, or enlarged and
 * panned by dragging with the left mouse button. It also exposes these settings through
 * IMediaZoom. SizeMode holds the display state. Zoom and Normal fit the image, while CenterImage
 * draws it at the size ScaleSize derives from the Zoom value, shifted by the pan origin.
 * OnSizeModeChanged, the Zoom setter and CheckSizeMode call into one another, so setting either
 * property can change the other, and the updatingzoom flag keeps a zoom change from being
 * overwritten. OnPaint works out the drawn rectangle and records the drawn size and whether
 * dragging is possible, and the mouse handlers and cursor logic read these afterwards.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Zaldaren.Media.Resources;

namespace Zaldaren.Media.Plugin
{
    internal sealed class MediaPictureBox : PictureBox, IMediaZoom
    {
        public MediaPictureBox()
        {
            // Double buffering avoids flicker from the white fill and full redraw on every pan
            // step; ResizeRedraw repaints the whole control on resize because the image is
            // centered rather than anchored to a corner.
            this.DoubleBuffered = true;
            this.ResizeRedraw = true;
            // InitialImage is also drawn by OnPaint as the centered loading overlay, and it is
            // compared against Image to skip the shadow and the overlay while the placeholder
            // itself is shown.
            this.InitialImage = Zaldaren.Media.Resources.Properties.Resources.Loading;
        }
        
        /// <summary>
        /// lastorigin and lastpt hold the origin and mouse position captured at mouse-down; each
        /// move computes the new origin from these anchors instead of adding up per-move deltas.
        /// </summary>
        private PointF lastorigin = PointF.Empty;
        private PointF lastpt = PointF.Empty;
        /// <summary>
        /// Pan offset in pixels from the centered position; it is only applied on an axis where the
        /// scaled image is larger than the client area.
        /// </summary>
        private PointF origin = Point.Empty;

        /// <summary>
        /// Shared by all instances and filled once by the static constructor; SetCursor shows them
        /// only while candrag is true.
        /// </summary>
        private static System.Windows.Forms.Cursor HandOpenCursor;
        private static System.Windows.Forms.Cursor HandGrabCursor;

        static MediaPictureBox()
        {
            LoadCursors();
        }

        private static void LoadCursors()
        {
            // The cursor loader takes a file path rather than bytes, so each embedded cursor is
            // first written to a temporary file; the same path is reused for both cursors.
            string path = System.IO.Path.GetTempFileName();

            try
            {

                // Open the file.
                using (System.IO.FileStream fs = new System.IO.FileStream(path,
                    System.IO.FileMode.Create, System.IO.FileAccess.ReadWrite, System.IO.FileShare.None))
                {
                    byte[] b = Zaldaren.Media.Plugin.Properties.Resources.HandOpen;
                    fs.Write(b, 0, b.Length);
                }

                // The using block has already closed the stream, so the file is complete and
                // unlocked when it is loaded.
                IntPtr hCursor = Zaldaren.Runtime.InteropServices.user32.LoadCursorFromFile(path);
                HandOpenCursor = new System.Windows.Forms.Cursor(hCursor);

                // Open the file.
                using (System.IO.FileStream fs = new System.IO.FileStream(path,
                    System.IO.FileMode.Create, System.IO.FileAccess.ReadWrite, System.IO.FileShare.None))
                {
                    // FileMode.Create truncates the file, so the HandGrab bytes replace the
                    // HandOpen bytes instead of being appended to them.
                    byte[] b = Zaldaren.Media.Plugin.Properties.Resources.HandGrab;
                    fs.Write(b, 0, b.Length);
                }

                hCursor = Zaldaren.Runtime.InteropServices.user32.LoadCursorFromFile(path);
                HandGrabCursor = new System.Windows.Forms.Cursor(hCursor);


            }
            finally
            {
                // Runs even if writing or loading throws, so the temporary file is removed in
                // every case.
                System.IO.File.Delete(path);
            }
        }


        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            // The grab hand appears only for the left button, and only when candrag allows
            // dragging.
            this.SetCursor(e.Button == System.Windows.Forms.MouseButtons.Left);
            this.lastpt = new PointF(e.X, e.Y);
            // Reading Origin clamps it first, so a drag always starts from an offset inside the
            // allowed range.
            this.lastorigin = this.Origin;
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);
            this.SetCursor(false);
            // The next mouse-down sets a new anchor before any drag uses it.
            this.lastpt = PointF.Empty;
        }
        
        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            this.SetCursor(e.Button == System.Windows.Forms.MouseButtons.Left);

            // Panning applies only in CenterImage mode; in the fitted modes the origin is reset
            // and drawing ignores it.
            if (e.Button == System.Windows.Forms.MouseButtons.Left
                && this.SizeMode == PictureBoxSizeMode.CenterImage)
            {
                // Get the mouse position in client space.
                PointF mouseclientpt = (PointF)new Point(e.X, e.Y);

                // Check how far the mouse has moved from the last point recorded.
                mouseclientpt = new PointF(mouseclientpt.X - lastpt.X, mouseclientpt.Y - lastpt.Y);

                // Apply the delta to the origin.
                mouseclientpt.X += lastorigin.X;
                mouseclientpt.Y += lastorigin.Y;
                // Example: pressed at (100,50) with origin (0,0), then moved to (130,40), gives a
                // new origin of (30,-10); the setter repaints at once and the next read of Origin
                // clamps it.
                this.Origin = mouseclientpt;
            }
        }

        /// <summary>
        /// Keeps the scaled image from being dragged past its edges, using the size drawn at the
        /// last paint. Example: a drawn width of 1000 in a 600-wide client gives hw = 200, so X
        /// stays within -200..200 and a request of 350 becomes 200.
        /// </summary>
        private PointF ConstrainOrigin(PointF p)
        {
            Rectangle r = this.ClientRectangle;
            RectangleF rf = (RectangleF)scaledimagerect;
            float hw = (rf.Width - r.Width) / 2;
            if (p.X < -hw)
                p.X = -hw;
            else if (p.X > hw)
                p.X = hw;
            float vh = (rf.Height - r.Height) / 2;
            if (p.Y < -vh)
                p.Y = -vh;
            else if (p.Y > vh)
                p.Y = vh;
            return p;
        }

        private void ResetOrigin()
        {
            this.origin = PointF.Empty;
        }

        private void ResetZoom()
        {
            this.Zoom = 0f;
        }

        /// <summary>
        /// Gets/sets the scroll position of the control.
        /// </summary>
        private PointF Origin
        {
            get
            {
                // The clamped value is stored on every read, so when a resize or zoom-out shrinks
                // the allowed range, the stored offset is pulled back into it.
                this.origin = ConstrainOrigin(origin);
                return this.origin;
            }
            set
            {
                if (this.origin != value)
                {
                    this.origin = value;
                    // Refresh repaints synchronously, so the image follows the mouse during a drag
                    // instead of waiting for a queued paint.
                    this.Refresh();
                }
            }
        }

        private void SetCursor(bool down)
        {
            // candrag is set by ImageRectangleFromSizeMode during painting, so the hand cursors
            // reflect the most recently drawn state.
            if (candrag)
            {
                Cursor.Current = down ? HandGrabCursor : HandOpenCursor;
            }
            else
            {
                // Otherwise the control's own Cursor property is shown, because WndProc skips the
                // base handling of WM_SETCURSOR.
                Cursor.Current = this.Cursor;
            }
        }

        private void WMSetCursor(ref Message m)
        {
            // WParam is the window under the pointer and the low word of LParam is the hit-test
            // code, where 1 means the client area; everything else, such as borders, gets default
            // handling.
            if (m.WParam == this.Handle
                && Zaldaren.Runtime.InteropServices.gdi32.LoWord(m.LParam) == 1)
            {
                // Control.MouseButtons reads the live button state, because this message carries
                // no button information.
                this.SetCursor(Control.MouseButtons == System.Windows.Forms.MouseButtons.Left);
                m.Result = new IntPtr(1); // Not equal to zero means don't perform default.
            }
            else
            {
                this.DefWndProc(ref m);
            }
        }

        private const int WM_SETCURSOR = 0x0020;

        protected override void WndProc(ref Message m)
        {
            // WM_SETCURSOR never reaches base.WndProc; WMSetCursor either handles it or passes it
            // straight to DefWndProc.
            switch (m.Msg)
            {
                case WM_SETCURSOR:
                    WMSetCursor(ref m);
                    break;
                default:
                    base.WndProc(ref m);
                    break;
            }
        }

        public void LoadUri(Uri uri)
        {
            // Loading is set before the location so the placeholder overlay is drawn while the
            // image is fetched; OnLoadCompleted clears it.
            this.Loading = true;
            this.ImageLocation = uri.AbsoluteUri;
        }

        private bool loading;
        public bool Loading
        {
            get
            {
                return this.loading;
            }
            set
            {
                if (this.loading != value)
                {
                    this.loading = value;
                    // Invalidate makes OnPaint add or remove the centered loading overlay.
                    this.Invalidate();
                }
            }
        }

        public event EventHandler Loaded;
        /// <summary>
        /// Subscribers run before the display is reset; afterwards the zoom goes to 0 and
        /// CheckSizeMode picks Normal or Zoom for the new image.
        /// </summary>
        private void OnLoaded(EventArgs e)
        {
            if (this.Loaded != null)
            {
                this.Loaded(this, e);
            }
            this.SizeMode = PictureBoxSizeMode.Zoom;
            this.ResetZoom();
            this.CheckSizeMode();
        }

        /// <summary>
        /// True while the Zoom setter itself switches SizeMode to CenterImage, so OnSizeModeChanged
        /// does not replace the new value with its 0.33 default.
        /// </summary>
        private bool updatingzoom;

        /// <summary>
        /// 0 means the fitted display; values above 0 select CenterImage and are turned into a size
        /// by ScaleSize, where 0.33 gives 1.2 times and 1 gives 20 times the image size.
        /// </summary>
        private float zoom;
        public float Zoom
        {
            get
            {
                return this.zoom;
            }
            set
            {
                if (this.zoom != value)
                {
                    this.zoom = value;
                    // A zoom of 0 or less leaves SizeMode unchanged; leaving CenterImage happens
                    // through SizeMode, which then resets the zoom to 0.
                    if (this.zoom > 0)
                    {
                        this.updatingzoom = true;
                        try
                        {
                            this.SizeMode = PictureBoxSizeMode.CenterImage;
                        }
                        finally { this.updatingzoom = false; }
                    }
                    this.Invalidate();
                    this.OnZoomChanged(EventArgs.Empty);
                }
            }
        }

        public event EventHandler ZoomChanged;
        private void OnZoomChanged(EventArgs e)
        {
            if (this.ZoomChanged != null)
            {
                this.ZoomChanged(this, e);
            }
        }

        /// <summary>
        /// Chooses between the two fitted modes. With zoom 0, ScaleSize returns the natural size,
        /// so the result is Normal when the image fits strictly inside the padded area at its own
        /// size and Zoom when it must be shrunk. Example: in a 570x370 area a 400x300 image gives
        /// Normal, while a 1140x600 image is scaled by 0.5 to 570x300, which is not narrower than
        /// 570, so it gives Zoom.
        /// </summary>
        private void CheckSizeMode()
        {
            if (this.SizeMode == PictureBoxSizeMode.Zoom || this.SizeMode == PictureBoxSizeMode.Normal)
            {
                Image image = this.Image;
                if (image != null)
                {
                    Rectangle r = this.StageRectangle;
                    Size szs = this.ScaleSize();
                    if (szs.Width < r.Width && szs.Height < r.Height)
                    {
                        this.SizeMode = PictureBoxSizeMode.Normal;
                    }
                    else
                    {
                        this.SizeMode = PictureBoxSizeMode.Zoom;
                    }
                }
            }
        }

        protected override void OnSizeModeChanged(EventArgs e)
        {
            base.OnSizeModeChanged(e);
            // CheckSizeMode runs first, so a request for either fitted mode ends on the one the
            // image size calls for.
            this.CheckSizeMode();
            if (this.SizeMode != PictureBoxSizeMode.CenterImage)
            {
                // Leaving CenterImage discards the pan offset and the zoom, so a later return to
                // CenterImage starts centered.
                this.ResetOrigin();
                this.ResetZoom();
            }
            else
            {
                if (!this.updatingzoom)
                    this.Zoom = 0.33f;
            }
        }

        protected override void OnResize(EventArgs e)
        {
            base.OnResize(e);
            // A resize can move the image across the fit boundary, so Normal and Zoom are
            // re-evaluated.
            this.CheckSizeMode();
        }

        /// <summary>
        /// Sets the Zoom value by calculating the zoom based on the image and client size.
        /// </summary>
        private void CheckZoom()
        {
            if (this.SizeMode == PictureBoxSizeMode.CenterImage
                && this.Image != null)
            {
                Size imgsz = this.imagerect.Size;
                this.Zoom = (float)imgsz.Width / (float)(this.Image.Width * 20);
            }
        }

        protected override void OnLoadCompleted(System.ComponentModel.AsyncCompletedEventArgs e)
        {
            // Cleared directly before the base handler and OnLoaded run, so any paint from here on
            // no longer draws the loading overlay.
            this.loading = false;
            base.OnLoadCompleted(e);
            this.OnLoaded(EventArgs.Empty);
        }

        private Rectangle imagerect = Rectangle.Empty;
        private Rectangle scaledimagerect = Rectangle.Empty;
        
        /// <summary>
        /// The client area minus Padding; for a 600x400 client with padding 15 on each side this is
        /// (15, 15, 570, 370).
        /// </summary>
        private Rectangle StageRectangle
        {
            get
            {
                Rectangle r = this.ClientRectangle;
                r.X += this.Padding.Left;
                r.Y += this.Padding.Top;
                r.Width -= this.Padding.Horizontal;
                r.Height -= this.Padding.Vertical;
                return r;
            }
        }

        private Size ScaleSize()
        {
            return this.ScaleSize(this.Image.Size);
        }

        /// <summary>
        /// Maps the zoom to a displayed size in two linear pieces: from the fitted size at 0 to 1.2
        /// times the image at 0.33, then to 20 times at 1, with values above 1 extending the second
        /// piece. Example for a 1000x500 image fitted to 570x285: zoom 0.165 gives a width of 570 +
        /// (1200 - 570) * 0.5 = 885, and zoom 0.665 gives 1200 + (20000 - 1200) * 0.5 = 10600.
        /// </summary>
        private Size ScaleSize(Size sz)
        {
            SizeF cover = (SizeF)GetNaturalSize();
            float baseratio = 1f;
            float deltazoom = baseratio;
            if (this.zoom > 0)
            {
                if (this.zoom <= 0.33f)
                {
                    deltazoom = this.zoom / 0.33f;
                    cover.Width += (sz.Width * 1.2f - cover.Width) * deltazoom;
                    cover.Height += (sz.Height * 1.2f - cover.Height) * deltazoom;
                    return cover.ToSize();
                }
                else
                {
                    cover.Width = sz.Width * 1.2f;
                    cover.Height = sz.Height * 1.2f;
                    deltazoom = (this.zoom - 0.33f) / (1f - 0.33f);
                    cover.Width += (sz.Width * 20 - cover.Width) * deltazoom;
                    cover.Height += (sz.Height * 20 - cover.Height) * deltazoom;
                    return cover.ToSize();
                }
            }
            else
            {
                // With no zoom, deltazoom stays 1, so the fitted size is returned unchanged.
                cover.Width = cover.Width * deltazoom;
                cover.Height = cover.Height * deltazoom;
                return cover.ToSize();
            }
        }

        private bool candrag;
        /// <summary>
        /// Works out where the image is drawn for a mode and, as a side effect, sets candrag for
        /// SetCursor; without an image it returns the padded area.
        /// </summary>
        private Rectangle ImageRectangleFromSizeMode(PictureBoxSizeMode mode)
        {
            Rectangle r = this.StageRectangle;
            Image image = this.Image;
            if (image != null)
            {
                if (mode == PictureBoxSizeMode.Zoom || mode == PictureBoxSizeMode.Normal)
                {
                    // An image smaller than the padded area in both directions is drawn centered
                    // at its own size, even in the fitted modes; because it fits, candrag stays
                    // false.
                    if (image.Width < r.Width && image.Height < r.Height)
                    {
                        mode = PictureBoxSizeMode.CenterImage;
                    }
                }

                Size scaled = this.ScaleSize();
                // Dragging is offered only in CenterImage, and only when the scaled image
                // overflows the padded area in at least one direction.
                candrag = (mode == PictureBoxSizeMode.CenterImage) && (scaled.Width > r.Width || scaled.Height > r.Height);
                Size sz;
                switch (mode)
                {
                    case PictureBoxSizeMode.AutoSize:
                        r.Size = scaled;
                        break;
                    case PictureBoxSizeMode.StretchImage:
                        break;
                    case PictureBoxSizeMode.CenterImage:
                        // An image larger than the area gets a negative offset, so equal amounts
                        // are cut off on each side. Example: a scaled width of 1000 in a 570-wide
                        // area starting at 15 gives X = 15 - 215 = -200 before the pan offset.
                        r.X += (int)((r.Width - scaled.Width) / 2f);
                        r.Y += (int)((r.Height - scaled.Height) / 2f);
                        // The pan offset is added only on an axis where the image exceeds the
                        // client area, so an axis that fits stays centered; reading Origin clamps
                        // it against the size recorded at the previous paint.
                        if (scaled.Width > this.ClientSize.Width)
                            r.X += (int)this.Origin.X;
                        if (scaled.Height > this.ClientSize.Height)
                            r.Y += (int)this.Origin.Y;
                        r.Size = scaled;
                        break;
                    case PictureBoxSizeMode.Normal:
                    case PictureBoxSizeMode.Zoom:
                        // The fitted modes draw at GetNaturalSize, centered in the padded area.
                        sz = this.GetNaturalSize();
                        r.X += (r.Width - sz.Width) / 2;
                        r.Y += (r.Height - sz.Height) / 2;
                        r.Width = sz.Width;
                        r.Height = sz.Height;
                        break;
                    default:
                        break;
                }
            }
            return r;
        }

        /// <summary>
        /// Gets a size that best fits the client and maintains aspect ratio.
        /// </summary>
        private Size GetNaturalSize()
        {
            Image image = this.Image;
            if (image == null)
            {
                return Size.Empty;
            }
            Rectangle r = this.StageRectangle;
            Size sz = image.Size;
            if (r.Width > sz.Width && r.Height > sz.Height)
            {
                return sz;
            }
            // An image strictly smaller than the area in both directions keeps its own size;
            // otherwise the smaller of the two ratios is used for both sides, which preserves the
            // aspect ratio. Example: 1000x500 in 570x370 gives min(0.57, 0.74) = 0.57 and a size
            // of 570x285.
            float scalemaxwidth = Math.Min((float)r.Width / (float)sz.Width, (float)r.Height / (float)sz.Height);
            int wid = (int)(sz.Width * scalemaxwidth);
            int hit = (int)(sz.Height * scalemaxwidth);
            return new Size(wid, hit);
        }

        private System.Drawing.Drawing2D.Matrix GetMatrix()
        {
            // Returns a new identity matrix; the caller owns it and must dispose it.
            System.Drawing.Drawing2D.Matrix m = new System.Drawing.Drawing2D.Matrix();
            return m;
        }

        protected override void OnPaint(PaintEventArgs pe)
        {
            // The base PictureBox paint runs first, but the white fill below covers it whenever an
            // image is set.
            base.OnPaint(pe);
            
            Graphics g = pe.Graphics;
            Rectangle rclient = this.ClientRectangle;

            if (this.Image != null)
            {
                g.FillRectangle(Brushes.White, rclient);

                // Based on the SizeMode we have to determine how to draw the image.
                PictureBoxSizeMode mode = this.SizeMode;
                Rectangle imagerect = this.ImageRectangleFromSizeMode(mode);

                if (mode == PictureBoxSizeMode.Zoom || mode == PictureBoxSizeMode.Normal)
                {
                    // No drop shadow is drawn while the loading placeholder itself is the image.
                    if (this.Image != this.InitialImage)
                        Zaldaren.Media.Forms.ControlPaint.DrawShadow(g, imagerect);
                }

                // This field holds the image's own pixel size, while the local imagerect above is
                // the destination rectangle; only the this. prefix tells them apart.
                this.imagerect = new Rectangle(0, 0, this.Image.Width, this.Image.Height);
                // Enlarged images use nearest-neighbor sampling so each source pixel shows as a
                // sharp block; the default mode is restored after drawing.
                if (imagerect.Width > this.imagerect.Width || imagerect.Height > this.imagerect.Height)
                    g.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.NearestNeighbor;

                // Calculate scale based on size mode.
                this.scaledimagerect = new Rectangle(0, 0, imagerect.Width, imagerect.Height);
                // scaledimagerect, set just above, holds the drawn size that ConstrainOrigin
                // clamps against on later reads of Origin.
                g.DrawImage(this.Image, imagerect);
                g.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.Default;
            }
            // While loading, the placeholder is drawn unscaled and centered over the client area,
            // on top of any previous image; it is skipped when it is already the displayed image.
            if (this.Loading && this.Image != this.InitialImage)
            {
                Image initial = this.InitialImage;
                if (initial != null)
                {
                     g.DrawImage(this.InitialImage,
                        new Rectangle(
                            (rclient.Left + (rclient.Width - initial.Width) / 2),
                            (rclient.Top + (rclient.Height - initial.Height) / 2),
                            initial.Width, initial.Height),
                        new Rectangle(0, 0, initial.Width, initial.Height),
                        GraphicsUnit.Pixel);
                }
            }
        }

        /// <summary>
        /// Zoom maps to fit-to-window and CenterImage to the zoomable normal view; every other
        /// mode, including Normal, is reported as actual size. The setter uses only CenterImage or
        /// Zoom, and CheckSizeMode may then turn Zoom into Normal.
        /// </summary>
        PreviewSizeMode IMediaZoom.SizeMode
        {
            get
            {
                switch (this.SizeMode)
                {
                    case PictureBoxSizeMode.Zoom:
                        return PreviewSizeMode.FitToWindow;
                    case PictureBoxSizeMode.CenterImage:
                        return PreviewSizeMode.Normal;
                    default:
                        return PreviewSizeMode.ActualSize;
                }
            }
            set
            {
                PictureBoxSizeMode plugmode;
                plugmode = (value == PreviewSizeMode.Normal ? PictureBoxSizeMode.CenterImage : PictureBoxSizeMode.Zoom);
                this.SizeMode = plugmode;
            }
        }

        float IMediaZoom.Zoom
        {
            get
            {
                return this.Zoom;
            }
            set
            {
                this.Zoom = value;
            }
        }

        bool IMediaZoom.SupportsZoom
        {
            get
            {
                return true;
            }
        }

        bool IMediaZoom.SupportsSizeMode
        {
            get
            {
                return true;
            }
        }

        /// <summary>
        /// Forwards to the PictureBox SizeModeChanged event, which the internal switches between
        /// Normal, Zoom and CenterImage also raise.
        /// </summary>
        event EventHandler IMediaZoom.SizeModeChanged
        {
            add
            {
                this.SizeModeChanged += value;
            }
            remove
            {
                this.SizeModeChanged -= value;
            }
        }

        event EventHandler IMediaZoom.ZoomChanged
        {
            add
            {
                this.ZoomChanged += value;
            }
            remove
            {
                this.ZoomChanged -= value;
            }
        }
    }
}
