using Common.Localization.CSVKonverter.Resources;

namespace Common.Localization.CSVConverterView.ViewModel
{
    /// <summary>
    /// Root object for the CSV converter's localized texts, for example Localize.Activity.Activity_Read.
    /// Every group reads its strings once, in its constructor, in ResourceCSVConverter.Culture; after
    /// a culture change a new LocalizeCSV has to be made.
    /// </summary>
    public class LocalizeCSV
    {
        public Activity Activity { get; } = new Activity();

        public Message Message { get; } = new Message();

        internal static string Get(string key)
        {
            return ResourceCSVConverter.ResourceManager.GetString(key, ResourceCSVConverter.Culture);
        }
    }
}
