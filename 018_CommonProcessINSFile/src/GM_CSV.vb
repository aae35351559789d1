Imports System.Windows
Imports Common.ProcessINSFile.ProcessINSFile

Module GM_CSV

    ''' <summary>
    ''' Same flow as the generic reader, except the header must be comma-separated. A header without
    ''' commas throws instead of adding an import status entry.
    ''' </summary>
    Public Function Einlesen(FI As System.IO.FileInfo, al As System.Collections.Generic.List(Of String), sLanguage As String, ByRef AllCSVFeatures As ClsCSVFeatures, Optional i_AsyncWorker As System.ComponentModel.BackgroundWorker = Nothing) As Boolean
        Einlesen = False

        Try
            Dim CSVSettings = AllCSVFeatures.CSVSettings
            Dim Localize As Common.Localization.CSVConverterView.ViewModel.LocalizeCSV = AllCSVFeatures.Localize

            Dim ObjStatusBarInfo As Common.BasisKlassen.ClsStatusBarInfo = New Common.BasisKlassen.ClsStatusBarInfo With
                {
                    .Message = String.Format("{0} {1}", Localize.Message.Activity_Read, FI.Name),
                    .PGBMaximum = al.Count,
                    .HasAllDefined = True
                }

            Dim Header_Fields() As String = {}
            Dim Feature_Fields() As String = Nothing

            For i = 0 To al.Count - 1
                Trace.WriteLine("Einlesen_CSVDatei - Line: " & i & " " & al(i))
                Trace.Flush()

                If i_AsyncWorker IsNot Nothing Then
                    If i_AsyncWorker.IsBusy Then
                        ObjStatusBarInfo.ProgressMessage = String.Format("{0} {1} {2}", i + 1, Localize.Activity.Activity_Of, al.Count)
                        ObjStatusBarInfo.ReportProgressAbsoluteInUpdateInterval(i_AsyncWorker, i + 1, al.Count)
                    End If
                End If

                If i = 0 Then
                    'When the informtion in a CSV File is saparated by comma
                    Header_Fields = al.Item(0).Split(","c)

                    ' The exception jumps to the catch below, so no rows are read and nothing is
                    ' added to the feature list.
                    If Header_Fields.Length = 1 Then
                        'If the Length of the header fields() is equal to 1 then this is not correct CMCSV file.
                        'Because is separated et least ";" oder with ",". 
                        'Then the Array Header_Fields.Length must be greater than 1. It is probably a NC-Program file.
                        Throw New Exception("The selected CSV File doesn't match with the CM specifications")
                    End If

                Else
                    If Not String.IsNullOrWhiteSpace(al.Item(i)) Then
                        With AllCSVFeatures
                            Feature_Fields = al.Item(i).Split(","c)
                            Dim CSVFeature As ClsCSVFeature = Fill_Dictionary(Header_Fields, Feature_Fields, AllCSVFeatures)
                            If CSVFeature IsNot Nothing Then
                                CSVFeature.CSVFullFileName = FI.FullName
                                CSVFeature.CSVFileName = FI.Name

                                'The Features Import values of the dictionary and fill the properties with the information in CSV File. 
                                CSVFeature.Read_DataFromDictionary()

                                ' The feature is added to the list before its automaker attributes
                                ' are looked at.
                                .AllCSVFeaturesAndOperations.Add(CSVFeature)
                                If CSVFeature.TorlaRiaIDAttributes IsNot Nothing Then
                                    Select Case CSVFeature.TorlaRiaIDAttributes.FeatureStatus
                                        Case oTorlaRiaIDAttributes.ENUM_GM_FEATURESTATUS.MEASURED
                                        Case oTorlaRiaIDAttributes.ENUM_GM_FEATURESTATUS.NO_TEXT_FEATURE_STATUS
                                    End Select
                                End If
                            End If
                        End With
                    End If
                End If
            Next
            Einlesen = True

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Module GM_CSV - Einlesen()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Function

    ''' <summary>
    ''' Same pairing rules as the generic reader: empty headers are skipped, and a repeated header
    ''' keeps its first column. Headers beyond the row length get no entry.
    ''' </summary>
    Private Function Fill_Dictionary(HeaderFields() As String, FeatureFields() As String, AllCSVFeatures As ClsCSVFeatures) As ClsCSVFeature
        Fill_Dictionary = Nothing
        Dim key As String
        Dim Index As Integer = -1

        Try
            Dim ObjCSVFeature As ClsCSVFeature = New ClsCSVFeature(AllCSVFeatures)

            'Gemäß dem oCSVFileHeader beginnen die Headerfields erst mit "Map" MAP = Messaufnahme. 
            'Aber in dem feld davor steht immer der Featurename. als spalte ohne Namen.

            For Each key In HeaderFields
                ' Counts every header, skipped or not, so Index always matches the field position.
                Index += 1
                If Not String.IsNullOrEmpty(key) Then
                    If Not ObjCSVFeature.ImportDictionary.ContainsKey(key) Then
                        If FeatureFields.Length > Index Then
                            'Das HeaderTdeld ist nicht leer. Nun muss im Dictionary zu dem Index ein wert auflösbar sein
                            ObjCSVFeature.ImportDictionary.Add(key, FeatureFields(Index))
                        End If
                    End If
                End If
            Next
            Fill_Dictionary = ObjCSVFeature
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Fill_Dictionary - Einlesen()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Function
End Module
