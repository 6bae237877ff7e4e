using System.IO;
using System.Windows.Forms;
using System.Drawing;
    
// Component with image that will be shown at the top of the UIM form automatically
// In order to show banner, just create instance of EvmetixBanner component, giving form to it and
// call Apply() method.
namespace penDirector
{
    class EvmetixBanner
    {
        private Form _form;
        private PictureBox _bannerItself;
        private Panel _bannerContainer;

        // Instance constructor.
        // form (IN) - Form to place EvmetixBanner component.
        // imagePath (IN) - Path to image to show on banner.
        // defaultImage (IN) - Default image to show in case provided imagePath is invalid.
        public EvmetixBanner( Form form, string imagePath, Bitmap defaultImage)
        {
            this._form = form;

            this._bannerItself = new PictureBox();
            this._bannerItself.Location = new System.Drawing.Point(0, 0);
            this._bannerItself.Name = "##EvmetixBanner##";

            bool useDefaultImage = false;

            // This will create image component
            if (System.IO.File.Exists(imagePath))
            {
                try
                {
                    this._bannerItself.Image = new Bitmap(imagePath);
                }
                catch
                {
                    // An existing file that cannot be read as a bitmap falls back to the default
                    // image as well. With a null default image the size lookup below throws.
                    useDefaultImage = true;
                }
            }
            else
            {
                useDefaultImage = true;
            }

            if (useDefaultImage)
            {
                this._bannerItself.Image = defaultImage;
            }

            // Both the picture box and the panel take the image size, so the strip is exactly as
            // tall as the image and the width beyond it shows the panel color.
            this._bannerItself.Size = this._bannerItself.Image.Size;

            CreateContainer();
        }
        
        private void CreateContainer()
        {
            // Colored panel used to put banner in 
            this._bannerContainer = new Panel();
            this._bannerContainer.Size = this._bannerItself.Image.Size;
            this._bannerContainer.Controls.Add(this._bannerItself);
            this._bannerContainer.Dock = DockStyle.Top;
            this._bannerContainer.BackColor = Color.FromArgb(94, 91, 89);
            this._bannerContainer.Name = "EvmetixBannerPanel";
        }
        
        /// <summary>
        /// Perform creation of banner, so every form that is given may have banner
        /// at its top.
        /// </summary>
        public void Apply()
        {
            if (this._form != null)
            {
                // The search is by the picture box name and recursive, so a banner added by any
                // EvmetixBanner instance, even one nested in the panel, stops a second one.
                Control[] findResult = this._form.Controls.Find(this._bannerItself.Name, true );

                // Check whether banner is already created
                // If so just exit function
                if (( findResult != null ) && ( findResult.Length > 0 ) )
                {
                    return;
                }
                
                foreach (Control cntr in this._form.Controls)
                {
                    // Controls anchored to the bottom are left in place here, since the form grows by
                    // the same height below them and keeps their distance to the bottom edge.
                    // Controls anchored to both top and bottom are moved after the form has grown.
                    if ((cntr.Anchor & AnchorStyles.Bottom) == 0)
                    {
                        // Move control down by image height
                        cntr.Location = new Point(cntr.Location.X, cntr.Location.Y + 
                                                  this._bannerItself.Size.Height );
                    }
                }
                
                // The panel is added after the move loop, so it is never shifted itself. Docked to
                // the top, it spans the form width.
                this._form.Controls.Add(this._bannerContainer);
                this._form.Size = new Size(this._form.Size.Width,
                                         this._form.Size.Height + this._bannerItself.Size.Height);

                // Controls anchored to both top and bottom were stretched by the growth; move their
                // top down by the banner height and restore their original height.
                foreach (Control cntr in this._form.Controls)
                {
                    if (cntr != this._bannerContainer &&
                        (cntr.Anchor & (AnchorStyles.Top | AnchorStyles.Bottom)) == (AnchorStyles.Top | AnchorStyles.Bottom))
                    {
                        cntr.SetBounds(cntr.Left, cntr.Top + this._bannerItself.Size.Height,
                                       cntr.Width, cntr.Height - this._bannerItself.Size.Height);
                    }
                }
            }
        }
    }
}
