// Stands in for the Flash Player ActiveX wrapper (AxShockwaveFlashObjects.AxShockwaveFlash, made by
// aximp) and its event types. A plain stand-in with no Flash player: LoadMovie reads the movie's
// frame count and rate from its SWF header, a clock runs through the frames once while playing, and
// the control paints blank. Variables are kept as SetVariable stored them.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using Zaldaren.SwfSource;

namespace AxShockwaveFlashObjects
{
    public class _IShockwaveFlashEvents_OnReadyStateChangeEvent
    {
        public int newState;

        public _IShockwaveFlashEvents_OnReadyStateChangeEvent(int newState)
        {
            this.newState = newState;
        }
    }

    public class _IShockwaveFlashEvents_OnProgressEvent
    {
        public int percentDone;

        public _IShockwaveFlashEvents_OnProgressEvent(int percentDone)
        {
            this.percentDone = percentDone;
        }
    }

    public class _IShockwaveFlashEvents_FSCommandEvent
    {
        public string command;
        public string args;
    }

    public delegate void _IShockwaveFlashEvents_OnReadyStateChangeEventHandler(object sender, _IShockwaveFlashEvents_OnReadyStateChangeEvent e);
    public delegate void _IShockwaveFlashEvents_OnProgressEventHandler(object sender, _IShockwaveFlashEvents_OnProgressEvent e);
    public delegate void _IShockwaveFlashEvents_FSCommandEventHandler(object sender, _IShockwaveFlashEvents_FSCommandEvent e);

    public class AxShockwaveFlash : Control, System.ComponentModel.ISupportInitialize
    {
        private readonly Zaldaren.Media.MediaClock clock = new Zaldaren.Media.MediaClock();
        private readonly Dictionary<string, string> variables = new Dictionary<string, string>();
        private float frameRate;
        private int totalFrames;

        public event _IShockwaveFlashEvents_OnReadyStateChangeEventHandler OnReadyStateChange;
        public event _IShockwaveFlashEvents_OnProgressEventHandler OnProgress;
        /// <summary>
        /// This stub never raises FSCommand, since no movie runs; the Flash control raises it when
        /// a movie calls fscommand.
        /// </summary>
        public event _IShockwaveFlashEvents_FSCommandEventHandler FSCommand;

        public AxShockwaveFlash()
        {
            // This background is all the stub ever paints, where the real control renders the
            // movie's frames.
            this.BackColor = Color.Black;
        }

        public string Movie { get; set; }
        public string FlashVars { get; set; }
        public string CtlScale { get; set; } = "ShowAll";

        public bool Playing
        {
            get { return this.clock.Running; }
        }

        public int CurrentFrame
        {
            get { return this.totalFrames == 0 ? 0 : Math.Min(this.totalFrames - 1, (int)(this.clock.Position * this.frameRate / 1000)); }
        }

        /// <summary>
        /// BeginInit and EndInit are empty here; in the aximp wrapper they come from AxHost, which
        /// uses them to hold off and then finish creating the ActiveX control.
        /// </summary>
        public void BeginInit()
        {
        }

        public void EndInit()
        {
        }

        /// <summary>Loads an .swf file into level 0; a file that is missing or no SWF leaves no movie.</summary>
        public void LoadMovie(int layer, string url)
        {
            this.clock.Pause();
            this.totalFrames = 0;
            this.clock.Duration = 0;
            this.Movie = url;
            SwfHeader header;
            try
            {
                header = SwfHeader.FromFile(url);
            }
            catch (Exception ex) when (ex is System.IO.IOException || ex is UnauthorizedAccessException || ex is ArgumentException || ex is NotSupportedException)
            {
                return;
            }
            this.frameRate = header.FrameRate > 0 ? header.FrameRate : 12;
            this.totalFrames = Math.Max(1, header.FrameCount);
            this.clock.Duration = (long)(this.totalFrames * 1000 / this.frameRate);
            this.clock.Position = 0;
            this.OnProgress?.Invoke(this, new _IShockwaveFlashEvents_OnProgressEvent(100));
            this.OnReadyStateChange?.Invoke(this, new _IShockwaveFlashEvents_OnReadyStateChangeEvent(4));
        }

        public void Play()
        {
            if (this.totalFrames > 0)
            {
                if (this.clock.AtEnd)
                    this.clock.Position = 0;
                this.clock.Start();
            }
        }

        public void Stop()
        {
            this.clock.Pause();
        }

        /// <summary>Goes to the next frame and stops there.</summary>
        public void Forward()
        {
            if (this.totalFrames > 0)
            {
                int next = Math.Min(this.totalFrames - 1, this.CurrentFrame + 1);
                this.clock.Pause();
                this.clock.Position = (long)Math.Ceiling(next * 1000 / this.frameRate);
            }
        }

        public string GetVariable(string name)
        {
            string value;
            return this.variables.TryGetValue(name, out value) ? value : null;
        }

        public void SetVariable(string name, string value)
        {
            this.variables[name] = value;
        }
    }
}
