' Parses the lines of an inspection CSV file into feature and command objects and then links them
' to each other. The company setting first decides whether a dedicated reader takes over or the
' built-in line loop runs. That loop checks the file format, reads the header, then dispatches
' each line on its first comma field and fills class-level command lists plus local per-file
' lists. Linking passes then attach TOL entries to TG groups; TOL, TG, MST and TXT objects to each
' feature of this file; and RFT commands to ALG commands in file order. Progress and cancellation
' are checked per line, and an exception ends the read with a message box.
Option Strict Off
Option Explicit On

Imports System.Collections.ObjectModel
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Threading
Imports System.Windows
Imports Common.BasisKlassen
Imports Common.BasisKlassen.Messages
Imports Common.CommonEnumerations
Imports Common.Helper
Imports Common.Resources
Imports CommunityToolkit.Mvvm.Messaging

Namespace ProcessINSFile
    Partial Public Class ClsCSVFeatures
        Inherits ObservableCollection(Of ClsCSVFeature)

        ''' <summary>
        ''' Returns True only when the chosen reader or the full loop plus all linking passes
        ''' complete. It returns False for an unsupported file format, cancellation, a feature line
        ''' whose reader returns Nothing, or a caught exception. al holds the file content, one
        ''' entry per line. FI supplies the short and full file names stamped onto features.
        ''' Features are appended to locAllCSVFeatures, which is not replaced. Operation is used
        ''' only for the status text and the DCA3 Plus line reader.
        ''' </summary>
        Public Function Einlesen_VonStringList(ByVal FI As FileInfo,
                                               ByVal al As List(Of String),
                                               ByRef locAllCSVFeatures As ClsCSVFeatures,
                                               ByVal Operation As ENUM_OPERATION,
                                               Optional progress As IProgress(Of ClsStatusBarInfo) = Nothing,
                                               Optional cancellationToken As CancellationToken = Nothing) As Boolean

            ' Declared outside the Try so the exception handler can report the line being parsed.
            ' The TXT case also advances it to skip consumed item lines.
            Dim b As Integer
            ' Starts as False, so every early Exit Function returns failure unless a branch has
            ' already set it.
            Dim erfolg As Boolean = False
            ' Used as the caption of the message boxes, so users can see which class and method
            ' reported a problem.
            Dim strMethodeName As String = $"{ConstClassName} - {NameOf(Einlesen_VonStringList)}"

            Try
                ' The company setting decides between the dedicated readers, the generic reader
                ' and the line loop that forms the rest of the method.
                Dim locFIrmaName = CSVSettings.Firma

                Select Case locFIrmaName
                    Case ENUM_COMPANIES.GM
                        ' The reader's outcome is not inspected here, so this branch returns True
                        ' unless the reader throws.
                        GM_CSV.Einlesen(FI, al, CSVSettings.SelectedLanguage, locAllCSVFeatures, Nothing)

                        erfolg = True
                    Case ENUM_COMPANIES.IXVIVAN_Regensburg
                        ' A new reader instance is stored in the field on each call. It receives
                        ' the caller's token and progress sink, so it reports progress and honours
                        ' cancellation by itself.
                        EinlesenBMWCSV = New ClsEinlesenBMWCSV
                        EinlesenBMWCSV.Einlesen(FI, al, locAllCSVFeatures, cancellationToken, progress)
                        erfolg = True
                    Case ENUM_COMPANIES.GENERIC
                        ' Here the generic reader's own Boolean becomes the method's result.
                        erfolg = Generic_CSV.Einlesen(FI, al, CSVSettings.SelectedLanguage, locAllCSVFeatures, Nothing)
                    Case Else
                        Dim LocLanguage = CSVSettings.SelectedLanguage
                        ' Its Message is reused as the text of every per-line progress report. The
                        ' linking passes later overwrite its Message and PGBMaximum.
                        Dim locStatusBarObject As New ClsStatusBarInfo With {.Operation = Operation, .Message = $"{Localize.Activity.Activity_Read} {FI.Name}", .HasAllDefined = True, .IsIndeterminate = False}
                        ' The local lists hold only items read by this call and are what the
                        ' linking passes search. The matching class-level lists keep accumulating
                        ' across calls.
                        Dim alleCSVOperations As New List(Of CSV_OPR)
                        Dim allesCSVMST As New List(Of oCSV_MST)
                        Dim allesCSVTG As New List(Of CSV_TG)
                        Dim allesCSVTOL As New List(Of CSV_TOL)
                        Dim allesCSVTXT As New List(Of CSV_TXT)
                        ' Holds only features added by this call, so the linking passes never
                        ' revisit features that were already in locAllCSVFeatures beforehand.
                        Dim LokaleListe As New List(Of ClsCSVFeature)

                        ' Starts at 0 and is handed to the format examiner and the header reader.
                        ' Afterwards it is the first line the loop parses; earlier lines count as
                        ' header lines.
                        Dim IndexZeile_NachSetBlock As Integer = 0

                        CSVFileType = New ClsExamineInspectionFileFormat(al, IndexZeile_NachSetBlock)

                        ' Unknown formats end the read before any header or feature is added,
                        ' after informing the user.
                        Select Case CSVFileType.InspectionFileType
                            Case ENUM_CSVFILE_TYPE.nicht_bekannt, ENUM_CSVFILE_TYPE.unbekanntes_CSVFormat_2007, ENUM_CSVFILE_TYPE.unbekanntesFormat
                                Dim strMessage As String = $"This file tpye is not yet supported:{System.Environment.NewLine}{System.Environment.NewLine}{CSVFileType.InspectionFileType}"
                                ' The message goes through the weak-reference messenger, so
                                ' whichever view has registered for it shows the box; this method
                                ' shows nothing itself in this branch.
                                WeakReferenceMessenger.Default.Send(New Common.BasisKlassen.Messages.SentMessagboxMessage(strMessage, strMethodeName, MessageBoxButton.OK, MessageBoxImage.Information))
                                erfolg = False
                                Exit Function
                        End Select

                        Dim LocReadHeaderInformation As New ClsReadHeaderInformation(locAllCSVFeatures, al)
                        ' The header reader receives the same lists the loop fills, so anything it
                        ' adds is seen by the linking passes like the loop's own features.
                        LocReadHeaderInformation.ReadHeaderInformation(locAllCSVFeatures, LokaleListe, AllCSVFeaturesAndOperations, IndexZeile_NachSetBlock, FI)

                        Dim tmpHeaderList = locAllCSVFeatures.CSVHeaderLinesList

                        ' These four flags form the loop's state. TG mode is decided once from the
                        ' first line. RSY/RPT mode lasts from an RSY line until a non-RPT line or
                        ' until the RSY's reference count is reached. TOLRPT is set by each SET
                        ' and cleared when that set's feature count is reached. At that point
                        ' TOL_Plus becomes True and is never cleared again in this method.
                        Dim Start_DCA_Feature_Definitions_Mit_TG As Boolean = False 'Abdeckung Lanromex - wird in Lanromex_Metrology_3.5.csv oder FMC_Metrology.csv verwendet
                        Dim Start_DCA_Feature_Definitions_Mit_TOL_Plus As Boolean = False 'Abdeckung Lanromex - wird in Lanromex_Metrology.csv verwendet
                        Dim Start_DCA_Feature_Definitions_Mit_DCA3_Plus_RSY_RPT As Boolean = False 'Abdeckung Lanromex - wird in Lanromex_Metrology_DCA3_Plus.csv verwendet
                        Dim Start_DCA_Feature_Definitions_Mit_TOLRPT As Boolean = False 'Abdeckung Lanromex - wird in Lanromex_Metrology_DCA3_Plus.csv verwendet


                        ' The progress bar maximum is the total line count, including any header
                        ' lines the loop skips.
                        locStatusBarObject.PGBMaximum = al.Count

                        ' Holds the most recent SET, which is given as ParentCSV_SET to OPR
                        ' commands and features. It stays Nothing until the first SET line.
                        Dim locSET As CSV_SET = Nothing

                        Dim IndexInformation = IIf(IndexZeile_NachSetBlock = 0, 0, IndexZeile_NachSetBlock)

                        ' A local source passed to the line readers so they can request
                        ' cancellation. It is checked together with the caller's token only after
                        ' the DCA3 Plus reader.
                        Dim cts As New CancellationTokenSource()
                        ' Reports about a hundred times for large files. For 1000 lines the
                        ' interval is 10. For 250 lines CInt(2.5) rounds to even, giving 2. For
                        ' 200 lines or fewer every line reports.
                        Dim progressInterval As Integer = If(al.Count > 200, CInt(al.Count / 100), 1)

                        ' The loop index is also advanced inside the TXT case, so item lines
                        ' consumed there are never parsed as commands.
                        For b = IndexInformation To al.Count - 1
                            Dim viewLine As String = al.Item(b)
                            ' Every raw line is traced with its 0-based index, which helps find
                            ' the line an import stumbled over.
                            Trace.WriteLine("Einlesen_CSVDatei - Line: " & b & " " & viewLine)
                            Trace.Flush()

                            ' Check for progress update
                            If (b + 1) Mod progressInterval = 0 OrElse b = al.Count - 1 Then
                                ' A new status object is built for each report, so a consumer that
                                ' keeps it does not see later changes. Value and the text use b +
                                ' 1, a 1-based count.
                                If progress IsNot Nothing Then
                                    progress.Report(New ClsStatusBarInfo(al.Count, True, False) With {.Message = locStatusBarObject.Message, .ProgressMessage = $"{b + 1} {Localize.Activity.Activity_Of} {al.Count}", .Value = b + 1})
                                End If
                            End If

                            ' Check for cancellation request
                            If cancellationToken.IsCancellationRequested Then
                                ' Cancellation returns False, but features and commands added so
                                ' far stay in the shared collections.
                                erfolg = False
                                Exit Function
                            End If

                            If b = 0 Then
                                Dim lineInfos() As String
                                Dim separators() As String = {","}

                                lineInfos = viewLine.Split(separators, StringSplitOptions.None)
                                ' A first line with 7 or 4 comma-separated fields, such as
                                ' "a,b,c,d", switches the whole file into TG mode. Or and OrElse
                                ' behave the same here, since both sides are plain comparisons.
                                If lineInfos.Length = 7 Or lineInfos.Length = 4 Then
                                    Start_DCA_Feature_Definitions_Mit_TG = True
                                End If
                            End If

                            ' In TG mode every line becomes a feature that holds only its raw
                            ' text, and command dispatch and header handling are skipped for the
                            ' rest of the file.
                            If Start_DCA_Feature_Definitions_Mit_TG Then
                                Dim tmpcsvFeature As New ClsCSVFeature With {.CSVInputLine = viewLine}

                                Select Case CSVSettings.Firma
                                    Case ENUM_COMPANIES.LANROMEX
                                        ' For one company the line is processed further; a Nothing
                                        ' result drops the line without ending the read.
                                        tmpcsvFeature = ProcessTheLanromexTXTFiles(tmpcsvFeature)
                                End Select

                                If tmpcsvFeature IsNot Nothing Then
                                    tmpcsvFeature.CSVFileName = FI.Name
                                    tmpcsvFeature.CSVFullFileName = FI.FullName

                                    locAllCSVFeatures.Add(tmpcsvFeature)
                                    LokaleListe.Add(tmpcsvFeature)

                                    ' Set after the Add, so it is the feature's 1-based position
                                    ' in the collection; the CSV line number is also 1-based.
                                    tmpcsvFeature.RowIndexInGrid = locAllCSVFeatures.Count
                                    tmpcsvFeature.LineNumberInCSVFile = b + 1
                                    AllCSVFeaturesAndOperations.Add(tmpcsvFeature)
                                End If
                                Continue For
                            End If

                            ' Lines below the start index would be stored as header text, with a
                            ' few values extracted per company.
                            If b < IndexZeile_NachSetBlock Then
                                Debugger.Break()
                                'HeaderList
                                locAllCSVFeatures.CSVHeaderLinesList.Add(viewLine)
                                Select Case CSVSettings.Firma
                                    Case ENUM_COMPANIES.Valvivia_Ingolstadt, ENUM_COMPANIES.VW_Wolfsburg, ENUM_COMPANIES.Jaguar_Land_Rover
                                        Select Case b
                                            ' For the three grouped company settings, the eighth
                                            ' header line holds the plan as its second
                                            ' space-separated token. "PLAN X12" gives X12.
                                            Case 7
                                                Dim Separatoren() As String = {" "}
                                                Dim chk() As String = viewLine.Split(Separatoren, StringSplitOptions.None)

                                                If chk.Length > 1 Then
                                                    CSVFileHeader.Inspectionplan = chk(1)
                                                End If
                                        End Select
                                    Case ENUM_COMPANIES.LANROMEX
                                        Dim Separatoren As String()
                                        ' For the company whose header carries DATUM: and Assy-No:
                                        ' markers, the text after the marker is stored; a line
                                        ' holding only the marker stores an empty string.
                                        If viewLine.Contains("DATUM:") Then
                                            Separatoren = {"DATUM:"}
                                            Dim chk As String() = viewLine.Split(Separatoren, StringSplitOptions.None)
                                            CSVFileHeader.DATUM = chk(1)
                                        End If
                                        If viewLine.Contains("Assy-No:") Then
                                            Separatoren = {"Assy-No:"}
                                            Dim chk As String() = viewLine.Split(Separatoren, StringSplitOptions.None)
                                            CSVFileHeader.LanromexAssemblyNo = chk(1).Trim
                                            Trace.WriteLine($"Assy-No: {CSVFileHeader.LanromexAssemblyNo}")

                                            CSVFileHeader.LanromexIsOldAssembly = False
                                            ' An assembly number counts as old when it starts with
                                            ' any listed ID. If the list holds "AB", then "AB123"
                                            ' is old and "XAB1" is not. The flag is reset first,
                                            ' so each Assy-No line decides afresh.
                                            For ic = 0 To FordsOldAssemblyIDs.Length - 1
                                                Dim id_ As String = FordsOldAssemblyIDs(ic)
                                                If CSVFileHeader.LanromexAssemblyNo.StartsWith(id_) Then
                                                    CSVFileHeader.LanromexIsOldAssembly = True
                                                    Exit For
                                                End If
                                            Next
                                            Trace.WriteLine($"LanromexIsOldAssembly: {CSVFileHeader.LanromexIsOldAssembly}")
                                        End If
                                    Case Else
                                        Select Case b
                                            Case 3
                                                Dim Separatoren() As String = {"SNR:"}
                                                Dim chk() As String = viewLine.Split(Separatoren, StringSplitOptions.None)
                                                CSVPlanName = "Test"

                                        End Select
                                End Select
                            Else
                                If True Then
                                    ' Lines starting with "$$" are skipped without being recorded
                                    ' as unsupported commands.
                                    If viewLine.StartsWith("$$") Then
                                        Continue For
                                    End If

                                    Dim Trennzeichen() As String = {","}
                                    Dim strArray() As String
                                    ' StringSplitOptions.None keeps empty fields, so field
                                    ' positions stay fixed. "TG,G1,,T1" gives four fields, the
                                    ' third one empty.
                                    strArray = viewLine.Split(Trennzeichen, StringSplitOptions.None)

                                    ' Fields are trimmed once here, so the positional reads and
                                    ' the command keyword comparison below ignore surrounding
                                    ' spaces.
                                    For ic = 0 To strArray.Length - 1
                                        strArray(ic) = strArray(ic).Trim
                                    Next

                                    ' RSY/RPT mode ends as soon as a line arrives whose keyword is
                                    ' not RPT.
                                    If Start_DCA_Feature_Definitions_Mit_DCA3_Plus_RSY_RPT Then
                                        If strArray(0).Trim <> "RPT" Then
                                            Start_DCA_Feature_Definitions_Mit_DCA3_Plus_RSY_RPT = False
                                        End If
                                    End If


                                    ' The first field is the command keyword; any keyword not
                                    ' listed is recorded as unsupported at the end.
                                    Select Case strArray(0).Trim
                                        Case "SET"
                                            ' A new SET first closes the previous open set by
                                            ' handing it to Add_LastFeatureSetToAllNonFeatures.
                                            ' Once one set has reached its declared count,
                                            ' TOL_Plus stays True, so from then on only the
                                            ' count-reached path closes sets.
                                            If ((Not Start_DCA_Feature_Definitions_Mit_TOL_Plus) AndAlso allSETCommands.Count > 0) Then
                                                Dim SetItem As CSV_SET = allSETCommands(allSETCommands.Count - 1)
                                                Add_LastFeatureSetToAllNonFeatures(SetItem)
                                                Start_DCA_Feature_Definitions_Mit_TOLRPT = False
                                            End If

                                            ' The SET is appended before its fields are read, so
                                            ' later features find it as the last entry of
                                            ' allSETCommands.
                                            locSET = New CSV_SET
                                            allSETCommands.Add(locSET)

                                            locSET = allSETCommands(allSETCommands.Count - 1)

                                            'SET - Kommando
                                            locSET.CSVInputLine = viewLine
                                            ' Field 1 is the set ID. Field 2 is taken as the
                                            ' expected feature count only when it is numeric;
                                            ' otherwise the default is kept.
                                            If strArray.Length > 1 Then
                                                locSET.ID = strArray(1).Trim
                                            End If

                                            If strArray.Length > 2 Then
                                                If IsNumeric(strArray(2).Trim) Then
                                                    locSET.NumberOfFeatures = strArray(2).Trim
                                                End If
                                            End If


                                            ' Features read from here on become members of this
                                            ' set until its count is reached.
                                            Start_DCA_Feature_Definitions_Mit_TOLRPT = True

                                        Case "TOL"
                                            ' The TOL line is parsed by CSV_TOL itself with the
                                            ' current settings; the index stored is the 0-based
                                            ' line index.
                                            Dim tmpTOL = New CSV_TOL(viewLine, CSVSettings) With {.IndexOfLineInCSVFile = b}

                                            ' Added to the class lists and to the local list; only
                                            ' the local list is searched when TOL entries are
                                            ' linked below.
                                            allTOLCommands.Add(tmpTOL)
                                            allNONFeatures.Add(tmpTOL)
                                            allesCSVTOL.Add(tmpTOL)

                                        Case "TG"
                                            Dim tmpTG = New CSV_TG With {.CSVInputLine = viewLine}

                                            If strArray.Length >= 2 Then
                                                If String.IsNullOrEmpty(strArray(1)) = False Then
                                                    tmpTG.Name = strArray(1)
                                                End If
                                            End If

                                            ' A third field that CInt cannot read means the line
                                            ' has no count. "TG,G1,3,T1,T2,T3" gives count 3 with
                                            ' items from field 3. "TG,G1,T1,T2" fails on "T1", so
                                            ' the count becomes 4 - 2 = 2 and items start at field
                                            ' 2.
                                            Dim ErrorParsingArguments = False
                                            If strArray.Length >= 3 Then
                                                If String.IsNullOrEmpty(strArray(2)) = False Then
                                                    Try
                                                        tmpTG.NumberOfItems = CInt(strArray(2))
                                                    Catch ex As Exception
                                                        ErrorParsingArguments = True
                                                    End Try
                                                End If
                                            End If

                                            '''''''''''''''''''''''''''''''''''''''''''''
                                            'Try to read all Items of the TG-Feature
                                            '''''''''''''''''''''''''''''''''''''''''''''

                                            Dim FirstItemIndex As Integer = 3
                                            If ErrorParsingArguments Then
                                                tmpTG.NumberOfItems = strArray.Length - 2
                                                FirstItemIndex = 2
                                            End If

                                            ' Empty fields are skipped, so Items.Count can be
                                            ' smaller than NumberOfItems.
                                            For y = FirstItemIndex To strArray.Length - 1
                                                If String.IsNullOrEmpty(strArray(y)) = False Then
                                                    tmpTG.Items.Add(strArray(y))
                                                End If
                                            Next

                                            tmpTG.IndexOfLineInCSVFile = b

                                            allTGCommands.Add(tmpTG)
                                            allNONFeatures.Add(tmpTG)
                                            allesCSVTG.Add(tmpTG)

                                        ' Field 1 is the TXT name and field 9 the number of
                                        ' following lines that are its items.
                                        Case "TXT"
                                            Dim tmpTXT As New CSV_TXT With {.CSVInputLine = viewLine}

                                            If strArray.Length >= 2 Then
                                                If String.IsNullOrEmpty(strArray(1)) = False Then
                                                    tmpTXT.Name = strArray(1)
                                                End If
                                            End If

                                            If strArray.Length >= 10 Then
                                                If String.IsNullOrEmpty(strArray(9)) = False Then
                                                    ' NumberOfItems is converted implicitly (Option
                                                    ' Strict Off); text that cannot be converted raises
                                                    ' an exception that ends the whole read through the
                                                    ' outer handler.
                                                    tmpTXT.NumberOfItems = strArray(9)
                                                End If
                                            End If

                                            Dim _AnzZl As Integer = 0
                                            If Not tmpTXT.NumberOfItems = 0 Then
                                                For _AnzZl = 1 To tmpTXT.NumberOfItems
                                                    b += 1
                                                    tmpTXT.Items.Add(al(b).Trim(" "c))
                                                    tmpTXT.AllItems.Add(al(b).Trim(" "c))
                                                Next
                                            End If

                                            ' Because b has been advanced, this is the index of
                                            ' the last item line, not of the TXT line itself.
                                            tmpTXT.IndexOfLineInCSVFile = b

                                            allTXTCommands.Add(tmpTXT)
                                            allNONFeatures.Add(tmpTXT)
                                            allesCSVTXT.Add(tmpTXT)

                                        Case "WIN"
                                            ' WIN lines are recorded with their 0-based index and
                                            ' keyword so they can be listed as unsupported.
                                            MyNotSupportedCommands.Add(New oNotSupportedCommand(b, "WIN", viewLine))

                                        Case "OPR"
                                            ' The OPR is tied to the SET current at this point,
                                            ' Nothing before the first SET, and gets a 1-based
                                            ' line number.
                                            Dim tmpcsvOperation As New CSV_OPR With {.CSVFileName = FI.Name,
                                                            .CSVFullFileName = FI.FullName,
                                                            .CSVInputLine = viewLine,
                                                            .LineNumberInCSVFile = b + 1,
                                                            .ParentCSV_SET = locSET
                                                            }

                                            ' Only lines Einlesen_OPRZeile accepts enter the
                                            ' command lists; the rest are recorded as unsupported.
                                            If Einlesen_OPRZeile(tmpcsvOperation, CSVSettings) Then
                                                allNONFeatures.Add(tmpcsvOperation)
                                                allOPRCommands.Add(tmpcsvOperation)

                                                ' The OPR takes a place in the combined list. A
                                                ' later feature with the same name is linked to it
                                                ' instead of being added there itself.
                                                AllCSVFeaturesAndOperations.Add(tmpcsvOperation)
                                            Else
                                                MyNotSupportedCommands.Add(New oNotSupportedCommand(b, "OPR", viewLine))
                                            End If

                                        Case "MST"
                                            Dim tmpCSVMST As oCSV_MST = Nothing

                                            ' MST lines are parsed differently per company
                                            ' setting, and companies without a branch record them
                                            ' as unsupported.
                                            Select Case CSVSettings.Firma
                                                Case ENUM_COMPANIES.Valvivia_Ingolstadt, ENUM_COMPANIES.VW_Wolfsburg, ENUM_COMPANIES.Jaguar_Land_Rover
                                                    tmpCSVMST = New oCSV_MST With {.CSVInputLine = viewLine}

                                                    If strArray.Length >= 2 Then
                                                        If String.IsNullOrEmpty(strArray(1)) = False Then
                                                            tmpCSVMST.MSTName = strArray(1)
                                                        End If
                                                    End If

                                                    If strArray.Length >= 3 Then
                                                        If String.IsNullOrEmpty(strArray(2)) = False Then
                                                            ' The count must be an integer; CStr(CInt(...))
                                                            ' normalises text such as " 4", and non-numeric text
                                                            ' throws into the outer handler.
                                                            tmpCSVMST.NumberOfParameters = CStr(CInt(strArray(2)))
                                                        End If
                                                    End If

                                                    If strArray.Length >= 4 Then
                                                        If String.IsNullOrEmpty(strArray(3)) = False Then
                                                            ' The strategy name from field 3 is kept twice, once
                                                            ' as the value that may later change and once as it
                                                            ' stood in the file.
                                                            tmpCSVMST.StrategyName = strArray(3).Trim()
                                                            tmpCSVMST.StrategyNameInCSVFile = tmpCSVMST.StrategyName
                                                        End If
                                                    End If

                                                    Dim strOnlySplit As String() = viewLine.Split(Trennzeichen, StringSplitOptions.None)
                                                    Dim NonEmpetyStrings As Integer = 0
                                                    For Each subString In strOnlySplit
                                                        If Not subString = String.Empty Then
                                                            NonEmpetyStrings += 1
                                                        End If
                                                    Next

                                                    ' Parameters follow the strategy in name/value order
                                                    ' starting at field 4: an even step reads a name at
                                                    ' field 2 + ix and the next odd step reads a value
                                                    ' and adds the pair. With 5 parameters, fields 4 to
                                                    ' 7 give two pairs. With 4, field 6 is read as a
                                                    ' name but never paired.
                                                    If tmpCSVMST.NumberOfParameters > 1 Then
                                                        Dim paramOnhame As String = String.Empty
                                                        ' Name and value are declared outside the loop, so a
                                                        ' name read at an even step pairs with the value
                                                        ' read at the next odd step.
                                                        Dim paramValue As String = String.Empty

                                                        For ix As Integer = 2 To tmpCSVMST.NumberOfParameters
                                                            Dim indexOfParamVal = 3 + ix
                                                            Dim indexOfParamName = 2 + ix

                                                            If ix Mod 2 = 0 Then
                                                                ' The length test (3 + ix) guarantees that field 2 +
                                                                ' ix exists before it is read.
                                                                If strArray.Length >= indexOfParamVal Then
                                                                    If String.IsNullOrEmpty(strArray(indexOfParamName)) = False Then
                                                                        paramOnhame = strArray(indexOfParamName).Trim
                                                                    End If
                                                                End If
                                                            Else
                                                                If strArray.Length >= indexOfParamVal Then
                                                                    If String.IsNullOrEmpty(strArray(indexOfParamName)) = False Then
                                                                        paramValue = strArray(indexOfParamName).Trim
                                                                    Else
                                                                        paramValue = ""
                                                                    End If
                                                                End If

                                                                Dim locParamPair As New oParamPair With {.ParamName = paramOnhame, .ParamValue = paramValue, .ParamValueUnflipped = paramValue}
                                                                tmpCSVMST.ParamPairs.Add(locParamPair)

                                                            End If

                                                        Next
                                                    End If

                                                    tmpCSVMST.IndexOfLineInCSVFile = b
                                                    allMSTCommands.Add(tmpCSVMST)
                                                    allNONFeatures.Add(tmpCSVMST)
                                                    allesCSVMST.Add(tmpCSVMST)
                                                Case ENUM_COMPANIES.Mercedes_Benz
                                                    tmpCSVMST = New oCSV_MST With {.CSVInputLine = viewLine}

                                                    Dim paramNames() As String = Nothing
                                                    If strArray.Length >= 2 Then
                                                        If String.IsNullOrEmpty(strArray(1)) = False Then
                                                            tmpCSVMST.MSTName = strArray(1)

                                                            ' The MST name carries its parameter names before a
                                                            ' single dot, separated by "|". "P|Q.S" gives the
                                                            ' names P and Q; a name with no dot or with two dots
                                                            ' gives none.
                                                            Dim chk() As String = strArray(1).Split(".", StringSplitOptions.None)
                                                            If chk.Length = 2 Then
                                                                paramNames = chk(0).Split("|", StringSplitOptions.None)
                                                            End If
                                                        End If
                                                    End If

                                                    If strArray.Length >= 3 Then
                                                        If String.IsNullOrEmpty(strArray(2)) = False Then
                                                            tmpCSVMST.NumberOfParameters = CStr(CInt(strArray(2)))
                                                        End If
                                                    End If

                                                    If Not paramNames Is Nothing Then
                                                        ' Pairs are built only when the name count equals
                                                        ' the declared count and the line has exactly that
                                                        ' many values after field 2. "MST,P|Q.S,2,1.5,2.0"
                                                        ' gives P=1.5 and Q=2.0.
                                                        If paramNames.Length = tmpCSVMST.NumberOfParameters Then
                                                            If strArray.Length = tmpCSVMST.NumberOfParameters + 3 Then
                                                                For ix As Integer = 0 To paramNames.Length - 1
                                                                    Dim tmpPPP As New oParamPair
                                                                    tmpPPP.ParamName = paramNames(ix)
                                                                    tmpPPP.ParamValue = strArray(3 + ix)

                                                                    tmpCSVMST.ParamPairs.Add(tmpPPP)
                                                                Next
                                                            End If
                                                        End If
                                                    End If

                                                    tmpCSVMST.IndexOfLineInCSVFile = b
                                                    allMSTCommands.Add(tmpCSVMST)
                                                    allNONFeatures.Add(tmpCSVMST)
                                                    allesCSVMST.Add(tmpCSVMST)


                                                Case Else
                                                    MyNotSupportedCommands.Add(New oNotSupportedCommand(b, "MST", viewLine))
                                            End Select


                                        Case "RFT"
                                            ' Field 1 is the referenced feature. Every field from
                                            ' 2 on, empty ones included, is kept as a parameter.
                                            Dim csvRFT As New CSV_RFT With {.CSVInputLine = viewLine}

                                            If strArray.Length >= 2 Then
                                                If String.IsNullOrEmpty(strArray(1)) = False Then
                                                    csvRFT.ReferenceFeature = strArray(1)
                                                End If
                                            End If

                                            If strArray.Length >= 3 Then
                                                Dim ifng = strArray.Length - 1

                                                For ix = 2 To ifng
                                                    csvRFT.Parameters.Add(strArray(ix))
                                                Next
                                            End If

                                            allNONFeatures.Add(csvRFT)
                                            ' Order in allRFTCommands matters: the ALG pass after
                                            ' the loop takes RFT commands from the front of this
                                            ' list.
                                            allRFTCommands.Add(csvRFT)

                                        Case "ALG"
                                            Dim tmpCSVAlign As New CSV_ALG With {.CSVInputLine = viewLine}

                                            If strArray.Length >= 2 Then
                                                If String.IsNullOrEmpty(strArray(1)) = False Then
                                                    ' Hyphens in the reference system name become
                                                    ' underscores, so "RS-1" is stored as "RS_1".
                                                    tmpCSVAlign.ReferenceSystenName = strArray(1).Replace("-", "_")
                                                End If
                                            End If

                                            If strArray.Length >= 3 Then
                                                If String.IsNullOrEmpty(strArray(2)) = False Then
                                                    tmpCSVAlign.Type = strArray(2)
                                                End If
                                            End If

                                            If strArray.Length >= 4 Then
                                                If String.IsNullOrEmpty(strArray(3)) = False Then
                                                    ' This count later decides how many RFT commands the
                                                    ' ALG claims.
                                                    tmpCSVAlign.NumberOfReferenceFeatures = strArray(3)
                                                End If
                                            End If

                                            If strArray.Length >= 5 Then
                                                ' The three grouped company settings read field 4 as
                                                ' the iteration count. The others keep every
                                                ' non-empty field from 4 on as a parameter.
                                                Select Case CSVSettings.Firma
                                                    Case ENUM_COMPANIES.Valvivia_Ingolstadt, ENUM_COMPANIES.VW_Wolfsburg, ENUM_COMPANIES.Jaguar_Land_Rover
                                                        tmpCSVAlign.NumberOfIterations = strArray(4)
                                                    Case Else
                                                        Dim ifng = strArray.Length - 1

                                                        For ix = 4 To ifng
                                                            If String.IsNullOrEmpty(strArray(ix)) = False Then
                                                                tmpCSVAlign.Parameters.Add(strArray(ix))
                                                            End If
                                                        Next
                                                End Select
                                            End If

                                            If strArray.Length >= 6 Then
                                                ' Field 5 is stored as terminating conditions for
                                                ' every company, so outside the three grouped
                                                ' settings it also appears in Parameters.
                                                tmpCSVAlign.TerminatingConditions = strArray(5)
                                            End If

                                            allNONFeatures.Add(tmpCSVAlign)
                                            allALGCommands.Add(tmpCSVAlign)

                                        ' Every geometric or distance keyword is read as a feature
                                        ' by the line readers.
                                        Case "BPT-C", "SLT-C", "CIR-C", "SPH-C", "CYL-C", "CON-C", "PLN-C", "HEX-C", "ELL-C", "UDF-C", "ANG-C", "PT-C", "LN-C", "DIST", "DIST-C", "BPT", "SLT", "CIR", "SPH", "CYL", "CON", "PLN", "HEX", "ELL", "UDF", "ANG", "LTT", "SEC", "PT", "LN", "ADIS-C", "TELRILIN_REF", "TELRILIN_PROFILE"
                                            Select Case CSVSettings.Firma
                                                Case ENUM_COMPANIES.Valvivia_Ingolstadt, ENUM_COMPANIES.VW_Wolfsburg, ENUM_COMPANIES.Jaguar_Land_Rover
                                                    ' For the three grouped company settings, planes
                                                    ' bypass the normal path. They go only to this
                                                    ' collection and the plane lists, not to
                                                    ' locAllCSVFeatures or LokaleListe, so the linking
                                                    ' passes never touch them.
                                                    If strArray(0).Trim = "PLN" Then
                                                        Dim tempCSVFeature = New ClsCSVFeature(Me, FI) With {.ParentCSV_SET = locSET, .CSVInputLine = viewLine, .LineNumberInCSVFile = b + 1}
                                                        ' A Nothing result from the line reader ends the
                                                        ' whole read with failure.
                                                        Dim kip = Einlesen_CSVZeile(tempCSVFeature, CSVSettings, ENUM_OPERATION.Read, cts)
                                                        If kip Is Nothing Then
                                                            erfolg = False
                                                            Exit Function
                                                        End If

                                                        FindPCDTypeAndAssignAssociatedImage(tempCSVFeature)

                                                        Dim _IsDoubletEntry As Boolean = False
                                                        Try
                                                            ' An exception from Add is taken as a duplicate
                                                            ' plane name; the later plane is dropped and the
                                                            ' first one kept.
                                                            PlaneFeatureDictionary.Add(tempCSVFeature.CSVFeatureName, tempCSVFeature)
                                                        Catch ex As Exception
                                                            _IsDoubletEntry = True
                                                        End Try

                                                        If _IsDoubletEntry Then
                                                            Continue For
                                                        End If

                                                        Me.Add(tempCSVFeature)
                                                        AllPlaneFeatures.Add(tempCSVFeature)

                                                        Continue For
                                                    End If
                                            End Select

                                            ' Built with this collection as parent and the current
                                            ' SET. The parent's file type then decides which line
                                            ' reader runs.
                                            Dim tmpCSVFeature = New ClsCSVFeature(Me, FI) With {.ParentCSV_SET = locSET, .XMLPostFix = CSVSettings.XMLPostFix, .CSVInputLine = viewLine, .LineNumberInCSVFile = b + 1}
                                            Dim locEinlesenZeile = New ClsEinlesenZeile(cts)

                                            ' Both DCA3 Plus variants use the dedicated reader,
                                            ' which can cancel through cts. The check afterwards
                                            ' stops the read when either token has been cancelled.
                                            If (tmpCSVFeature.Parent.CSVFileType.InspectionFileType = ENUM_CSVFILE_TYPE.Lanromex_DCA3_Plus_V20_All_Features OrElse tmpCSVFeature.Parent.CSVFileType.InspectionFileType = ENUM_CSVFILE_TYPE.Lanromex_DCA3_Plus_V20) Then
                                                tmpCSVFeature = locEinlesenZeile.DCA3_Plus(tmpCSVFeature, CSVSettings, Operation)
                                                If cancellationToken.IsCancellationRequested OrElse cts.IsCancellationRequested Then
                                                    erfolg = False
                                                    Exit Function
                                                End If
                                            Else
                                                tmpCSVFeature = Einlesen_CSVZeile(tmpCSVFeature, CSVSettings, ENUM_OPERATION.Read, cts)
                                            End If

                                            ' A feature line that cannot be read aborts the whole
                                            ' file, not just the line.
                                            If tmpCSVFeature Is Nothing Then
                                                erfolg = False
                                                Exit Function
                                            Else
                                                FindPCDTypeAndAssignAssociatedImage(tmpCSVFeature)
                                                locAllCSVFeatures.Add(tmpCSVFeature)
                                                LokaleListe.Add(tmpCSVFeature)

                                                ' The line number is assigned again after reading,
                                                ' in case the reader changed it. RowIndexInGrid is
                                                ' the 1-based position after the Add.
                                                tmpCSVFeature.LineNumberInCSVFile = b + 1
                                                tmpCSVFeature.RowIndexInGrid = locAllCSVFeatures.Count

                                                ' Only OPR commands already read are searched. A
                                                ' feature whose name matches one is linked to it and
                                                ' left out of AllCSVFeaturesAndOperations, where the
                                                ' OPR stands in its place.
                                                Dim _oprifx = FindOPRByName(tmpCSVFeature.CSVFeatureName, allOPRCommands)
                                                If _oprifx Is Nothing Then
                                                    AllCSVFeaturesAndOperations.Add(tmpCSVFeature)
                                                Else
                                                    Dim LoctmpCSVOperation = TryCast(_oprifx, CSV_OPR)
                                                    If Not LoctmpCSVOperation Is Nothing Then
                                                        tmpCSVFeature.OPR = LoctmpCSVOperation
                                                    End If
                                                End If

                                                ' Inside an open set the feature joins the last SET
                                                ' read. Its names are joined with commas: a set with
                                                ' count 3 and features A, B, C gives "A,B,C". At the
                                                ' third feature the set is closed and TOL_Plus is
                                                ' switched on.
                                                If Start_DCA_Feature_Definitions_Mit_TOLRPT Then
                                                    tmpCSVFeature.IsSetMember = True

                                                    Dim _actualSet As CSV_SET = allSETCommands(allSETCommands.Count - 1)

                                                    tmpCSVFeature.ParentCSV_SET = _actualSet
                                                    _actualSet.Features.Add(tmpCSVFeature)
                                                    _actualSet.CurrentFeatureNumber += 1

                                                    If _actualSet.CurrentFeatureNumber = 1 Then
                                                        _actualSet.AllFeaturesInOneLine += tmpCSVFeature.CSVFeatureName
                                                    Else
                                                        _actualSet.AllFeaturesInOneLine += "," & tmpCSVFeature.CSVFeatureName
                                                    End If

                                                    ' If the declared count never matches, for example
                                                    ' when it was not numeric, the set stays open and
                                                    ' keeps collecting features.
                                                    If _actualSet.CurrentFeatureNumber = _actualSet.NumberOfFeatures Then
                                                        Add_LastFeatureSetToAllNonFeatures(_actualSet)
                                                        Start_DCA_Feature_Definitions_Mit_TOLRPT = False
                                                        Start_DCA_Feature_Definitions_Mit_TOL_Plus = True
                                                    End If
                                                End If
                                            End If

                                        Case "VER"
                                            Select Case CSVSettings.Firma
                                                Case ENUM_COMPANIES.Valvivia_Ingolstadt, ENUM_COMPANIES.VW_Wolfsburg, ENUM_COMPANIES.Jaguar_Land_Rover
                                                    ' Only the three grouped company settings keep the
                                                    ' VER line and copy its version fields to the class;
                                                    ' other companies ignore it.
                                                    VER_CSVLine = viewLine

                                                    MTAVersionInformation = New ClsVERInformation(strArray)
                                                    VersionOfInterface = MTAVersionInformation.VersionOfInterface
                                                    VersionOfVALVIVIAExtensions = MTAVersionInformation.VersionOfValviviaExtensions
                                                    GeneratingSystem = MTAVersionInformation.GeneratingSystem
                                                    VersionOfGeneratingSystem = MTAVersionInformation.VersionOfGeneratingSystem
                                            End Select


                                        Case "RSY"
                                            ' The RSY line starts RSY/RPT mode. Continue For skips
                                            ' the rest of the iteration.
                                            Start_DCA_Feature_Definitions_Mit_DCA3_Plus_RSY_RPT = True

                                            Dim tmpCSVRSY As New CSV_RSY With {.CSVInputLine = viewLine}
                                            If Einlesen_RSY(tmpCSVRSY) Then
                                                allNONFeatures.Add(tmpCSVRSY)
                                                allRSYCommands.Add(tmpCSVRSY)
                                            End If
                                            Continue For

                                        Case "RPT"
                                            Dim tmpCSVRPT As New CSV_RPT With {.CSVInputLine = viewLine}

                                            ' An RPT attaches to the most recent RSY read. When
                                            ' that RSY holds its declared number of references,
                                            ' the mode ends.
                                            Dim _CSVRSY As CSV_RSY = allRSYCommands(allRSYCommands.Count - 1) 'Der letzte RSY Command

                                            If Einlesen_RPTFeature(tmpCSVRPT) Then
                                                allNONFeatures.Add(tmpCSVRPT)
                                                allRPTCommands.Add(tmpCSVRPT)

                                                _CSVRSY.ReferenceFeatures.Add(tmpCSVRPT)
                                                If _CSVRSY.ReferenceFeatures.Count = _CSVRSY.NumberOfFeatures Then
                                                    Start_DCA_Feature_Definitions_Mit_DCA3_Plus_RSY_RPT = False
                                                End If
                                            End If

                                        Case Else
                                            ' Blank keywords, such as empty lines, are skipped
                                            ' silently; any other unknown keyword is recorded with
                                            ' its 0-based line index.
                                            If Not strArray(0).Trim = "" Then
                                                MyNotSupportedCommands.Add(New oNotSupportedCommand(b, strArray(0).Trim, viewLine))
                                            End If
                                    End Select
                                End If
                            End If
                        Next 'for i = IndexZeile_NachSetBlock to al.count-1

                        ' Each feature in this collection, planes included, is given this
                        ' collection as parent again after the loop.
                        For Each tmpcsvFeature In Me
                            tmpcsvFeature.Parent = Me
                        Next


                        Dim xx = 0
                        ' The linking passes report the same status object each time, so consumers
                        ' see the message and maximum change but no per-item value.
                        locStatusBarObject.PGBMaximum = allesCSVTG.Count
                        locStatusBarObject.Message = "Processing TOL items"

                        For Each tmpTG In allesCSVTG
                            xx = allesCSVTG.IndexOf(tmpTG)
                            If progress IsNot Nothing Then
                                progress.Report(locStatusBarObject)
                            End If

                            ' Each TG item name is looked up among this file's TOL entries, and
                            ' the TOL is added only when its name equals the item exactly.
                            For Each stritem As String In tmpTG.Items
                                Dim tmpTOL = FindTOLByName(stritem, allesCSVTOL)
                                If Not tmpTOL Is Nothing Then
                                    If stritem = tmpTOL.Name Then
                                        tmpTG.TolItems.Add(tmpTOL)
                                    End If
                                End If
                            Next

                            Continue For

                        Next 'For Each tmpTG In allesCSVTG


                        xx = 0
                        locStatusBarObject.PGBMaximum = LokaleListe.Count
                        locStatusBarObject.Message = "Assigning TG and TOL items"

                        For Each tmpcsvFeature As ClsCSVFeature In LokaleListe
                            xx = LokaleListe.IndexOf(tmpcsvFeature)
                            If progress IsNot Nothing Then
                                progress.Report(locStatusBarObject)
                            End If

                            ' foundIT stays 0, so the TG lookup always runs after the TOL lookup.
                            Dim foundIT = 0

                            'TOL
                            Dim foundTol As New CSV_TOL
                            ' TOL and TG are both looked up by the feature's TOLName, so one
                            ' feature can get both. InitializeERuleDimensions runs after each
                            ' assignment.
                            foundTol = FindTOLByName(tmpcsvFeature.TOLName, allesCSVTOL)
                            If Not foundTol Is Nothing Then
                                tmpcsvFeature.TOL = foundTol
                                tmpcsvFeature.InitializeERuleDimensions()
                            End If

                            'TG
                            If foundIT = 0 Then
                                Dim foundTG = FindTGByName(tmpcsvFeature.TOLName, allesCSVTG)
                                If Not foundTG Is Nothing Then
                                    tmpcsvFeature.TG = foundTG
                                    tmpcsvFeature.InitializeERuleDimensions()
                                End If
                            End If

                            ' For one company, features with neither TOL nor TG still get their
                            ' rule dimensions initialised.
                            If (tmpcsvFeature.TOL Is Nothing AndAlso tmpcsvFeature.TG Is Nothing) Then
                                Select Case CSVSettings.Firma
                                    Case ENUM_COMPANIES.Mercedes_Benz
                                        tmpcsvFeature.InitializeERuleDimensions()
                                End Select
                            End If

                            xx += 1
                        Next


                        xx = 0
                        locStatusBarObject.PGBMaximum = LokaleListe.Count
                        locStatusBarObject.Message = "Assigning MST items"

                        For Each tmpcsvFeature As ClsCSVFeature In LokaleListe
                            xx = LokaleListe.IndexOf(tmpcsvFeature)
                            If progress IsNot Nothing Then
                                progress.Report(locStatusBarObject)
                            End If

                            ' Links each feature to the MST named by its MSTName and copies two
                            ' role parameters as doubles into MeasureDepth and MeasureSpacer.
                            Dim foundmst = FindMSTByName(tmpcsvFeature.MSTName, allesCSVMST)
                            If Not foundmst Is Nothing Then
                                'Hier werden die 2 wichtigiten Optionen aus einem MST-Kommando ausgelesen und weitergegeben
                                tmpcsvFeature.MST = foundmst

                                Dim locTmp As String = foundmst.FindParamValueByRolename("TELRILIN_OFFSET_PROBING_PT")
                                If Not String.IsNullOrEmpty(locTmp) Then
                                    tmpcsvFeature.MeasureDepth = ToDouble(locTmp)
                                End If

                                locTmp = foundmst.FindParamValueByRolename("TELRILIN_DIST_PLANE_PT")
                                If Not String.IsNullOrEmpty(locTmp) Then
                                    tmpcsvFeature.MeasureSpacer = ToDouble(locTmp)
                                End If

                                Select Case CSVSettings.Firma
                                    Case ENUM_COMPANIES.Valvivia_Ingolstadt, ENUM_COMPANIES.VW_Wolfsburg, ENUM_COMPANIES.Jaguar_Land_Rover
                                        ' For the three grouped company settings, the MST also
                                        ' points back to the feature; when several features share
                                        ' one MST, the last one processed wins.
                                        foundmst.CSVFeature = tmpcsvFeature
                                    Case Else

                                End Select
                                ' A standard-part parameter, when present, becomes the feature's
                                ' Normteil from its value.
                                Dim pp = foundmst.FindParamPairByRolename("TELRILIN_STANDARDPART")
                                If Not pp Is Nothing Then
                                    tmpcsvFeature.Normteil = New Normteil(pp.ParamValue)
                                End If

                                ' The original strategy name selects the feature type and its
                                ' image. Names not listed leave both as the line reader set them.
                                Dim strOrgMST = tmpcsvFeature.GetOriginalMessStrategyName

                                Select Case strOrgMST
                                    Case "TELRILIN_ZZ"
                                        tmpcsvFeature.PCDFeatureFeatureType = PCDLRN.OBTYPE.OBTYPE_POINT
                                        tmpcsvFeature.PCDFeatureBitmapSourceUri = GlobalImageSourceUriClass.const_point
                                    Case "TELRILIN_VE"
                                        tmpcsvFeature.PCDFeatureFeatureType = PCDLRN.OBTYPE.OBTYPE_LIN_DIST
                                        tmpcsvFeature.PCDFeatureBitmapSourceUri = GlobalImageSourceUriClass.const_point
                                    Case "TELRILIN_VH"
                                        tmpcsvFeature.PCDFeatureFeatureType = PCDLRN.OBTYPE.OBTYPE_PLANE
                                        tmpcsvFeature.PCDFeatureBitmapSourceUri = GlobalImageSourceUriClass.const_point
                                    Case "TELRILIN_VI"
                                        tmpcsvFeature.PCDFeatureFeatureType = PCDLRN.OBTYPE.OBTYPE_LINE
                                        tmpcsvFeature.PCDFeatureBitmapSourceUri = GlobalImageSourceUriClass.const_point
                                    Case "TELRILIN_VK"
                                        tmpcsvFeature.PCDFeatureFeatureType = PCDLRN.OBTYPE.OBTYPE_LINE
                                        tmpcsvFeature.PCDFeatureBitmapSourceUri = GlobalImageSourceUriClass.const_point
                                    Case "TELRILIN_LA", "TELRILIN_LF"
                                        tmpcsvFeature.PCDFeatureFeatureType = PCDLRN.OBTYPE.OBTYPE_DIM_CONE
                                        tmpcsvFeature.PCDFeatureBitmapSourceUri = GlobalImageSourceUriClass.auto_cone_feature
                                    Case "TELRILIN_LC"
                                        tmpcsvFeature.PCDFeatureFeatureType = PCDLRN.OBTYPE.OBTYPE_DIM_SPHERE
                                        tmpcsvFeature.PCDFeatureBitmapSourceUri = GlobalImageSourceUriClass.auto_sphere_feature
                                    Case "TELRILIN_LB", "TELRILIN_LD", "TELRILIN_LG"
                                        tmpcsvFeature.PCDFeatureFeatureType = PCDLRN.OBTYPE.OBTYPE_DIM_CYLINDER
                                        tmpcsvFeature.PCDFeatureBitmapSourceUri = GlobalImageSourceUriClass.auto_cylinder_feature
                                    Case "TELRILIN_LE", "TELRILIN_CK", "TELRILIN_HK" 'Loch oder Zapfen
                                        tmpcsvFeature.PCDFeatureFeatureType = PCDLRN.OBTYPE.OBTYPE_DIM_CIRCLE
                                        tmpcsvFeature.PCDFeatureBitmapSourceUri = GlobalImageSourceUriClass.auto_circle_feature
                                    Case "TELRILIN_DK", "TELRILIN_IK"
                                        tmpcsvFeature.PCDFeatureFeatureType = PCDLRN.OBTYPE.OBTYPE_DIM_ROUNDSLOT
                                        tmpcsvFeature.PCDFeatureBitmapSourceUri = GlobalImageSourceUriClass.auto_roundslot_feature
                                    Case "TELRILIN_EK"
                                        tmpcsvFeature.PCDFeatureFeatureType = PCDLRN.OBTYPE.OBTYPE_DIM_SQUARESLOT
                                        tmpcsvFeature.PCDFeatureBitmapSourceUri = GlobalImageSourceUriClass.auto_squareslot_feature
                                End Select

                            End If

                            xx += 1
                        Next

                        '########### Zuordnung TXT
                        xx = 0
                        locStatusBarObject.PGBMaximum = LokaleListe.Count
                        locStatusBarObject.Message = "Assigning TXT items"

                        For Each tmpcsvFeature As ClsCSVFeature In LokaleListe
                            xx = LokaleListe.IndexOf(tmpcsvFeature)
                            If progress IsNot Nothing Then
                                progress.Report(locStatusBarObject)
                            End If
                            Dim CmpTXT = tmpcsvFeature.TXTName

                            ' Each feature is linked to the TXT named by its TXTName, searched
                            ' among this file's TXT commands.
                            Dim foundTXT = FindTXTByName(CmpTXT, allesCSVTXT)

                            ' Only for the first of the three grouped company settings, a feature
                            ' without a TXT gets one made up as "MP <name>". This happens only
                            ' when it has a TG and at least one of the TG's TOL items has
                            ' OutputFlag "1"; otherwise it is skipped.
                            If foundTXT Is Nothing AndAlso CSVSettings.Firma = ENUM_COMPANIES.Valvivia_Ingolstadt Then
                                Dim _Ipruefen = False
                                If tmpcsvFeature.TG Is Nothing Then
                                    Continue For
                                Else
                                    For Each tmpTOLItem In tmpcsvFeature.TG.TolItems
                                        If String.Equals(tmpTOLItem.OutputFlag, "1") Then
                                            _Ipruefen = True
                                            Exit For
                                        End If
                                    Next
                                    If Not _Ipruefen Then
                                        Continue For
                                    End If
                                End If
                                foundTXT = New CSV_TXT()
                                foundTXT.Items.Add("MP " & tmpcsvFeature.CSVFeatureName)
                            ElseIf foundTXT Is Nothing Then
                                Continue For
                            Else

                            End If

                            If foundTXT.Items.Count > 0 AndAlso CSVSettings.Firma = ENUM_COMPANIES.Valvivia_Ingolstadt Then

                                ' The feature name is escaped, so characters such as '.' are
                                ' matched literally. If no item
                                ' matches, the name is prefixed to the first item of the shared
                                ' TXT object, and every later feature linked to that TXT sees the
                                ' changed item.
                                Dim mpPattern = "MP " & System.Text.RegularExpressions.Regex.Escape(tmpcsvFeature.CSVFeatureName)
                                ' The pattern is not anchored, so it also matches longer names
                                ' that start with the feature name: for feature A1 the item "MP
                                ' A12" counts as found.
                                Dim regex = New Regex(mpPattern)
                                Dim _foundPat = False

                                For Each oneItem As String In foundTXT.Items
                                    If regex.Matches(oneItem).Count > 0 Then
                                        _foundPat = True
                                        Exit For
                                    End If
                                Next

                                If Not _foundPat Then
                                    ' With no matching item, an item "Note" becomes "MP F1 Note"
                                    ' for feature F1.
                                    foundTXT.Items(0) = "MP " & tmpcsvFeature.CSVFeatureName & " " & foundTXT.Items(0)
                                End If
                            End If
                            ' A separate TXT is built for the feature, so the reordered item list
                            ' below does not change the shared TXT's own order.
                            Dim tmpRevertedTXT As New CSV_TXT With {.CSVInputLine = foundTXT.CSVInputLine, .IndexOfLineInCSVFile = foundTXT.IndexOfLineInCSVFile, .Name = foundTXT.Name, .NumberOfItems = foundTXT.NumberOfItems, .AllItems = foundTXT.AllItems}

                            Try
                                ' The copy takes the first up to three items in reverse order.
                                ' Items a, b, c, d, e give istart 2 and the order c, b, a. Two
                                ' items a, b give b, a.
                                Dim istart = 0
                                If foundTXT.Items.Count > 3 Then
                                    istart = foundTXT.Items.Count - 3
                                End If


                                For mx = foundTXT.Items.Count - 1 - istart To 0 Step -1
                                    tmpRevertedTXT.Items.Add(foundTXT.Items(mx))
                                Next

                                If Not foundTXT Is Nothing Then
                                    ' The count is set to 3 even when fewer than three items were
                                    ' copied.
                                    tmpRevertedTXT.NumberOfItems = 3
                                    tmpcsvFeature.TXT = tmpRevertedTXT
                                End If


                            Catch ex As Exception
                                ' A failure here is shown to the user, and processing continues
                                ' with the next feature instead of ending the read.
                                MessageBox.Show(ex.Message, "Einlesen_CSVDatei() - RevertedTXT", MessageBoxButton.OK, MessageBoxImage.Warning)
                            End Try

                            xx += 1
                        Next

                        ' Each ALG claims the next NumberOfReferenceFeatures RFT commands from the
                        ' front of the list, which are then removed. With five RFTs, an ALG
                        ' needing 2 and then one needing 3 get the first two and the last three.
                        ' Too few remaining RFTs make GetRange throw into the outer handler.
                        For Each tmpAlgCommand As CSV_ALG In allALGCommands
                            Dim iAnz = tmpAlgCommand.NumberOfReferenceFeatures
                            Dim dfg As List(Of CSV_RFT) = allRFTCommands.GetRange(0, CInt(iAnz)).ToList
                            tmpAlgCommand.RFTFeatureCommandList = dfg
                            allRFTCommands.RemoveRange(0, CInt(iAnz))

                            Continue For


                        Next

                        ' Success is set only after every pass has finished.
                        erfolg = True
                End Select

            Catch ex As Exception
                ' The line shown is b + 1. After the line loop has run to its end, b equals
                ' al.Count, so failures in the linking passes report al.Count + 1.
                MessageBox.Show(ex.Message & vbNewLine & vbNewLine & "Zeile " & b + 1, strMethodeName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            ' On the exception path the result is still False unless a branch had already set it
            ' before the failure.
            Return erfolg
        End Function

    End Class
End Namespace
