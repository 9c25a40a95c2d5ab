/*
 * A preview panel that shows a photo from file or web metadata in a MediaPictureBox and hands that
 * box to callers as its IMediaZoom.
 */
using System.Windows.Forms;
using Zaldaren.Media.Data;
using System;

namespace Zaldaren.Media.Plugin
{
    public sealed class PhotoPreview : PluginPreview
	{
        private System.ComponentModel.IContainer components;

		public PhotoPreview()
		{
			InitializeComponent();
		}

        private MediaPictureBox picturebox;
        private MediaPictureBox PictureBox
        {
            get
            {
                // Created on first access, so Show, Stop and MediaZoom all share one box; the
                // 15-pixel padding leaves a margin around the fitted image.
                if (this.picturebox == null)
                {
                    this.picturebox = new MediaPictureBox();
                    this.picturebox.Padding = new Padding(15);
                    this.picturebox.BorderStyle = BorderStyle.None;
                    this.picturebox.Parent = this;
                    this.picturebox.BackColor = this.BackColor;
                    this.picturebox.Dock = DockStyle.Fill;
                }
                return this.picturebox;
            }
        }

        protected override void Show(IMetadata metaData)
        {
            MediaPictureBox pb = this.PictureBox;
            pb.ErrorImage = metaData.InitialImage;

            if (metaData is IFileMetadata)
            {
                // Local files are loaded by path without setting Loading, so no loading overlay is
                // drawn; web images go through LoadUri, which sets it.
                pb.ImageLocation = metaData.FullName;
            }
            else if (metaData is IWebMetadata)
            {
                var webmeta = metaData as IWebMetadata;
                pb.LoadUri(webmeta.Uri);
            }
            pb.Show();
            // Update paints at once instead of waiting for a queued paint.
            pb.Update();
        }

        protected override void Stop()
        {
            MediaPictureBox pb = this.PictureBox;
            // Both the image and its location are cleared, so the box holds no photo until the
            // next Show.
            pb.Image = null;
            pb.ImageLocation = null;
        }

        public override IMediaZoom MediaZoom
        {
            get
            {
                return this.PictureBox;
            }
        }

        protected override void Dispose( bool disposing )
        {
            if( disposing )
            {
                if(components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose( disposing );
        }

		#region Component Designer generated code
		
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
            this.AutoScaleMode = AutoScaleMode.None;
		}
		#endregion
	}
}
