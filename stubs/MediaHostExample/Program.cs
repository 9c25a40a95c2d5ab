// Stands in for the media search host, doing the host's part only: it creates the four plug-ins,
// lists each one's index, name, extensions and search text, and for a file named on the command
// line opens a window with the matching plug-in's preview and the host's controls for what that
// preview offers (IMediaZoom, IMediaPreviewPlayer, IMediaVideoPlayer).
//   mono MediaHostExample.exe [file]
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Zaldaren.Media.Data;
using Zaldaren.Media.Plugin;

namespace MediaHostExample
{
    internal static class Program
    {
        [STAThread]
        private static int Main(string[] args)
        {
            var plugins = new List<PluginBase> { new PhotoPlugin(), new VideoPlugin(), new FlashPlugin(), new AudioPlugin() };
            foreach (PluginBase p in plugins.OrderBy(p => p.Index))
            {
                Console.WriteLine("{0}  {1,-7} {2,-12} icon {3}x{4}  {5}", p.Index, p.Name, p.SearchString,
                    p.Icon.Image.Width, p.Icon.Image.Height, string.Join(" ", p.SupportedExts));
            }
            if (args.Length == 0)
            {
                return 0;
            }

            string file = args[0];
            string ext = Path.GetExtension(file).ToLowerInvariant();
            PluginBase plugin = plugins.FirstOrDefault(p => p.SupportedExts.Contains(ext));
            if (plugin == null)
            {
                Console.Error.WriteLine("No plug-in previews '{0}' files: {1}", ext, file);
                return 2;
            }
            if (!File.Exists(file))
            {
                Console.Error.WriteLine("File not found: {0}", file);
                return 3;
            }
            Application.Run(new PreviewForm(plugin, file));
            return 0;
        }
    }

    internal sealed class PreviewForm : Form
    {
        private readonly PluginBase plugin;
        private readonly PluginPreview preview;
        private readonly string file;
        private readonly FlowLayoutPanel bar = new FlowLayoutPanel { Dock = DockStyle.Top, Height = 32 };

        public PreviewForm(PluginBase plugin, string file)
        {
            this.plugin = plugin;
            this.file = file;
            this.preview = plugin.PreviewZoom;
            this.Text = plugin.Name + " - " + Path.GetFileName(file);
            this.ClientSize = new Size(640, 520);
            this.preview.Dock = DockStyle.Fill;
            this.Controls.Add(this.preview);
            this.Controls.Add(this.bar);
            this.AddZoomControls(this.preview.MediaZoom);
            this.AddPlayerControls(this.preview as IMediaPreviewPlayer);
            this.AddVideoSizeControls(this.preview as IMediaVideoPlayer);
            this.Shown += (s, e) => this.preview.ShowPreview(new FileMetadata(this.file, this.plugin));
            this.FormClosing += (s, e) => this.preview.StopPreview();
        }

        private void AddZoomControls(IMediaZoom zoom)
        {
            if (zoom == null)
            {
                return;
            }
            if (zoom.SupportsZoom)
            {
                var label = new Label { AutoSize = true, Margin = new Padding(3, 8, 3, 0) };
                EventHandler show = (s, e) => label.Text = "Zoom " + zoom.Zoom.ToString("0.00");
                this.AddButton("Zoom -", (s, e) =>
                {
                    if (zoom.Zoom - 0.1f > 0)
                        zoom.Zoom -= 0.1f;
                    else
                        zoom.SizeMode = PreviewSizeMode.FitToWindow;
                });
                this.AddButton("Zoom +", (s, e) => zoom.Zoom = Math.Max(0f, zoom.Zoom) + 0.1f);
                this.bar.Controls.Add(label);
                zoom.ZoomChanged += show;
                show(null, EventArgs.Empty);
            }
            if (zoom.SupportsSizeMode)
            {
                var modes = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList, Width = 110 };
                modes.Items.AddRange(new object[] { PreviewSizeMode.FitToWindow, PreviewSizeMode.ActualSize, PreviewSizeMode.Normal });
                modes.SelectedItem = zoom.SizeMode;
                modes.SelectionChangeCommitted += (s, e) => zoom.SizeMode = (PreviewSizeMode)modes.SelectedItem;
                zoom.SizeModeChanged += (s, e) => modes.SelectedItem = zoom.SizeMode;
                this.bar.Controls.Add(modes);
            }
        }

        private void AddPlayerControls(IMediaPreviewPlayer player)
        {
            if (player == null)
            {
                return;
            }
            var label = new Label { AutoSize = true, Margin = new Padding(3, 8, 3, 0) };
            Button button = this.AddButton("Pause", (s, e) =>
            {
                if (player.PreviewState == PreviewState.Playing)
                    player.Pause();
                else
                    player.Play();
            });
            this.bar.Controls.Add(label);
            EventHandler show = (s, e) =>
            {
                label.Text = player.Text + ": " + player.PreviewState;
                button.Text = player.PreviewState == PreviewState.Playing ? "Pause" : "Play";
            };
            player.PreviewStateChanged += (s, e) => this.BeginInvoke(show, s, e);
            show(null, EventArgs.Empty);
        }

        private void AddVideoSizeControls(IMediaVideoPlayer video)
        {
            if (video == null)
            {
                return;
            }
            var sizes = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList, Width = 110 };
            sizes.Items.AddRange(new object[] { VideoSize.FitToWindow, VideoSize.Normal, VideoSize.DoubleSize });
            sizes.SelectedItem = video.VideoSize;
            sizes.SelectionChangeCommitted += (s, e) => video.VideoSize = (VideoSize)sizes.SelectedItem;
            this.bar.Controls.Add(sizes);
        }

        private Button AddButton(string text, EventHandler click)
        {
            var button = new Button { Text = text, AutoSize = true };
            button.Click += click;
            this.bar.Controls.Add(button);
            return button;
        }
    }
}
