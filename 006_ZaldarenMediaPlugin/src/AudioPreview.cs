/*
 * Plays an audio file in a preview control and mirrors playback on a seek bar and a time label.
 * Show loads and starts a file through a lazily created MediaAudio. A 100 ms timer then polls
 * duration and position on the UI thread and copies them into the bar. Scrolling or releasing the
 * bar pushes its value back into the player, and Play, Pause and playback end raise
 * PreviewStateChanged.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Zaldaren;
using Zaldaren.Media.Forms;
using Zaldaren.Media.Data;

using System.Timers;
using System.Threading;



namespace Zaldaren.Media.Plugin
{
    public sealed class AudioPreview : PluginPreview, IMediaPreviewPlayer
    {
        /// <summary>
        /// Null until first use; the timer and bar handlers read this field directly and treat null
        /// as nothing loaded.
        /// </summary>
        MediaAudio audio;
        /// <summary>
        /// Target of a pending seek in milliseconds; -1 means none.
        /// </summary>
        long seektime = -1;
        bool seekforward = true;
		System.Timers.Timer timer;

        /// <summary>
        /// Set in a backward seek once the position has fallen to or below the target; the next
        /// reading above it then ends the seek.
        /// </summary>
        bool passedseek = false;

        /// <summary>
        /// True only while mediaPlaybar_Scroll moves the player, so a timer tick in between does
        /// not write a stale position into the bar.
        /// </summary>
        bool updatingtime;

        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.Panel panelPlaybar;
        private Zaldaren.Media.Forms.MediaPlaybar mediaPlaybar;
        private System.Windows.Forms.Label labelAudio;

        public AudioPreview()
		{
			this.InitializeComponent();
			this.ResizeRedraw = true;
            this.labelAudio.ForeColor = Color.FromArgb(51, 51, 51);
		}

        protected override void OnPaintBackground(PaintEventArgs e)
        {
            base.OnPaintBackground(e);
        }

        MediaAudio Audio
        {
            get
            {
                if (audio == null)
                {
                    audio = new MediaAudio();
                }
                return audio;
            }
        }


        void SetStatus()
        {
            // Minutes is the 0-59 component, so hours drop out: Value 65000 of Maximum 200000
            // gives 1:05/-2:15, and 3,700,000 ms shows as 1:40.
            TimeSpan currentpos = TimeSpan.FromMilliseconds(mediaPlaybar.Value);
            TimeSpan remaining = TimeSpan.FromMilliseconds(mediaPlaybar.Maximum - mediaPlaybar.Value);

            this.labelAudio.Text = String.Format("{0}:{1}/-{2}:{3}", currentpos.Minutes, currentpos.Seconds.ToString("00"), remaining.Minutes, remaining.Seconds.ToString("00"));
        }

        void ResetStatus()
        {
            this.labelAudio.Text = "0:00/-0:00";
        }

        private void mediaPlaybar_ValueChanged(object sender, EventArgs e)
		{
            SetStatus();
		}


		/// <summary>
		/// Stops first so repeated calls are harmless; the timer is built once, and Elapsed arrives
		/// on a thread-pool thread, hence the marshalling in OnTimer.
		/// </summary>
		void StartTimer()
		{
			StopTimer();
			if (timer == null)
			{
				this.timer = new System.Timers.Timer();
				this.timer.Interval = 100;
                this.timer.AutoReset = true;
				this.timer.Elapsed += new System.Timers.ElapsedEventHandler(OnTimer);
			}
			this.timer.Start();
		}
        
        void StopTimer()
		{
			if (this.timer != null)
			{
				this.timer.Stop();
			}
		}

		private void OnTimer(Object source, System.Timers.ElapsedEventArgs e)
		{
			if (this.audio == null)
			{
				StopTimer();
				return;
			}
			// Re-enters on the UI thread through a blocking Invoke, since the bar and label belong
			// to that thread.
			if (this.InvokeRequired)
			{
				this.Invoke(new ElapsedEventHandler(OnTimer), new object[] { source, e });
				return;
			}

			bool locktaken = false;
			try
			{
				Monitor.Enter(this.audio, ref locktaken);

				// Skipped while the scroll handler repositions or the user drags, so the bar does
				// not jump under the mouse.
				if (!this.updatingtime && !this.mediaPlaybar.Dragging)
				{
					float f = this.audio.DurationInMS;
					long m = (long)f;
					// Duration is truncated and clamped to at least 1: 0.6 ms gives Maximum 1.
					this.mediaPlaybar.Maximum = (m < 1) ? 1 : m;

					f = this.audio.PositionInMS;
					long v = (long)f;
					// During a seek the bar shows the target as Value and the real position as
					// SeekValue; a forward seek ends once the position reaches the target.
					if (this.seektime > -1)
					{
						if (this.seekforward)
						{
							if (v < this.seektime)
							{
								this.mediaPlaybar.SeekValue = v;
								v = this.seektime;
							}
							else
							{
								// pass end of seek
								ClearSeek();
							}
						}
						else if (!this.seekforward)
						{
							// A backward seek holds a higher reading at the target until
							// passedseek is set, after which such a reading clears the seek.
							if (v > this.seektime)
							{
								if (this.passedseek)
								{
									this.passedseek = false;
									ClearSeek();
								}
								else
								{
                                    v = this.seektime;
								}
							}
							else if (v <= this.seektime)
							{
								this.passedseek = true;
								this.mediaPlaybar.SeekValue = v;
								v = this.seektime;
							}
							else
							{
								if (this.passedseek)
								{
									ClearSeek();
								}
							}
						}
					}

					this.mediaPlaybar.Value = v;

					// m > 0 excludes a zero or negative duration; at the end playback stops, bar
					// and player rewind to 0 and listeners are told.
					if (m > 0 && v >= m)
					{
						StopTimer();
						this.audio.Stop();
						this.mediaPlaybar.Value = 0;
						this.audio.ChangePosition(0);
						OnPreviewStateChanged(EventArgs.Empty);
					}
				}
			}
			finally
			{
				if (locktaken)
				{
					Monitor.Exit(this.audio);
				}
			}
		}

		void ClearSeek()
		{
			this.seektime = -1;
			this.mediaPlaybar.SeekValue = -1;
		}

        private void mediaPlaybar_Scroll(object sender, EventArgs e)
        {
			try
			{
                // The long millisecond value is cast to int for ChangePosition.
                this.updatingtime = true;
				MediaAudio ap = this.audio;
				if (ap != null)
				{
					ap.ChangePosition((int)this.mediaPlaybar.Value);
				}
			}
			finally
			{
                this.updatingtime = false;
			}
        }

        private void mediaPlaybar_MouseDown(object sender, MouseEventArgs e)
        {
        }

        private void mediaPlaybar_MouseUp(object sender, MouseEventArgs e)
        {
            MediaAudio ap = audio;
            if (ap != null)
            {
                ap.ChangePosition((int)this.mediaPlaybar.Value);
            }
        }

        protected override void OnResize(EventArgs e)
        {
            base.OnResize(e);
            PerformResize();
        }


        private void PerformResize()
        {
            // Make sure everything is redrawn.
            this.Invalidate(false);
        }
      
        protected override void Show(IMetadata metaData)
        {
            // The timer stops before the file changes so no tick reads the old track, and devices
            // are closed before FileName is replaced.
            ResetStatus();
            StopTimer();
            this.panelPlaybar.Show();
            this.mediaPlaybar.Value = 0;
            MediaAudio ap = this.Audio;
            ap.CloseAudioDevices();
            ap.FileName = metaData.FullName;
            ap.Play();
            ClearSeek();
            StartTimer();
            this.Invalidate(false);
            OnPreviewStateChanged(EventArgs.Empty);
        }

        protected override void Stop()
        {
            StopTimer();
            audio.Stop();
        }

        void Play()
        {
            ClearSeek();
            // Paused audio resumes and anything else plays from the start; then the position is
            // set to the bar value, so a bar moved while paused wins.
            if (this.PreviewState == PreviewState.Paused)
            {
                this.audio.Resume();
            }
            else
            {
                this.audio.Play();
            }
            this.audio.ChangePosition((int)this.mediaPlaybar.Value);

            StartTimer();
            OnPreviewStateChanged(EventArgs.Empty);
        }

        void Pause()
        {
            audio.Pause();
            // Stopping the timer freezes the bar and label at the paused position.
            StopTimer();
            OnPreviewStateChanged(EventArgs.Empty);
        }

        public override IMediaZoom MediaZoom
        {
            get
            {
                return Audio;
            }

        }

        #region IMediaPreviewPlayer Members

        string IMediaPreviewPlayer.Text
        {
            get
            {
                return "Audio";
            }
        }

        void IMediaPreviewPlayer.Play()
        {
            this.Play();
        }

        void IMediaPreviewPlayer.Pause()
        {
            this.Pause();
        }

        /// <summary>
        /// Maps the Status text: playing and paused map directly, and anything else or no player
        /// counts as Stopped; assignments are ignored.
        /// </summary>
        PreviewState PreviewState
        {
            get
            {
                if (this.audio != null)
                {
                    switch (this.audio.Status)
                    {
                        case "playing":
                            return PreviewState.Playing;
                        case "paused":
                            return PreviewState.Paused;
                        default:
                            return PreviewState.Stopped;
                    }
                }
                else
                {
                    return PreviewState.Stopped;
                }
            }
            set
            {
                // no op
            }

        }

        PreviewState IMediaPreviewPlayer.PreviewState
        {
            get
            {
                return this.PreviewState;
            }
        }

        public event EventHandler PreviewStateChanged;

        void OnPreviewStateChanged(EventArgs e)
        {
            if (this.PreviewStateChanged != null)
            {
                this.PreviewStateChanged(this, e);
            }
        }

        #endregion

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

        #region Component Designer generated code

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.panelPlaybar = new System.Windows.Forms.Panel();
            this.mediaPlaybar = new Zaldaren.Media.Forms.MediaPlaybar();
            this.labelAudio = new System.Windows.Forms.Label();
            this.panelPlaybar.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.mediaPlaybar)).BeginInit();
            this.SuspendLayout();
            // 
            // panelPlaybar
            // 
            this.panelPlaybar.Controls.Add(this.mediaPlaybar);
            this.panelPlaybar.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.panelPlaybar.Location = new System.Drawing.Point(0, 500);
            this.panelPlaybar.Name = "panelPlaybar";
            this.panelPlaybar.Padding = new System.Windows.Forms.Padding(23, 0, 23, 0);
            this.panelPlaybar.Size = new System.Drawing.Size(542, 20);
            this.panelPlaybar.TabIndex = 0;
            // 
            // mediaPlaybar
            // 
            this.mediaPlaybar.Dock = System.Windows.Forms.DockStyle.Top;
            this.mediaPlaybar.FlatAppearance.BorderSize = 0;
            this.mediaPlaybar.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.mediaPlaybar.Location = new System.Drawing.Point(23, 0);
            this.mediaPlaybar.Maximum = ((long)(100));
            this.mediaPlaybar.Minimum = ((long)(0));
            this.mediaPlaybar.Name = "mediaPlaybar";
            this.mediaPlaybar.SeekValue = ((long)(-1));
            this.mediaPlaybar.Size = new System.Drawing.Size(496, 18);
            this.mediaPlaybar.TabIndex = 0;
            this.mediaPlaybar.UseVisualStyleBackColor = true;
            this.mediaPlaybar.Value = ((long)(0));
            this.mediaPlaybar.ValueChanged += new System.EventHandler(this.mediaPlaybar_ValueChanged);
            this.mediaPlaybar.Scroll += new System.EventHandler(this.mediaPlaybar_Scroll);
            this.mediaPlaybar.MouseDown += new System.Windows.Forms.MouseEventHandler(this.mediaPlaybar_MouseDown);
            this.mediaPlaybar.MouseUp += new System.Windows.Forms.MouseEventHandler(this.mediaPlaybar_MouseUp);
            // 
            // labelAudio
            // 
            this.labelAudio.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelAudio.Font = new System.Drawing.Font("Microsoft Sans Serif", 24F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.labelAudio.Location = new System.Drawing.Point(0, 0);
            this.labelAudio.Name = "labelAudio";
            this.labelAudio.Size = new System.Drawing.Size(542, 500);
            this.labelAudio.TabIndex = 1;
            this.labelAudio.Text = "0:00/-0:00";
            this.labelAudio.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // AudioPreview
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            this.BackColor = System.Drawing.Color.White;
            this.Controls.Add(this.labelAudio);
            this.Controls.Add(this.panelPlaybar);
            this.Name = "AudioPreview";
            this.Size = new System.Drawing.Size(542, 520);
            this.panelPlaybar.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.mediaPlaybar)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion Component Designer generated code
    }
}
