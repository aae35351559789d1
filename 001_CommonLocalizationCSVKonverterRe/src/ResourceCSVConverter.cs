namespace Common.Localization.CSVKonverter.Resources {
    using System.Globalization;
    using System.Resources;

    /// <summary>
    ///   The head of the strongly-typed resource class: the ResourceManager over
    ///   ResourceCSVConverter.resx, the culture it looks up with, and the keys the parts read by
    ///   property name.
    /// </summary>
    public partial class ResourceCSVConverter {

        private static ResourceManager resourceMan;

        private static CultureInfo resourceCulture;

        internal ResourceCSVConverter() {
        }

        /// <summary>
        ///   Returns the cached ResourceManager instance used by this class.
        /// </summary>
        public static ResourceManager ResourceManager {
            get {
                if (resourceMan is null) {
                    resourceMan = new ResourceManager("Common.Localization.CSVKonverter.Resources.ResourceCSVConverter", typeof(ResourceCSVConverter).Assembly);
                }
                return resourceMan;
            }
        }

        /// <summary>
        ///   Overrides the current thread's CurrentUICulture property for all
        ///   resource lookups using this strongly typed resource class.
        /// </summary>
        public static CultureInfo Culture {
            get {
                return resourceCulture;
            }
            set {
                resourceCulture = value;
            }
        }

        /// <summary>
        ///   Looks up a localized string.
        /// </summary>
        public static string Dialog_Filter_FileFilter {
            get {
                return ResourceManager.GetString("Dialog_Filter_FileFilter", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string.
        /// </summary>
        public static string Dialog_FilterLoad_Title {
            get {
                return ResourceManager.GetString("Dialog_FilterLoad_Title", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string.
        /// </summary>
        public static string Dialog_FilterSave_Title {
            get {
                return ResourceManager.GetString("Dialog_FilterSave_Title", resourceCulture);
            }
        }
    }
}
