// Part of the media stand-ins (video player, sound device, Flash control): the clock that
// advances while playing, in milliseconds, and stops at the end of the media.
using System;
using System.Diagnostics;

namespace Zaldaren.Media
{
    internal sealed class MediaClock
    {
        private readonly Stopwatch watch = new Stopwatch();
        private long start;

        public long Duration { get; set; }

        public bool Running
        {
            get { return this.watch.IsRunning && this.Position < this.Duration; }
        }

        public bool AtEnd
        {
            get { return this.Duration > 0 && this.Position >= this.Duration; }
        }

        public long Position
        {
            get { return Math.Min(this.Duration, this.start + this.watch.ElapsedMilliseconds); }
            set
            {
                this.start = Math.Max(0, Math.Min(this.Duration, value));
                if (this.watch.IsRunning)
                    this.watch.Restart();
                else
                    this.watch.Reset();
            }
        }

        public void Start()
        {
            this.watch.Start();
        }

        public void Pause()
        {
            this.start = this.Position;
            this.watch.Reset();
        }
    }
}
