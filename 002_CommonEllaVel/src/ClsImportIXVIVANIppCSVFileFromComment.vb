' Loads an exported CSV table of features from one of three sources: a chain of comment commands
' in a PCDLRN part program, a file on disk, or an inspection file's content. It exposes the
' header, the lines and a feature dictionary. Each constructor resets the collections and hands
' its lines to Process_TheIXVIVANIppImportComment. In the comment path the first two lines are a
' key row and a value row holding file name, Ticks, line count and feature count. That method
' picks the field separator from the header, picks a number culture from the first data row, and
' turns each row without a Component.ID into a ClsFeature keyed by IPE.Name, while
' CreateCSVFileFromComment writes the collected lines back to a file stamped with the stored
' Ticks.
Imports System.Windows
Imports Common.BasisKlassen

Public Class ClsImportIXVIVANIppCSVFileFromComment


#Region "Variables Declaration"

#Region "Constants Declaration"
    Private Const ConstClassName As String = "ClsImportIXVIVANIppCSVFileFromComment"
#End Region

#Region "Variables Declaration "

    ''' <summary>
    ''' Filled only by the part-program constructor, and each entry is followed by an early exit, so
    ''' it holds at most one error.
    ''' </summary>
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Private _ErrorList As List(Of ENUM_ERROR)
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _FileName As String
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _FullFileName As String
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _Ticks As Long
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _LineCount As Integer
    ''' <summary>
    ''' Set by the comment path when any of FullName, Ticks, LineCount or FeatureCount is absent
    ''' from the info row.
    ''' </summary>
    <ComponentModel.Browsable(False)>
    Protected _IsPropertyMissingOnInfoComment As Boolean
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _FeatureCount As Integer

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _HeaderFieldsLine As String
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _HeaderField As String()
    ''' <summary>
    ''' Column indexes are looked up here by label, so the order must match _HeaderField.
    ''' </summary>
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _HeaderFieldsTrimmedList As List(Of String)
    ''' <summary>
    ''' Keyed by the row's IPE.Name value; a row whose name is already present is reported and left
    ''' out.
    ''' </summary>
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _FeatureList As Dictionary(Of String, ClsFeature)
    ''' <summary>
    ''' Key/value pairs from the two info comment lines; stays empty in the file paths.
    ''' </summary>
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _CSVFileDictionary As Dictionary(Of String, String)
    ''' <summary>
    ''' Holds the header line followed by every data row, whether or not it became a feature. The
    ''' two info lines of the comment path are never added, so CreateCSVFileFromComment writes a
    ''' plain CSV.
    ''' </summary>
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _CSVFileLines As List(Of String)

    <ComponentModel.Browsable(False)>
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _AsyncWorker As System.ComponentModel.BackgroundWorker

    ''' <summary>
    ''' CSV_FILE_INFO reads only the info: the two info comment lines, or in the file constructor
    ''' just the line count. ALL also parses the header and the data rows.
    ''' </summary>
    Public Enum ENUM_READ_WHAT
        CSV_FILE_INFO
        ALL
    End Enum
    ''' <summary>
    ''' COMMENT means list positions 0 and 1 are the key row and value row; FILE means the list
    ''' starts with the CSV header.
    ''' </summary>
    Public Enum ENUM_READ_FROM
        COMMENT
        FILE
    End Enum

#End Region

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Walks the comment commands that follow the import group command in the part program, turning
    ''' the companion group's toggle off meanwhile and restoring it afterwards. Problems with the
    ''' anchor command end the constructor early with an entry in ErrorList. Exceptions are shown in
    ''' a message box instead of being thrown.
    ''' </summary>
    Public Sub New(ByVal PP As PCDLRN.PartProgram, ByVal _ReadWhat As ENUM_READ_WHAT, ByVal _BackgroundWorker As System.ComponentModel.BackgroundWorker)

        Dim MethodName As String = String.Format("{0} - {1}", ConstClassName, "Sub New()")
        Dim CmdIXVIVANIppInfoGroup As PCDLRN.Command = Nothing
        Dim ToggleValue As Integer = 0

        Try

            _CSVFileDictionary = New Dictionary(Of String, String)
            _ErrorList = New List(Of ENUM_ERROR)
            _HeaderFieldsTrimmedList = New List(Of String)
            _FeatureList = New Dictionary(Of String, ClsFeature)
            _CSVFileLines = New List(Of String)

            If _BackgroundWorker IsNot Nothing Then
                _AsyncWorker = _BackgroundWorker
            End If

            Dim AllCommands As PCDLRN.Commands = PP.Commands
            Dim CmdInsp As PCDLRN.Command = Nothing

            Dim oStatusBarInfo As New ClsStatusBarInfo(0, False, True)

            ' The anchor must exist and be a group command; either failure records one error and
            ' leaves every collection empty.
            Dim CmdIXVIVANIppInfo As PCDLRN.Command = AllCommands.Item(IXVIVANIppFeatureLabelIndicator & "IMPORT")
            If CmdIXVIVANIppInfo Is Nothing Then
                ErrorList.Add(ENUM_ERROR.HEADER_COMMENT_NOT_FOUND)
                Exit Sub
            Else
                If CmdIXVIVANIppInfo.Type <> COMMANDTYPE.GROUP Then
                    ErrorList.Add(ENUM_ERROR.COMMAND_OF_WRONG_COMMANDTYPE)
                    Exit Sub
                End If
            End If

            Dim strIntAsync As String = Nothing

            ' Get the Group ToggleValue
            ToggleValue = 0

            ' Set the group off
            CmdIXVIVANIppInfoGroup = AllCommands.Item(CmdIXVIVANIppInfo.ID & "_GROUP")
            ' The companion command is found by appending _GROUP to the anchor's ID; when it is
            ' absent the toggle is neither read nor changed.
            If CmdIXVIVANIppInfoGroup IsNot Nothing Then
                If String.IsNullOrEmpty(strIntAsync) Then
                    strIntAsync = My.Resources.ResourceManager.GetString("ReportProgress_OpenGroup")
                    oStatusBarInfo.Message = $"{strIntAsync} {CmdIXVIVANIppInfo.ID}_GROUP...."
                    AsyncWorker?.ReportProgress(0, oStatusBarInfo)
                End If

                ' Only a stored state of 1 is restored below, also after an Exit Sub or
                ' exception.
                ToggleValue = CmdIXVIVANIppInfoGroup.GetToggleValue(PCDLRN.ENUM_FIELD_TYPES.efToggleFldState, 1)

                ' Set the group off
                CmdIXVIVANIppInfoGroup.SetToggleString(2, PCDLRN.ENUM_FIELD_TYPES.efToggleFldState, 0)
            End If

            CmdInsp = CmdIXVIVANIppInfo
            ' CmdInsp and CmdIXVIVANIppInfo hold the same command object, so after Next() the
            ' type check below sees the command that follows the group, not the group itself.
            CmdInsp.Next()
            If CmdIXVIVANIppInfo.Type <> COMMANDTYPE.COMMENT Then
                ErrorList.Add(ENUM_ERROR.COMMAND_OF_WRONG_COMMANDTYPE)
                Exit Sub
            End If

            Dim CommentCMD As PCDLRN.Comment = CmdInsp.CommentCommand
            Dim CommentLinesList As New List(Of String)
            ' Upper bound for ALL mode, so at most 10000 further comment commands follow the two
            ' info lines.
            Dim iMaxNumLines = 10000

            Select Case _ReadWhat
                Case ENUM_READ_WHAT.CSV_FILE_INFO, ENUM_READ_WHAT.ALL
                    ' Both modes read the first two lines of the current comment command as key
                    ' row and value row. An empty line ends the loop early, leaving fewer than two
                    ' lines and so no info dictionary.
                    For i As Integer = 1 To 2
                        Dim Comment As String = CommentCMD.GetLine(i)
                        If String.IsNullOrEmpty(Comment) Then Exit For
                        CommentLinesList.Add(Comment)
                    Next
            End Select

            Select Case _ReadWhat
                Case ENUM_READ_WHAT.CSV_FILE_INFO
                Case ENUM_READ_WHAT.ALL

                    ' Each later command contributes only its first line. The walk ends at the
                    ' first non-comment command or when Next finds no more commands. CSV_FILE_INFO
                    ' skips this loop entirely.
                    For i As Integer = 1 To iMaxNumLines

                        oStatusBarInfo.Message = $"Reading IXVIVANIpp Header... Line - {i}"
                        AsyncWorker?.ReportProgress(1, oStatusBarInfo)

                        If Not CmdInsp.Next() Then Exit For
                        If CmdInsp.IsComment = False Then Exit For
                        CommentCMD = CmdInsp.CommentCommand
                        Dim LineComment As String = CommentCMD.GetLine(1)

                        CommentLinesList.Add(LineComment)
                    Next

                Case Else

            End Select

            ' Runs while the group is still switched off; the Boolean result is not checked here.
            Process_TheIXVIVANIppImportComment(CommentLinesList, ENUM_READ_FROM.COMMENT, AsyncWorker)


            'Reset Group
            If CmdIXVIVANIppInfoGroup IsNot Nothing AndAlso ToggleValue = 1 Then
                ' Restoring here and zeroing ToggleValue keeps the Finally block from switching
                ' the group a second time.
                strIntAsync = My.Resources.ResourceManager.GetString("ReportProgress_OpenGroup")
                oStatusBarInfo.Message = $"{strIntAsync} {CmdIXVIVANIppInfoGroup.ID}...."
                AsyncWorker?.ReportProgress(0, oStatusBarInfo)

                CmdIXVIVANIppInfoGroup.SetToggleString(1, PCDLRN.ENUM_FIELD_TYPES.efToggleFldState, 0)
                ToggleValue = 0
            End If


        Catch ex As Exception
            MessageBox.Show(ex.Message, MethodName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
        Finally
            ' Reached with ToggleValue still 1 after an Exit Sub or exception, e.g. when the
            ' command after the group is not a comment, so a group that was read as 1 is switched
            ' back.
            If CmdIXVIVANIppInfoGroup IsNot Nothing AndAlso ToggleValue = 1 Then
                Try
                    CmdIXVIVANIppInfoGroup.SetToggleString(1, PCDLRN.ENUM_FIELD_TYPES.efToggleFldState, 0)
                Catch ex As Exception
                    MessageBox.Show(ex.Message, MethodName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
                End Try
            End If
        End Try

    End Sub


    ''' <summary>
    ''' Reads every line of a CSV file, records the line count and the file's last-write time in UTC
    ''' ticks, and for ALL parses the lines as ENUM_READ_FROM.FILE. A missing or unreadable file is
    ''' reported in a message box and leaves LineCount at 0 and the collections empty.
    ''' </summary>
    Public Sub New(ByVal _FullFileName As String, ByVal _ReadWhat As ENUM_READ_WHAT, Optional ByVal _BackgroundWorker As System.ComponentModel.BackgroundWorker = Nothing)

        Dim ISFile As IO.FileStream = Nothing
        Dim ISReader As IO.StreamReader = Nothing
        Dim MethodName As String = "ClsImportIXVIVANIppCSVFileFromComment - Sub New(FromRoamingfile)"

        Try

            _CSVFileDictionary = New Dictionary(Of String, String)
            _ErrorList = New List(Of ENUM_ERROR)
            _HeaderFieldsTrimmedList = New List(Of String)
            _FeatureList = New Dictionary(Of String, ClsFeature)
            _CSVFileLines = New List(Of String)

            Dim oStatusBarInfo As New ClsStatusBarInfo(0, True, True)
            oStatusBarInfo.ProgressMessage = "Reading from File " & _FullFileName

            _AsyncWorker = _BackgroundWorker

            Dim CSVFileLines As New List(Of String)

            ISFile = New IO.FileStream(_FullFileName, IO.FileMode.Open, IO.FileAccess.Read)
            ISReader = New IO.StreamReader(ISFile)

            Using ISReader
                ' Progress is reported once per line with the same message and 0 as the
                ' percentage.
                Do Until ISReader.EndOfStream
                    CSVFileLines.Add(ISReader.ReadLine)
                    AsyncWorker?.ReportProgress(0, oStatusBarInfo)
                Loop
            End Using

            ISReader.Close()
            ISFile.Close()

            LineCount = CSVFileLines.Count

            Select Case _ReadWhat
                Case ENUM_READ_WHAT.CSV_FILE_INFO
                    ' The header line is subtracted, so a file of 101 lines gives FeatureCount 100
                    ' without parsing; rows carrying a Component.ID are counted too, unlike in ALL
                    ' mode.
                    FeatureCount = LineCount - 1

                Case ENUM_READ_WHAT.ALL
                    ' Processing resets LineCount to -1 and on success sets it to the kept lines,
                    ' header included, and FeatureCount to the features actually built; after a
                    ' parse error LineCount stays -1.
                    If Process_TheIXVIVANIppImportComment(CSVFileLines, ENUM_READ_FROM.FILE, AsyncWorker) = True Then
                    End If
            End Select

            Dim FI As New IO.FileInfo(_FullFileName)
            ' Taken in both modes; LastWriteTimeUtc already has UTC kind, so ToUniversalTime
            ' leaves the value unchanged.
            Ticks = FI.LastWriteTimeUtc.ToUniversalTime.Ticks

        Catch ex As Exception
            MessageBox.Show(ex.Message, MethodName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
        Finally
            If ISReader IsNot Nothing Then ISReader.Close()
            If ISFile IsNot Nothing Then ISFile.Close()
        End Try

    End Sub


    ''' <summary>
    ''' Parses an inspection file's Content lines as ENUM_READ_FROM.FILE, always reading everything,
    ''' with no ENUM_READ_WHAT choice, and never sets Ticks.
    ''' </summary>
    Public Sub New(ByVal _InspectionFile As Common.SerializableCommentClasses.IPP_DMS.ClsInspectionFile, ByVal _AsynWorker As System.ComponentModel.BackgroundWorker, ByVal _e As System.ComponentModel.DoWorkEventArgs)

        Dim MethodName As String = "ConstClassName - Sub New(InspectionFile)"

        Try
            _CSVFileDictionary = New Dictionary(Of String, String)
            _ErrorList = New List(Of ENUM_ERROR)
            _HeaderFieldsTrimmedList = New List(Of String)
            _FeatureList = New Dictionary(Of String, ClsFeature)
            _CSVFileLines = New List(Of String)

            AsyncWorker = _AsynWorker

            Dim oStatusBarInfo As New ClsStatusBarInfo(0, True, True)
            oStatusBarInfo.ProgressMessage = "Reading from File " & _FullFileName

            Dim CSVFileLines As List(Of String) = _InspectionFile.Content

            ' Provisional; Process_TheIXVIVANIppImportComment resets it and, on success, replaces
            ' it with the count of kept lines.
            LineCount = CSVFileLines.Count

            Process_TheIXVIVANIppImportComment(CSVFileLines, ENUM_READ_FROM.FILE, _AsynWorker)

        Catch ex As Exception
            MessageBox.Show(ex.Message, MethodName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
        Finally

        End Try

    End Sub

#End Region

#Region "Properties"


    Public Property ErrorList As List(Of ENUM_ERROR)
        Get
            Return _ErrorList
        End Get
        Set(value As List(Of ENUM_ERROR))
            _ErrorList = value
        End Set
    End Property

    Public Property FileName As String
        Get
            Return _FileName
        End Get
        Set(value As String)
            _FileName = value
        End Set
    End Property

    Public Property FullFileName As String
        Get
            Return _FullFileName
        End Get
        Set(value As String)
            _FullFileName = value
        End Set
    End Property

    ''' <summary>
    ''' UTC ticks of the source's last write, taken either from the file system or from the Ticks
    ''' entry of the info comment; CreateCSVFileFromComment stamps the written file with it.
    ''' </summary>
    Public Property Ticks As Long
        Get
            Return _Ticks
        End Get
        Set(value As Long)
            _Ticks = value
        End Set
    End Property

    ''' <summary>
    ''' Is -1 during processing, after a failed parse, and in the comment path when the info row
    ''' lacks LineCount.
    ''' </summary>
    Public Property LineCount As Integer
        Get
            Return _LineCount
        End Get
        Set(value As Integer)
            _LineCount = value
        End Set
    End Property

    Public Property IsPropertyMissingOnInfoComment As Boolean
        Get
            Return _IsPropertyMissingOnInfoComment
        End Get
        Set(value As Boolean)
            _IsPropertyMissingOnInfoComment = value
        End Set
    End Property


    ''' <summary>
    ''' Comes from the info row in the comment path; the file paths derive it from the lines.
    ''' </summary>
    Public Property FeatureCount As Integer
        Get
            Return _FeatureCount
        End Get
        Set(value As Integer)
            _FeatureCount = value
        End Set
    End Property

    Public Property HeaderFieldsLine As String
        Get
            Return _HeaderFieldsLine
        End Get
        Set(value As String)
            _HeaderFieldsLine = value
        End Set
    End Property

    ''' <summary>
    ''' Untrimmed header fields; the row dictionary trims them again, and HeaderFieldsTrimmedList
    ''' holds the same names trimmed.
    ''' </summary>
    Public Property HeaderFields As String()
        Get
            Return _HeaderField
        End Get
        Set(value As String())
            _HeaderField = value
        End Set
    End Property

    Public Property HeaderFieldsTrimmedList As List(Of String)
        Get
            Return _HeaderFieldsTrimmedList
        End Get
        Set(value As List(Of String))
            _HeaderFieldsTrimmedList = value
        End Set
    End Property


    Public Property FeatureList As Dictionary(Of String, ClsFeature)
        Get
            Return _FeatureList
        End Get
        Set(value As Dictionary(Of String, ClsFeature))
            _FeatureList = value
        End Set
    End Property

    Public Property CSVFileDictionary As Dictionary(Of String, String)
        Get
            Return _CSVFileDictionary
        End Get
        Set(value As Dictionary(Of String, String))
            _CSVFileDictionary = value
        End Set
    End Property

    Public Property CSVFileLines As List(Of String)
        Get
            Return _CSVFileLines
        End Get
        Set(value As List(Of String))
            _CSVFileLines = value
        End Set
    End Property

    Public Property AsyncWorker As System.ComponentModel.BackgroundWorker
        Get
            Return _AsyncWorker
        End Get
        Set(value As System.ComponentModel.BackgroundWorker)
            _AsyncWorker = value
        End Set
    End Property

#End Region

#Region "Functions and Subs"


    ''' <summary>
    ''' Writes CSVFileLines to the given path, replacing any existing file, and sets its last-write
    ''' time to Ticks. Returns True only when every step succeeds; any failure shows a message box
    ''' and returns False.
    ''' </summary>
    Public Function CreateCSVFileFromComment(ByVal _FullFileName As String) As Boolean

        Dim MethodName As String = String.Format("{0} - {1}", ConstClassName, "CreateCSVFileFromComment")

        CreateCSVFileFromComment = False

        Dim ISFile As IO.FileStream = Nothing
        Dim ISWriter As IO.StreamWriter = Nothing

        Try

            ISFile = New IO.FileStream(_FullFileName, IO.FileMode.Create, IO.FileAccess.Write)
            ISWriter = New IO.StreamWriter(ISFile)

            For Each sLine As String In CSVFileLines
                ISWriter.WriteLine(sLine)
            Next

            ISWriter.Close()
            ISFile.Close()

            Dim DTUTC = New Date(Ticks)
            IO.File.SetLastWriteTimeUtc(_FullFileName, DTUTC)
            Dim FI As New IO.FileInfo(_FullFileName)
            FI.LastWriteTimeUtc = DTUTC
            ' Read back after stamping so Ticks holds the time the file system actually stored.
            Ticks = FI.LastWriteTimeUtc.ToUniversalTime.Ticks

            CreateCSVFileFromComment = True

        Catch ex As Exception
            MessageBox.Show(ex.Message, MethodName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
        Finally
            If ISWriter IsNot Nothing Then ISWriter.Close()
            If ISFile IsNot Nothing Then ISFile.Close()
        End Try

    End Function

    ''' <summary>
    ''' Returns True when every line was processed. The first exception stops the loop, shows the
    ''' offending line in a message box and returns False, keeping whatever was collected up to
    ''' then.
    ''' </summary>
    Private Function Process_TheIXVIVANIppImportComment(ByVal CommentLinesList As List(Of String), ByVal EnumReadFrom As ENUM_READ_FROM, ByVal _AsyncWorker As System.ComponentModel.BackgroundWorker) As Boolean

        Process_TheIXVIVANIppImportComment = False

        ' 1. Load comment in list of strings
        ' 2. Get the Header line fields 
        ' 3. Check field position in CSV-File with Customer Selection 
        ' 4. Examine the feature and fill the feature list
        ' 5. Throw error messages if something went wrong


        Dim MethodName As String = String.Format("{0} - {1}", ConstClassName, "Process_TheIXVIVANIppImportComment")
        Dim CurrentLine As String = String.Empty

        Try

            Dim DoExamineSeparator As Boolean = True

            Dim HeaderFields1Split As String() = Array.Empty(Of String)
            Dim HeaderFields2Split As String() = Array.Empty(Of String)

            ' Default separator; a comma replaces it only when the header line calls for one.
            Dim Separator As Char = Global.Microsoft.VisualBasic.ChrW(59) 'char value of semicolon ;

            Dim ReportProgText As String = My.Resources.ResourceManager.GetString("ReportProgress_ProcessingCommentLines")
            If String.IsNullOrEmpty(ReportProgText) Then ReportProgText = "Processing the comment lines"
            Dim oStatusBarInfo As New ClsStatusBarInfo(CommentLinesList.Count, True, False)
            oStatusBarInfo.Message = $"{ReportProgText}..."
            oStatusBarInfo.PGBMaximum = CommentLinesList.Count

            LineCount = -1  'ReInit with value of the info comment in the cde file
            Dim GroupedComponentFound As Boolean = False

            For Each CurrentLine In CommentLinesList

                ' IndexOf finds the first equal line, so a repeated line gets the index of its
                ' first occurrence.
                Dim LineInListIndex As Integer = CommentLinesList.IndexOf(CurrentLine)
                ' The line number rather than a percentage is passed as progress, with PGBMaximum
                ' set to the line count above.
                _AsyncWorker?.ReportProgress(LineInListIndex + 1, oStatusBarInfo)

                Select Case EnumReadFrom
                    Case ENUM_READ_FROM.COMMENT
                        ' Only positions 0 and 1 are handled here; later lines fall through to the
                        ' header and row handling below.
                        Select Case LineInListIndex
                            Case 0
                                HeaderFields1Split = CurrentLine.Split(";"c)
                                Continue For

                            Case 1
                                HeaderFields2Split = CurrentLine.Split(";"c)
                                ' With a different number of keys and values the info row is
                                ' skipped: the dictionary stays empty and neither the properties
                                ' nor IsPropertyMissingOnInfoComment are set.
                                If HeaderFields2Split.Length <> HeaderFields1Split.Length Then Continue For

                                For i As Integer = 0 To HeaderFields1Split.Length - 1
                                    ' Keys "FullName;Ticks;LineCount;FeatureCount" with values
                                    ' "x.csv;5;11;10" give four entries; a repeated key makes Add
                                    ' throw and ends processing.
                                    CSVFileDictionary.Add(HeaderFields1Split(i).Trim, HeaderFields2Split(i).Trim)
                                Next
                                IsPropertyMissingOnInfoComment = False
                                If CSVFileDictionary.ContainsKey("FullName") Then
                                    FullFileName = CSVFileDictionary.Item("FullName")
                                Else
                                    IsPropertyMissingOnInfoComment = True
                                End If
                                If CSVFileDictionary.ContainsKey("Ticks") Then
                                    ' CLng and CInt follow the current culture and throw on
                                    ' non-numeric text, which ends processing.
                                    Ticks = CLng(CSVFileDictionary.Item("Ticks"))
                                Else
                                    IsPropertyMissingOnInfoComment = True
                                End If
                                If CSVFileDictionary.ContainsKey("LineCount") Then
                                    LineCount = CInt(CSVFileDictionary.Item("LineCount"))
                                Else
                                    IsPropertyMissingOnInfoComment = True
                                End If
                                If CSVFileDictionary.ContainsKey("FeatureCount") Then
                                    FeatureCount = CInt(CSVFileDictionary.Item("FeatureCount"))
                                Else
                                    IsPropertyMissingOnInfoComment = True
                                End If
                                Continue For

                        End Select

                    Case ENUM_READ_FROM.FILE
                End Select

                ' Runs once, on the first line that gets this far: in COMMENT mode that is
                ' position 2, in FILE mode position 0.
                If DoExamineSeparator Then
                    DoExamineSeparator = False
                    ' Only the text before PartSingle decides: "Name,PartSingle,..." contains a
                    ' comma and selects ',', while "Name;PartSingle;..." keeps ';'. A header
                    ' without PartSingle stops the whole import.
                    If CurrentLine.Contains("PartSingle") Then
                        Dim indexOfPartSingle As Integer = CurrentLine.IndexOf("PartSingle")
                        If CurrentLine.Substring(0, indexOfPartSingle).Contains(Global.Microsoft.VisualBasic.ChrW(44)) Then
                            Separator = Global.Microsoft.VisualBasic.ChrW(44)
                        End If
                    Else
                        Throw New Exception("Can't examine separator from header line")
                    End If

                    _HeaderFieldsLine = CurrentLine
                    _HeaderField = CurrentLine.Split(Separator)
                    For i As Integer = 0 To HeaderFields.Count - 1
                        HeaderFieldsTrimmedList.Add(HeaderFields(i).Trim)
                    Next
                    ' Stored as the first entry of CSVFileLines.
                    CSVFileLines.Add(CurrentLine)
                    Continue For

                Else
                    ' The feature / component line
                    Dim FieldsInCurrentLine As String() = CurrentLine.Split(Separator)
                    Dim HeaderFieldsCount As Integer = HeaderFields.Length
                    Dim CurrentLineFieldsCount As Integer = FieldsInCurrentLine.Length

                    'FieldsInCurrentLine (1 - Decimal Conversion, only one time in script)
                    If GroupedComponentFound = False Then

                        ' Each label here must be a header column that the first data row reaches;
                        ' otherwise the lookup below throws and processing stops.
                        Dim LowerAndUpperTolerances As New List(Of String) From {"IPE.Origin.X", "IPE.Origin.Y", "IPE.Origin.Z", "IPE.MainAxis.X", "IPE.MainAxis.Y", "IPE.MainAxis.Z", "IPE.AdditionalAxis.1", "IPE.AdditionalAxis.2", "IPE.AdditionalAxis.3", "IPE.AdditionalAxis.4", "IPE.AdditionalAxis.5", "IPE.AdditionalAxis.6", "IPE.Characteristic.1", "IPE.Characteristic.2", "IPE.Characteristic.3", "IPE.Characteristic.4", "IPE.Characteristic.5", "IPE.Characteristic.6", "IPE.Characteristic.7", "TolAxisPosX.LowerToleranceValue", "TolAxisPosY.LowerToleranceValue", "TolAxisPosZ.LowerToleranceValue", "TolAxisPosX.UpperToleranceValue", "TolAxisPosY.UpperToleranceValue", "TolAxisPosZ.UpperToleranceValue", "TolCharacteristic1.LowerToleranceValue", "TolCharacteristic2.LowerToleranceValue", "TolCharacteristic3.LowerToleranceValue", "TolCharacteristic4.LowerToleranceValue", "TolCharacteristic5.LowerToleranceValue", "TolCharacteristic6.LowerToleranceValue", "TolCharacteristic1.UpperToleranceValue", "TolCharacteristic2.UpperToleranceValue", "TolCharacteristic3.UpperToleranceValue", "TolCharacteristic4.UpperToleranceValue", "TolCharacteristic5.UpperToleranceValue", "TolCharacteristic6.UpperToleranceValue"}
                        Dim FieldsInCurrentLineList As List(Of String) = FieldsInCurrentLine.ToList
                        Dim ValueField As String = String.Empty

                        ' The first non-empty value with a point selects CultureInfoEn, with a
                        ' comma CultureInfoDe; e.g. "0.05" under TolAxisPosX.LowerToleranceValue
                        ' selects English. A value such as "5" has neither, and the next label is
                        ' tried.
                        For Each FieldLabel As String In LowerAndUpperTolerances

                            FieldLabel = FieldLabel.Trim

                            Dim ValueIndex As Integer = HeaderFieldsTrimmedList.IndexOf(FieldLabel)
                            ValueField = FieldsInCurrentLine(ValueIndex)
                            If String.IsNullOrEmpty(ValueField) = False Then

                                If ValueField.Contains(".") Then
                                    Trace.WriteLine("Process_TheIXVIVANIppImportComment - sValueFieldToConvert.Contains('.') " & ValueField & " in Field " & FieldLabel)
                                    ' The shared CultureInfo is set once per import from the first
                                    ' data row only; GroupedComponentFound then stays True, so
                                    ' later rows skip this scan.
                                    CultureInfo = CultureInfoEn
                                    GroupedComponentFound = True
                                    Exit For
                                End If

                                If ValueField.Contains(",") Then
                                    Trace.WriteLine("Process_TheIXVIVANIppImportComment - sValueFieldToConvert.Contains(',') " & ValueField & " in Field " & FieldLabel)
                                    CultureInfo = CultureInfoDe
                                    GroupedComponentFound = True
                                    Exit For
                                End If

                            End If

                        Next

                        ' When no listed value held a point or comma, e.g. all empty or whole
                        ' numbers, the import stops and the message shows the last value checked.
                        If GroupedComponentFound Then
                            Trace.WriteLine("Process_TheIXVIVANIppImportComment - CultureInfo : " & CultureInfo.Name)
                        Else
                            Throw New Exception("Unkown separator on value: " & ValueField)
                        End If

                    End If

                    'FieldsInCurrentLine (2 - Get Key and Value from Header and FieldsInCurrentLine into Dictionary)
                    Dim IXVIVANComponentDictionary As New Dictionary(Of String, String)
                    Dim Key As String = String.Empty
                    Dim ComponentId As String = String.Empty
                    ' Trimmed header names map to trimmed values by position. Extra row fields are
                    ' ignored, while a shorter row or a repeated header name throws and stops
                    ' processing.
                    For Index As Integer = 0 To HeaderFields.Length - 1
                        Key = HeaderFields(Index).Trim
                        ComponentId = FieldsInCurrentLine(Index).Trim
                        IXVIVANComponentDictionary.Add(Key, ComponentId)
                    Next

                    ' ComponentId now holds the IPE.Name value used as the feature key; a header
                    ' without IPE.Name throws here.
                    ComponentId = IXVIVANComponentDictionary.Item("IPE.Name")

                    'FieldsInCurrentLine (3 - Build Features)
                    If String.IsNullOrEmpty(IXVIVANComponentDictionary("Component.ID")) Then
                        ' Only rows with an empty Component.ID become features; the other rows are
                        ' still kept in CSVFileLines below.
                        Dim Feature As New ClsFeature(IXVIVANComponentDictionary, CurrentLine, Separator)
                        Try
                            ' A repeated IPE.Name makes Add throw; the warning is shown, that row
                            ' gets no feature, and processing goes on.
                            FeatureList.Add(ComponentId, Feature)
                            ' FeatureList.Count right after Add gives a 1-based position, so the
                            ' first feature gets 1.
                            Feature.IndexInIXVIVANIppFile = FeatureList.Count

                        Catch ex As Exception
                            MessageBox.Show($"{ex.Message}{Environment.NewLine}{Environment.NewLine}{ComponentId}", MethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
                        End Try
                    End If

                    CSVFileLines.Add(CurrentLine)
                End If

            Next

            ' In COMMENT mode LineCount and FeatureCount keep the values from the info row; only
            ' the FILE paths derive them from what was parsed.
            Select Case EnumReadFrom
                Case ENUM_READ_FROM.COMMENT
                Case ENUM_READ_FROM.FILE
                    LineCount = CSVFileLines.Count
                    FeatureCount = FeatureList.Count
            End Select

            Process_TheIXVIVANIppImportComment = True

        Catch ex As Exception
            MessageBox.Show($"{ex.Message}{Environment.NewLine}{Environment.NewLine}{CurrentLine}", MethodName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try

    End Function


#End Region
End Class 'ClsImportIXVIVANIppCSVFileFromComment
