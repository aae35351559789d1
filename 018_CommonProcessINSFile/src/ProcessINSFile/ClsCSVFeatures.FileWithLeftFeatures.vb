' Reads a comma-separated inspection file and fills a caller-supplied list of output lines. The
' output holds the original lines plus, for feature and pitch records, extra mirrored lines built
' by the class's mirroring helpers. The whole file is loaded into memory first and then walked
' line by line. Each record is routed by its first term: it is copied, mirrored, recorded in
' MyNotSupportedCommands, or it ends the run. The result code says whether the run finished or hit
' a feature name starting with "L", a line that could not be parsed, or an exception.
Imports System.IO
Imports System.Text
Imports System.Collections.ObjectModel
Imports System.Threading
Imports System.Windows
Imports Common.BasisKlassen
Imports Common.CommonEnumerations
Imports Common.Localization

Namespace ProcessINSFile

    Partial Public Class ClsCSVFeatures
        Inherits ObservableCollection(Of ClsCSVFeature)

        ''' <summary>
        ''' Appends to List_WithAlsoTheLeftFeatures and never clears it, so the caller must pass an
        ''' empty list to get only this file's output. It also writes CSVFileHeader.FileName and
        ''' adds entries to MyNotSupportedCommands, both of which live on the instance. CSVSettings
        ''' must already be set up, because every parser call here reads it.
        ''' </summary>
        Public Function CreateFile_WithAlsoTheLeftCSVFeatures(sLanromexTxtDatei As String,
                               ByRef List_WithAlsoTheLeftFeatures As List(Of String),
                               Optional cancellationToken As CancellationToken = Nothing,
                               Optional progress As IProgress(Of ClsStatusBarInfo) = Nothing) _
            As ENUM_IMPORT_ERRORS
            ' Declared outside the Try so the Catch can report the 1-based number of the line that
            ' was being processed.
            Dim i As Integer
            Dim iRc As ENUM_IMPORT_ERRORS = ENUM_IMPORT_ERRORS.NO_ERRORS_FOUND
            Dim sProcedureName As String

            sProcedureName = $"{ConstClassName} - CreateFile_WithAlsoTheLeftCSVFeatures"

            Try
                Dim tFileInfo As New FileInfo(sLanromexTxtDatei)
                ' Only the bare file name is stored on the shared header, without the directory.
                CSVFileHeader.FileName = tFileInfo.Name

                ' The same status object is reused and reported again on each progress tick,
                ' rather than a new one being created each time.
                Dim myStatusBar As New ClsStatusBarInfo With {
                .Message = $"{Localize.Activity.Activity_Read} {tFileInfo.Name}",
                .HasAllDefined = True,
                .IsIndeterminate = False
            }

                ' SortedOutNotUsedFeatures
                Dim List_CSV_OPR As New List(Of CSV_OPR)
                Dim List_MST As New List(Of oCSV_MST)
                Dim List_CSV_TG As New List(Of CSV_TG)
                Dim List_CSV_TOL As New List(Of CSV_TOL)
                Dim List_CSV_TXT As New List(Of CSV_TXT)

                Dim List_WithoutTheLeftFeatures As New List(Of ClsCSVFeature)
                Dim INSZeilen As New List(Of String)
                Dim tZeilenString As String

                Dim RC As Integer

                ' The file is opened read-only and read fully before any processing, so the PIT
                ' branch can look ahead to the line after the current one.
                Dim fs As New FileStream(sLanromexTxtDatei, FileMode.Open, FileAccess.Read)

                Dim F As New StreamReader(fs, System.Text.Encoding.Default)

                Dim sEncode As System.Text.Encoding = F.CurrentEncoding
                Dim iNoOfLines As Integer = 0

                While F.Peek() <> -1
                    tZeilenString = F.ReadLine
                    iNoOfLines += 1
                    INSZeilen.Add(tZeilenString)
                End While

                F.Close()
                fs.Close()

                Dim FirstCSVLines As Integer = 10
                Dim IsACSVFile As Boolean = False

                ' Anzahl amchen und ob es CSV File ist

                Dim Mod42 As Integer = 1

                ' The progress bar's maximum is the line count, so the reported position runs 1 to
                ' N.
                myStatusBar.PGBMaximum = INSZeilen.Count

                ' Throttles progress reports. For 1000 lines Mod42 becomes CInt(10) = 10, so
                ' roughly 100 reports are sent. Files of up to 200 lines report on every line.
                If INSZeilen.Count > 200 Then
                    Mod42 = CInt(INSZeilen.Count / 100)
                End If

                ' The loop variable is advanced inside the PIT branch as well as by the For
                ' itself, so a pitch record consumes two lines.
                For i = 0 To INSZeilen.Count - 1
                    tZeilenString = INSZeilen.Item(i)

                    ' Cancellation is checked once per line. It returns NO_ERRORS_FOUND, leaving
                    ' the output list holding whatever lines were added so far.
                    If cancellationToken.IsCancellationRequested Then
                        iRc = ENUM_IMPORT_ERRORS.NO_ERRORS_FOUND
                        Exit Try
                    End If

                    If i Mod Mod42 = 0 Then
                        myStatusBar.ProgressbarOne.Text = $"{i + 1} {Localize.Activity.Activity_Of} {INSZeilen.Count}"
                        If progress IsNot Nothing Then
                            progress.Report(myStatusBar)
                        End If
                    End If

                    ' Muss CSV File sein wenn es Zeile 1 sonst Ipd file
                    If i = 0 Then
                        ' Example: a first line "a,b,c,d" splits into 4 terms and marks the file
                        ' as CSV. A first line with 5 terms does not.
                        Dim mTestCSVFileterm As String() = tZeilenString.Split(CChar(","))
                        If mTestCSVFileterm.Length = 7 Or mTestCSVFileterm.Length = 4 Then
                            IsACSVFile = True
                        End If
                    End If

                    ' When the first line looks like a CSV file, the loop stops before anything is
                    ' added. The function then returns NO_ERRORS_FOUND with an empty output.
                    If IsACSVFile Then Exit For

                    ' First 10 Lines without change
                    If i < FirstCSVLines Then
                        List_WithAlsoTheLeftFeatures.Add(tZeilenString)
                    Else
                        ' Comment Line
                        If Not tZeilenString.StartsWith("$$") Then
                            ' tTerms is trimmed and used for routing. tTermsForPitch keeps the raw
                            ' spacing, so the OPR checks below compare untrimmed text and any
                            ' rebuilt lines keep the original spacing.
                            Dim tTerms() As String = tZeilenString.Split(CChar(","))
                            Dim tTermsForPitch() As String = tZeilenString.Split(CChar(","))
                            For x As Integer = 0 To tTerms.Length - 1
                                tTerms(x) = tTerms(x).Trim
                            Next

                            ' The first term picks the handling: copy, mirror, record as
                            ' unsupported, or abort.
                            Select Case tTerms(0) 'First Term shows Type of CSV
                                Case "SET"
                                    'Settings of File
                                    'Fehlermeldung
                                    MyNotSupportedCommands.Add(New oNotSupportedCommand(i, tTerms(0).Trim, tZeilenString))
                                Case "TOL"
                                    ' Toleranzen
                                    List_WithAlsoTheLeftFeatures.Add(tZeilenString)
                                Case "TG"
                                    ' GruppenName
                                    List_WithAlsoTheLeftFeatures.Add(tZeilenString)
                                Case "TXT"
                                    MyNotSupportedCommands.Add(New oNotSupportedCommand(i, tTerms(0).Trim, tZeilenString))
                                Case "WIN"
                                    MyNotSupportedCommands.Add(New oNotSupportedCommand(i, "WIN", tZeilenString))
                                Case "OPR"

                                    Dim Tmp_CSVFeature As ClsCSVFeature
                                    Dim CSVOPR_line As New CSV_OPR With {
                                        .CSVInputLine = tZeilenString
                                    }
                                    Dim bretcode As Boolean
                                    Dim Mirror_CSVLine As String

                                    ' Only an OPR line that Einlesen_OPRZeile accepts gets pitch
                                    ' handling. A rejected one is recorded as unsupported.
                                    bretcode = Einlesen_OPRZeile(CSVOPR_line, CSVSettings)

                                    If bretcode Then
                                        ' The raw term count must match its keyword and count
                                        ' pair, compared exactly without trimming. For example,
                                        ' "OPR,xPIT,PITCH3,3,a,b,c" has 7 terms and passes. Any
                                        ' OPR line that fails here is dropped, not even copied to
                                        ' the output.
                                        Select Case tTermsForPitch.Length
                                            Case 6
                                                If Not (String.Equals(tTermsForPitch(2), "DIST") AndAlso String.Equals(tTermsForPitch(3), "2")) Then
                                                    Continue For
                                                End If
                                            Case 7
                                                If Not (String.Equals(tTermsForPitch(2), "PITCH3") AndAlso String.Equals(tTermsForPitch(3), "3")) Then
                                                    Continue For
                                                End If
                                            Case 8
                                                If Not (String.Equals(tTermsForPitch(2), "PITCH4") AndAlso String.Equals(tTermsForPitch(3), "4")) Then
                                                    Continue For
                                                End If
                                            Case Else
                                                Continue For
                                        End Select

                                        ' Routes on the last three characters of the second term.
                                        ' A name shorter than three characters makes Substring
                                        ' throw, and the Catch then ends the run. Any suffix other
                                        ' than SYM or PIT adds nothing to the output.
                                        Select Case tTermsForPitch(1).Substring(tTermsForPitch(1).Length - 3, 3)
                                            Case "SYM"
                                                tTermsForPitch = tZeilenString.Split(CChar(","))
                                                Dim tTerm_4 As String = tTermsForPitch(4)
                                                Dim tTerm_5 As String = tTermsForPitch(5)

                                                ' Zwei Punkte müssen R und L sein nur dann
                                                If (tTerm_4.StartsWith("L") And tTerm_5.StartsWith("R")) OrElse
                                                    (tTerm_4.StartsWith("R") And tTerm_5.StartsWith("L")) Then
                                                    List_WithAlsoTheLeftFeatures.Add(tZeilenString)
                                                    Continue For
                                                End If

                                                ' Example: if terms 4 and 5 are both "R12", term 5
                                                ' becomes "L12". The rebuilt line replaces the
                                                ' original, so the original is not added.
                                                If tTerm_4.StartsWith("R") AndAlso String.Equals(tTerm_4, tTerm_5) Then
                                                    Dim tTerm_5_Neu As String
                                                    Dim tPitchNewLine As String

                                                    tTerm_5_Neu = "L" & tTermsForPitch(5).Substring(1, tTermsForPitch(5).Length - 1)
                                                    tTermsForPitch(5) = tTerm_5_Neu
                                                    tPitchNewLine = String.Join(",", tTermsForPitch)
                                                    List_WithAlsoTheLeftFeatures.Add(tPitchNewLine)
                                                Else
                                                    ' Add Pitch Line for right to Output
                                                    List_WithAlsoTheLeftFeatures.Add(tZeilenString)
                                                End If
                                            Case "PIT"

                                                'PITCH$$ Next is only helped for creating Pitches .... made by CSV_MacroMaker
                                                List_WithAlsoTheLeftFeatures.Add(tZeilenString)
                                                ' Looks ahead to the next line, which holds the
                                                ' point record for this pitch. If the PIT line is
                                                ' the last line, the index is out of range and the
                                                ' Catch ends the run.
                                                Dim tPitch_2_Line As String = INSZeilen.Item(i + 1)

                                                ' Skips the look-ahead line so the For loop does not
                                                ' process it a second time.
                                                i += 1

                                                ' Reading second line for Pitch
                                                tTerms = tPitch_2_Line.Split(CChar(","))
                                                For x As Integer = 0 To tTerms.Length - 1
                                                    tTerms(x) = tTerms(x).Trim
                                                Next

                                                Tmp_CSVFeature = New ClsCSVFeature With {
                                                    .CSVInputLine = tPitch_2_Line}
                                                List_WithAlsoTheLeftFeatures.Add(tPitch_2_Line)

                                                ' The point line is parsed as a PITCH operation. A
                                                ' Nothing result ends the run with the same code as
                                                ' a left-side name.
                                                Tmp_CSVFeature = Einlesen_CSVZeile(Tmp_CSVFeature, CSVSettings, ENUM_OPERATION.PITCH, Nothing)
                                                If Tmp_CSVFeature Is Nothing Then
                                                    iRc = ENUM_IMPORT_ERRORS.LEFT_FEATURES_FOUND
                                                    Exit Try
                                                End If

                                                ' Exit if there are Left Features
                                                If Tmp_CSVFeature.CSVFeatureName.StartsWith("L") Then
                                                    iRc = ENUM_IMPORT_ERRORS.LEFT_FEATURES_FOUND
                                                    Exit Try
                                                End If

                                                ' No Comment Lines behind INDEX LINES(Pitch) that I can create Second PITCH Line for right side of Vehicle
                                                If Tmp_CSVFeature.CSVFeatureName.StartsWith("C") OrElse Tmp_CSVFeature.CSVFeatureName.StartsWith("U") Then
                                                    Continue For
                                                End If

                                                ' A fresh raw split of the OPR line, because its
                                                ' name fields are overwritten in place below.
                                                tTermsForPitch = tZeilenString.Split(CChar(","))

                                                ' Making here to Right Pitch Line

                                                ' Add Comment Line
                                                List_WithAlsoTheLeftFeatures.Add("$$ Next Record is Pitch Point !!!!")

                                                ' Mirrors the pitch name and its point names. For a
                                                ' 6-term DIST line this covers fields 1, 4 and 5. A
                                                ' 7-term line adds field 6, and an 8-term line adds
                                                ' fields 6 and 7.
                                                Dim tTerm_1_mirr As String = Get_MirroredCSVFeatureNameForLanromex(tTermsForPitch(1))
                                                Dim tTerm_4_mirr As String = Get_MirroredCSVFeatureNameForLanromex(tTermsForPitch(4))
                                                Dim tTerm_5_mirr As String = Get_MirroredCSVFeatureNameForLanromex(tTermsForPitch(5))

                                                tTermsForPitch(1) = tTerm_1_mirr
                                                tTermsForPitch(4) = tTerm_4_mirr
                                                tTermsForPitch(5) = tTerm_5_mirr

                                                If tTermsForPitch.Length >= 7 Then
                                                    Dim tTerm_6_mirr As String = Get_MirroredCSVFeatureNameForLanromex(tTermsForPitch(6))
                                                    tTermsForPitch(6) = tTerm_6_mirr
                                                End If
                                                If tTermsForPitch.Length >= 8 Then
                                                    Dim tTerm_7_mirr As String = Get_MirroredCSVFeatureNameForLanromex(tTermsForPitch(7))
                                                    tTermsForPitch(7) = tTerm_7_mirr
                                                End If
                                                Dim tPitchNewLine As String = String.Join(",", tTermsForPitch)

                                                ' Add Main Line with Names found for Macro 2 and 3
                                                List_WithAlsoTheLeftFeatures.Add(tPitchNewLine)

                                                ' The point line's raw terms and its parsed feature
                                                ' are handed to Get_MirroredCSVLine. An empty or
                                                ' Nothing result adds no line.
                                                tTermsForPitch = tPitch_2_Line.Split(CChar(","))
                                                Mirror_CSVLine = Get_MirroredCSVLine(Tmp_CSVFeature, tTermsForPitch)
                                                If Not String.IsNullOrEmpty(Mirror_CSVLine) Then List_WithAlsoTheLeftFeatures.Add(Mirror_CSVLine)
                                            Case Else

                                        End Select
                                    Else
                                        MyNotSupportedCommands.Add(New oNotSupportedCommand(i, tTerms(0).Trim, tZeilenString))
                                    End If
                                Case "MST"
                                    MyNotSupportedCommands.Add(New oNotSupportedCommand(i, tTerms(0).Trim, tZeilenString))
                                Case "RFT"
                                    MyNotSupportedCommands.Add(New oNotSupportedCommand(i, tTerms(0).Trim, tZeilenString))
                                Case "ALG"
                                    MyNotSupportedCommands.Add(New oNotSupportedCommand(i, tTerms(0).Trim, tZeilenString))
                                ' These plain feature records are copied first and then mirrored.
                                ' If parsing fails or the name starts with "L", the copied line
                                ' stays in the output but the run ends.
                                Case "BPT-C", "SLT-C", "CIR-C", "SPH-C", "CYL-C", "CON-C", "PLN-C", "HEX-C", "ELL-C", "UDF-C", "ANG-C", "PT-C", "LN-C", "DIST", "DIST-C",
                                     "BPT", "SLT", "CIR", "SPH", "CYL", "CON", "PLN", "HEX", "ELL", "UDF", "ANG", "LTT", "SEC", "PT", "LN"
                                    List_WithAlsoTheLeftFeatures.Add(tZeilenString)


                                    Dim tmpCSV_Boring As ClsCSVFeature
                                    Dim tmpmirror_CSVLine As String

                                    tmpCSV_Boring = New ClsCSVFeature With {
                                        .CSVInputLine = tZeilenString
                                    }

                                    ' These lines are parsed with the PITCH operation too, the
                                    ' same as pitch point lines.
                                    tmpCSV_Boring = Einlesen_CSVZeile(tmpCSV_Boring, CSVSettings, ENUM_OPERATION.PITCH, Nothing)

                                    If tmpCSV_Boring Is Nothing Then
                                        iRc = ENUM_IMPORT_ERRORS.LEFT_FEATURES_FOUND
                                        Exit Try
                                    End If

                                    If tmpCSV_Boring.CSVFeatureName.StartsWith("L") Then
                                        iRc = ENUM_IMPORT_ERRORS.LEFT_FEATURES_FOUND
                                        Exit Try
                                    End If


                                    ' tTermsForPitch here is still the raw split of this line from
                                    ' above, since this branch never reassigns it.
                                    tmpmirror_CSVLine = Get_MirroredCSVLine(tmpCSV_Boring, tTermsForPitch)
                                    If Not String.IsNullOrEmpty(tmpmirror_CSVLine) Then List_WithAlsoTheLeftFeatures.Add(tmpmirror_CSVLine)

                                Case "VER"
                                    MyNotSupportedCommands.Add(New oNotSupportedCommand(i, tTerms(0).Trim, tZeilenString))
                                Case "RSY"
                                    MyNotSupportedCommands.Add(New oNotSupportedCommand(i, tTerms(0).Trim, tZeilenString))
                                Case "RPT"
                                    MyNotSupportedCommands.Add(New oNotSupportedCommand(i, tTerms(0).Trim, tZeilenString))
                                Case Else
                                    ' alles andere nicht geprüft, das keine Fehler kommen
                                    If Not tTerms(0).Trim = "" Then
                                        MyNotSupportedCommands.Add(New oNotSupportedCommand(i, tTerms(0).Trim, tZeilenString))
                                    Else
                                        List_WithAlsoTheLeftFeatures.Add(tZeilenString)
                                    End If
                            End Select

                        Else
                            ' Comment Lines without change
                            List_WithAlsoTheLeftFeatures.Add(tZeilenString)
                        End If
                    End If
                Next

                ' Reached only when the loop completes or exits early because the file was
                ' detected as CSV.
                iRc = ENUM_IMPORT_ERRORS.NO_ERRORS_FOUND

            Catch ex As Exception
                Dim MyMessage As String

                ' Reports i + 1 as a 1-based line number. After a PIT look-ahead, this points at
                ' the second line of the pair.
                MyMessage = ex.Message & vbNewLine & vbNewLine & "Zeile " & i + 1
                MessageBox.Show(MyMessage, sProcedureName, MessageBoxButton.OK, MessageBoxImage.Warning)
                ' Like a line that cannot be read, an error ends the import with this code.
                iRc = ENUM_IMPORT_ERRORS.LEFT_FEATURES_FOUND
            End Try

            ' NO_ERRORS_FOUND covers a finished run, a cancelled run and a detected CSV file.
            ' LEFT_FEATURES_FOUND covers a left-side name, a line that could not be parsed, and
            ' any exception.
            Return iRc
        End Function

    End Class

End Namespace
