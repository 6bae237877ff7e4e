namespace penDirector.Properties
{
    using System.Drawing;
    using System.Globalization;
    using System.Resources;

    /// <summary>
    /// The images of Resources.resx (tray icons, banner, warning sign).
    /// </summary>
    internal class Resources
    {
        private static ResourceManager resourceMan;

        internal static ResourceManager ResourceManager
        {
            get
            {
                if (resourceMan == null)
                {
                    resourceMan = new ResourceManager("penDirector.Properties.Resources", typeof(Resources).Assembly);
                }
                return resourceMan;
            }
        }

        internal static CultureInfo Culture { get; set; }

        internal static Icon dockedIcon
        {
            get { return (Icon)ResourceManager.GetObject("dockedIcon", Culture); }
        }

        internal static Icon undockedIcon
        {
            get { return (Icon)ResourceManager.GetObject("undockedIcon", Culture); }
        }

        internal static Icon synchronizeIcon
        {
            get { return (Icon)ResourceManager.GetObject("synchronizeIcon", Culture); }
        }

        internal static Icon failIcon
        {
            get { return (Icon)ResourceManager.GetObject("failIcon", Culture); }
        }

        internal static Bitmap Evmetix_penDirector_banner_408x36
        {
            get { return (Bitmap)ResourceManager.GetObject("Evmetix_penDirector_banner_408x36", Culture); }
        }

        internal static Bitmap Evmetix_warning_icon_24x24
        {
            get { return (Bitmap)ResourceManager.GetObject("Evmetix_warning_icon_24x24", Culture); }
        }
    }
}
