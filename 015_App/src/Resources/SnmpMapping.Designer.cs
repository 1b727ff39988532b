namespace App.Resources
{
    internal class SnmpMapping
    {
        private static readonly System.Resources.ResourceManager resourceMan =
            new System.Resources.ResourceManager("App.Resources.SnmpMapping", typeof(SnmpMapping).Assembly);

        internal static string OIDPostfix
        {
            get { return resourceMan.GetString("OIDPostfix"); }
        }
    }
}
