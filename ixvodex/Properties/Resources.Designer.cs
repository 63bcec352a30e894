namespace ixvodex.Properties
{
    /// <summary>
    /// 强类型资源类
    /// </summary>
    internal class Resources
    {
        private static global::System.Resources.ResourceManager resourceMan;
        private static global::System.Globalization.CultureInfo resourceCulture;

        internal static global::System.Resources.ResourceManager ResourceManager
        {
            get
            {
                if (resourceMan == null)
                    resourceMan = new global::System.Resources.ResourceManager("ixvodex.Properties.Resources", typeof(Resources).Assembly);
                return resourceMan;
            }
        }

        internal static System.Drawing.Bitmap Dialog
        {
            get { return (System.Drawing.Bitmap)ResourceManager.GetObject("Dialog", resourceCulture); }
        }

        internal static System.Drawing.Bitmap Setting
        {
            get { return (System.Drawing.Bitmap)ResourceManager.GetObject("Setting", resourceCulture); }
        }

        internal static System.Drawing.Bitmap Setting_Over
        {
            get { return (System.Drawing.Bitmap)ResourceManager.GetObject("Setting_Over", resourceCulture); }
        }

        internal static System.Drawing.Bitmap Info
        {
            get { return (System.Drawing.Bitmap)ResourceManager.GetObject("Info", resourceCulture); }
        }

        internal static System.Drawing.Bitmap Info_Over
        {
            get { return (System.Drawing.Bitmap)ResourceManager.GetObject("Info_Over", resourceCulture); }
        }

        internal static System.Drawing.Bitmap Pwd
        {
            get { return (System.Drawing.Bitmap)ResourceManager.GetObject("Pwd", resourceCulture); }
        }

        internal static System.Drawing.Bitmap Pwd_Over
        {
            get { return (System.Drawing.Bitmap)ResourceManager.GetObject("Pwd_Over", resourceCulture); }
        }

        internal static System.Drawing.Bitmap logo
        {
            get { return (System.Drawing.Bitmap)ResourceManager.GetObject("logo", resourceCulture); }
        }
    }
}
