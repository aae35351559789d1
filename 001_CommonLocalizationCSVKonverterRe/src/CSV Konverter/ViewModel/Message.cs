namespace Common.Localization.CSVConverterView.ViewModel
{
    /// <summary>
    /// Texts of the messages about incomplete CSV statements and missing standard part parameters.
    /// Activity_Read is the same text as Activity.Activity_Read; the readers of the file types
    /// take it from here.
    /// </summary>
    public class Message
    {
        public string Activity_Read { get; }

        public string MsgMismatchInNumbersOfMSTParameters_Text1 { get; }

        public string MsgMismatchInNumbersOfMSTParameters_Text2 { get; }

        public string MsgParameterMissingfor { get; }

        public string MsgPleaseAddParameterOrSelectAnotherStandardpart { get; }

        public string MsgTheseParametersAreMissing { get; }

        public string MsgToMeasureStandardpart { get; }

        public Message()
        {
            Activity_Read = LocalizeCSV.Get("Activity_Read");
            MsgMismatchInNumbersOfMSTParameters_Text1 = LocalizeCSV.Get("MsgMismatchInNumbersOfMSTParameters_Text1");
            MsgMismatchInNumbersOfMSTParameters_Text2 = LocalizeCSV.Get("MsgMismatchInNumbersOfMSTParameters_Text2");
            MsgParameterMissingfor = LocalizeCSV.Get("MsgParameterMissingfor");
            MsgPleaseAddParameterOrSelectAnotherStandardpart = LocalizeCSV.Get("MsgPleaseAddParameterOrSelectAnotherStandardpart");
            MsgTheseParametersAreMissing = LocalizeCSV.Get("MsgTheseParametersAreMissing");
            MsgToMeasureStandardpart = LocalizeCSV.Get("MsgToMeasureStandardpart");
        }
    }
}
