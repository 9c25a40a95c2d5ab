/*
 * Shows a media preview in a Windows Forms control. Ordinary video files play through a lazily
 * created MediaVideo child, while Flash movies, FLV files and web embeds play through a lazily
 * created MediaShockwave child, and a playbar docked at the bottom serves the seekable types. Show
 * sorts the metadata into one of four VideoType values, tears down whichever child the other path
 * used, loads the file, records the movie size and lets PerformResize fit the child into the
 * client area. For the Flash-hosted types, a 100 ms timer polls the player's duration and play
 * head through GetVariable and reconciles the playbar with pending seeks, while playbar scroll and
 * mouse-up events send pause and seek commands through SetVariable. The timer, seek, play, pause,
 * stop and state code take _flashlock around their use of the flash control, and state changes are
 * announced on PreviewStateChanged.
 */
namespace Zaldaren.Media.Plugin
{
    using System;
    using System.ComponentModel;
    using System.Drawing;
    using System.Globalization;
    using System.IO;
    using System.Threading;
    using System.Timers;
    using System.Windows.Forms;
    using Zaldaren.Media.Data;
    using Zaldaren.Media.Forms;
    using Zaldaren.SwfSource;
    using Zaldaren.Video.UI;
    using Environment = Zaldaren.Environment;
    using Timer = System.Timers.Timer;

    /// <summary>
    /// Represents a Video Preview.
    /// </summary>
    public sealed class VideoPreview : PluginPreview, IMediaVideoPlayer, IMediaPreviewPlayer
    {
        /// <summary>
        /// Chosen by Show for each file; it decides which child control, which playbar logic and
        /// which state source the other members use.
        /// </summary>
        private VideoType videotype;

        /// <summary>
        /// Scaling mode applied by ResizeMovie; a change re-runs the layout at once.
        /// </summary>
        private VideoSize videosize;

        /// <summary>
        /// MediaVideo child for ordinary video files; null until the Video getter first runs.
        /// </summary>
        private MediaVideo video;

        /// <summary>
        /// Created once by StartTimer and reused; restarted for each file and stopped when playback
        /// pauses, ends or stops.
        /// </summary>
        private Timer timer;

        /// <summary>
        /// Target position of a pending Flash-side seek, or -1 when no seek is pending; OnTimer
        /// pins the playbar to it until the player reaches it.
        /// </summary>
        private long seektime = -1;

        /// <summary>
        /// True when the pending seek goes past the play head, false when it goes back; this
        /// selects which reconciliation branch OnTimer runs.
        /// </summary>
        private bool seekforward = true;

        /// <summary>
        /// During a backward seek, set once the reported play head has dropped to the target, so
        /// that a later rise above the target ends the seek.
        /// </summary>
        private bool passedseek;

        /// <summary>
        /// True while mediaPlaybar_Scroll is pushing a position to a player, so that the timer and
        /// video position events leave the playbar alone meanwhile.
        /// </summary>
        private bool updatingtime;

        /// <summary>
        /// Shockwave child for the Flash, FLV and YouTube types; set to null whenever it is
        /// disposed.
        /// </summary>
        private MediaShockwave flash;

        /// <summary>
        /// Natural size of the loaded movie; Size.Empty means there is nothing to lay out yet.
        /// </summary>
        private Size moviesize = Size.Empty;

        /// <summary>
        /// Monitor used around creating, reading, seeking and disposing the flash control; Monitor
        /// is re-entrant, so nested calls such as Play reaching StartTimer do not block.
        /// </summary>
        private readonly object _flashlock = new object();

        /// <summary>
        /// Stored state, read back only for the YouTube and Flv types; the other types derive their
        /// state from their player.
        /// </summary>
        private PreviewState previewstate = PreviewState.Stopped;

        /// <summary>
        /// Backing delegate for PreviewStateChanged, updated with a compare-exchange loop in the
        /// event accessors.
        /// </summary>
        private EventHandler previewStateChanged;

        /// <summary>
        /// Constructs a Video Preview.
        /// <seealso cref="VideoPreview"/>
        /// </summary>
        public VideoPreview()
        {
            this.InitializeComponent();
            // Makes a resize repaint the whole control, so the drop shadow drawn in
            // OnPaintBackground follows the child's new bounds.
            this.ResizeRedraw = true;
        }

        /// <summary>
        /// Gets or sets the size of the video.
        /// <seealso cref="VideoSize"/>
        /// </summary>
        /// <value>The size of the video.</value>
        public VideoSize VideoSize
        {
            get
            {
                return this.videosize;
            }

            set
            {
                // Re-laying out only on a real change avoids needless invalidation when the same
                // mode is set again.
                if (this.videosize != value)
                {
                    this.videosize = value;

                    this.PerformResize();
                }
            }
        }

        private Size MovieSize
        {
            get
            {
                return this.moviesize;
            }

            set
            {
                if (this.moviesize != value)
                {
                    this.moviesize = value;

                    // An empty size is ignored, so clearing it in Show does not move the children.
                    // Show clears it first so that the next non-empty value always differs and
                    // always triggers a resize, even when it equals the previous file's size.
                    if (!this.moviesize.IsEmpty)
                    {
                        this.PerformResize();
                    }
                }
            }
        }

        /// <summary>
        /// Paints the background of the control.
        /// </summary>
        /// <param name="e">A <see cref="T:System.Windows.Forms.PaintEventArgs"></see> that contains the event data.</param>
        protected override void OnPaintBackground(PaintEventArgs e)
        {
            base.OnPaintBackground(e);

            var rectangleShadow = Rectangle.Empty;
            // The shadow follows the video child for the Video type and the flash child for the
            // rest; with no child, the rectangle stays empty and no shadow is drawn.
            if (this.videotype == VideoType.Video)
            {
                if (this.video != null)
                {
                    rectangleShadow = this.video.Bounds;
                }
            }
            else
            {
                if (this.flash != null)
                {
                    rectangleShadow = this.flash.Bounds;
                }
            }

            if (!rectangleShadow.IsEmpty)
            {
                Zaldaren.Media.Forms.ControlPaint.DrawShadow(e.Graphics, rectangleShadow);
            }
        }

        #region Video

        private MediaVideo Video
        {
            get
            {
                // The control is built on first use, parented to this preview and kept hidden
                // until Show opens a file in it; its events are hooked up only once here.
                if (this.video == null)
                {
                    this.video = new MediaVideo();
                    this.video.BorderStyle = BorderStyle.None;
                    this.video.Parent = this;

                    // The subscriptions go through the IVideoPlayer view of the same object, which
                    // is how the rest of the class drives playback.
                    this.VideoPlayer.PlaybackStateChanged += this.video_PlaybackStateChanged;
                    this.VideoPlayer.EndOfVideoReached += this.video_EndOfVideoReached;
                    this.VideoPlayer.CurrentPositionChanged += this.video_CurrentPositionChanged;

                    this.video.Hide();
                }

                return this.video;
            }
        }

        private IVideoPlayer VideoPlayer
        {
            get
            {
                // Returns the field without creating the control, so callers that must not create
                // it check the result for null.
                return this.video;
            }
        }

        private void video_PlaybackStateChanged(object sender, PlaybackStateEventArgs e)
        {
            this.OnPreviewStateChanged(e);
        }

        private void video_EndOfVideoReached(object sender, EventArgs e)
        {
            // Rewinds both the player and the playbar to the start at the end of the video, unless
            // the user is scrolling or dragging the playbar.
            if (!this.updatingtime && !this.mediaPlaybar.Dragging && this.VideoPlayer != null)
            {
                this.VideoPlayer.CurrentTimePosition = 0;
                this.mediaPlaybar.Value = 0;
            }
        }

        private void video_CurrentPositionChanged(object sender, VideoPositionEventArgs e)
        {
            // Position updates reach the playbar only while the player is playing and the user is
            // not moving the thumb; otherwise a late event would snap the thumb back.
            if (!this.updatingtime && !this.mediaPlaybar.Dragging && this.VideoPlayer.PlaybackState == PlaybackState.Playing)
            {
                this.mediaPlaybar.Value = e.TimePosition;
            }
        }
        #endregion

        #region Time

        private void StartTimer()
        {
            // Stopping first makes StartTimer safe to call when the timer is already running.
            this.StopTimer();

            if (this.timer == null)
            {
                this.timer = new Timer();
                // Polls every 100 ms; AutoReset keeps it firing until StopTimer is called.
                this.timer.Interval = 100d;
                this.timer.AutoReset = true;
                this.timer.Elapsed += this.OnTimer;
            }

            this.timer.Start();
        }

        private void StopTimer()
        {
            if (this.timer != null)
            {
                this.timer.Stop();
            }
        }

        private void OnTimer(object source, ElapsedEventArgs e)
        {
            if (this.flash == null)
            {
                this.StopTimer();
            }
            else
            {
                // Elapsed fires on a thread-pool thread, so the handler calls itself again on the
                // UI thread through Invoke before touching the playbar or the ActiveX control.
                if (this.InvokeRequired)
                {
                    this.Invoke(new ElapsedEventHandler(this.OnTimer), new object[] { source, e });
                }
                else
                {
                    var acquired = false;
                    try
                    {
                        Monitor.Enter(this._flashlock, ref acquired);
                        if (this.videotype == VideoType.YouTube || this.videotype == VideoType.Flv)
                        {
                            if (!this.updatingtime && !this.mediaPlaybar.Dragging)
                            {
                                // Duration and play head are read back as invariant-culture text
                                // and cut to whole units; a duration below 1 still sets the
                                // playbar maximum to 1, so the range is never empty.
                                float gduration = float.Parse(this.flash.GetVariable("g_nDuration"), CultureInfo.InvariantCulture);
                                var duration = (long)gduration;
                                this.mediaPlaybar.Maximum = duration < 1 ? 1 : duration;

                                float gtime = float.Parse(this.flash.GetVariable("g_nPlayHeadTime"), CultureInfo.InvariantCulture);
                                long time = (long)gtime;
                                // Reconciles the polled position with a pending seek, so the thumb
                                // stays on the target until the player gets there. Forward from 10
                                // to 50: a reading of 12 sets SeekValue 12 and Value 50, and a
                                // reading of 50 clears the seek.
                                if (this.seektime > -1)
                                {
                                    if (this.seekforward)
                                    {
                                        if (time < this.seektime)
                                        {
                                            this.mediaPlaybar.SeekValue = time;
                                            time = this.seektime;
                                        }
                                        else
                                        {
                                            this.ClearSeek();
                                        }
                                    }
                                    else if (!this.seekforward)
                                    {
                                        // Backward from 80 to 30: a reading of 80 keeps Value at
                                        // 30, a reading of 30 sets passedseek and SeekValue 30,
                                        // and a later reading of 31 clears the seek and shows 31.
                                        if (time > this.seektime)
                                        {
                                            if (this.passedseek)
                                            {
                                                this.passedseek = false;
                                                this.ClearSeek();
                                            }
                                            else
                                            {
                                                time = this.seektime;
                                            }
                                        }
                                        else if (time <= this.seektime)
                                        {
                                            this.passedseek = true;
                                            this.mediaPlaybar.SeekValue = time;
                                            time = this.seektime;
                                        }
                                        else
                                        {
                                            if (this.passedseek)
                                            {
                                                this.ClearSeek();
                                            }
                                        }
                                    }
                                }

                                this.mediaPlaybar.Value = time;
                                // Reaching the end pauses the movie, seeks it and the playbar back
                                // to 0, stops polling and reports Stopped; a duration of 0 never
                                // ends playback here.
                                if ((duration > 0) && (time >= duration))
                                {
                                    this.StopTimer();

                                    this.flash.SetVariable("pause_str", "true");

                                    this.mediaPlaybar.Value = 0;

                                    this.flash.SetVariable("seek_str", "0");

                                    this.PreviewState = PreviewState.Stopped;
                                    this.OnPreviewStateChanged(EventArgs.Empty);
                                }
                            }
                        }
                        else
                        {
                            // Plain Flash movies expose no duration, so polling only watches for
                            // the movie to stop and then reports the state change.
                            if (!this.flash.Playing)
                            {
                                this.StopTimer();
                                this.OnPreviewStateChanged(EventArgs.Empty);
                            }
                        }
                    }
                    finally
                    {
                        if (acquired)
                        {
                            Monitor.Exit(this._flashlock);
                        }
                    }
                }
            }
        }

        private void ClearSeek()
        {
            // Resets both the seek target and the playbar's seek marker, so neither reconciliation
            // branch in OnTimer runs until the next seek.
            this.seektime = -1;
            this.mediaPlaybar.SeekValue = -1;
        }
        #endregion

        #region MediaPlaybar

        private void mediaPlaybar_Scroll(object sender, EventArgs e)
        {
            // The flag stays set for the whole call, and the finally block clears it even if
            // parsing or a player call throws.
            this.updatingtime = true;
            try
            {
                if (this.videotype == VideoType.Video)
                {
                    if (this.VideoPlayer != null)
                    {
                            // For ordinary video, the new position is written straight to the
                            // player.
                            this.VideoPlayer.CurrentTimePosition = this.mediaPlaybar.Value;
                    }
                }
                else if (this.videotype == VideoType.YouTube || this.videotype == VideoType.Flv)
                {
                    var acquired = false;
                    try
                    {
                        Monitor.Enter(this._flashlock, ref acquired);
                        var tmp = this.flash;
                        if (tmp != null)
                        {
                            // Polling stops and the movie pauses before the seek is issued, so the
                            // timer cannot overwrite the playbar mid-seek.
                            this.StopTimer();

                            tmp.SetVariable("pause_str", "true");

                            this.seektime = this.mediaPlaybar.Value;

                            // need to verify direction
                            float gcurrenttime = float.Parse(tmp.GetVariable("g_nPlayHeadTime"), CultureInfo.InvariantCulture);
                            // Direction compares the target with the truncated play head, e.g.
                            // target 40 against head 12.7 gives forward. A forward seek marks
                            // SeekValue at the current head, while a backward one marks it at the
                            // target.
                            this.seekforward = (this.seektime > (long)gcurrenttime);
                            tmp.SetVariable("seek_str", this.seektime.ToString());
                            if (this.seekforward)
                            {
                                this.mediaPlaybar.SeekValue = (long)gcurrenttime;
                            }
                            else
                            {
                                this.mediaPlaybar.SeekValue = this.seektime;
                            }

                            // Playback and polling resume only when the stored state says Playing,
                            // so a seek while paused leaves the movie paused at the new position.
                            if (this.PreviewState == PreviewState.Playing)
                            {
                                tmp.SetVariable("pause_str", "false");
                                this.StartTimer();
                            }
                        }
                    }
                    finally
                    {
                        if (acquired)
                        {
                            Monitor.Exit(this._flashlock);
                        }
                    }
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
            // Repeats the seek logic of mediaPlaybar_Scroll on release, but without setting
            // updatingtime.
            if (this.videotype == VideoType.Video)
            {
                if (this.VideoPlayer != null)
                {
                    // After the video position is set, the method returns; if no video player
                    // exists yet, it falls through and does nothing.
                    this.VideoPlayer.CurrentTimePosition = this.mediaPlaybar.Value;
                    return;
                }
            }
            else if (this.videotype == VideoType.YouTube || this.videotype == VideoType.Flv)
            {
                var acquired = false;
                try
                {
                    Monitor.Enter(this._flashlock, ref acquired);
                    var tmp = this.flash;
                    if (tmp != null)
                    {
                        this.StopTimer();

                        tmp.SetVariable("pause_str", "true");

                        this.seektime = this.mediaPlaybar.Value;

                        // need to verify direction
                        float gcurrenttime = float.Parse(tmp.GetVariable("g_nPlayHeadTime"), CultureInfo.InvariantCulture);
                        // Recomputes the direction from the play head as it is at release time,
                        // and sends the same pause, seek and optional resume commands as a scroll
                        // does.
                        this.seekforward = (this.seektime > (long)gcurrenttime);
                        tmp.SetVariable("seek_str", this.seektime.ToString());
                        if (this.seekforward)
                        {
                            this.mediaPlaybar.SeekValue = (long)gcurrenttime;
                        }
                        else
                        {
                            this.mediaPlaybar.SeekValue = this.seektime;
                        }

                        if (this.PreviewState == PreviewState.Playing)
                        {
                            tmp.SetVariable("pause_str", "false");
                            this.StartTimer();
                        }
                    }
                }
                finally
                {
                    if (acquired)
                    {
                        Monitor.Exit(this._flashlock);
                    }
                }
            }
        }

        private void mediaPlaybar_KeyDown(object sender, KeyEventArgs e)
        {
        }

        private void mediaPlaybar_KeyUp(object sender, KeyEventArgs e)
        {
        }
        #endregion

        #region Flash

        private MediaShockwave Flash
        {
            get
            {
                MediaShockwave result;
                var acquired = false;
                try
                {
                    Monitor.Enter(this._flashlock, ref acquired);

                    // Creation happens under the lock, so the timer and the seek handlers never
                    // see a half-built control. BeginInit and EndInit bracket the parenting, as
                    // ISupportInitialize requires.
                    if (this.flash == null)
                    {
                        this.flash = new MediaShockwave();
                        this.flash.BeginInit();
                        this.flash.Parent = this;
                        // Placed behind sibling controls in the z-order and kept hidden until Show
                        // has loaded a movie into it.
                        this.flash.SendToBack();
                        this.flash.EndInit();
                        this.flash.OnReadyStateChange +=
                            this.flash_OnReadyStateChange;
                        this.flash.OnProgress += this.flash_OnProgress;
                        this.flash.FSCommand += this.flash_FSCommand;

                        this.flash.Hide();
                    }

                    result = this.flash;
                }
                finally
                {
                    if (acquired)
                    {
                        Monitor.Exit(this._flashlock);
                    }
                }

                return result;
            }
        }

        private void flash_FSCommand(
            object sender, AxShockwaveFlashObjects._IShockwaveFlashEvents_FSCommandEvent e)
        {
        }

        private void flash_OnProgress(
            object sender, AxShockwaveFlashObjects._IShockwaveFlashEvents_OnProgressEvent e)
        {
        }

        private void flash_OnReadyStateChange(
            object sender, AxShockwaveFlashObjects._IShockwaveFlashEvents_OnReadyStateChangeEvent e)
        {
            // Any ready-state change is passed on as a preview-state change, so the owner re-reads
            // PreviewState.
            this.OnPreviewStateChanged(EventArgs.Empty);
        }

        /// <summary>
        /// Returns the movie rectangle centred in bounds. With fill set, or when the movie is
        /// larger than bounds, the movie is scaled by the smaller of the two axis ratios so that it
        /// keeps its aspect ratio; a smaller movie without fill keeps its own size.
        /// </summary>
        private static Rectangle ShrinkMovieToFit(Rectangle bounds, Size movieSize, bool fill)
        {
            RectangleF movie = new Rectangle(0, 0, movieSize.Width, movieSize.Height);
            var center = new RectangleF(bounds.Left + (bounds.Width - movie.Width) / 2,
                                        bounds.Top + (bounds.Height - movie.Height) / 2,
                                        movie.Width,
                                        movie.Height);

            // Bounds (15,15,500,300) with a 1000x400 movie: scale = min(0.5, 0.75) = 0.5, giving
            // 500x200 at (15,65). A 320x240 movie without fill is only centred, at (105,45).
            if (fill || ((movie.Width > bounds.Width) || (movie.Height > bounds.Height)))
            {
                var sizeMovie = (SizeF)movieSize;
                var scale = Math.Min(bounds.Width / sizeMovie.Width, bounds.Height / sizeMovie.Height);
                sizeMovie.Width *= scale;
                sizeMovie.Height *= scale;

                var width = sizeMovie.Width;
                var height = sizeMovie.Height;
                center = new RectangleF(
                    bounds.Left + (bounds.Width - width) / 2,
                    bounds.Top + (bounds.Height - height) / 2,
                    width, height);
            }
            return Rectangle.Round(center);
        }

        private void ResizeMovie(Control control)
        {
            if (control != null)
            {
                // With no movie size yet, the control keeps its current bounds.
                if (!this.MovieSize.IsEmpty)
                {
                    const int Margin = 15;
                    var bounds = this.ClientRectangle;
                    // A 542x520 client area becomes (15,15,512,490) after the 15-pixel inset.
                    bounds.Inflate(-Margin, -Margin);

                    if (this.videotype == VideoType.Video || this.videotype == VideoType.YouTube || this.videotype == VideoType.Flv)
                    {
                        // The three types that show the playbar lose a further 21 pixels of
                        // height, e.g. 490 becomes 469.
                        bounds.Height -= 21;
                    }

                    var size = this.MovieSize;
                    switch (this.VideoSize)
                    {
                        case VideoSize.FitToWindow:
                            bounds = ShrinkMovieToFit(bounds, size, true);
                            break;

                        case VideoSize.Normal:
                            bounds = ShrinkMovieToFit(bounds, size, false);
                            break;

                        // Double size passes twice the movie size through the same no-fill rule,
                        // so the doubled movie is still shrunk to fit when it would overflow.
                        case VideoSize.DoubleSize:
                            bounds = ShrinkMovieToFit(
                                bounds, new Size(size.Width * 2, size.Height * 2), false);
                            break;
                    }

                    control.Bounds = bounds;
                }
            }
        }

        #endregion

        #region Resize

        /// <summary>
        /// Resizes the control.
        /// </summary>
        /// <param name="e">An <see cref="T:System.EventArgs"></see> that contains the event data.</param>
        protected override void OnResize(EventArgs e)
        {
            base.OnResize(e);

            this.PerformResize();
        }

        private void PerformResize()
        {
            // Only children that already exist are laid out; the call never creates one.
            if (this.video != null)
            {
                this.ResizeMovie(this.video);
            }

            if (this.flash != null)
            {
                this.ResizeMovie(this.flash);
            }

            // Invalidates so that the shadow is repainted around the new bounds.
            this.Invalidate(false);
        }
        #endregion

        /// <summary>
        /// Shows the preview image for the specified meta data.
        /// </summary>
        /// <param name="metaData">The <see cref="T:Zaldaren.Media.Data.IMetadata">meta data</see> object containing information about the media resource.</param>
        /// <remarks>
        /// <para>When implemented in a derived class, shows the preview image for the specified meta data.</para>
        /// </remarks>
        /// <seealso cref="T:Zaldaren.Media.Data.IMetadata"/>
        protected override void Show(IMetadata metaData)
        {
            // Metadata from a video plugin that is also web metadata becomes YouTube. Other
            // video-plugin files are typed by extension: ".mp4" gives Video, ".flv" gives Flv, and
            // ".swf" or no extension gives Flash. Non-video plugins always give Flash.
            var video = metaData.Plugin is IVideoPlugin;

            var swfexternal = video && metaData is IWebMetadata;

            var flv = false;
            if (swfexternal)
            {
                video = false;
            }

            if (video && !swfexternal)
            {
                var extension = Path.GetExtension(metaData.FullName).ToLower();
                video = !string.IsNullOrEmpty(extension) && extension != ".flv" && extension != ".swf";
                flv = !video && extension == ".flv";
            }

            // Clearing the size and stopping polling before anything loads keeps the old file's
            // layout and timer from acting on the new one.
            this.MovieSize = Size.Empty;
            this.StopTimer();

            this.videotype = swfexternal ? VideoType.YouTube : (video ? VideoType.Video : (flv ? VideoType.Flv : VideoType.Flash));

            // The playbar is shown and reset only for the seekable types; plain Flash hides it.
            if (this.videotype == VideoType.Video || this.videotype == VideoType.YouTube || this.videotype == VideoType.Flv)
            {
                this.panelPlaybar.Show();
                this.mediaPlaybar.Value = 0;
            }
            else
            {
                this.panelPlaybar.Hide();
            }

            if (video)
            {
                // Touching the Video property creates the child if needed. Closing first releases
                // any previous file before the new one is opened.
                var tmp = this.Video;
                this.VideoPlayer.Close();
                // On a successful open, the playbar range becomes the video duration, and the new
                // dimensions trigger a resize before the child is shown. On failure, the child
                // stays hidden.
                if (this.VideoPlayer.Open(metaData.FullName))
                {
                    this.mediaPlaybar.Value = 0;
                    this.mediaPlaybar.Maximum = this.VideoPlayer.Duration;

                    this.MovieSize = this.VideoPlayer.Dimensions;

                    this.VideoPlayer.Play();

                    tmp.Show();
                }

                // Clean up
                var acquired = false;
                try
                {
                    Monitor.Enter(this._flashlock, ref acquired);
                    if (this.flash != null)
                    {
                        this.flash.Stop();
                        this.flash.Dispose();
                        this.flash = null;
                    }
                }
                finally
                {
                    if (acquired)
                    {
                        Monitor.Exit(this._flashlock);
                    }
                }
            }
            else
            {
                // Clean up
                if (this.video != null)
                {
                    // The video child is closed and hidden but kept for reuse by a later video
                    // file.
                    this.VideoPlayer.Close();
                    this.video.Hide();
                }

                // The old flash control is set aside and the field cleared, so the Flash getter
                // builds a fresh control; the old one is disposed only after the new one is
                // showing.
                var oldFlash = this.flash;
                this.flash = null;

                // Show
                var tmp = this.Flash;

                var flashVars = string.Empty;

                var fileName = metaData.FullName;

                var webMetaData = metaData as IWebMetadata;
                if (webMetaData != null)
                {
                    fileName = webMetaData.Uri.ToString();

                    if (swfexternal)
                    {
                        // The video id is the last segment of the embed URI, cut at the first "&".
                        // For example, "abc123&hl=en" becomes "abc123". It is passed to the shared
                        // preview movie through FlashVars, sized from the embed size.
                        string vid = webMetaData.EmbedUri.Segments[webMetaData.EmbedUri.Segments.Length - 1];
                        int start = 0;
                        int end = vid.IndexOf("&");
                        vid = vid.Substring(start, end == -1 ? vid.Length : end);
                        flashVars = "vMedia=" + vid + "&vAutoPlay=true&vType=youtube";
                        fileName = Path.Combine(Environment.GetFolderPath(System.Environment.SpecialFolder.CommonProgramFiles), @"Zaldaren\Searches\Plugins\YouTubePreview.swf");
                        this.MovieSize = webMetaData.EmbedSize;
                    }
                    else if (flv)
                    {
                        // FLV files load the same shared preview movie with the file name in
                        // FlashVars. Their size comes from the metadata, not from an SWF header.
                        flashVars = "vMedia=" + fileName + "&vAutoPlay=true&vType=flv";
                        this.MovieSize = metaData.Dimensions;
                        fileName = Path.Combine(Environment.GetFolderPath(System.Environment.SpecialFolder.CommonProgramFiles), @"Zaldaren\Searches\Plugins\YouTubePreview.swf");
                    }
                }
                else if (flv)
                {
                    flashVars = "vMedia=" + fileName + "&vAutoPlay=true&vType=flv";
                    this.MovieSize = metaData.Dimensions;
                    fileName = Path.Combine(Environment.GetFolderPath(System.Environment.SpecialFolder.CommonProgramFiles), @"Zaldaren\Searches\Plugins\YouTubePreview.swf");
                }
                else
                {
                    // Any other movie is loaded directly, and its size is read from its own SWF
                    // header.
                    this.MovieSize = GetMovieSize(fileName);
                }

                // The new control is stopped, its Movie reset and its FlashVars set before the
                // chosen file is loaded and played.
                tmp.Stop();
                this.flash.Movie = "#0";
                tmp.FlashVars = flashVars;
                tmp.LoadMovie(0, fileName);
                tmp.Play();

                tmp.Show();

                // Only YouTube and Flv keep their state in previewstate; plain Flash reports
                // flash.Playing instead, so it needs no stored value.
                if (swfexternal || flv)
                {
                    this.PreviewState = PreviewState.Playing;
                }

                // Clean up
                this.ClearSeek();
                this.StartTimer();

                // The previous control is released only now, after the new one has replaced it on
                // screen.
                if (oldFlash != null)
                {
                    oldFlash.Stop();
                    oldFlash.Dispose();
                    oldFlash = null;
                }
            }

            this.Invalidate(false);  // Need to catch case when there is no movie
        }

        #region Size

        /// <summary>
        /// Reads the frame size from the file's SWF header and divides each dimension by 20, e.g.
        /// 11000 x 8000 gives 550 x 400.
        /// </summary>
        private static Size GetMovieSize(string fileName)
        {
            // Figure out the movie size
            var header = SwfHeader.FromFile(fileName);
            var frameSize = header.FrameSize;
            var size = frameSize.Size;
            return new Size(size.Width / 20, header.FrameSize.Size.Height / 20);
        }
        #endregion

        #region Stop

        /// <summary>
        /// Stops the preview.
        /// </summary>
        /// <remarks>
        /// <para>When implemented in a derived class, stops the preview.</para>
        /// </remarks>
        protected override void Stop()
        {
            // Stops polling first, so the timer does not query a control that is about to be
            // disposed.
            this.StopTimer();

            if (this.VideoPlayer != null)
            {
                this.VideoPlayer.Stop();
                this.VideoPlayer.Close();
            }

            // Clean up
            var acquired = false;
            try
            {
                Monitor.Enter(this._flashlock, ref acquired);
                if (this.flash != null)
                {
                    // Setting Stopped before disposal raises PreviewStateChanged if the stored
                    // state was different.
                    this.PreviewState = PreviewState.Stopped;

                    this.flash.Stop();
                    this.flash.Dispose();
                    this.flash = null;
                }
            }
            finally
            {
                if (acquired)
                {
                    Monitor.Exit(this._flashlock);
                }
            }
        }
        #endregion

        private void Play()
        {
            if (this.videotype == VideoType.Video)
            {
                // Acts only on a visible child, i.e. one that Show has loaded successfully;
                // otherwise the call does nothing.
                if (this.video != null && this.video.Visible)
                {
                    this.VideoPlayer.Play();
                    return;
                }
            }
            else
            {
                var acquired = false;
                try
                {
                    Monitor.Enter(this._flashlock, ref acquired);
                    if (this.flash != null && this.flash.Visible)
                    {
                        // Any pending seek is dropped, so that OnTimer shows the real play head
                        // again.
                        this.ClearSeek();

                        this.flash.Play();
                        if (this.videotype == VideoType.YouTube || this.videotype == VideoType.Flv)
                        {
                            // YouTube and Flv are resumed through the pause_str variable and
                            // record Playing. Polling restarts for all Flash-hosted types.
                            this.flash.SetVariable("pause_str", "false");
                            this.PreviewState = PreviewState.Playing;
                        }

                        this.StartTimer();

                        this.OnPreviewStateChanged(EventArgs.Empty);
                    }
                }
                finally
                {
                    if (acquired)
                    {
                        Monitor.Exit(this._flashlock);
                    }
                }
            }
        }

        private void Pause()
        {
            // Mirrors Play: the video player pauses directly, and a visible flash child is paused
            // under the lock.
            if (this.videotype == VideoType.Video)
            {
                if (this.video != null && this.video.Visible)
                {
                    this.VideoPlayer.Pause();
                    return;
                }
            }
            else
            {
                var acquired = false;
                try
                {
                    Monitor.Enter(this._flashlock, ref acquired);
                    if (this.flash != null && this.flash.Visible)
                    {
                        // For YouTube and Flv, pause_str pauses the player and the stored state
                        // becomes Paused.
                        if (this.videotype == VideoType.YouTube || this.videotype == VideoType.Flv)
                        {
                            this.flash.SetVariable("pause_str", "true");
                            this.PreviewState = PreviewState.Paused;
                        }
                        else
                        {
                            this.flash.Forward();
                        }

                        // Polling stops while paused, and the owner is told to re-read the state.
                        this.StopTimer();

                        this.OnPreviewStateChanged(EventArgs.Empty);
                    }
                }
                finally
                {
                    if (acquired)
                    {
                        Monitor.Exit(this._flashlock);
                    }
                }
            }
        }

        private PreviewState PreviewState
        {
            get
            {
                // The Video type maps the player's playback state: Playing and Paused pass
                // through, and anything else reads as Stopped.
                if (this.videotype == VideoType.Video)
                {
                    if ((this.video != null) && this.video.Visible)
                    {
                        return this.VideoPlayer.PlaybackState == PlaybackState.Playing ? PreviewState.Playing : (this.VideoPlayer.PlaybackState == PlaybackState.Paused ? PreviewState.Paused : PreviewState.Stopped);
                    }
                }
                else
                {
                    var acquired = false;
                    try
                    {
                        Monitor.Enter(this._flashlock, ref acquired);
                        if (this.flash != null && this.flash.Visible)
                        {
                            // YouTube and Flv return the stored state; plain Flash returns Playing
                            // or Stopped from the control's Playing flag.
                            return this.videotype == VideoType.YouTube || this.videotype == VideoType.Flv ? this.previewstate : (this.flash.Playing ? PreviewState.Playing : PreviewState.Stopped);
                        }
                    }
                    finally
                    {
                        if (acquired)
                        {
                            Monitor.Exit(this._flashlock);
                        }
                    }
                }

                // Reached when the active child is missing or hidden, so a preview with nothing
                // loaded reads as Stopped.
                return PreviewState.Stopped;
            }

            set
            {
                // The setter writes only the stored value, and raises the event only when that
                // value actually changes.
                if (this.previewstate != value)
                {
                    this.previewstate = value;
                    this.OnPreviewStateChanged(EventArgs.Empty);
                }
            }
        }

        private void OnPreviewStateChanged(EventArgs e)
        {
            // Handlers attached to the event are invoked with this control as the sender.
            if (this.previewStateChanged != null)
            {
                this.previewStateChanged(this, e);
            }
        }

        /// <summary>
        /// The four ways a file can be previewed, as chosen in Show.
        /// </summary>
        private enum VideoType
        {
            Video,
            Flash,
            YouTube,
            Flv
        }

        #region IMediaZoom Members

        /// <summary>
        /// When overridden in a derived class, gets the IMediaZoom interface that allows the owner to zoom in or out of the preview.
        /// </summary>
        /// <value>The Media Zoom.</value>
        /// <seealso cref="T:Zaldaren.Media.Plugin.IMediaZoom"/>
        public override IMediaZoom MediaZoom
        {
            get
            {
                // Returns the video child and creates it if it does not exist yet, whatever type
                // is currently shown.
                return this.Video;
            }
        }

        #endregion

        #region IMediaPreviewPlayer Members

        void IMediaPreviewPlayer.Play()
        {
            this.Play();
        }

        void IMediaPreviewPlayer.Pause()
        {
            this.Pause();
        }

        string IMediaPreviewPlayer.Text
        {
            get
            {
                // Fixed display text for this player.
                return "Video";
            }
        }

        PreviewState IMediaPreviewPlayer.PreviewState
        {
            get
            {
                return this.PreviewState;
            }
        }

        /// <summary>
        /// Occurs when the preview state changes.
        /// <seealso cref="PreviewState"/>
        /// </summary>
        public event EventHandler PreviewStateChanged
        {
            add
            {
                EventHandler handler2;
                var handler = this.previewStateChanged;

                // Lock-free add: the delegate is combined with the snapshot and swapped in only if
                // the field still holds that snapshot; otherwise the loop retries with the newer
                // value.
                do
                {
                    handler2 = handler;

                    EventHandler handler3 = (EventHandler)Delegate.Combine(handler2, value);

                    handler = Interlocked.CompareExchange(ref this.previewStateChanged, handler3, handler2);
                }
                while (handler != handler2);
            }
            remove
            {
                EventHandler handler2;
                var handler = this.previewStateChanged;

                // Lock-free remove, retried the same way whenever another thread changed the field
                // between the read and the swap.
                do
                {
                    handler2 = handler;

                    var handler3 = (EventHandler)Delegate.Remove(handler2, value);

                    handler = Interlocked.CompareExchange(ref this.previewStateChanged, handler3, handler2);
                }
                while (handler != handler2);
            }
        }
        #endregion

        #region Dispose

        /// <summary>
        /// Releases the unmanaged resources used by the <see cref="T:System.Windows.Forms.Control"></see> and its child controls and optionally releases the managed resources.
        /// </summary>
        /// <param name="disposing">true to release both managed and unmanaged resources; false to release only unmanaged resources.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }
            // The timer is not a child control, so it is disposed here explicitly.
            if (disposing && (this.timer != null))
            {
                this.timer.Dispose();
            }
            base.Dispose(disposing);
        }
        #endregion

        #region InitializeComponent

        /// <summary>
        /// Builds the playbar panel docked at the bottom, with the playbar docked at its top, and
        /// wires the playbar's key, mouse and scroll events to the handlers above.
        /// </summary>
        private void InitializeComponent()
        {
            this.panelPlaybar = new System.Windows.Forms.Panel();
            this.mediaPlaybar = new Zaldaren.Media.Forms.MediaPlaybar();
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
            this.mediaPlaybar.Size = new System.Drawing.Size(496, 18);
            this.mediaPlaybar.TabIndex = 0;
            this.mediaPlaybar.UseVisualStyleBackColor = true;
            this.mediaPlaybar.Value = ((long)(0));
            this.mediaPlaybar.KeyDown += new System.Windows.Forms.KeyEventHandler(this.mediaPlaybar_KeyDown);
            this.mediaPlaybar.MouseDown += new System.Windows.Forms.MouseEventHandler(this.mediaPlaybar_MouseDown);
            this.mediaPlaybar.MouseUp += new System.Windows.Forms.MouseEventHandler(this.mediaPlaybar_MouseUp);
            this.mediaPlaybar.Scroll += new System.EventHandler(this.mediaPlaybar_Scroll);
            this.mediaPlaybar.KeyUp += new System.Windows.Forms.KeyEventHandler(this.mediaPlaybar_KeyUp);
            // 
            // VideoPreview
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            this.BackColor = System.Drawing.Color.White;
            this.Controls.Add(this.panelPlaybar);
            this.Name = "VideoPreview";
            this.Size = new System.Drawing.Size(542, 520);
            this.panelPlaybar.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.mediaPlaybar)).EndInit();
            this.ResumeLayout(false);

        }

        /// <summary>
        /// Holds the playbar; Show hides it for plain Flash movies.
        /// </summary>
        private System.Windows.Forms.Panel panelPlaybar;
        /// <summary>
        /// Shared position display: it takes the duration as Maximum, the play head as Value and
        /// the pending-seek marker as SeekValue.
        /// </summary>
        private MediaPlaybar mediaPlaybar;

        private System.ComponentModel.IContainer components;
        #endregion
    }
}
