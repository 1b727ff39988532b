namespace App.Resources
{
    internal class CommonResources
    {
        private static readonly System.Resources.ResourceManager resourceMan =
            new System.Resources.ResourceManager("App.Resources.CommonResources", typeof(CommonResources).Assembly);

        internal static string EventViewerConfigurationFormatSTring
        {
            get { return resourceMan.GetString("EventViewerConfigurationFormatSTring"); }
        }

        internal static string Unknown
        {
            get { return resourceMan.GetString("Unknown"); }
        }
    }
}
