' Parses the lines of a generic delimited text file into ClsCSVFeature objects appended to the
' shared ClsCSVFeatures container. The first line is the header and fixes the separator for the
' whole file: semicolon is tried first, then comma. A header that splits into a single field under
' both is rejected by recording an error status rather than throwing. Every later non-blank line
' is split with that separator, paired with the header through Fill_Dictionary, read into feature
' properties and appended. Unexpected exceptions are shown in a message box and make Einlesen
' return False.
Imports System.Windows
Imports Common.ProcessINSFile.ProcessINSFile

Module Generic_CSV

    Public Function Einlesen(FI As System.IO.FileInfo, al As System.Collections.Generic.List(Of String), sLanguage As String, ByRef AllCSVFeatures As ClsCSVFeatures, Optional i_AsyncWorker As System.ComponentModel.BackgroundWorker = Nothing) As Boolean
        Einlesen = False

        Try
            Dim CSVSettings = AllCSVFeatures.CSVSettings
            Dim ChrSeparator As Char = vbNullChar
            Dim Localize As Common.Localization.CSVConverterView.ViewModel.LocalizeCSV = AllCSVFeatures.Localize
            Dim ObjStatusBarInfo As Common.BasisKlassen.ClsStatusBarInfo = New Common.BasisKlassen.ClsStatusBarInfo
            With ObjStatusBarInfo
                .Message = String.Format("{0} {1}", Localize.Message.Activity_Read, FI.Name)
                .PGBMaximum = al.Count
            End With

            If al.Count > 200 Then
                Dim refreshCount As Integer = (al.Count / 100)
            End If

            Dim Header_Fields() As String = {}
            Dim Feature_Fields() As String = Nothing
            Dim CSVFeature As ClsCSVFeature = Nothing

            For i = 0 To al.Count - 1

                Trace.WriteLine("Einlesen_CSVDatei - Line: " & i & " " & al(i))
                Trace.Flush()

                ' Progress is sent only when a worker is supplied and still busy; the message
                ' counts lines one-based, so index 0 shows as 1 of al.Count.
                If i_AsyncWorker IsNot Nothing Then
                    If i_AsyncWorker.IsBusy Then
                        ObjStatusBarInfo.ProgressMessage = String.Format("{0} {1} {2}", i + 1, Localize.Activity.Activity_Of, al.Count)
                        ObjStatusBarInfo.ReportProgressAbsoluteInUpdateInterval(i_AsyncWorker, i + 1, al.Count)
                    End If
                End If


                If i = 0 Then
                    'When the information in CSV File is saparated with a tabulator or semicolon

                    ChrSeparator = ";"
                    Header_Fields = al.Item(0).Split(ChrSeparator)

                    ' A header such as Name,X,Y splits into one field on ';' and triggers the
                    ' comma retry; a header containing any semicolon keeps ';' even if it also has
                    ' commas.
                    If Header_Fields.Length = 1 Then

                        'When the informtion in a CSV File is saparated by comma
                        ChrSeparator = ","
                        Header_Fields = al.Item(0).Split(ChrSeparator)

                        If Header_Fields.Length = 1 Then
                            'If the Length of the header fields() is equal to 1 then this is not correct CMCSV file.
                            'Because is separated et least ";" oder with ",". 
                            'Then the Array Header_Fields.Length must be greater than 1. It is probably a NC-Program file. 

                            CSVFeature = New ClsCSVFeature
                            ' This feature only carries the rejected header line and the file name
                            ' into the status entry; it is never added to the feature list.
                            With CSVFeature
                                .CSVFeatureName = "Import"
                                .LineNumberInCSVFile = i + 1
                                .CSVFileName = FI.Name
                                .CSVInputLine = al.Item(0)
                            End With
                            With AllCSVFeatures.StatusCSVImport
                                .Add(New ClsStatusFeature(CSVFeature, ENUM_STATUS.STATUS_ERROR, ENUM_STATUS_TYPE.STATUS_SELECTED_CSVFILE_DOESNOTMATCHSPECS,
                                                           "The selected File doesn't match with the specifications for GENERIC CSV files",
                                                           "Generic_CSV - Einlesen()"))
                                ' Rejection returns False at once without a message box, so
                                ' callers must inspect StatusCSVImport to learn why.
                                Return False
                            End With

                        End If
                    End If

                Else
                    ' Blank or whitespace-only lines are skipped and create no feature.
                    If Not String.IsNullOrWhiteSpace(al.Item(i)) Then
                        With AllCSVFeatures
                            Feature_Fields = al.Item(i).Split(ChrSeparator)
                            ' Nothing comes back only when Fill_Dictionary hit an exception; that
                            ' line is then dropped and reading continues with the next one.
                            CSVFeature = Fill_Dictionary(Header_Fields, Feature_Fields, AllCSVFeatures)

                            If CSVFeature IsNot Nothing Then
                                CSVFeature.CSVFullFileName = FI.FullName
                                CSVFeature.CSVFileName = FI.Name
                                CSVFeature.Read_DataFromDictionary()

                                .AllCSVFeaturesAndOperations.Add(CSVFeature)
                            End If
                        End With
                    End If

                End If
            Next

            Einlesen = True

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Module Generic_CSV - Einlesen()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Function

    ''' <summary>
    ''' Pairs the header name at each position with the field at the same position. Empty header
    ''' names are skipped, a repeated name keeps its first value, positions beyond the row length
    ''' get no entry, and fields past the header are ignored. Example: header A;;B;A with row
    ''' 1;2;3;4 gives {A=1, B=3}, and row 1;2 gives just {A=1}.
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
                Index += 1
                If Not String.IsNullOrEmpty(key) Then
                    If Not ObjCSVFeature.ImportDictionary.ContainsKey(key) Then
                        If FeatureFields.Length > Index Then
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
