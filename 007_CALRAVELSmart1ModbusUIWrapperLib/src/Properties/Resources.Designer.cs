namespace CALRAVEL.Smart1.Modbus.UI.WrapperLib.Properties
{
    /// <summary>The project's pictures (Resources.resx; services_administrative is a blank placeholder).</summary>
    internal class Resources
    {
        private static System.Resources.ResourceManager resourceMan;

        internal static System.Resources.ResourceManager ResourceManager
        {
            get
            {
                if (resourceMan == null)
                    resourceMan = new System.Resources.ResourceManager("CALRAVEL.Smart1.Modbus.UI.WrapperLib.Properties.Resources", typeof(Resources).Assembly);
                return resourceMan;
            }
        }

        internal static System.Drawing.Bitmap services_administrative
        {
            get { return (System.Drawing.Bitmap)ResourceManager.GetObject("services_administrative"); }
        }
    }
}
