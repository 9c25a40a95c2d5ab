// Stands in for the maker's video control (Zaldaren.Video.UI.VideoPlayer, IVideoPlayer and its
// event args). A plain stand-in with no decoding: Open reads duration and frame size from an AVI
// (RIFF avih) or MP4/QuickTime (mvhd/tkhd) header, and a clock advances the position while playing.
using System;
using System.Drawing;
using System.IO;
using System.Text;
using System.Windows.Forms;

namespace Zaldaren.Video.UI
{
    public enum PlaybackState
    {
        Stopped,
        Playing,
        Paused
    }

    public class PlaybackStateEventArgs : EventArgs
    {
        public PlaybackStateEventArgs(PlaybackState state)
        {
            this.PlaybackState = state;
        }

        public PlaybackState PlaybackState { get; }
    }

    public class VideoPositionEventArgs : EventArgs
    {
        public VideoPositionEventArgs(long timePosition)
        {
            this.TimePosition = timePosition;
        }

        /// <summary>Milliseconds from the start.</summary>
        public long TimePosition { get; }
    }

    public interface IVideoPlayer
    {
        event EventHandler<PlaybackStateEventArgs> PlaybackStateChanged;
        event EventHandler EndOfVideoReached;
        event EventHandler<VideoPositionEventArgs> CurrentPositionChanged;

        PlaybackState PlaybackState { get; }
        /// <summary>Milliseconds.</summary>
        long Duration { get; }
        long CurrentTimePosition { get; set; }
        Size Dimensions { get; }

        bool Open(string fileName);
        void Close();
        void Play();
        void Pause();
        void Stop();
    }

    public class VideoPlayer : Control, IVideoPlayer
    {
        private readonly Zaldaren.Media.MediaClock clock = new Zaldaren.Media.MediaClock();
        private readonly Timer ticker = new Timer { Interval = 100 };
        private PlaybackState state = PlaybackState.Stopped;
        private string fileName;

        public event EventHandler<PlaybackStateEventArgs> PlaybackStateChanged;
        public event EventHandler EndOfVideoReached;
        public event EventHandler<VideoPositionEventArgs> CurrentPositionChanged;

        public VideoPlayer()
        {
            this.BackColor = Color.Black;
            this.ticker.Tick += this.OnTick;
        }

        public BorderStyle BorderStyle { get; set; }

        public PlaybackState PlaybackState
        {
            get { return this.state; }
        }

        public long Duration
        {
            get { return this.clock.Duration; }
        }

        public long CurrentTimePosition
        {
            get { return this.clock.Position; }
            set
            {
                this.clock.Position = value;
                this.CurrentPositionChanged?.Invoke(this, new VideoPositionEventArgs(this.clock.Position));
                this.Invalidate();
            }
        }

        public Size Dimensions { get; private set; }

        public bool Open(string fileName)
        {
            this.Close();
            long duration;
            Size size;
            if (!ReadHeader(fileName, out duration, out size))
            {
                return false;
            }
            this.fileName = fileName;
            this.clock.Duration = duration;
            this.clock.Position = 0;
            this.Dimensions = size;
            return true;
        }

        public void Close()
        {
            this.Stop();
            this.fileName = null;
            this.clock.Duration = 0;
            this.Dimensions = Size.Empty;
        }

        public void Play()
        {
            if (this.fileName != null)
            {
                if (this.clock.AtEnd)
                    this.clock.Position = 0;
                this.clock.Start();
                this.ticker.Start();
                this.SetState(PlaybackState.Playing);
            }
        }

        public void Pause()
        {
            if (this.state == PlaybackState.Playing)
            {
                this.clock.Pause();
                this.ticker.Stop();
                this.SetState(PlaybackState.Paused);
            }
        }

        public void Stop()
        {
            this.clock.Pause();
            this.ticker.Stop();
            this.SetState(PlaybackState.Stopped);
        }

        private void SetState(PlaybackState value)
        {
            if (this.state != value)
            {
                this.state = value;
                this.PlaybackStateChanged?.Invoke(this, new PlaybackStateEventArgs(value));
            }
        }

        private void OnTick(object sender, EventArgs e)
        {
            this.CurrentPositionChanged?.Invoke(this, new VideoPositionEventArgs(this.clock.Position));
            this.Invalidate();
            if (this.clock.AtEnd)
            {
                this.Stop();
                this.EndOfVideoReached?.Invoke(this, EventArgs.Empty);
            }
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            TimeSpan t = TimeSpan.FromMilliseconds(this.clock.Position);
            TextRenderer.DrawText(e.Graphics, string.Format("{0}:{1:00}.{2}", (int)t.TotalMinutes, t.Seconds, t.Milliseconds / 100),
                this.Font, this.ClientRectangle, Color.White, TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter);
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                this.ticker.Dispose();
            }
            base.Dispose(disposing);
        }

        private static bool ReadHeader(string fileName, out long duration, out Size size)
        {
            duration = 0;
            size = Size.Empty;
            if (!File.Exists(fileName))
                return false;
            using (var reader = new BinaryReader(File.OpenRead(fileName)))
            {
                try
                {
                    if (reader.BaseStream.Length < 12)
                        return false;
                    string riff = Encoding.ASCII.GetString(reader.ReadBytes(4));
                    reader.ReadUInt32();
                    string form = Encoding.ASCII.GetString(reader.ReadBytes(4));
                    if (riff == "RIFF" && form == "AVI ")
                        return ReadAvi(reader, out duration, out size);
                    reader.BaseStream.Position = 0;
                    return ReadIsoBoxes(reader, reader.BaseStream.Length, ref duration, ref size) && duration > 0;
                }
                catch (EndOfStreamException)
                {
                    return false;
                }
            }
        }

        // RIFF 'AVI ' -> LIST 'hdrl' -> 'avih': microseconds per frame, total frames, width, height.
        private static bool ReadAvi(BinaryReader reader, out long duration, out Size size)
        {
            duration = 0;
            size = Size.Empty;
            Stream s = reader.BaseStream;
            while (s.Position + 8 <= s.Length)
            {
                string id = Encoding.ASCII.GetString(reader.ReadBytes(4));
                uint length = reader.ReadUInt32();
                if (id == "LIST")
                {
                    reader.ReadBytes(4); // list type; its chunks follow
                    continue;
                }
                if (id == "avih")
                {
                    uint microPerFrame = reader.ReadUInt32();
                    reader.ReadBytes(12);
                    uint frames = reader.ReadUInt32();
                    reader.ReadBytes(12);
                    int width = reader.ReadInt32();
                    int height = reader.ReadInt32();
                    duration = (long)frames * microPerFrame / 1000;
                    size = new Size(width, height);
                    return duration > 0;
                }
                s.Position += length + (length & 1);
            }
            return false;
        }

        // ISO base media (MP4, MOV, 3GP): moov/mvhd gives timescale and duration, the first
        // trak/tkhd with a frame gives width and height (16.16 fixed point).
        private static bool ReadIsoBoxes(BinaryReader reader, long end, ref long duration, ref Size size)
        {
            Stream s = reader.BaseStream;
            bool found = false;
            while (s.Position + 8 <= end)
            {
                long start = s.Position;
                long length = ReadBigEndian(reader, 4);
                string type = Encoding.ASCII.GetString(reader.ReadBytes(4));
                if (length == 1)
                    length = ReadBigEndian(reader, 8);
                else if (length == 0)
                    length = end - start;
                if (length < 8 || start + length > end)
                    return found;
                if (type == "moov" || type == "trak")
                {
                    found |= ReadIsoBoxes(reader, start + length, ref duration, ref size);
                }
                else if (type == "mvhd")
                {
                    int version = reader.ReadByte();
                    reader.ReadBytes(3);
                    reader.ReadBytes(version == 1 ? 16 : 8);
                    long timescale = ReadBigEndian(reader, 4);
                    long units = ReadBigEndian(reader, version == 1 ? 8 : 4);
                    if (timescale > 0)
                        duration = units * 1000 / timescale;
                    found = true;
                }
                else if (type == "tkhd" && size.IsEmpty)
                {
                    int version = reader.ReadByte();
                    reader.ReadBytes(3);
                    reader.ReadBytes(version == 1 ? 32 : 20);
                    reader.ReadBytes(8 + 8 + 36);
                    int width = (int)(ReadBigEndian(reader, 4) >> 16);
                    int height = (int)(ReadBigEndian(reader, 4) >> 16);
                    if (width > 0 && height > 0)
                        size = new Size(width, height);
                }
                s.Position = start + length;
            }
            return found;
        }

        private static long ReadBigEndian(BinaryReader reader, int count)
        {
            long v = 0;
            for (int i = 0; i < count; i++)
                v = (v << 8) | reader.ReadByte();
            return v;
        }
    }
}
