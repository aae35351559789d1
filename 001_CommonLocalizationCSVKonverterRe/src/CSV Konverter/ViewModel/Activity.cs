/*
 * Gathers localized status texts as read-only strings. The constructor fetches each one once by
 * key through LocalizeCSV.Get, so an instance keeps the culture that was current when it was
 * built.
 */
namespace Common.Localization.CSVConverterView.ViewModel
{
    /// <summary>
    /// Texts shown in the status bar while CSV features are read, checked and mirrored.
    /// </summary>
    public class Activity
    {
        public string Activity_CreateListWithMirroredFeatures { get; }

        public string Activity_MirrorAllCSVFeatures { get; }

        public string Activity_Of { get; }

        public string Activity_Read { get; }

        public string Activity_UnterstützteElementeSuchen { get; }

        public string Activity_VerifyThatAllMSTStatementsAreDefinedCompletely { get; }

        public string Activity_VerifyThatAllOperationsAreDefinedCompletely { get; }

        public string Ready { get; }

        public string VerifyThatDISTStatementsAreComplete { get; }

        public Activity()
        {
            // Each property name here matches its resource key. If a key is absent from the
            // resources, GetString yields null and the property stays null.
            Activity_CreateListWithMirroredFeatures = LocalizeCSV.Get("Activity_CreateListWithMirroredFeatures");
            Activity_MirrorAllCSVFeatures = LocalizeCSV.Get("Activity_MirrorAllCSVFeatures");
            Activity_Of = LocalizeCSV.Get("Activity_Of");
            Activity_Read = LocalizeCSV.Get("Activity_Read");
            Activity_UnterstützteElementeSuchen = LocalizeCSV.Get("Activity_UnterstützteElementeSuchen");
            Activity_VerifyThatAllMSTStatementsAreDefinedCompletely = LocalizeCSV.Get("Activity_VerifyThatAllMSTStatementsAreDefinedCompletely");
            Activity_VerifyThatAllOperationsAreDefinedCompletely = LocalizeCSV.Get("Activity_VerifyThatAllOperationsAreDefinedCompletely");
            // Ready and VerifyThatDISTStatementsAreComplete are the exceptions: their keys carry
            // an Activity_ prefix that the property names lack.
            Ready = LocalizeCSV.Get("Activity_Ready");
            VerifyThatDISTStatementsAreComplete = LocalizeCSV.Get("Activity_VerifyThatDISTStatementsAreComplete");
        }
    }
}
