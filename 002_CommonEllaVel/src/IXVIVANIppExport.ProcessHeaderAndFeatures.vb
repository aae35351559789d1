' Turns the imported inspection plan and the part program's measured data into CSV lines.
' Process_IXVIVANIppHeader reads the assignments behind the header label into the Partnumber to
' ProductionDevice properties, and WriteIXVIVANIppHeader inserts such a block into the program
' when one is needed. ProcessFeatureList then walks every plan feature and hands it to
' Process_IXVIVANIppFeature. That method stamps the header values into the feature's fields, fills
' the measured values and deviations for its type (through ProcessFrm for groups) and enqueues the
' finished line on CSVLinesForExport. The header must therefore be read before the feature pass,
' and the remaining helpers evaluate part-program variables, compute deviations and find the
' embedded inspection-file comment.
Imports System
Imports System.Collections.Concurrent
Imports System.ComponentModel
Imports System.Linq
Imports System.Security.Cryptography
Imports System.Threading
Imports Common.Math
Imports Common.PCDWrapper
Imports Common.SerializableCommentClasses
Imports System.Windows.Controls
Imports Common.BasisKlassen
Imports Common.WpfCustomControlLib
Imports System.Windows
Imports System.Windows.Threading

Partial Public Class IXVIVANIppExport

    ''' <summary>
    ''' Runs ReadMeasuredFeature for one matched plan feature and its part-program command, using
    ''' the PointData object the caller shares across all features. Any exception is swallowed and
    ''' becomes False. ReadMeasuredFeaturesAsync ignores that result, so a feature that fails here
    ''' is still handed to the later CSV pass in ProcessFeatureList.
    ''' </summary>
    Private Function ProcessFeatureCommand(_IXVIVANIppFeature As ClsFeature, item As ClsCommandWrapper, pointData As PCDLRN.PointData) As Boolean
        Dim blnResult As Boolean = False
        Try
            ' Lese Featureswerte ein.
            If Debugger.IsAttached AndAlso _IXVIVANIppFeature.ID.Equals("74_R3_O") Then
                Debugger.Break()
            End If
            _IXVIVANIppFeature.ReadMeasuredFeature(item, pointData)
            blnResult = True
        Catch ex As Exception
            blnResult = False
        End Try
        Return blnResult
    End Function

    ''' <summary>
    ''' Walks every plan feature, matched or not, and builds its CSV line through
    ''' Process_IXVIVANIppFeature. Each feature gets a fresh status object with its position and
    ''' ID.
    ''' </summary>
    Private Sub ProcessFeatureList(
       progress As IProgress(Of ClsStatusBarInfo),
       PointData As PCDLRN.PointData,
       ct As CancellationToken)
        ' Cancellation is checked once before the loop and again per feature, so a cancel takes
        ' effect between two features and not while one feature's line is being built.
        ct.ThrowIfCancellationRequested()
        If ImportCSVFileFromComment Is Nothing Then Exit Sub
        ' Without an imported plan or its feature list the pass ends at once, without any progress
        ' report.
        If ImportCSVFileFromComment.FeatureList Is Nothing Then Exit Sub
        Dim msgReadingFeature As String = My.Resources.ReportProgress_ReadingFeature
        Dim cntFeatures As Integer = 0
        ' The order of FeatureList fixes the order of the lines in CSVLinesForExport. Features for
        ' which ReadMeasuredFeaturesAsync found no command are visited here as well.
        For Each kvp As KeyValuePair(Of String, ClsFeature) In ImportCSVFileFromComment.FeatureList
            ct.ThrowIfCancellationRequested()
            Dim _GeometricID As String = kvp.Key
            Dim _IXVIVANIppFeature As ClsFeature = kvp.Value
            cntFeatures += 1
            ' A new status object is built per feature. Its maximum is the plan's feature count
            ' and Value is the 1-based position, e.g. the third of 120 features reports Value 3
            ' with the resource text followed by the feature ID.
            Dim stbInfo As New ClsStatusBarInfo(ImportCSVFileFromComment.FeatureList.Count, True, False) With {
                .Message = msgReadingFeature & " " & _IXVIVANIppFeature.ID & "...",
                .Value = cntFeatures
            }
            If progress IsNot Nothing Then
                progress.Report(stbInfo)
            End If
            ' The Boolean result is not checked. A feature that fails or exits early contributes
            ' no line, and the loop goes on with the next one.
            Me.Process_IXVIVANIppFeature(_GeometricID, Me.ImportCSVFileFromComment, _IXVIVANIppFeature, PointData)
        Next
    End Sub

    ''' <summary>
    ''' Turns a count into a whole percentage and writes it both to the status object's Value and to
    ''' its first progress bar. CInt rounds half to even, so 3 of 8 gives 37.5 and becomes 38. A
    ''' total of zero makes the division NaN or infinite, CInt then throws, and the empty Catch
    ''' drops that report without any trace.
    ''' </summary>
    Private Sub ReportProgress(current As Integer, total As Integer,
                               statusBarInfo As ClsStatusBarInfo,
                               progress As IProgress(Of ClsStatusBarInfo))
        Try
            Dim percent As Integer = CInt((current / total) * 100)
            Dim _message As String = My.Resources.Message_ProcessMeasuredFeatures
            statusBarInfo.Value = percent
            ' The resource text is formatted with the current count, the total and a fixed 1 as
            ' its arguments {0}, {1} and {2}.
            statusBarInfo.Message = String.Format(_message, current, total, 1)
            With statusBarInfo.ProgressbarOne
                .Value = percent
                .Text = $"{percent} %"
            End With
            progress?.Report(statusBarInfo)

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Called once from Init. When the part program has no embedded inspection-file comment and its
    ''' CSV info comment cannot be found either, StatusInspectionFileComment becomes
    ''' IMBEDDED_INSPECTIONFILE_NOT_PRESENT. With an embedded comment the status is left as it was.
    ''' blnResult is True before any call that can throw, so every path returns True and problems
    ''' show up only as a message box.
    ''' </summary>
    Private Function VerifyAtStartUpThatMRHasMandatroryCommands() As Boolean
        Dim blnResult As Boolean = False
        Dim SConstFunctionName As String = String.Format("{0} - {1}", ConstClassName, NameOf(VerifyAtStartUpThatMRHasMandatroryCommands))
        Try
            Dim CmdInspectionFileComment As Common.PCDWrapper.ClsCommandWrapper
            blnResult = True

            ' Auf dem PP den Kommentar suchen, ob ein eingebetteter IPP-DMS Kommentar vorhanden ist
            CmdInspectionFileComment = GetImbeddedInspectionFileCommentCommand()

            If CmdInspectionFileComment Is Nothing Then
                ' Only the CSV file info is read here, not the full data set, and the shared
                ' AsynWorker is passed along.
                Dim ImportCSVFileFromComment_tmp As New ClsImportIXVIVANIppCSVFileFromComment(PP, ClsImportIXVIVANIppCSVFileFromComment.ENUM_READ_WHAT.CSV_FILE_INFO, AsynWorker)
                ' SingleOrDefault yields UNKNOW (0) when the error is absent, so in that case the
                ' status is overwritten with UNKNOW rather than left unchanged.
                StatusInspectionFileComment = ImportCSVFileFromComment_tmp.ErrorList.Where(Function(x) x = ENUM_ERROR.HEADER_COMMENT_NOT_FOUND).SingleOrDefault()

                If StatusInspectionFileComment = ENUM_ERROR.HEADER_COMMENT_NOT_FOUND Then
                    ' Status Kommentar auf neue Fehlernummer setzen!
                    StatusInspectionFileComment = ENUM_ERROR.IMBEDDED_INSPECTIONFILE_NOT_PRESENT
                    blnResult = True
                    Return blnResult
                End If

            End If

            blnResult = True

        Catch ex As Exception
            MessageBox.Show(ex.Message, SConstFunctionName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return blnResult
    End Function

    ''' <summary>
    ''' ProcessHeader
    '''     wenn Export per Command kein Abfragen
    '''     wenn kein Export per Command Abfrage wenn Header nicht
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Process_IXVIVANIppHeader(cmds As PCDLRN.Commands, ByRef ExportToIXVIVANIppErrorList As List(Of ENUM_ERROR)) As Boolean
        ' Returns False when the header label or a mandatory value is missing, or when an
        ' exception is shown.
        Dim blnResult As Boolean = True
        Dim SConstFunctionName As String = String.Format("{0} - {1}", ConstClassName, NameOf(Process_IXVIVANIppHeader))

        Try

            ' The flag starts as True. Only a missing label, a missing mandatory value or an
            ' exception clears it again.
            IsExportToIXVIVANIppPossible = True
            ' The caller's list is replaced, not appended to, so afterwards it holds only the
            ' errors of this run. ExportToIXVIVANIppAsync passes a fresh list and returns it when
            ' the result is False.
            ExportToIXVIVANIppErrorList = New List(Of ENUM_ERROR)

            Dim MandatoryFeatureAttributes As New List(Of String)
            MandatoryFeatureAttributes = {"BMWIPP_PARTNUMBER", "BMWIPP_INSPECTIONCATEGORY"}.ToList

            ' blnAreAllFeaturesPresent is set to True whenever the header label or a mandatory
            ' value is missing, and True at the end makes the method return False.
            Dim blnAreAllFeaturesPresent As Boolean = False

            Dim cntFeatures As Integer
            Dim IXVIVANIppHeaderLabel As String

            Trace.WriteLine($"Process_IXVIVANIppHeader")

            IXVIVANIppHeaderLabel = String.Concat(IXVIVANIppFeatureLabelIndicator, "HEADER")

            ' The header label is the feature label indicator plus HEADER, the same ID that
            ' WriteIXVIVANIppHeader gives it.
            Dim cmd As PCDLRN.Command = cmds.Item(IXVIVANIppHeaderLabel)

            ' Without the label no values are read. IsHeaderLabelPresent becomes False and the
            ' header properties keep the values of any earlier run, since they are only cleared in
            ' the Else branch.
            If cmd Is Nothing Then
                ExportToIXVIVANIppErrorList.Add(ENUM_ERROR.HEADER_BMWIPPHEADERLABEL_MISSING)
                blnAreAllFeaturesPresent = True
                IsHeaderLabelPresent = False
                Trace.WriteLine($"{NameOf(Process_IXVIVANIppHeader)} - {ENUM_ERROR.HEADER_BMWIPPHEADERLABEL_MISSING.ToString}")
            Else
                IsHeaderLabelPresent = True
                ' All seven header values are cleared first, so a variable absent from this header
                ' stays Nothing instead of keeping an earlier run's value.
                ' Process_IXVIVANIppFeature later copies these values into every feature line.
                Partnumber = Nothing
                InspectionCategory = Nothing
                ComponentVariant = Nothing
                InspectionGroup = Nothing
                ProductionState = Nothing
                InspectionOrder = Nothing
                ProductionDevice = Nothing
                Trace.WriteLine($"{NameOf(Process_IXVIVANIppHeader)} - {NameOf(IsHeaderLabelPresent)} ({IsHeaderLabelPresent.ToString})")

                ' die maximale Anzahl von HeaderComments im Header ist hier auf 10 festgesetzt
                For cntFeatures = 1 To 10
                    ' Next moves this command object forward in place, so the first pass steps
                    ' from the label to the first assignment. Commands after the tenth one are not
                    ' read.
                    cmd.Next()

                    ' 195 is the command type WriteIXVIVANIppHeader uses for the assignments it
                    ' inserts. The first command of another type ends the header.
                    If cmd.Type <> 195 Then
                        Exit For
                    End If

                    Trace.WriteLine($"{NameOf(Process_IXVIVANIppHeader)} - {NameOf(cmd)} ({cmd.Type.ToString})")

                    ' The right side is an expression. It is solved at this command below, so a
                    ' right side that names another variable yields that variable's value at this
                    ' point of the program.
                    Dim MeasObj As PCDLRN.FlowControlCmd = cmd.FlowControlCommand
                    Dim leftSide As String = MeasObj.GetLeftSideOfExpression()
                    Dim rightSide As String = MeasObj.GetRightSideOfExpression()

                    Trace.WriteLine($"{NameOf(Process_IXVIVANIppHeader)} - Assignment.GetLeftSideOfExpression ({leftSide})")
                    Trace.WriteLine($"{NameOf(Process_IXVIVANIppHeader)} - Assignment.GetRightSideOfExpression ({rightSide})")

                    Trace.AutoFlush = True

                    ' Left sides are matched case-sensitively against fixed literal names. These
                    ' equal the names WriteIXVIVANIppHeader writes only while
                    ' IXVIVANIppFeatureLabelIndicator keeps its initial value. An assignment with
                    ' any other left side is skipped but still counts toward the ten.
                    If String.Equals(leftSide, "BMWIPP_PARTNUMBER") Then
                        Partnumber = GetVariableValueFromCmd(cmd, rightSide)
                        Trace.WriteLine($"{NameOf(Process_IXVIVANIppHeader)} - Me.{NameOf(Partnumber)} ({Partnumber})")

                    ElseIf String.Equals(leftSide, "BMWIPP_INSPECTIONCATEGORY") Then
                        InspectionCategory = GetVariableValueFromCmd(cmd, rightSide)
                        Trace.WriteLine($"{NameOf(Process_IXVIVANIppHeader)} - Me.{NameOf(InspectionCategory)} ({InspectionCategory})")

                    ElseIf String.Equals(leftSide, "BMWIPP_COMPONENTVARIANT") Then
                        ComponentVariant = GetVariableValueFromCmd(cmd, rightSide)
                        Trace.WriteLine($"{NameOf(Process_IXVIVANIppHeader)} - Me.{NameOf(ComponentVariant)} ({ComponentVariant})")

                    ElseIf String.Equals(leftSide, "BMWIPP_INSPECTIONGROUP") Then
                        InspectionGroup = GetVariableValueFromCmd(cmd, rightSide)
                        Trace.WriteLine($"{NameOf(Process_IXVIVANIppHeader)} - Me.{NameOf(InspectionGroup)} ({InspectionGroup})")

                    ElseIf String.Equals(leftSide, "BMWIPP_PRODUCTIONSTATE") Then
                        ProductionState = GetVariableValueFromCmd(cmd, rightSide)
                        Trace.WriteLine($"{NameOf(Process_IXVIVANIppHeader)} - Me.{NameOf(ProductionState)} ({ProductionState})")

                    ElseIf String.Equals(leftSide, "BMWIPP_INSPECTIONORDER") Then
                        InspectionOrder = GetVariableValueFromCmd(cmd, rightSide)
                        Trace.WriteLine($"{NameOf(Process_IXVIVANIppHeader)} - Me.{NameOf(InspectionOrder)} ({InspectionOrder})")

                    ElseIf String.Equals(leftSide, "BMWIPP_PRODUCTIONDEVICE") Then
                        ProductionDevice = GetVariableValueFromCmd(cmd, rightSide)
                        Trace.WriteLine($"{NameOf(Process_IXVIVANIppHeader)} - Me.{NameOf(ProductionDevice)} ({ProductionDevice})")

                    End If
                Next

                ' Only part number and inspection category are mandatory, and both are checked, so
                ' a header lacking both reports two errors. An empty string counts as missing,
                ' e.g. an assignment whose value solves to empty text.
                If String.IsNullOrEmpty(Partnumber) Then
                    ExportToIXVIVANIppErrorList.Add(ENUM_ERROR.HEADER_PARTNUMBER_MISSING)
                    blnAreAllFeaturesPresent = True
                End If
                If String.IsNullOrEmpty(InspectionCategory) Then
                    ExportToIXVIVANIppErrorList.Add(ENUM_ERROR.HEADER_INSPECTIONCATEGORY_MISSING)
                    blnAreAllFeaturesPresent = True
                End If
            End If

            ' Any missing item ends the method here with False and clears
            ' IsExportToIXVIVANIppPossible. The caller then returns the list filled above.
            If blnAreAllFeaturesPresent = True Then
                IsExportToIXVIVANIppPossible = False
                Return False
            End If

        Catch ex As Exception
            IsExportToIXVIVANIppPossible = False
            blnResult = False
            ' After an exception the result is False and the list holds whatever errors were added
            ' before the failure.
            CustomMessageBox.Show(ex.Message, SConstFunctionName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return blnResult
    End Function


    ''' <summary>
    ''' Prozedur bei vorheriger Abfrage oder wenn Header fehlt anzuwenden
    ''' </summary>
    ''' <param name="cmds"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function WriteIXVIVANIppHeader(cmds As PCDLRN.Commands, ByRef ExportToIXVIVANIppErrorList As List(Of ENUM_ERROR)) As Boolean

        ' Only these two command types are created. The assignments use the same type number that
        ' Process_IXVIVANIppHeader treats as the end of the header when it differs.
        Const cAssignmentType As PCDLRN.OBTYPE = CType(195, PCDLRN.OBTYPE)
        Const cHeaderLabelType As PCDLRN.OBTYPE = CType(72, PCDLRN.OBTYPE)

        Dim blnResult As Boolean = False
        Dim SConstFunctionName As String = String.Format(System.Globalization.CultureInfo.CurrentCulture, "{0} - {1}", ConstClassName, NameOf(WriteIXVIVANIppHeader))

        Try
            ExportToIXVIVANIppErrorList = New List(Of ENUM_ERROR)
            Dim cmd As PCDLRN.Command
            ' The anchor is chosen in this order: the import group label, then the documentation
            ' heading. If neither exists, the block goes after the last command of the program.
            Dim HeaderLabel = IXVIVANIppFeatureLabelIndicator & "IMPORT_GROUP"
            Dim CPC100_Docu_Heading As String = "INSPECTIONFILES_GROUP"

            ' gesucht wird der Import-Label um dahinter den IXVIVANIpp Import zu setzen
            Dim Imp_group As PCDLRN.Command = cmds.Item(HeaderLabel)
            ' gesucht wird der Documentation Heading, wenn kein Import-Label vorhanden ist
            Dim Documentation As PCDLRN.Command = cmds.Item(CPC100_Docu_Heading)

            If Imp_group Is Nothing AndAlso Documentation Is Nothing Then

                ' With no anchor at all, the whole block is appended at the end of the program.
                cmds.InsertionPointAfter(cmds.LastCommand)

            Else

                Dim Position As PCDLRN.Command = Nothing

                If ((Imp_group) IsNot Nothing) Then
                    Position = Imp_group
                ElseIf ((Documentation) IsNot Nothing) Then
                    Position = Documentation
                End If

                If ((Position) IsNot Nothing) Then
                    cmd = Position
                    ' From the anchor the walk moves forward to the first command of type 753 and
                    ' inserts after that one. If the end of the program is reached first, Next
                    ' returns False and the exception aborts the write with a message box.
                    While cmd.Type <> 753
                        If Not cmd.Next() Then Throw New Exception("cmd Is Nothing")
                        If cmd Is Nothing Then Throw New Exception("cmd Is Nothing")
                    End While
                    cmds.InsertionPointAfter(cmd)
                End If

            End If

            ' Production device
            cmd = cmds.Add(cAssignmentType, True)
            Dim feature = cmd.FlowControlCommand
            Dim MeasObj As PCDLRN.FlowControlCmd = cmd.FlowControlCommand
            MeasObj.SetLeftSideOfAssignment(IXVIVANIppFeatureLabelIndicator & "PRODUCTIONDEVICE")
            ' Each right side is a quoted string literal, so a freshly written header solves to
            ' non-empty placeholder texts such as Production device and Part number.
            ' Process_IXVIVANIppHeader therefore accepts a newly written header as complete until
            ' the user enters real values.
            MeasObj.SetRightSideOfAssignment("""Production device""")
            ' Prev steps back to the command in front of the new assignment, and anchoring there
            ' makes the next Add land before this one. The assignments therefore end up in reverse
            ' of the order written here, with Partnumber first. The header label, added last,
            ' lands in front of all of them, which is the layout Process_IXVIVANIppHeader walks
            ' with Next.
            cmd.Prev()
            cmds.InsertionPointAfter(cmd)


            ' InspectionOrder
            cmd = cmds.Add(cAssignmentType, True)
            feature = cmd.FlowControlCommand
            MeasObj = cmd.FlowControlCommand
            MeasObj.SetLeftSideOfAssignment(IXVIVANIppFeatureLabelIndicator & "INSPECTIONORDER")
            MeasObj.SetRightSideOfAssignment("""Inspection order""")
            cmd.Prev()
            cmds.InsertionPointAfter(cmd)

            ' ProductionState
            cmd = cmds.Add(cAssignmentType, True)
            MeasObj = cmd.FlowControlCommand
            MeasObj.SetLeftSideOfAssignment(IXVIVANIppFeatureLabelIndicator & "PRODUCTIONSTATE")
            MeasObj.SetRightSideOfAssignment("""Production state""")
            cmd.Prev()
            cmds.InsertionPointAfter(cmd)

            ' InspectionGroup
            cmd = cmds.Add(cAssignmentType, True)
            MeasObj = cmd.FlowControlCommand
            MeasObj.SetLeftSideOfAssignment(IXVIVANIppFeatureLabelIndicator & "INSPECTIONGROUP")
            MeasObj.SetRightSideOfAssignment("""Inspection group""")
            cmd.Prev()
            cmds.InsertionPointAfter(cmd)

            ' ComponentVariant
            cmd = cmds.Add(cAssignmentType, True)
            MeasObj = cmd.FlowControlCommand
            MeasObj.SetLeftSideOfAssignment(IXVIVANIppFeatureLabelIndicator & "COMPONENTVARIANT")
            MeasObj.SetRightSideOfAssignment("""Component variant""")
            cmd.Prev()
            cmds.InsertionPointAfter(cmd)

            ' InspectionCategory
            cmd = cmds.Add(cAssignmentType, True)
            MeasObj = cmd.FlowControlCommand
            MeasObj.SetLeftSideOfAssignment(IXVIVANIppFeatureLabelIndicator & "INSPECTIONCATEGORY")
            MeasObj.SetRightSideOfAssignment("""Inspection category""")
            cmd.Prev()
            cmds.InsertionPointAfter(cmd)

            ' Partnumber
            cmd = cmds.Add(cAssignmentType, True)
            MeasObj = cmd.FlowControlCommand
            MeasObj.SetLeftSideOfAssignment(IXVIVANIppFeatureLabelIndicator & "PARTNUMBER")
            MeasObj.SetRightSideOfAssignment("""Part number""")
            cmd.Prev()
            cmds.InsertionPointAfter(cmd)

            ' Process_IXVIVANIppHeader reads at most 10 assignments after this label, and seven
            ' are written here.
            cmd = cmds.Add(cHeaderLabelType, True)
            ' The ID is the indicator plus HEADER, the exact label Process_IXVIVANIppHeader looks
            ' up with cmds.Item.
            cmd.ID = IXVIVANIppFeatureLabelIndicator & "HEADER"
            cmd.ReDraw()

            ' The flag is set only when every insertion succeeded. After an exception the method
            ' returns False, and assignments already added stay in the program.
            IsHeaderLabelPresent = True
            blnResult = True
        Catch ex As Exception
            MessageBox.Show(ex.Message, SConstFunctionName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return blnResult
    End Function

    ''' <summary>
    ''' Joins the names with semicolons and no trailing separator, e.g. {"A","B","C"} gives A;B;C,
    ''' and an empty array gives an empty string.
    ''' </summary>
    Public Function GetHeaderLine(ByVal MandatoryFeatureAttributes() As String) As String
        Dim Result As String = String.Empty
        Try

            For i = 0 To MandatoryFeatureAttributes.Length - 1
                Result = Result + MandatoryFeatureAttributes(i)
                If i < MandatoryFeatureAttributes.Length - 1 Then
                    Result = Result + ";"
                End If
            Next

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "Class IXVIVANIppExport - GetHeaderLine()", MessageBoxButton.OK, MessageBoxImage.Information)
        End Try
        Return Result
    End Function

    Public Function ReadCommentCommandToListOfString(ByRef Comment As PCDLRN.Comment) As List(Of String)
        Dim Result As List(Of String) = New List(Of String)
        Try
            Dim i As Integer = 1
            For i = 1 To 100

                Dim line As String = Comment.GetLine(i)
                If String.IsNullOrEmpty(line) Then Return Result
                If line.StartsWith(IXVIVANIppFeatureLabelIndicator) Then
                    Result.Add(line)
                End If
            Next

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "Class IXVIVANIppExport - ReadCommentCommandToListOfString()", MessageBoxButton.OK, MessageBoxImage.Information)
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Looks the variable up on the whole part program and renders it as text. Long and string
    ''' values lose every double quote, while doubles use ToString with the thread's current culture
    ''' rather than CultureInfo. An unknown variable gives an empty string. An unsupported type
    ''' throws, shows a message box and also yields an empty string.
    ''' </summary>
    Private Function GetVariableValueFromPP(sVariableName As String) As String
        Dim Result As String = String.Empty
        Try
            Dim sVariableValue As String = String.Empty
            Dim VariableValue As PCDLRN.Variable = Me.PP.GetVariableValue(sVariableName)
            If VariableValue IsNot Nothing Then
                Select Case VariableValue.VariableType
                    Case PCDLRN.VARIABLE_TYPE_TYPES.VARIABLE_TYPE_LONG
                        sVariableValue = CStr(VariableValue.LongValue).Replace("""", "")

                    Case PCDLRN.VARIABLE_TYPE_TYPES.VARIABLE_TYPE_STRING
                        sVariableValue = VariableValue.StringValue.Replace("""", "")

                    Case PCDLRN.VARIABLE_TYPE_TYPES.VARIABLE_TYPE_DOUBLE
                        sVariableValue = VariableValue.DoubleValue.ToString

                    Case Else
                        Throw New Exception("Not yet supported VariableType - " & CInt(VariableValue.VariableType))

                End Select
            End If
            Result = sVariableValue

        Catch ex As Exception
            Dim SConstFunctionName As String = String.Format("{0} - {1}()", ConstClassName, NameOf(GetVariableValueFromPP))
            CustomMessageBox.Show(ex.Message, SConstFunctionName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return Result
    End Function


    ''' <summary>
    '''  liest den Wert der Variablen über das vorgegebene Kommando aus
    ''' </summary>
    ''' <param name="_cmd">Kommando, über das der Ausdruck ausgewertet wird</param>
    ''' <param name="_VariableName">Name der Variablen</param>
    ''' <returns>Wert der Variablen als Text</returns>
    ''' <remarks></remarks>
    Private Function GetVariableValueFromCmd(_cmd As PCDLRN.Command, _VariableName As String) As String
        Dim Result As String = String.Empty
        Try
            Dim sVariableValue As String = String.Empty
            ' The name is solved as an expression at _cmd, so the value is the one valid at that
            ' point of the program. Process_IXVIVANIppHeader passes the assignment's right side
            ' here. The conversion to text matches GetVariableValueFromPP, including the removal
            ' of quotes and the current-culture double format.
            Dim VariableValue As PCDLRN.Variable = _cmd.OptimizedSolveExpression(_VariableName)
            If VariableValue IsNot Nothing Then
                Select Case VariableValue.VariableType
                    Case PCDLRN.VARIABLE_TYPE_TYPES.VARIABLE_TYPE_LONG
                        sVariableValue = CStr(VariableValue.LongValue).Replace("""", "")
                    Case PCDLRN.VARIABLE_TYPE_TYPES.VARIABLE_TYPE_STRING
                        sVariableValue = VariableValue.StringValue.Replace("""", "")
                    Case PCDLRN.VARIABLE_TYPE_TYPES.VARIABLE_TYPE_DOUBLE
                        sVariableValue = VariableValue.DoubleValue.ToString
                    Case Else
                        Throw New Exception("Not yet supported VariableType - " & CInt(VariableValue.VariableType))
                End Select
            End If
            Result = sVariableValue

        Catch ex As Exception
            Dim SConstFunctionName As String = String.Format("{0} - {1}()", ConstClassName, NameOf(GetVariableValueFromCmd))
            CustomMessageBox.Show(ex.Message, SConstFunctionName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return Result
    End Function

    ''' <summary>
    ''' Returns measured minus nominal as a formatted coordinate. The nominal is the plan's value in
    ''' the column named sCharacteristicName, so this must run before that column is overwritten
    ''' with the measured value, which is the order Process_IXVIVANIppFeature keeps.
    ''' </summary>
    Friend Function ComputeDimensionDelta(ByVal sCharacteristicName As String, ByVal _IXVIVANIppFeature As ClsFeature, _MeasuredValue As Double) As String
        Dim Result As String = String.Empty
        Try
            Dim sNominalValue As String = _IXVIVANIppFeature.FeatureFields(HeaderFieldsList.IndexOf(sCharacteristicName))
            Dim NominalValue As Double
            If (Not String.IsNullOrWhiteSpace(sNominalValue)) Then
                ' Parsing uses the feature's culture and allows sign, decimal point, thousands
                ' separators and an exponent. Under German culture, nominal 10,5 and measured
                ' 10.62 give 0.12 before formatting.
                If Double.TryParse(sNominalValue, System.Globalization.NumberStyles.AllowLeadingWhite Or
                                   System.Globalization.NumberStyles.AllowTrailingWhite Or
                                   System.Globalization.NumberStyles.AllowLeadingSign Or
                                   System.Globalization.NumberStyles.AllowDecimalPoint Or
                                   System.Globalization.NumberStyles.AllowThousands Or
                                   System.Globalization.NumberStyles.AllowExponent,
                                   _IXVIVANIppFeature.CultureInfo,
                                   NominalValue) = False Then
                    ' An unparsable nominal, like a blank one below, becomes NaN. NaN minus any
                    ' measured value stays NaN, and that NaN is what gets formatted.
                    NominalValue = Double.NaN
                End If
            Else
                NominalValue = Double.NaN
            End If
            ' The output is formatted in the same culture the nominal was parsed in. An exception
            ' shows a message box and returns an empty string.
            Result = ClsFeature.GetFormattedCoordinate(_MeasuredValue - NominalValue, _IXVIVANIppFeature.CultureInfo)
        Catch ex As Exception
            Dim SConstFunctionName As String = String.Format("{0} - {1}()", ConstClassName, NameOf(ComputeDimensionDelta))
            CustomMessageBox.Show(ex.Message, SConstFunctionName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Finds the command labelled with the inspection-files constant and returns the command right
    ''' after it, but only if that one is a comment. In every other case, including PP being
    ''' Nothing, the result is Nothing.
    ''' </summary>
    Private Function GetImbeddedInspectionFileCommentCommand() As PCDWrapper.ClsCommandWrapper
        Dim Result As PCDWrapper.ClsCommandWrapper = Nothing
        Dim SConstFunctionName As String = String.Format("{0} - {1}", ConstClassName, NameOf(GetImbeddedInspectionFileCommentCommand))
        Try

            Dim cmd As PCDLRN.Command = Nothing
            If PP IsNot Nothing Then

                ' suche und hole den InspectionFiles-Kommentar
                cmd = PP.Commands.Item(SerializableCommentClasses.IPP_DMS.ClsInspectionFiles.Const_InspectionFiles_Comment)
                If cmd Is Nothing = False Then
                    ' Next advances this command object in place, so the wrapper below wraps the
                    ' following command, not the label itself.
                    cmd.Next()

                    Dim WCmdComment As New PCDWrapper.ClsCommandWrapper(cmd)
                    If WCmdComment.IsComment Then
                        Result = WCmdComment
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, SConstFunctionName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' ermittelt die Messwerte eines Features und stellt die CSV-Zeile für den Export bereit
    ''' </summary>
    ''' <param name="sFeatureID"></param>
    ''' <param name="ImportCSVFileFromComment"></param>
    ''' <param name="IXVIVANIppFeature"></param>
    ''' <param name="PointData"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Process_IXVIVANIppFeature(sFeatureID As String, ImportCSVFileFromComment As ClsImportIXVIVANIppCSVFileFromComment, ByRef IXVIVANIppFeature As ClsFeature, PointData As PCDLRN.PointData) As Boolean
        Dim Result As Boolean = False
        Dim SConstFunctionName As String = String.Format("{0} - {1}", ConstClassName, NameOf(Process_IXVIVANIppFeature))

        ' Instanziert das Profiling-Objekt für die Zeitmessungen, die im Weiteren durchgeführt werden
        Dim PerformanceDiagnostic As New PerformanceDiagnostics With {.FeatureID = sFeatureID}
        Dim swTotal As New System.Diagnostics.Stopwatch()
        Dim swCaseBlock As New System.Diagnostics.Stopwatch()
        swTotal.Start()


        Try
            Dim cmds As PCDLRN.Commands = Me.PP.Commands

            ' Performance: Measure dictionary access
            swCaseBlock.Restart()
            Dim FeatureDictonary = IXVIVANIppFeature.FeatureDictionary
            ' IPE.Type (or IPE.TYPE) selects the branch below. A plan row without either throws,
            ' and the feature yields no line.
            Dim StrFeatureType As String = IXVIVANIppFeature.Type
            PerformanceDiagnostic.DictionaryAccessTime += swCaseBlock.Elapsed
            PerformanceDiagnostic.FeatureType = StrFeatureType

            ' Zuvor empfangene Liste der erlaubten Spaltenbezeichnungen, die das Programm offiziell unterstützt
            Me.HeaderFieldsList = ImportCSVFileFromComment.HeaderFieldsTrimmedList

            ' The shared CultureInfo is copied onto each feature because all formatting and
            ' parsing below read the feature's own culture.
            IXVIVANIppFeature.CultureInfo = CultureInfo

            ' Performance: Measure HeaderIndexOf call
            swCaseBlock.Restart()
            PerformanceDiagnostic.HeaderIndexOfTime += swCaseBlock.Elapsed

            ' The header values from Process_IXVIVANIppHeader and the TimeStamp from Init go into
            ' every feature, whatever its type, before the type branch fills the measured columns.
            IXVIVANIppFeature.FeatureFields(HeaderFieldsList.IndexOf("InspectionCategories")) = InspectionCategory

            IXVIVANIppFeature.FeatureFields(HeaderFieldsList.IndexOf("Component.ID")) = Partnumber
            IXVIVANIppFeature.FeatureFields(HeaderFieldsList.IndexOf("History.DateTime")) = TimeStamp
            IXVIVANIppFeature.FeatureFields(HeaderFieldsList.IndexOf("Component.Variant")) = ComponentVariant
            IXVIVANIppFeature.FeatureFields(HeaderFieldsList.IndexOf("InspectionGroup")) = InspectionGroup
            IXVIVANIppFeature.FeatureFields(HeaderFieldsList.IndexOf("Production.State")) = ProductionState
            IXVIVANIppFeature.FeatureFields(HeaderFieldsList.IndexOf("InspectionOrder")) = InspectionOrder
            IXVIVANIppFeature.FeatureFields(HeaderFieldsList.IndexOf("Production.Device")) = ProductionDevice
            PerformanceDiagnostic.HeaderIndexOfTime += swCaseBlock.Elapsed

            Dim scds As String
            swCaseBlock.Restart()
            ' hier die gesuchte Variable (Zielvariable) aus dem Feature eintragen
            Select Case StrFeatureType
                ' Planes produce no line, but the method still returns True and records a
                ' diagnostics entry.
                Case "PLN"
                    ' Ebenen werden nicht ausgewertet

                Case "FRM"
                    ' The group branch writes and enqueues its own line. Its Boolean result is
                    ' discarded, so this method returns True even when ProcessFrm failed.
                    Call ProcessFrm(FeatureDictonary, cmds, IXVIVANIppFeature, PointData)

                Case "ABS"
                    ' Get the Information for the ABS
                    Dim CalculationNominalElementOperand1 As String = FeatureDictonary("CalculationNominalElement.Operand1")
                    Dim CalculationNominalElementOperand2 As String = FeatureDictonary("CalculationNominalElement.Operand2")

                    If String.IsNullOrEmpty(CalculationNominalElementOperand1) OrElse
                    String.IsNullOrEmpty(CalculationNominalElementOperand2) Then
                        Result = False
                        Exit Function
                    Else
                        ' Operanden im Messprogramm suchen und damit prüfen, ob die Kommandos vorhanden sind
                        Dim swCmdsItem As New System.Diagnostics.Stopwatch()
                        swCmdsItem.Start()

                        Dim CmdExist1 As PCDLRN.Command = cmds.Item(CalculationNominalElementOperand1)
                        Dim CmdExist2 As PCDLRN.Command = cmds.Item(CalculationNominalElementOperand2)

                        swCmdsItem.Stop()

                        ' The operands must be found as features in the loaded part programs, and
                        ' FindFeatureByID on wMRs decides this.
                        Dim cmdw1 As ClsCommandWrapper = Me.wMRs.FindFeatureByID(CalculationNominalElementOperand1)
                        Dim cmdw2 As ClsCommandWrapper = Me.wMRs.FindFeatureByID(CalculationNominalElementOperand2)

                        PerformanceDiagnostic.CmdsItemTime += swCmdsItem.Elapsed

                        If cmdw1 Is Nothing Then
                            ' COMMAND_NOT_FOUND is added to the import's error list once, however
                            ' many operands are missing, while each missing ID goes into
                            ' CommandNotPresentInPPList. Because the method exits right after,
                            ' only the first missing operand of a feature is recorded.
                            If ImportCSVFileFromComment.ErrorList.IndexOf(ENUM_ERROR.COMMAND_NOT_FOUND) = -1 Then
                                ImportCSVFileFromComment.ErrorList.Add(ENUM_ERROR.COMMAND_NOT_FOUND)
                            End If
                            CommandNotPresentInPPList.Add(CalculationNominalElementOperand1)
                            Result = False
                            Exit Function
                        End If
                        If cmdw2 Is Nothing Then
                            If ImportCSVFileFromComment.ErrorList.IndexOf(ENUM_ERROR.COMMAND_NOT_FOUND) = -1 Then
                                ImportCSVFileFromComment.ErrorList.Add(ENUM_ERROR.COMMAND_NOT_FOUND)
                            End If
                            CommandNotPresentInPPList.Add(CalculationNominalElementOperand2)
                            Result = False
                            Exit Function
                        End If

                        Dim CalculationNominalElementFeature1 As ClsFeature = ImportCSVFileFromComment.FeatureList(CalculationNominalElementOperand1)
                        Dim CalculationNominalElementFeature2 As ClsFeature = ImportCSVFileFromComment.FeatureList(CalculationNominalElementOperand2)

                        Dim swGetMeasuredFeature As New System.Diagnostics.Stopwatch()
                        swGetMeasuredFeature.Start()
                        ' The operands are plan features themselves. GetMeasuredFeature fills
                        ' their measured data here, right before the distance is built from them,
                        ' and its result is not checked.
                        CalculationNominalElementFeature1.GetMeasuredFeature(Me, ImportCSVFileFromComment, Me.PCD, PointData, wMRs)
                        CalculationNominalElementFeature2.GetMeasuredFeature(Me, ImportCSVFileFromComment, Me.PCD, PointData, wMRs)


                        swGetMeasuredFeature.Stop()
                        PerformanceDiagnostic.GetMeasuredFeatureTime += swGetMeasuredFeature.Elapsed

                        ' The distance runs from operand 1 to operand 2 along operand 1's measured
                        ' vector. Its Direct, X, Y, Z and dA values feed characteristics 1 to 5 in
                        ' that order.
                        Dim _MeasXYZ As New SOLLETIX.Distance(CalculationNominalElementFeature1.MeasuredPoint, CalculationNominalElementFeature2.MeasuredPoint, CalculationNominalElementFeature1.MeasuredVector)

                        ' Now I need to Compute the Characteristic and the Characteristic Delta
                        Dim swComputeDeltaX As New System.Diagnostics.Stopwatch()
                        Dim sNumberString1C1 As String
                        ' Each characteristic is written only if its output flag is set. The
                        ' deviation is computed first, because ComputeDimensionDelta reads the
                        ' plan's nominal from the same column the next lines overwrite with the
                        ' measured value.
                        If IXVIVANIppFeature.Ausgabesteuerung.Is_1 Then
                            swComputeDeltaX.Restart()
                            sNumberString1C1 = ComputeDimensionDelta("IPE.Characteristic.1", IXVIVANIppFeature, _MeasXYZ.Direct)
                            swComputeDeltaX.Stop()
                            PerformanceDiagnostic.ComputeDeltaTime += swComputeDeltaX.Elapsed

                            Dim FeatureValue1C1 As String = ClsFeature.GetFormattedCoordinate(_MeasXYZ.Direct, IXVIVANIppFeature.CultureInfo)
                            IXVIVANIppFeature.FeatureFields(HeaderFieldsList.IndexOf("IPE.Characteristic.1")) = FeatureValue1C1
                            IXVIVANIppFeature.FeatureFields(HeaderFieldsList.IndexOf("QC.DeviationCharacteristic.1")) = sNumberString1C1
                        End If

                        Dim sNumberString2C1 As String
                        If IXVIVANIppFeature.Ausgabesteuerung.Is_2 Then
                            swComputeDeltaX.Restart()
                            sNumberString2C1 = ComputeDimensionDelta("IPE.Characteristic.2", IXVIVANIppFeature, _MeasXYZ.X)
                            swComputeDeltaX.Stop()
                            PerformanceDiagnostic.ComputeDeltaTime += swComputeDeltaX.Elapsed

                            Dim FeatureValue2C1 As String = ClsFeature.GetFormattedCoordinate(_MeasXYZ.X, IXVIVANIppFeature.CultureInfo)
                            IXVIVANIppFeature.FeatureFields(HeaderFieldsList.IndexOf("IPE.Characteristic.2")) = FeatureValue2C1
                            IXVIVANIppFeature.FeatureFields(HeaderFieldsList.IndexOf("QC.DeviationCharacteristic.2")) = sNumberString2C1
                        End If


                        Dim sNumberString3C1 As String
                        If IXVIVANIppFeature.Ausgabesteuerung.Is_3 Then
                            swComputeDeltaX.Restart()
                            sNumberString3C1 = ComputeDimensionDelta("IPE.Characteristic.3", IXVIVANIppFeature, _MeasXYZ.Y)
                            swComputeDeltaX.Stop()
                            PerformanceDiagnostic.ComputeDeltaTime += swComputeDeltaX.Elapsed

                            Dim FeatureValue3C1 As String = ClsFeature.GetFormattedCoordinate(_MeasXYZ.Y, IXVIVANIppFeature.CultureInfo)
                            IXVIVANIppFeature.FeatureFields(HeaderFieldsList.IndexOf("IPE.Characteristic.3")) = FeatureValue3C1
                            IXVIVANIppFeature.FeatureFields(HeaderFieldsList.IndexOf("QC.DeviationCharacteristic.3")) = sNumberString3C1
                        End If


                        Dim sNumberString4C1 As String
                        If IXVIVANIppFeature.Ausgabesteuerung.Is_4 Then
                            swComputeDeltaX.Restart()
                            sNumberString4C1 = ComputeDimensionDelta("IPE.Characteristic.4", IXVIVANIppFeature, _MeasXYZ.Z)
                            swComputeDeltaX.Stop()
                            PerformanceDiagnostic.ComputeDeltaTime += swComputeDeltaX.Elapsed

                            Dim FeatureValue4C1 As String = ClsFeature.GetFormattedCoordinate(_MeasXYZ.Z, IXVIVANIppFeature.CultureInfo)
                            IXVIVANIppFeature.FeatureFields(HeaderFieldsList.IndexOf("IPE.Characteristic.4")) = FeatureValue4C1
                            IXVIVANIppFeature.FeatureFields(HeaderFieldsList.IndexOf("QC.DeviationCharacteristic.4")) = sNumberString4C1
                        End If

                        Dim sNumberString5C1 As String
                        If IXVIVANIppFeature.Ausgabesteuerung.Is_5 Then
                            swComputeDeltaX.Restart()
                            sNumberString5C1 = ComputeDimensionDelta("IPE.Characteristic.5", IXVIVANIppFeature, _MeasXYZ.dA)
                            swComputeDeltaX.Stop()
                            PerformanceDiagnostic.ComputeDeltaTime += swComputeDeltaX.Elapsed

                            Dim FeatureValue5C1 As String = ClsFeature.GetFormattedCoordinate(_MeasXYZ.dA, IXVIVANIppFeature.CultureInfo)
                            IXVIVANIppFeature.FeatureFields(HeaderFieldsList.IndexOf("IPE.Characteristic.5")) = FeatureValue5C1
                            IXVIVANIppFeature.FeatureFields(HeaderFieldsList.IndexOf("QC.DeviationCharacteristic.5")) = sNumberString5C1
                        End If

                        If IXVIVANIppFeature.Ausgabesteuerung.Is_6 Then
                            Dim sNumberString6C1 As String
                            ' The vectors for dB depend on operand 1's type code. BPT and KPT use
                            ' its nominal surface vector and nominal vector, KRE uses its measured
                            ' vector, and LLO uses its measured surface vector with the nominal
                            ' vector. For any other type, dB keeps the value the Distance object
                            ' already holds.
                            Select Case CalculationNominalElementFeature1.Type
                                Case "BPT", "KPT"
                                    _MeasXYZ.dB = _MeasXYZ.ComputeDb(
                                        CalculationNominalElementFeature1.MeasuredPoint,
                                        CalculationNominalElementFeature1.NominalSurfaceVektor,
                                        CalculationNominalElementFeature2.MeasuredPoint,
                                        CalculationNominalElementFeature1.NominalVector)

                                Case "KRE"
                                    _MeasXYZ.dB = _MeasXYZ.ComputeDb(
                                        CalculationNominalElementFeature1.MeasuredPoint,
                                        CalculationNominalElementFeature1.MeasuredVector,
                                        CalculationNominalElementFeature2.MeasuredPoint)

                                Case "LLO"
                                    If Debugger.IsAttached Then Debugger.Break()

                                    ' Hier muss erst noch geprüft werden
                                    Dim VectorAxis As SOLLETIX.Structures.Vektor3 =
                                        SOLLETIX.Structures.Vektor3.Cross(
                                            CalculationNominalElementFeature1.NominalVector,
                                            CalculationNominalElementFeature1.NominalSlotVektor)

                                    _MeasXYZ.dB = _MeasXYZ.ComputeDb(
                                        CalculationNominalElementFeature1.MeasuredPoint,
                                        CalculationNominalElementFeature1.MeasuredSurfaceVektor,
                                        CalculationNominalElementFeature2.MeasuredPoint,
                                        CalculationNominalElementFeature1.NominalVector)
                            End Select

                            swComputeDeltaX.Restart()
                            sNumberString6C1 = ComputeDimensionDelta("IPE.Characteristic.6", IXVIVANIppFeature, _MeasXYZ.dB)
                            swComputeDeltaX.Stop()
                            PerformanceDiagnostic.ComputeDeltaTime += swComputeDeltaX.Elapsed

                            Dim FeatureValue6C1 As String = ClsFeature.GetFormattedCoordinate(_MeasXYZ.dB, IXVIVANIppFeature.CultureInfo)
                            IXVIVANIppFeature.FeatureFields(HeaderFieldsList.IndexOf("IPE.Characteristic.6")) = FeatureValue6C1
                            IXVIVANIppFeature.FeatureFields(HeaderFieldsList.IndexOf("QC.DeviationCharacteristic.6")) = sNumberString6C1

                        End If

                        ' The line is built only after all characteristic columns are filled. This
                        ' branch does not write the origin or position deviation columns.
                        scds = IXVIVANIppFeature.CreateFeatureLineForCSVExport()
                        CSVLinesForExport.Enqueue(scds)
                    End If
                Case "SPT", "SYP", "KRE", "FPT", "BPT", "KPT", "RLO", "LLO"
                    ' Get the Information for the Measured Point and the Characteristic Point 

                    Dim swGetMeasuredFeature As New System.Diagnostics.Stopwatch()
                    swGetMeasuredFeature.Start()
                    ' Point-like types share this path. A feature that cannot be measured ends
                    ' with False and no line, and it leaves no diagnostics record.
                    If Not IXVIVANIppFeature.GetMeasuredFeature(Me, ImportCSVFileFromComment, Me.PCD, PointData, wMRs) Then
                        Result = False
                        Exit Function
                    End If
                    swGetMeasuredFeature.Stop()
                    PerformanceDiagnostic.GetMeasuredFeatureTime += swGetMeasuredFeature.Elapsed

                    If Debugger.IsAttached AndAlso IXVIVANIppFeature.MeasuredPoint Is Nothing Then Debugger.Break()
                    ' Delta is measured minus nominal per axis. For example, measured (100.2,
                    ' 50.0, 10.0) against nominal (100.0, 50.1, 10.0) gives (0.2, -0.1, 0.0), and
                    ' these values go into the three position deviation columns.
                    IXVIVANIppFeature.Delta = IXVIVANIppFeature.MeasuredPoint - IXVIVANIppFeature.NominalPoint

                    ' Performance: StringFormat calls
                    Dim swStringFormat As New System.Diagnostics.Stopwatch()
                    swStringFormat.Start()

                    ' The origin columns receive the measured point itself, formatted in the
                    ' feature's culture.
                    IXVIVANIppFeature.FeatureFields(HeaderFieldsList.IndexOf("IPE.Origin.X")) = ClsFeature.GetFormattedCoordinate(IXVIVANIppFeature.MeasuredPoint.X, IXVIVANIppFeature.CultureInfo)
                    IXVIVANIppFeature.FeatureFields(HeaderFieldsList.IndexOf("IPE.Origin.Y")) = ClsFeature.GetFormattedCoordinate(IXVIVANIppFeature.MeasuredPoint.Y, IXVIVANIppFeature.CultureInfo)
                    IXVIVANIppFeature.FeatureFields(HeaderFieldsList.IndexOf("IPE.Origin.Z")) = ClsFeature.GetFormattedCoordinate(IXVIVANIppFeature.MeasuredPoint.Z, IXVIVANIppFeature.CultureInfo)

                    Dim sNumberString1 As String = ClsFeature.GetFormattedCoordinate(IXVIVANIppFeature.Delta.X, IXVIVANIppFeature.CultureInfo)
                    Dim sNumberString2 As String = ClsFeature.GetFormattedCoordinate(IXVIVANIppFeature.Delta.Y, IXVIVANIppFeature.CultureInfo)
                    Dim sNumberString3 As String = ClsFeature.GetFormattedCoordinate(IXVIVANIppFeature.Delta.Z, IXVIVANIppFeature.CultureInfo)
                    swStringFormat.Stop()
                    PerformanceDiagnostic.StringFormatTime += swStringFormat.Elapsed

                    IXVIVANIppFeature.FeatureFields(HeaderFieldsList.IndexOf("QC.DeviationPos.X")) = sNumberString1
                    IXVIVANIppFeature.FeatureFields(HeaderFieldsList.IndexOf("QC.DeviationPos.Y")) = sNumberString2
                    IXVIVANIppFeature.FeatureFields(HeaderFieldsList.IndexOf("QC.DeviationPos.Z")) = sNumberString3

                    Select Case StrFeatureType
                        Case "FPT", "KPT", "BPT"
                            If IXVIVANIppFeature.Ausgabesteuerung.Is_1 Then
                                Dim sNumberString1C1 As String
                                ' For these types the characteristic 1 deviation comes from
                                ' ComputeRT, and the characteristic 1 value column is not written.
                                sNumberString1C1 = ClsFeature.GetFormattedCoordinate(IXVIVANIppFeature.ComputeRT(), IXVIVANIppFeature.CultureInfo)
                                IXVIVANIppFeature.FeatureFields(HeaderFieldsList.IndexOf("QC.DeviationCharacteristic.1")) = sNumberString1C1
                            End If

                        Case "SPT", "SYP"
                            ' keine zusätzlichen Merkmale

                        Case "KRE"

                            ' The measured diameter is always written. The deviation, measured
                            ' minus nominal, is written only when flag 1 is set, e.g. measured
                            ' 8.03 and nominal 8.00 give 0.03.
                            IXVIVANIppFeature.FeatureFields(HeaderFieldsList.IndexOf("IPE.Characteristic.1")) = ClsFeature.GetFormattedString(IXVIVANIppFeature.MeasuredDiameter, IXVIVANIppFeature.CultureInfo)
                            Dim sNumberStringDiameter As String = ClsFeature.GetFormattedCoordinate(IXVIVANIppFeature.MeasuredDiameter - IXVIVANIppFeature.NominalDiameter, IXVIVANIppFeature.CultureInfo)
                            If IXVIVANIppFeature.Ausgabesteuerung.Is_1 Then IXVIVANIppFeature.FeatureFields(HeaderFieldsList.IndexOf("QC.DeviationCharacteristic.1")) = sNumberStringDiameter

                        Case "RLO", "LLO"
                            ' Width and length go to characteristics 1 and 2. Each deviation is
                            ' measured minus nominal and is guarded by its own flag.
                            IXVIVANIppFeature.FeatureFields(HeaderFieldsList.IndexOf("IPE.Characteristic.1")) = ClsFeature.GetFormattedString(IXVIVANIppFeature.MeasuredWidth, IXVIVANIppFeature.CultureInfo)
                            Dim sNumberStringWidth As String = ClsFeature.GetFormattedCoordinate(IXVIVANIppFeature.MeasuredWidth - IXVIVANIppFeature.NominalWidth, IXVIVANIppFeature.CultureInfo)
                            If IXVIVANIppFeature.Ausgabesteuerung.Is_1 Then IXVIVANIppFeature.FeatureFields(HeaderFieldsList.IndexOf("QC.DeviationCharacteristic.1")) = sNumberStringWidth

                            IXVIVANIppFeature.FeatureFields(HeaderFieldsList.IndexOf("IPE.Characteristic.2")) = ClsFeature.GetFormattedString(IXVIVANIppFeature.MeasuredLength, IXVIVANIppFeature.CultureInfo)
                            Dim sNumberStringLength As String = ClsFeature.GetFormattedCoordinate(IXVIVANIppFeature.MeasuredLength - IXVIVANIppFeature.NominalLength, IXVIVANIppFeature.CultureInfo)
                            If IXVIVANIppFeature.Ausgabesteuerung.Is_2 Then IXVIVANIppFeature.FeatureFields(HeaderFieldsList.IndexOf("QC.DeviationCharacteristic.2")) = sNumberStringLength

                        Case Else
                            If ImportCSVFileFromComment.ErrorList.IndexOf(ENUM_ERROR.UNSUPPORTED_FEATURETYPES_FOUND) = -1 Then
                                ImportCSVFileFromComment.ErrorList.Add(ENUM_ERROR.UNSUPPORTED_FEATURETYPES_FOUND)
                            End If
                            If UnsupportedFeatureTypes.IndexOf(StrFeatureType) = -1 Then
                                UnsupportedFeatureTypes.Add(StrFeatureType)
                            End If

                    End Select
                    Dim FeatureLine As String = IXVIVANIppFeature.CreateFeatureLineForCSVExport()
                    ' Every line of this branch is also written to the trace before it is queued.
                    Trace.WriteLine(FeatureLine)  ' Trace-Ausgabe zum Speichern in Datei

                    ' Schreibe die Zeile in die Queue
                    CSVLinesForExport.Enqueue(FeatureLine)
                ' Any other type records UNSUPPORTED_FEATURETYPES_FOUND once and its type code
                ' once. It produces no line, yet the method still returns True and keeps a
                ' diagnostics record.
                Case Else
                    If ImportCSVFileFromComment.ErrorList.IndexOf(ENUM_ERROR.UNSUPPORTED_FEATURETYPES_FOUND) = -1 Then
                        ImportCSVFileFromComment.ErrorList.Add(ENUM_ERROR.UNSUPPORTED_FEATURETYPES_FOUND)
                    End If
                    If UnsupportedFeatureTypes.IndexOf(StrFeatureType) = -1 Then
                        UnsupportedFeatureTypes.Add(StrFeatureType)
                    End If
            End Select

            swCaseBlock.Stop()
            PerformanceDiagnostic.CaseBlockTime = swCaseBlock.Elapsed

            swTotal.Stop()
            PerformanceDiagnostic.TotalTime = swTotal.Elapsed

            ' Protokolliere sämtliche Performance Werte
            PerformanceDiagnostics.AllDiagnostics.Add(PerformanceDiagnostic)

            Result = True
        Catch ex As Exception
            ' An exception shows a message box and returns False, with no line and no diagnostics
            ' record for this feature.
            CustomMessageBox.Show(ex.Message, SConstFunctionName, MessageBoxButton.OK, MessageBoxImage.Information)
        End Try

        Return Result
    End Function

    ' Liest die Werte der Operanden eines FRM-Features (Gruppe von Features) ein
    ' und ermittelt daraus die Spannweiten in X, Y, Z sowie die gesamte Spannweite
    Private Function ProcessFrm(FeatureDictonary As ConcurrentDictionary(Of String, String), cmds As PCDLRN.Commands, IXVIVANIppFeature As ClsFeature, PointData As PCDLRN.PointData) As Boolean
        Dim Result As Boolean = False
        Dim SConstFunctionName As String = String.Format("{0} - {1}", ConstClassName, NameOf(ProcessFrm))
        Try
            Dim ListOfFeatureOfInterest As ClsFeatures

            ListOfFeatureOfInterest = New ClsFeatures()

            ' The operands are every non-empty column whose name starts with
            ' CalculationNominalElement.Operand, in any letter case. They are ordered by column
            ' name as text, so Operand10 sorts before Operand2.
            Dim CalculationNominalElementValueList As List(Of String) = (From kvp In FeatureDictonary
                                 Where kvp.Key.StartsWith("CalculationNominalElement.Operand", StringComparison.OrdinalIgnoreCase) AndAlso Not String.IsNullOrEmpty(kvp.Value)
                                 Order By kvp.Key
                                 Select kvp.Value).ToList()

            For Each item In CalculationNominalElementValueList

                Dim CalculationNominalElementFeature As ClsFeature = ImportCSVFileFromComment.FeatureList(item)

                ' Each operand is measured through the application behind cmds. An operand that
                ' has no measured point afterwards is left out of the range computation.
                CalculationNominalElementFeature.GetMeasuredFeature(Me, ImportCSVFileFromComment, cmds.Application, PointData, wMRs)

                If CalculationNominalElementFeature.MeasuredPoint IsNot Nothing Then
                    ' Delta here is nominal minus measured, the opposite sign of the point branch
                    ' in Process_IXVIVANIppFeature.
                    CalculationNominalElementFeature.Delta = CalculationNominalElementFeature.NominalPoint - CalculationNominalElementFeature.MeasuredPoint

                    ListOfFeatureOfInterest.Add(CalculationNominalElementFeature)
                End If

            Next


            ' F4 uses the feature's culture. 0.12345 becomes 0.1235, or 0,1235 under a German
            ' culture.
            Dim Range1 As String = String.Format(IXVIVANIppFeature.CultureInfo, "{0:F4}", ListOfFeatureOfInterest.GetRangeInDirection(New SOLLETIX.Vektor3(1, 0, 0)))
            Dim Range2 As String = String.Format(IXVIVANIppFeature.CultureInfo, "{0:F4}", ListOfFeatureOfInterest.GetRangeInDirection(New SOLLETIX.Vektor3(0, 1, 0)))
            Dim Range3 As String = String.Format(IXVIVANIppFeature.CultureInfo, "{0:F4}", ListOfFeatureOfInterest.GetRangeInDirection(New SOLLETIX.Vektor3(0, 0, 1)))

            Dim Rangedirect As String = String.Format(IXVIVANIppFeature.CultureInfo, "{0:F4}", ListOfFeatureOfInterest.RangeV)

            ' Each axis range goes into both the origin column and the position deviation column
            ' of that axis, gated by that axis's flag. RangeV feeds the characteristic 1 deviation
            ' under flag 1.
            If IXVIVANIppFeature.Ausgabesteuerung.Is_X = True Then
                IXVIVANIppFeature.FeatureFields(HeaderFieldsList.IndexOf("IPE.Origin.X")) = Range1
                IXVIVANIppFeature.FeatureFields(HeaderFieldsList.IndexOf("QC.DeviationPos.X")) = Range1
            End If

            If IXVIVANIppFeature.Ausgabesteuerung.Is_Y = True Then
                IXVIVANIppFeature.FeatureFields(HeaderFieldsList.IndexOf("IPE.Origin.Y")) = Range2
                IXVIVANIppFeature.FeatureFields(HeaderFieldsList.IndexOf("QC.DeviationPos.Y")) = Range2
            End If

            If IXVIVANIppFeature.Ausgabesteuerung.Is_Z = True Then
                IXVIVANIppFeature.FeatureFields(HeaderFieldsList.IndexOf("IPE.Origin.Z")) = Range3
                IXVIVANIppFeature.FeatureFields(HeaderFieldsList.IndexOf("QC.DeviationPos.Z")) = Range3
            End If

            If IXVIVANIppFeature.Ausgabesteuerung.Is_1 = True Then
                IXVIVANIppFeature.FeatureFields(HeaderFieldsList.IndexOf("QC.DeviationCharacteristic.1")) = Rangedirect
            End If

            ' The line is queued here, so Process_IXVIVANIppFeature does not queue another one for
            ' group features. After an exception no line is queued and the result stays False.
            Dim FeatureLine As String = IXVIVANIppFeature.CreateFeatureLineForCSVExport

            ' Schreibe die Zeile in die Queue
            CSVLinesForExport.Enqueue(FeatureLine)

            Result = True

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, SConstFunctionName, MessageBoxButton.OK, MessageBoxImage.Information)
        End Try

        Return Result
    End Function

End Class
