Imports System.IO
Imports System.Windows
Imports System.Text.RegularExpressions
Imports Common.CommonEnumerations
Imports Common.BasisKlassen
Imports Common.ProcessPPCommands.ProcessThePPCommands.LanromexFunctions.MMTFiles

Namespace ProcessINSFile
    Public Class ClsReadHeaderInformation

        Private Const ConstClassName As String = "ClsReadHeaderInformation"
        Private ReadOnly CSVFeatures As ClsCSVFeatures
        Private ReadOnly CSVSettings As oCSVSettings
        Private ReadOnly CSVFileType As ClsExamineInspectionFileFormat
        Private ReadOnly CSVFileLineList As List(Of String)
        Private CSVFileHeader As oCSVFileHeader

        Public Sub New()

        End Sub


        ''' <summary>
        ''' CSVSettings, CSVFileType and CSVFileHeader are read from _CSVFeatures here, so that
        ''' object must already carry them.
        ''' </summary>
        Sub New(ByRef _CSVFeatures As ClsCSVFeatures, _CSVFileLineList As List(Of String))

            Const NameOfSub As String = ConstClassName & " Sub New()"

            Try
                CSVFeatures = _CSVFeatures
                CSVSettings = CSVFeatures.CSVSettings
                CSVFileType = CSVFeatures.CSVFileType
                CSVFileHeader = CSVFeatures.CSVFileHeader

                CSVFileLineList = _CSVFileLineList
            Catch ex As Exception
                MessageBox.Show(ex.Message, NameOfSub, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

        End Sub

        ''' <summary>
        ''' Returns True when the loop finishes or a feature line is taken, and False only when an
        ''' exception was caught. The line list must hold at least HeaderLinesCount lines.
        ''' </summary>
        Function ReadHeaderInformation(ByRef locAllCSVFeatures As ClsCSVFeatures, ByRef locListOfCSVFeat As List(Of ClsCSVFeature), ByRef AllCSVFeaturesAndOperations As ICSVFeatures, HeaderLinesCount As Integer, FI As FileInfo) As Boolean

            Dim ReadCSVFeatureLine As Boolean = False

            Const NameOfSub As String = ConstClassName & " " & "ReadHeaderInformation"

            Try

                ' Headerinformation ohne CSV-Linien
                ReadCSVFeatureLine = True

                ' Set only at index 0, so the decision it makes covers the whole loop.
                Dim bIsInsHeader As Boolean

                For i As Integer = 0 To HeaderLinesCount - 1 Step 1

                    Dim dummy As String = CSVFileLineList(i)

                    If i = 0 Then
                        Dim LineParts As String() = dummy.Split(","c)
                        If LineParts.Length = 7 Or LineParts.Length = 4 Then bIsInsHeader = True
                    End If

                    If bIsInsHeader Then

                        Dim CSVFeat As New ClsCSVFeature
                        'Firma darf nur im CSVSettings verändert werden. 
                        'Gerade beim Lanromex mit ggf. MTC usw. MAP-Datei wird eine Warnung ausgegeben. Die Maplistdatei soll nicht die Firma bestimmen. 
                        CSVFeat.CSVInputLine = dummy
                        ' Lanromex lines are reprocessed. If that returns Nothing, the line is dropped
                        ' but the method still returns here.
                        Select Case CSVSettings.Firma
                            Case ENUM_COMPANIES.LANROMEX
                                CSVFeat = ClsCSVFeatures.ProcessTheLanromexTXTFiles(CSVFeat)
                            Case Else
                        End Select

                        ' The line is skipped only when the Lanromex reprocessing returned
                        ' Nothing. The Return below runs either way.
                        If CSVFeat IsNot Nothing Then
                            CSVFeat.CSVFileName = FI.Name
                            CSVFeat.CSVFullFileName = FI.FullName

                            locAllCSVFeatures.Add(CSVFeat)

                            locListOfCSVFeat.Add(CSVFeat)

                            ' Set after Add, so the first feature gets 1, which makes the grid row
                            ' 1-based.
                            CSVFeat.RowIndexInGrid = locAllCSVFeatures.Count

                            ' Converts the 0-based loop index to a 1-based file line number.
                            CSVFeat.LineNumberInCSVFile = i + 1

                            AllCSVFeaturesAndOperations.Add(CSVFeat)
                        End If

                        ReadCSVFeatureLine = True
                        ' Leaves right after the first line, so none of the later lines are stored
                        ' as header lines.
                        Return ReadCSVFeatureLine
                    End If

                    ' Always true inside this loop, so every header line reaches
                    ' CSVHeaderLinesList before any parsing.
                    If i < HeaderLinesCount Then

                        locAllCSVFeatures.CSVHeaderLinesList.Add(dummy)

                        Select Case CSVSettings.Firma
                            Case ENUM_COMPANIES.IXVOVIO, ENUM_COMPANIES.VALVIVIA, ENUM_COMPANIES.IXVIVAN
                                ' Takes the second space-separated token of the eighth line. For
                                ' example, "Plan: X Y" gives "X".
                                If i = 7 Then
                                    Dim sParts As String() = dummy.Split(" "c)
                                    If sParts.Length > 1 Then
                                        CSVFileHeader.Inspectionplan = sParts(1)
                                    End If
                                End If
                            Case ENUM_COMPANIES.LANROMEX

                                ' Split with a string array keeps everything after the first
                                ' marker up to any repeat of it, leading space included.
                                If dummy.Contains("Program-Model:") Then

                                    Dim Dmy = {"Program-Model:"}
                                    Dim sS1 = dummy.Split(Dmy, System.StringSplitOptions.None)
                                    CSVFileHeader.LanromexProgramModel = sS1(1)
                                End If

                                ' "DATUM:" and "Date:" both write DATUM, so if one line holds
                                ' both, the "Date:" value wins.
                                If (dummy.Contains("DATUM:")) Then

                                    Dim Dmy = {"DATUM:"}
                                    Dim sS1 = dummy.Split(Dmy, System.StringSplitOptions.None)
                                    CSVFileHeader.DATUM = sS1(1)
                                End If

                                If (dummy.Contains("Date:")) Then

                                    Dim Dmy = {"Date:"}
                                    Dim sS1 = dummy.Split(Dmy, System.StringSplitOptions.None)
                                    CSVFileHeader.DATUM = sS1(1)
                                End If

                                ' Returns Nothing for lines that are not an Assy No / Assy-No key,
                                ' so the block below runs only on a real assembly line.
                                Dim LanromexAssyValue As String = GetAssyValue(dummy)

                                If Not String.IsNullOrEmpty(LanromexAssyValue) Then

                                    System.Diagnostics.Trace.WriteLine("Assy-No: " & CSVFileHeader.LanromexAssemblyNo)

                                    CSVFileHeader.LanromexAssemblyNo = LanromexAssyValue
                                    ' Resets the flag for each assembly line before the prefix
                                    ' check. The first matching old-ID prefix sets it and ends the
                                    ' search.
                                    CSVFileHeader.LanromexIsOldAssembly = False

                                    For iIndex As Integer = 0 To CSVFeatures.FordsOldAssemblyIDs.Length - 1 Step 1
                                        Dim AssemblyID = CSVFeatures.FordsOldAssemblyIDs(iIndex)
                                        If CSVFileHeader.LanromexAssemblyNo.StartsWith(AssemblyID) Then
                                            CSVFileHeader.LanromexIsOldAssembly = True
                                            Exit For
                                        End If
                                    Next
                                    System.Diagnostics.Trace.WriteLine("LanromexIsOldAssembly: " & CSVFileHeader.LanromexIsOldAssembly)
                                End If

                                If (dummy.Contains("Part-No:")) Then

                                    Dim Dmy = {"Part-No:"}
                                    Dim sS1 = dummy.Split(Dmy, System.StringSplitOptions.None)
                                    CSVFileHeader.LanromexPartNo = sS1(1)
                                End If

                                If (dummy.Contains("Part Name:")) Then

                                    Dim Dmy2 = {"Part Name:"}
                                    Dim sS2 = dummy.Split(Dmy2, System.StringSplitOptions.None)
                                    CSVFileHeader.LanromexPartName = sS2(1)

                                End If

                            Case Else
                                If i = 3 Then
                                    dummy.Split("SNR:", System.StringSplitOptions.None)
                                    CSVFeatures.CSVPlanName = "Test"
                                End If
                        End Select
                    End If
                Next

            Catch ex As Exception
                ' Any exception during the loop makes the method return False.
                ReadCSVFeatureLine = False
                MessageBox.Show(ex.Message, NameOfSub, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            'ebenfalls alle Header-Information ohne Features

            Return ReadCSVFeatureLine

        End Function

        ''' <summary>
        ''' For example, "  Assy-No: 123-45, rev" gives "123-45", and "Assy No:" is accepted too.
        ''' "AssyNo:" gives Nothing because "No" follows "y" with no word boundary, as does any key
        ''' with no colon.
        ''' </summary>
        Private Function GetAssyValue(input As String) As String
            ' Returns the part before the comma but after "Assy No:" / "Assy-No:".
            If String.IsNullOrEmpty(input) Then Return Nothing

            Dim s As String = input.TrimStart()

            ' Must start with "Assy"
            If Not s.StartsWith("Assy", StringComparison.OrdinalIgnoreCase) Then
                Return Nothing
            End If

            ' Find the end of the key (first colon after "Assy...")
            Dim iColon As Integer = s.IndexOf(":"c)
            If iColon = -1 Then Return Nothing
            ' Need at least the word "No" between "Assy" and ":"

            If iColon <= "Assy".Length Then Return Nothing

            Dim keyMiddle As String = s.Substring("Assy".Length, iColon - "Assy".Length)
            ' Ensure it contains the word No (allowing spaces/hyphen)
            If Not Regex.IsMatch(keyMiddle, "(?i)\bNo\b") Then Return Nothing

            ' Take the value after the colon
            Dim after As String = s.Substring(iColon + 1).TrimStart()

            ' Return text up to the FIRST comma (or whole string if none)
            Dim iComma As Integer = after.IndexOf(","c)
            Dim result As String

            If iComma = -1 Then
                result = after.Trim()
            Else
                result = after.Substring(0, System.Math.Max(0, iComma)).Trim()
            End If

            ' An empty value becomes Nothing, so callers only need one IsNullOrEmpty test.
            Return If(result.Length > 0, result, Nothing)
        End Function
    End Class
End Namespace
