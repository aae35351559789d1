using System.ComponentModel;

using Common.Localization.CSVKonverter.Resources;

namespace Common.Localization.CSVConverterView.Localize
{
    /// <summary>
    /// Category of a property in the property grid; the given key is looked up in ResourceCSVConverter
    /// once, on first read, and stands as it is when the key is missing.
    /// </summary>
    public class LocCategory : CategoryAttribute
    {
        public LocCategory(string key) : base(key)
        {
        }

        protected override string GetLocalizedString(string value)
        {
            return ResourceCSVConverter.ResourceManager.GetString(value, ResourceCSVConverter.Culture);
        }
    }

    /// <summary>
    /// Display name of a property in the property grid, looked up by key in ResourceCSVConverter on
    /// every read, so a culture change shows on the next refresh.
    /// </summary>
    public class LocDisplayname : DisplayNameAttribute
    {
        public LocDisplayname(string key) : base(key)
        {
        }

        public override string DisplayName
        {
            get { return ResourceCSVConverter.ResourceManager.GetString(DisplayNameValue, ResourceCSVConverter.Culture); }
        }
    }

    /// <summary>
    /// Description of a property in the property grid, looked up by key in ResourceCSVConverter on
    /// every read.
    /// </summary>
    public class LocDescription : DescriptionAttribute
    {
        public LocDescription(string key) : base(key)
        {
        }

        public override string Description
        {
            get { return ResourceCSVConverter.ResourceManager.GetString(DescriptionValue, ResourceCSVConverter.Culture); }
        }
    }
}
