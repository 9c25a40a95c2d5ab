// Stands in for the maker's Zaldaren.Media.Forms: MediaPlaybar (the seek bar under a playing
// preview) and ControlPaint.DrawShadow. Only the members the plug-ins use.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Zaldaren.Media.Forms
{
    /// <summary>
    /// A seek bar: the filled part shows Value, a thin mark shows SeekValue (-1 hides it), and
    /// pressing or dragging with the left button moves Value and raises Scroll.
    /// </summary>
    public class MediaPlaybar : Button, ISupportInitialize
    {
        private long minimum;
        private long maximum = 100;
        private long value;
        private long seekvalue = -1;

        public event EventHandler Scroll;
        public event EventHandler ValueChanged;

        public MediaPlaybar()
        {
            this.SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.UserPaint | ControlStyles.OptimizedDoubleBuffer, true);
        }

        public bool Dragging { get; private set; }

        public long Minimum
        {
            get { return this.minimum; }
            set
            {
                this.minimum = value;
                if (this.maximum < value)
                    this.maximum = value;
                this.Value = this.value;
                this.Invalidate();
            }
        }

        public long Maximum
        {
            get { return this.maximum; }
            set
            {
                this.maximum = value;
                if (this.minimum > value)
                    this.minimum = value;
                this.Value = this.value;
                this.Invalidate();
            }
        }

        public long Value
        {
            get { return this.value; }
            set
            {
                long v = Math.Max(this.minimum, Math.Min(this.maximum, value));
                if (this.value != v)
                {
                    this.value = v;
                    this.Invalidate();
                    this.ValueChanged?.Invoke(this, EventArgs.Empty);
                }
            }
        }

        public long SeekValue
        {
            get { return this.seekvalue; }
            set
            {
                if (this.seekvalue != value)
                {
                    this.seekvalue = value;
                    this.Invalidate();
                }
            }
        }

        public void BeginInit()
        {
        }

        public void EndInit()
        {
        }

        private Rectangle Track
        {
            get
            {
                Rectangle r = this.ClientRectangle;
                return new Rectangle(r.X + 4, r.Y + r.Height / 2 - 3, Math.Max(1, r.Width - 8), 6);
            }
        }

        private int XFromValue(long v)
        {
            Rectangle t = this.Track;
            long range = this.maximum - this.minimum;
            return range <= 0 ? t.Left : t.Left + (int)((v - this.minimum) * t.Width / range);
        }

        private long ValueFromX(int x)
        {
            Rectangle t = this.Track;
            long range = this.maximum - this.minimum;
            x = Math.Max(t.Left, Math.Min(t.Right, x));
            return this.minimum + (long)(x - t.Left) * range / t.Width;
        }

        private void ScrollTo(int x)
        {
            this.Value = this.ValueFromX(x);
            this.Scroll?.Invoke(this, EventArgs.Empty);
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            if (e.Button == MouseButtons.Left)
            {
                this.Dragging = true;
                this.ScrollTo(e.X);
            }
            base.OnMouseDown(e);
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            if (this.Dragging)
            {
                this.ScrollTo(e.X);
            }
            base.OnMouseMove(e);
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            this.Dragging = false;
            base.OnMouseUp(e);
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            Graphics g = e.Graphics;
            g.Clear(this.Parent != null ? this.Parent.BackColor : this.BackColor);
            Rectangle t = this.Track;
            g.FillRectangle(Brushes.Gainsboro, t);
            int x = this.XFromValue(this.value);
            g.FillRectangle(Brushes.SteelBlue, t.Left, t.Top, x - t.Left, t.Height);
            if (this.seekvalue >= 0)
            {
                int sx = this.XFromValue(this.seekvalue);
                g.FillRectangle(Brushes.DimGray, sx - 1, t.Top - 2, 2, t.Height + 4);
            }
            g.FillEllipse(Brushes.SteelBlue, x - 5, t.Top + t.Height / 2 - 5, 10, 10);
        }
    }

    public static class ControlPaint
    {
        /// <summary>Paints a soft shadow below and right of the rectangle.</summary>
        public static void DrawShadow(Graphics graphics, Rectangle rectangle)
        {
            for (int i = 4; i >= 1; i--)
            {
                using (var brush = new SolidBrush(Color.FromArgb(24, Color.Black)))
                {
                    graphics.FillRectangle(brush, rectangle.X + i, rectangle.Y + i, rectangle.Width, rectangle.Height);
                }
            }
        }
    }
}
