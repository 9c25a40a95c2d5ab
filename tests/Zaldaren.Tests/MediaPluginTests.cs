// Tests of the 001/005/006 media preview plug-ins, through each plug-in's own preview as the host
// shows it. WinForms: run under Xvfb. Every wait pumps messages and gives up after a few seconds.
namespace Zaldaren.Tests
{
    using System;
    using System.Diagnostics;
    using System.Drawing;
    using System.Drawing.Imaging;
    using System.Globalization;
    using System.IO;
    using System.Linq;
    using System.Text;
    using System.Threading;
    using System.Windows.Forms;
    using Xunit;
    using Zaldaren.Media.Data;
    using Zaldaren.Media.Forms;
    using Zaldaren.Media.Plugin;

    /// <summary>
    /// xunit makes a new instance for each test and disposes it afterwards, so each test gets its
    /// own folder, its own form and the WinForms synchronization context set up by the constructor.
    /// </summary>
    public class MediaPluginTests : IDisposable
    {
        /// <summary>
        /// A fresh folder per instance, so the fixed file names the helpers use never clash between
        /// tests; Dispose deletes it with its contents.
        /// </summary>
        private readonly string dir = Path.Combine(Path.GetTempPath(), "mediaplugintests-" + Guid.NewGuid().ToString("N"));
        /// <summary>
        /// Saved before the constructor replaces it and restored in Dispose.
        /// </summary>
        private readonly SynchronizationContext oldContext = SynchronizationContext.Current;
        /// <summary>
        /// Set by Show; a test that disposes the form itself sets this back to null so Dispose
        /// leaves the form alone.
        /// </summary>
        private Form form;

        public MediaPluginTests()
        {
            Directory.CreateDirectory(this.dir);
            // The picture box completes its asynchronous load through the current context.
            SynchronizationContext.SetSynchronizationContext(new WindowsFormsSynchronizationContext());
        }

        /// <summary>
        /// Previews are stopped and given 150 ms of message pumping before the form goes; the
        /// context is restored and the folder removed last, once nothing shown is still using its
        /// files.
        /// </summary>
        public void Dispose()
        {
            if (this.form != null)
            {
                foreach (var preview in this.form.Controls.OfType<PluginPreview>())
                    preview.StopPreview();
                // A condition that is never met turns Pump into a plain wait that keeps window
                // messages flowing.
                Pump(() => false, 150);
                this.form.Dispose();
            }
            SynchronizationContext.SetSynchronizationContext(this.oldContext);
            Directory.Delete(this.dir, true);
        }

        [Fact]
        public void PhotoPreviewLoadsTheFileFittedToTheStage()
        {
            var plugin = new PhotoPlugin();
            string file = this.Picture(1000, 800);
            IMediaZoom zoom = this.Show(plugin, file, new Size(530, 430));
            var box = plugin.PreviewZoom.Controls.OfType<PictureBox>().Single();

            // The image loads asynchronously, so the test waits for the 1000-pixel picture and the
            // fit mode together; while fitting, Zoom reports 0.
            Assert.True(Pump(() => box.Image != null && box.Image.Width == 1000 && zoom.SizeMode == PreviewSizeMode.FitToWindow));
            Assert.Equal(0f, zoom.Zoom);
        }

        [Fact]
        public void PictureSmallerThanTheStageShowsAtActualSize()
        {
            var plugin = new PhotoPlugin();
            // 300x200 is smaller than the 530x430 stage, so no fitting is needed.
            IMediaZoom zoom = this.Show(plugin, this.Picture(300, 200), new Size(530, 430));
            var box = plugin.PreviewZoom.Controls.OfType<PictureBox>().Single();
            Assert.True(Pump(() => box.Image != null && box.Image.Width == 300));
            // A further 100 ms lets the size mode settle after the image arrives, before it is
            // read.
            Pump(() => false, 100);

            Assert.Equal(PreviewSizeMode.ActualSize, zoom.SizeMode);
            // Asking to fit a picture that already fits leaves it at its own size.
            zoom.SizeMode = PreviewSizeMode.FitToWindow;
            Assert.Equal(PreviewSizeMode.ActualSize, zoom.SizeMode);
        }

        [Fact]
        public void ZoomEntersTheZoomedModeAndFittingResetsIt()
        {
            var plugin = new PhotoPlugin();
            IMediaZoom zoom = this.Show(plugin, this.Picture(1000, 800), new Size(530, 430));
            Assert.True(Pump(() => zoom.SizeMode == PreviewSizeMode.FitToWindow));
            int zoomEvents = 0;
            // Counts ZoomChanged to show that a single Zoom assignment raises it exactly once.
            zoom.ZoomChanged += (s, e) => zoomEvents++;

            // Setting Zoom on its own is enough to leave fit mode for Normal.
            zoom.Zoom = 0.5f;
            Assert.Equal(PreviewSizeMode.Normal, zoom.SizeMode);
            Assert.Equal(0.5f, zoom.Zoom);
            Assert.Equal(1, zoomEvents);

            zoom.SizeMode = PreviewSizeMode.FitToWindow;
            Assert.Equal(PreviewSizeMode.FitToWindow, zoom.SizeMode);
            Assert.Equal(0f, zoom.Zoom);

            // Entering the zoomed mode by size mode starts at 0.33 (1.2 times the picture).
            zoom.SizeMode = PreviewSizeMode.Normal;
            Assert.Equal(0.33f, zoom.Zoom);
        }

        [Fact]
        public void VideoPreviewPlaysTheFileAndSizesItsPicture()
        {
            var plugin = new VideoPlugin();
            // A 10-second 320x240 AVI on a 542x520 stage; the preview is playing as soon as it is
            // shown.
            this.Show(plugin, this.Avi(320, 240, 10000), new Size(542, 520));
            var preview = plugin.PreviewZoom;
            // The same preview object is also the player and, below, the video-size control; the
            // test casts it to each interface.
            var player = (IMediaPreviewPlayer)preview;
            var video = preview.Controls.OfType<Zaldaren.Video.UI.VideoPlayer>().Single();
            var bar = Playbar(preview);

            Assert.Equal(PreviewState.Playing, player.PreviewState);
            Assert.True(video.Visible);
            // The bar counts in milliseconds, so its maximum is the 10000 ms duration.
            Assert.Equal(10000, bar.Maximum);
            // 512x469 is left after the margins and the playbar; 4:3 fits as 512x384.
            Assert.Equal(new Size(512, 384), video.Size);
            // A moving bar shows that the playback clock is running and feeding the bar.
            Assert.True(Pump(() => bar.Value > 0));

            // Three quarters of 10000 ms is 7500; the range allows for pixel rounding in Seek and
            // for time played since.
            Seek(bar, 0.75);
            Assert.InRange(video.CurrentTimePosition, 7400, 7900);
            // Playback carries on from the new position rather than jumping back.
            Assert.True(Pump(() => bar.Value > 7500));

            ((IMediaVideoPlayer)preview).VideoSize = VideoSize.Normal;
            // Normal size shows the video at its own 320x240 instead of scaling it to the stage.
            Assert.Equal(new Size(320, 240), video.Size);

            player.Pause();
            Assert.Equal(PreviewState.Paused, player.PreviewState);
        }

        [Fact]
        public void VideoThatCannotBeOpenedStaysHiddenAndStopped()
        {
            var plugin = new VideoPlugin();
            string file = Path.Combine(this.dir, "broken.mp4");
            // The 11 bytes of text are fewer than the 12 the VideoPlayer's header reader needs, so
            // Open fails before any format is tried.
            File.WriteAllText(file, "not a video");
            this.Show(plugin, file, new Size(542, 520));
            var preview = plugin.PreviewZoom;

            Assert.False(preview.Controls.OfType<Zaldaren.Video.UI.VideoPlayer>().Single().Visible);
            Assert.Equal(PreviewState.Stopped, ((IMediaPreviewPlayer)preview).PreviewState);
        }

        [Fact]
        public void FlashPreviewSizesTheMovieFromItsHeaderAndTellsWhenItStops()
        {
            var plugin = new FlashPlugin();
            // 550x400 pixels, 30 frames a second, 3000 frames.
            this.Show(plugin, this.Swf(11000, 8000, 30, 3000), new Size(542, 520));
            var preview = plugin.PreviewZoom;
            var player = (IMediaPreviewPlayer)preview;
            // The control's size comes from the SWF header: 400 × 512 / 550 = 372.4, which becomes
            // 372.
            var flash = preview.Controls.OfType<AxShockwaveFlashObjects.AxShockwaveFlash>().Single();
            int changes = 0;
            // Counts PreviewStateChanged so the test can check the stop is reported exactly once.
            player.PreviewStateChanged += (s, e) => changes++;

            // A Flash movie gets no playbar: its panel is hidden.
            Assert.False(Playbar(preview).Parent.Visible);
            // 512x490 after the margins; 550x400 scales by 512/550.
            Assert.Equal(new Size(512, 372), flash.Size);
            Assert.Equal(PreviewState.Playing, player.PreviewState);
            // The control stops on its own: the preview tells its listeners, once, and reports Stopped.
            flash.Stop();
            // The change may arrive only once messages are processed, so the test pumps until it
            // sees one.
            Assert.True(Pump(() => changes > 0));
            // A further 300 ms gives any second notification time to appear before the count is
            // checked.
            Pump(() => false, 300);
            Assert.Equal(1, changes);
            Assert.Equal(PreviewState.Stopped, player.PreviewState);
        }

        [Fact]
        public void FlvClipReadsItsHostMovieInAnyCultureAndStopsPollingOnceDisposed()
        {
            // The poll timer ticks on pool threads, so the culture is set for every thread.
            var culture = Thread.CurrentThread.CurrentCulture;
            // DefaultThreadCurrentCulture covers pool threads and CurrentCulture the test's own
            // thread; de-DE uses a comma as its decimal separator.
            Thread.CurrentThread.CurrentCulture = CultureInfo.DefaultThreadCurrentCulture = new CultureInfo("de-DE");
            try
            {
                var plugin = new VideoPlugin();
                string file = Path.Combine(this.dir, "clip.flv");
                // Sixteen zero bytes are enough, since the FLV is played through the Flash control
                // and the test sets the host movie's variables directly.
                File.WriteAllBytes(file, new byte[16]);
                this.Show(plugin, file, new Size(542, 520));
                var preview = plugin.PreviewZoom;
                var flash = preview.Controls.OfType<AxShockwaveFlashObjects.AxShockwaveFlash>().Single();
                var bar = Playbar(preview);
                // The host movie reports its seconds with a decimal point.
                flash.SetVariable("g_nDuration", "12.5");
                flash.SetVariable("g_nPlayHeadTime", "3.5");
                // Seconds are shown whole: 3.5 puts the bar at 3 and 12.5 gives a maximum of 12,
                // which a culture-dependent parse under de-DE would not produce from "12.5".
                Assert.True(Pump(() => bar.Value == 3));
                Assert.Equal(12, bar.Maximum);

                // The private poll timer is read by reflection before the form, and the preview
                // with it, is disposed.
                var timer = (System.Timers.Timer)typeof(VideoPreview).GetField("timer", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).GetValue(preview);
                this.form.Dispose();
                // With form set to null, Dispose does not stop the previews or dispose the form a
                // second time.
                this.form = null;
                Assert.False(timer.Enabled);
            }
            finally
            {
                Thread.CurrentThread.CurrentCulture = culture;
                // Null sends new threads back to the system culture.
                CultureInfo.DefaultThreadCurrentCulture = null;
            }
        }

        [Fact]
        public void AudioPreviewPlaysAWavAndPausesIt()
        {
            var plugin = new AudioPlugin();
            this.Show(plugin, this.Wav(3000), new Size(542, 520));
            var preview = plugin.PreviewZoom;
            var player = (IMediaPreviewPlayer)preview;
            var bar = Playbar(preview);
            var label = preview.Controls.OfType<Label>().Single();

            Assert.Equal(PreviewState.Playing, player.PreviewState);
            // Maximum 3000 for the 3000 ms file, and a value above 0 once playing.
            Assert.True(Pump(() => bar.Maximum == 3000 && bar.Value > 0));
            // Elapsed/remaining: elapsed under ten seconds, remaining at most three.
            Assert.Matches(@"^0:0\d/-0:0[0-3]$", label.Text);

            player.Pause();
            Assert.Equal(PreviewState.Paused, player.PreviewState);
            // 150 ms lets any update already on its way land before the paused value is sampled;
            // 300 ms later the bar must not have moved.
            Pump(() => false, 150);
            long paused = bar.Value;
            Pump(() => false, 300);
            Assert.Equal(paused, bar.Value);

            // Play resumes from the paused position, so the bar must go past it.
            player.Play();
            Assert.Equal(PreviewState.Playing, player.PreviewState);
            Assert.True(Pump(() => bar.Value > paused));
        }

        [Fact]
        public void AudioPreviewSeeksWhereTheBarIsReleased()
        {
            var plugin = new AudioPlugin();
            this.Show(plugin, this.Wav(3000), new Size(542, 520));
            var bar = Playbar(plugin.PreviewZoom);
            Assert.True(Pump(() => bar.Value > 0));

            // Three quarters of 3000 ms is 2250: within a second the bar must pass 2200, and
            // releasing it must leave the preview playing.
            Seek(bar, 0.75);
            Assert.True(Pump(() => bar.Value > 2200, 1000));
            Assert.Equal(PreviewState.Playing, ((IMediaPreviewPlayer)plugin.PreviewZoom).PreviewState);
        }

        [Fact]
        public void AudioRewindsAndStopsAtTheEnd()
        {
            var plugin = new AudioPlugin();
            this.Show(plugin, this.Wav(400), new Size(542, 520));
            var player = (IMediaPreviewPlayer)plugin.PreviewZoom;
            var bar = Playbar(plugin.PreviewZoom);
            Assert.True(Pump(() => bar.Value > 0));

            // At the end the preview stops on its own and the bar returns to 0; the extra 300 ms
            // checks that neither changes again.
            Assert.True(Pump(() => player.PreviewState == PreviewState.Stopped));
            Assert.True(Pump(() => bar.Value == 0));
            Pump(() => false, 300);
            Assert.Equal(0, bar.Value);
            Assert.Equal(PreviewState.Stopped, player.PreviewState);
        }

        [Fact]
        public void StoppingTheAudioPreviewStopsTheBar()
        {
            var plugin = new AudioPlugin();
            this.Show(plugin, this.Wav(3000), new Size(542, 520));
            var bar = Playbar(plugin.PreviewZoom);
            Assert.True(Pump(() => bar.Value > 0));

            // StopPreview reports Stopped at once; the bar is sampled after 150 ms and must then
            // stay put for 300 more.
            plugin.PreviewZoom.StopPreview();
            Assert.Equal(PreviewState.Stopped, ((IMediaPreviewPlayer)plugin.PreviewZoom).PreviewState);
            Pump(() => false, 150);
            long stopped = bar.Value;
            Pump(() => false, 300);
            Assert.Equal(stopped, bar.Value);
        }

        /// <summary>
        /// Puts the plugin's preview on a new form at the screen corner, sized to the form's client
        /// area, and shows it; the test gets back the preview's zoom interface.
        /// </summary>
        private IMediaZoom Show(PluginBase plugin, string file, Size size)
        {
            PluginPreview preview = plugin.PreviewZoom;
            this.form = new Form { ClientSize = size, StartPosition = FormStartPosition.Manual, Location = Point.Empty };
            preview.Size = size;
            this.form.Controls.Add(preview);
            this.form.Show();
            // The preview is given the file only after the form has been shown and its first
            // messages processed.
            Pump(() => false, 50);
            preview.ShowPreview(new FileMetadata(file, plugin));
            return preview.MediaZoom;
        }

        private static MediaPlaybar Playbar(Control preview)
        {
            // The playbar sits in a Panel among the preview's own controls; Single fails unless
            // there is exactly one.
            return preview.Controls.OfType<Panel>().SelectMany(p => p.Controls.OfType<MediaPlaybar>()).Single();
        }

        // A press and release on the bar at the given fraction of its track, as the user seeks.
        private static void Seek(MediaPlaybar bar, double fraction)
        {
            // x falls on the track between 4-pixel insets at each end: on a 208-pixel bar, 0.75
            // gives 4 + 0.75 × 200 = 154.
            var args = new MouseEventArgs(MouseButtons.Left, 1, 4 + (int)(fraction * (bar.Width - 8)), bar.Height / 2, 0);
            // The protected handlers are invoked by reflection with the same arguments, so the
            // press and the release land on the same point.
            foreach (string name in new[] { "OnMouseDown", "OnMouseUp" })
                typeof(MediaPlaybar).GetMethod(name, System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).Invoke(bar, new object[] { args });
        }

        /// <summary>
        /// Processes window messages every 10 ms and returns true once done does, or false when the
        /// time runs out; done is checked before the first wait, so a condition already met returns
        /// at once.
        /// </summary>
        private static bool Pump(Func<bool> done, int milliseconds = 5000)
        {
            var watch = Stopwatch.StartNew();
            while (!done())
            {
                if (watch.ElapsedMilliseconds > milliseconds)
                    return false;
                Application.DoEvents();
                Thread.Sleep(10);
            }
            return true;
        }

        private string Picture(int width, int height)
        {
            // One fixed name per folder is enough, since each test makes at most one picture; only
            // its size matters, not its colour.
            string file = Path.Combine(this.dir, "picture.png");
            using (var bitmap = new Bitmap(width, height))
            {
                using (var g = Graphics.FromImage(bitmap))
                    g.Clear(Color.SteelBlue);
                bitmap.Save(file, ImageFormat.Png);
            }
            return file;
        }

        // 8 kHz, 8-bit mono PCM: 8 bytes a millisecond.
        private string Wav(int milliseconds)
        {
            string file = Path.Combine(this.dir, "sound.wav");
            // 3000 ms gives 24000 data bytes.
            int n = milliseconds * 8;
            using (var w = new BinaryWriter(File.Create(file)))
            {
                w.Write(Encoding.ASCII.GetBytes("RIFF"));
                // The RIFF size counts everything after it: WAVE (4), the fmt chunk (24) and the
                // data header (8), plus the samples.
                w.Write(36 + n);
                w.Write(Encoding.ASCII.GetBytes("WAVEfmt "));
                // fmt chunk of 16 bytes: PCM format 1, one channel, 8000 samples and 8000 bytes a
                // second, 1-byte blocks, 8 bits a sample.
                w.Write(16);
                w.Write((short)1);
                w.Write((short)1);
                w.Write(8000);
                w.Write(8000);
                w.Write((short)1);
                w.Write((short)8);
                w.Write(Encoding.ASCII.GetBytes("data"));
                w.Write(n);
                // 128 is the midpoint of unsigned 8-bit samples, so the sound is silence.
                w.Write(Enumerable.Repeat((byte)128, n).ToArray());
            }
            return file;
        }

        // An AVI that holds only its main header (avih): frame time, frame count and size.
        private string Avi(int width, int height, int milliseconds)
        {
            string file = Path.Combine(this.dir, "clip.avi");
            // 40000 µs, or 40 ms, a frame, so 10000 ms gives 250 frames.
            int frames = milliseconds / 40;
            using (var w = new BinaryWriter(File.Create(file)))
            {
                w.Write(Encoding.ASCII.GetBytes("RIFF"));
                // The RIFF size is the AVI form tag (4), the LIST header and its hdrl type (12),
                // the avih header (8) and its 56 bytes.
                w.Write(4 + 12 + 8 + 56);
                w.Write(Encoding.ASCII.GetBytes("AVI LIST"));
                w.Write(4 + 8 + 56);
                w.Write(Encoding.ASCII.GetBytes("hdrlavih"));
                w.Write(56);
                // Fourteen 4-byte fields, with frame time first, frame count fifth, and width and
                // height ninth and tenth, where the VideoPlayer's reader takes them.
                foreach (int v in new[] { 40000, 0, 0, 0, frames, 0, 1, 0, width, height, 0, 0, 0, 0 })
                    w.Write(v);
            }
            return file;
        }

        // An uncompressed SWF header: the frame rectangle in 15-bit fields, frame rate (8.8),
        // frame count, then an End tag.
        private string Swf(int twipsWide, int twipsHigh, int frameRate, int frames)
        {
            string file = Path.Combine(this.dir, "movie.swf");
            // Each rectangle value takes 15 bits, so the 5-bit count field holds 15; values must
            // stay below 16384 to read back as positive.
            var bits = new StringBuilder(Convert.ToString(15, 2).PadLeft(5, '0'));
            foreach (int v in new[] { 0, twipsWide, 0, twipsHigh })
                bits.Append(Convert.ToString(v, 2).PadLeft(15, '0'));
            // 5 + 4 × 15 = 65 bits, padded with zeros to 72, giving 9 bytes.
            while (bits.Length % 8 != 0)
                bits.Append('0');
            var body = Enumerable.Range(0, bits.Length / 8).Select(i => Convert.ToByte(bits.ToString(i * 8, 8), 2)).ToList();
            // The frame rate comes with its fraction byte first, the frame count is little-endian,
            // and the two zero bytes form the End tag.
            body.AddRange(new byte[] { 0, (byte)frameRate, (byte)frames, (byte)(frames >> 8), 0, 0 });
            using (var w = new BinaryWriter(File.Create(file)))
            {
                w.Write(Encoding.ASCII.GetBytes("FWS"));
                // Version 10, then the file length: the 8 header bytes plus the body.
                w.Write((byte)10);
                w.Write(8 + body.Count);
                w.Write(body.ToArray());
            }
            return file;
        }
    }
}
