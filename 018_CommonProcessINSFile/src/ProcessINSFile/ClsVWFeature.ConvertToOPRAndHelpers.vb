' Converts a measured feature and its surrounding measurement-program commands into CSV export
' objects, and reads or writes values on those commands. Convert_ToCSV_OPR picks an operation type
' from CSVExportCase, resolves the two referenced features by name in the supplied CSV feature
' list and fills tolerances and texts on this instance. GetLoctionDimensionAndComments moves the
' command cursor to read the dimension commands after a location dimension and the comment above
' it, then puts the cursor back where it was. InitializeProperties creates every collection and
' value object the other members write into. Shared helpers parse toolkit strings into Double or
' Boolean with fixed fallbacks, and every method catches exceptions, shows a message box and
' returns its default.
Imports System.Windows
Imports Common.BasisKlassen
Imports Common.PCDWrapper
Imports Common.SerializableCommentClasses
Imports Common.ProcessIPDFile
Imports Common.ProcessINSFile.ProcessINSFile.ChangeManager

Namespace ProcessINSFile
    Partial Public Class ClsVWFeature

        Inherits ClsVWFeatureBase
        Implements IVWFeature

#Region "Constants"
#End Region
#Region "Fields"

#End Region

#Region "Methoden"

        ''' <summary>
        ''' Returns the newly created CSV feature, or Nothing if any step throws, because
        ''' _CSVFeature is assigned only after every step has succeeded.
        ''' </summary>
        Public Shared Function ConvertToCSVFeature() As ClsCSVFeature
            Dim _CSVFeature As ClsCSVFeature = Nothing

            Try

                Dim _NewICSVFeature As ClsCSVFeature = New ClsCSVFeature
                Dim _VWFeature As New ClsVWFeature

                With _NewICSVFeature

                    _VWFeature.ID = .CSVFeatureName
                    ' ERule is the single character at index 11 of the name, so a name shorter
                    ' than 12 characters throws and ends up in the Catch block.
                    _VWFeature.ERule = .CSVFeatureName.Substring(11, 1)
                    _VWFeature.THEO = New oPoint(.X, .Y, .Z, .I, .J, .K)
                    ' ACTL is built from the same six values as THEO but as a separate oPoint
                    ' instance.
                    _VWFeature.ACTL = New oPoint(.X, .Y, .Z, .I, .J, .K)

                    _VWFeature.DimensionID = .CSVFeatureName

                    ' Only the first three text items are used, mapped in order to T1, T2 and T3;
                    ' any further items are ignored.
                    For i = 0 To .TXT.Items.Count - 1
                        Dim _Text As String = .TXT.Items.Item(i)
                        If _Text IsNot "" Then
                            Select Case i
                                Case 0
                                    _VWFeature.T1 = _Text
                                Case 1
                                    _VWFeature.T2 = _Text
                                Case 2
                                    _VWFeature.T3 = _Text

                            End Select
                        End If
                    Next

                    ' Each tolerance item is routed to an axis by its Type code, and an item with
                    ' an unlisted code is skipped. Lower is negated so LoTol holds a signed
                    ' offset: Upper "0.5" and Lower "0.3" give UpTol 0.5 and LoTol -0.3. A later
                    ' item with the same code overwrites an earlier one, and a non-numeric value
                    ' makes CDbl throw.
                    For Each _TolGX As CSV_TOL In .TG.TolItems

                        Select Case _TolGX.Type
                            Case "10"
                                _VWFeature.DimAxis_X.UpTol = CDbl(_TolGX.Upper)
                                _VWFeature.DimAxis_X.LoTol = -CDbl(_TolGX.Lower)
                            Case "11"
                                _VWFeature.DimAxis_Y.UpTol = CDbl(_TolGX.Upper)
                                _VWFeature.DimAxis_Y.LoTol = -CDbl(_TolGX.Lower)
                            Case "12"
                                _VWFeature.DimAxis_Z.UpTol = CDbl(_TolGX.Upper)
                                _VWFeature.DimAxis_Z.LoTol = -CDbl(_TolGX.Lower)

                            Case "13"
                                _VWFeature.DimAxis_D.UpTol = CDbl(_TolGX.Upper)
                                _VWFeature.DimAxis_D.LoTol = -CDbl(_TolGX.Lower)
                            Case "4"

                                ' For code "4" the target axis depends on the object type: the
                                ' four listed types receive it on the D axis, and every other type
                                ' receives it on the L axis.
                                Select Case .PCDFeatureFeatureType
                                    Case CType(648, PCDLRN.OBTYPE), CType(654, PCDLRN.OBTYPE), CType(656, PCDLRN.OBTYPE), CType(657, PCDLRN.OBTYPE)
                                        _VWFeature.DimAxis_D.UpTol = CDbl(_TolGX.Upper)
                                        _VWFeature.DimAxis_D.LoTol = -CDbl(_TolGX.Lower)
                                    Case Else
                                        _VWFeature.DimAxis_L.UpTol = CDbl(_TolGX.Upper)
                                        _VWFeature.DimAxis_L.LoTol = -CDbl(_TolGX.Lower)

                                End Select

                            Case "2"
                                _VWFeature.DimAxis_RT.UpTol = CDbl(_TolGX.Upper)
                                _VWFeature.DimAxis_RT.LoTol = -CDbl(_TolGX.Lower)

                        End Select

                    Next

                End With
                _CSVFeature = _NewICSVFeature

            Catch ex As Exception
                MessageBox.Show(ex.Message,
                                                       "ConvertToCSVFeature",
                                                       MessageBoxButton.OK,
                                                       MessageBoxImage.Exclamation)
            End Try

            Return _CSVFeature

        End Function

        ''' <summary>
        ''' Parses a toolkit string to Double and returns 0.0 for Nothing, an empty string or
        ''' anything that does not parse, so a real zero cannot be told apart from a failed parse.
        ''' </summary>
        Shared Function Read_DoubleValueFromTKCommand(sValue As String) As Double


            '___Variables

            Dim _RV As Double

            '___Method

            '1. Inputstring leer?
            If String.IsNullOrEmpty(sValue) = True Then
                _RV = 0.0
            Else

                '2. String -> Double
                Dim dMyValue As Double
                Dim bcheck As Boolean

                ' The invariant culture with Float style accepts a sign, a decimal point and an
                ' exponent but no thousands separator: "-1.5e2" gives -150, while "1,5" fails and
                ' yields 0.0 whatever the machine's locale is.
                bcheck = Double.TryParse(sValue,
                                        Globalization.NumberStyles.Float,
                                        Globalization.CultureInfo.InvariantCulture,
                                        dMyValue
                                        )

                If bcheck = False Then
                    _RV = 0.0
                Else

                    '3. Double ausgeben
                    _RV = dMyValue
                End If

            End If
            Return _RV
        End Function
        ''' <summary>
        ''' Parses a toolkit string to Boolean, first as a Boolean literal and then as an integer,
        ''' returning False for Nothing, an empty string or text that fits neither form.
        ''' </summary>
        Shared Function Read_BooleanValueFromTKCommand(sValue As String) As Boolean

            '___Variables

            Dim _RV As Boolean

            '___Method

            '1. Inputstring leer?
            If String.IsNullOrEmpty(sValue) = True Then
                _RV = False
            Else

                '2. String -> Boolean
                Dim B As Boolean
                Dim bcheck As Boolean
                ' Boolean.TryParse accepts "True" or "False" in any letter case, with surrounding
                ' whitespace allowed.
                bcheck = Boolean.TryParse(sValue, B)


                If bcheck = False Then
                    'Boolean convert failed, try Integer convert
                    Dim I As Integer
                    Dim icheck As Boolean
                    ' Integer fallback: any nonzero integer counts as True, so "2" and "-1" give
                    ' True, "0" gives False, and "abc" or "1.5" fail both parses and give False.
                    icheck = Integer.TryParse(sValue, I)

                    If icheck = False Then
                        _RV = False
                    Else
                        _RV = (I <> 0)

                    End If

                Else
                    '3. Boolean ausgeben
                    _RV = B
                End If

            End If
            Return _RV
        End Function

        ''' <summary>
        ''' Replaces every collection, point, vector, tolerance and UID member with a fresh instance
        ''' so later code can write into them without null checks. Returns True only when every
        ''' constructor has run; if one throws, the members after it keep their old values and False
        ''' is returned after the message box.
        ''' </summary>
        Private Function InitializeProperties() As Boolean
            '___Variables
            Dim _RV As Boolean = False
            Dim _ErrMsg As String = $"{ConstClassName} - {_RV}"

            Try
                _CSVFeature = New ClsCSVFeature
                _RMeas = New oRMEAS
                _FeatureListForCSVExport = New List(Of String)
                _PCDCommandsWithReferences = New List(Of oRefID)
                _ChangeManagerProfileDimensions = New ChangeManager_ProfileDimensionCommands
                _ChangeManagerLocationDimensionCommands = New ChangeManager_LocationDimensionCommands
                _ChangeManager_AlignmentsCommands_RotateToFeature = New ChangeManager_TransOffset_AlignCmds
                _ChangeManager_ThicknessAlignmentCommand = New List(Of ChangeManager_ThicknessAlignmentCommand)
                _ChangeManager_KonturPunktMoves = New List(Of PCDLRN.Command)
                _ChangeManager_KonturPunktMovesBehindFeatureAndBeforeELabel = New List(Of PCDLRN.Command)

                _ACTL = New oPoint
                _THEO = New oPoint
                _TARG = New oPoint
                _ReportVector = New oIJK
                _SurfaceVector = New oIJK
                _SurfaceVectorTheo = New oIJK
                _SurfaceVectorTarg = New oIJK
                _SurfaceReportVector = New oIJK
                _SlotVectorTheo = New oIJK
                _SlotVectorTarg = New oIJK
                _PlaneVector = New oIJK
                _DimAxis_X = New oTol
                _DimAxis_Y = New oTol
                _DimAxis_Z = New oTol
                _DimAxis_RT = New oTol
                _DimAxis_D = New oTol
                _DimAxis_L = New oTol
                _UID = New ClsUID
                _RV = True

            Catch ex As Exception

                MessageBox.Show(ex.Message,
                                                       _ErrMsg,
                                                       MessageBoxButton.OK,
                                                       MessageBoxImage.Exclamation)
            End Try

            Return _RV

        End Function


        ''' <summary>
        ''' Gives "CmdID - ID" when a command with a non-empty ID is attached, e.g. "CIR1 - P12",
        ''' and otherwise just the feature ID.
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim _RV As String

            If Me.PCDCmd IsNot Nothing AndAlso Not String.IsNullOrEmpty(Me.PCDCmd.ID) Then
                _RV = String.Format("{0} - {1}", Me.PCDCmd.ID, Me.ID)

            Else
                _RV = String.Format("{0}", Me.ID)
            End If


            Return _RV

        End Function

        ''' <summary>
        ''' Reads axis flags and the T1 to T3 texts for this feature from the program around
        ''' _RelatedLocDimension. It steps forward through the dimension commands after it and
        ''' backward through the comments above it. Returns True on success and False after a
        ''' message box on any exception. The other two parameters are not read here.
        ''' </summary>
        Public Function GetLoctionDimensionAndComments(_RelatedLocDimension As ClsCommandWrapper,
                           _PCDCommandsToCheckForVecShift As ClsCommandsWrapper,
                            _InstructionsWithRefIDs As List(Of ClsCommandWrapper)) As Boolean
            '___Variables
            Dim _RV As Boolean = False
            Dim _ErrMsg As String = $"{ConstClassName} - {NameOf(GetLoctionDimensionAndComments)}"
            Dim _ReturnCommand As PCDLRN.Command


            Try
                ' Remembers the command that is current before the cursor is moved, so the
                ' position can be restored at the end.
                Dim _CmdUID = New ClsUID(_RelatedLocDimension.Command.Parent.CurrentCommand)

                _ReturnCommand = _RelatedLocDimension.Uid.FindCommandAndPositionCursorBehindIt

                Dim _ListWithDimensionCommand As New List(Of ClsCommandWrapper)
                ' Collects the unbroken run of dimension commands that follows the location
                ' dimension. It stops at the first command that is not a dimension, or at the routine's end.
                Do While _ReturnCommand.IsDimension = True
                    _ListWithDimensionCommand.Add(New ClsCommandWrapper(_ReturnCommand, Nothing))
                    If Not _ReturnCommand.Next() Then Exit Do
                Loop
                ' Each collected command is reduced to its dimension wrapper so the axis
                ' information below can be read from it.
                Dim _ListWithDimensionCommandWr As List(Of ClsDimensionCommandWrapper) = (From x As ClsCommandWrapper In _ListWithDimensionCommand Select x.WDimension).ToList


                ' Flags are only ever set to True here, so an axis flag that was already set stays
                ' set even if this run of dimensions lacks that axis.
                For Each _DimensionWr As ClsDimensionCommandWrapper In _ListWithDimensionCommandWr
                    If _DimensionWr.IsLocationAxis = True Then
                        Select Case _DimensionWr.AxisLetter
                            Case "X"
                                IsDimensionX = True
                            Case "Y"
                                IsDimensionY = True
                            Case "Z"
                                IsDimensionZ = True
                            Case "RT"
                                IsDimensionRT = True

                        End Select

                    End If
                Next


                ' Restarts from the location dimension itself, this time placing the cursor above
                ' it so the loop walks upward through consecutive comment commands.
                _ReturnCommand = _RelatedLocDimension.Uid.FindCommandAndPositionCursorAboveIt

                Dim _ListWithCommentCommand As New List(Of ClsCommandWrapper)
                Do While _ReturnCommand.IsComment = True

                    _ListWithCommentCommand.Add(New ClsCommandWrapper(_ReturnCommand, Nothing))


                    _ReturnCommand.Prev()
                Loop
                ' The first collected wrapper is the comment nearest above the location dimension;
                ' if no comment sits directly above it, nothing is copied and the texts keep their
                ' values.
                Dim _CommentWr As ClsCommentWrapper = (From x As ClsCommandWrapper In _ListWithCommentCommand Select x.WComment).FirstOrDefault
                If _CommentWr IsNot Nothing Then

                    ' Comment lines map in order to T1, T2 and T3; with only two lines T3 is left
                    ' unchanged, and with none all three stay as they were.
                    If _CommentWr.CommentLines.Count > 2 Then
                        Me.T3 = _CommentWr.CommentLines(2)
                    End If

                    If _CommentWr.CommentLines.Count > 1 Then
                        Me.T2 = _CommentWr.CommentLines(1)
                    End If

                    If _CommentWr.CommentLines.Count > 0 Then
                        Me.T1 = _CommentWr.CommentLines(0)
                    End If
                End If

                ' Moves the cursor back behind the command that was current on entry, so a caller
                ' that is stepping through the program continues from its own position.
                _CmdUID.FindCommandAndPositionCursorBehindIt()
                _RV = True

            Catch ex As Exception
                ' The feature ID is appended so the message shows which feature failed; _RV stays
                ' False.
                MessageBox.Show(ex.Message & vbCrLf & vbCrLf & Me.ID,
                                                          _ErrMsg,
                                                          MessageBoxButton.OK,
                                                          MessageBoxImage.Exclamation)
            End Try

            Return _RV


        End Function

        ''' <summary>
        ''' Writes the X, Y and Z of ACTL into the command's measured-centre toolkit fields, then
        ''' redraws and recomputes the command so the new values take effect.
        ''' </summary>
        Public Function Write_ACTL(ByVal _cmd As PCDLRN.Command) As Boolean
            Dim _RV = False

            Try

                '1.Den einen Change in das Command schreiben
                _cmd.PutToolkitData(Me.ACTL.X, "MeasCenter.X")
                _cmd.PutToolkitData(Me.ACTL.Y, "MeasCenter.Y")
                _cmd.PutToolkitData(Me.ACTL.Z, "MeasCenter.Z")

                ' _RV becomes True once the three values are written, so the method still returns
                ' True if ReDraw or Compute throws afterwards, after the message box.
                _RV = True
                _cmd.ReDraw()
                _cmd.Compute()

            Catch ex As Exception
                Dim sError As String = ex.Message
                MessageBox.Show(sError,
                                              "Write_ACTL",
                                              MessageBoxButton.OK,
                                              MessageBoxImage.Exclamation)

            End Try

            Return _RV

        End Function

#Region "Convert via Read"
        ''' <summary>
        ''' Builds a CSV operation for this feature according to CSVExportCase: "DIST" for VA and
        ''' "SYM" for VC. Each needs two referenced features found by name in ListOfICSVFeatures.
        ''' Returns Nothing when fewer than two are found, for UNKNOWN, or after a message box when
        ''' anything throws, including an unsupported case. Return Nothing inside the Try block
        ''' leaves without a message.
        ''' </summary>
        Public Function Convert_ToCSV_OPR(ListOfICSVFeatures As ICSVFeatures) As CSV_OPR
            Dim _RV As CSV_OPR = Nothing

            Try

                Dim __CSV_OPR As New CSV_OPR With {
                                                    .Name = Me.ID
                                                   }


#Region "Datens"

                Dim _FeatID As String = String.Empty
                Dim _Feat2ID As String = String.Empty

                '1.oeration Type?

                Select Case Me.CSVExportCase

                    Case ENUM_CSVEXPORTCASE.VA

                        __CSV_OPR.OperationType = "DIST"

                        ' The first distance dimension command supplies the texts, the two feature
                        ' references and the command collection used to resolve them.
                        Dim _DistanceDimensionCmd As ChangeManager_DistanceDimensionCommand = Me.ChangeManagerDistanceDimensions.GetFirstDistanceDimensionCommand
                        Me.T1 = _DistanceDimensionCmd.T1
                        Me.T2 = _DistanceDimensionCmd.T2
                        Me.T3 = _DistanceDimensionCmd.T3
                        Dim _cmd As PCDLRN.Command = _DistanceDimensionCmd.Cmd
                        Dim _CoreCmds As PCDLRN.Commands = _cmd.Parent


                        ' A reference containing ".ITEM[" is resolved through ESFInfo to the
                        ' internal feature ID, and that feature's nominal point is copied into
                        ' THEO X, Y and Z.
                        If _DistanceDimensionCmd.RefId1.Contains(".ITEM[") Then
                            Dim _ESFInfo As New GiveMe.ESFInfo(_DistanceDimensionCmd.RefId1, _CoreCmds)

                            Me.THEO.X = _ESFInfo.InternalFeatureData.THEO.X
                            Me.THEO.Y = _ESFInfo.InternalFeatureData.THEO.Y
                            Me.THEO.Z = _ESFInfo.InternalFeatureData.THEO.Z


                            _FeatID = _ESFInfo.InternalFeatureID

                        Else
                            _FeatID = _DistanceDimensionCmd.Feat1.ID

                        End If

                        ' Features missing from the list are not added, which the count check
                        ' further down turns into a Nothing result.
                        Dim _CSVFeature As ClsCSVFeature = ClsCSVFeatures.Find_CSVFeatureByName(_FeatID, ListOfICSVFeatures)
                        If _CSVFeature IsNot Nothing Then
                            __CSV_OPR.FeatureInExecutionOrder.Add(_CSVFeature)

                            Me.FeatureListForCSVExport.Add(_FeatID)
                        End If

                        ' The second feature's nominal point goes into THEO I, J and K, so for a
                        ' distance THEO carries both end points rather than a point and a vector.
                        If _DistanceDimensionCmd.RefId2.Contains(".ITEM[") Then
                            Dim _ESFInfo As New GiveMe.ESFInfo(_DistanceDimensionCmd.RefId2, _CoreCmds)

                            Me.THEO.I = _ESFInfo.InternalFeatureData.THEO.X
                            Me.THEO.J = _ESFInfo.InternalFeatureData.THEO.Y
                            Me.THEO.K = _ESFInfo.InternalFeatureData.THEO.Z

                            _Feat2ID = _ESFInfo.InternalFeatureID

                        Else
                            _Feat2ID = _DistanceDimensionCmd.Feat2.ID

                        End If

                        Dim _CSVFeature2 As ClsCSVFeature = ClsCSVFeatures.Find_CSVFeatureByName(_Feat2ID, ListOfICSVFeatures)
                        If _CSVFeature2 IsNot Nothing Then
                            __CSV_OPR.FeatureInExecutionOrder.Add(_CSVFeature2)
                            Me.FeatureListForCSVExport.Add(_Feat2ID)
                        End If

                        ' Names already added to FeatureListForCSVExport stay there even when this
                        ' check returns Nothing.
                        If __CSV_OPR.FeatureInExecutionOrder.Count <> 2 Then
                            Return Nothing
                        End If

                        ' The CSV feature is derived from this instance only after THEO and the
                        ' texts have been updated above.
                        __CSV_OPR.CSVFeature = Convert_ToCSVFeature(Me, -1)
                        _RV = __CSV_OPR


                    Case ENUM_CSVEXPORTCASE.VC
                        __CSV_OPR.OperationType = "SYM"

                        Dim _CoreCmds As PCDLRN.Commands = Me.PCDCmd.Parent

                        If Me.ChangeManagerLocationDimensionCommands IsNot Nothing Then
                            Dim _NewChangeManagerLocationDimensionCommand As ChangeManager_LocationDimensionCommand = Nothing
                            ' Chooses the first location-dimension change whose start command's
                            ' first feature equals this ID, or whose start command ID contains
                            ' this ID as a substring. With ID "P1", a start command ID "P10" also
                            ' matches.
                            For Each _ChangeManagerLocationDimensionCommand As ChangeManager_LocationDimensionCommand In Me.ChangeManagerLocationDimensionCommands

                                '1. Feststellen, ob diese Änderung zu diesem Feature gehört.
                                Dim _ClsDimWr = New ClsDimensionCommandWrapper(_ChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION.Parent, Nothing)
                                If String.Equals(_ClsDimWr.Feat1, Me.ID) Then
                                    _NewChangeManagerLocationDimensionCommand = _ChangeManagerLocationDimensionCommand
                                    Exit For
                                Else

                                    If _ChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION.ID.Contains(Me.ID) Then
                                        _NewChangeManagerLocationDimensionCommand = _ChangeManagerLocationDimensionCommand
                                        Exit For
                                    End If

                                End If

                            Next

                            If _NewChangeManagerLocationDimensionCommand IsNot Nothing Then
                                If _NewChangeManagerLocationDimensionCommand.DIMENSION_X_LOCATION IsNot Nothing Then
                                    Me.IsDimensionX = True
                                    Me.DimAxis_X.UpTol = _NewChangeManagerLocationDimensionCommand.DIMENSION_X_LOCATION.Plus
                                    ' Minus is stored as a positive magnitude and negated into
                                    ' LoTol: Plus 0.2 and Minus 0.1 give UpTol 0.2 and LoTol -0.1.
                                    ' Axes without a command keep their tolerances and flags.
                                    Me.DimAxis_X.LoTol = -1 * _NewChangeManagerLocationDimensionCommand.DIMENSION_X_LOCATION.Minus
                                End If
                                If _NewChangeManagerLocationDimensionCommand.DIMENSION_Y_LOCATION IsNot Nothing Then
                                    Me.IsDimensionY = True
                                    Me.DimAxis_Y.UpTol = _NewChangeManagerLocationDimensionCommand.DIMENSION_Y_LOCATION.Plus
                                    Me.DimAxis_Y.LoTol = -1 * _NewChangeManagerLocationDimensionCommand.DIMENSION_Y_LOCATION.Minus
                                End If
                                If _NewChangeManagerLocationDimensionCommand.DIMENSION_Z_LOCATION IsNot Nothing Then
                                    Me.IsDimensionZ = True
                                    Me.DimAxis_Z.UpTol = _NewChangeManagerLocationDimensionCommand.DIMENSION_Z_LOCATION.Plus
                                    Me.DimAxis_Z.LoTol = -1 * _NewChangeManagerLocationDimensionCommand.DIMENSION_Z_LOCATION.Minus
                                End If

                            End If
                        End If

                        ' The two feature references are read from expression index 1 and index 2
                        ' of the same field type on this feature's command, and each ".ITEM["
                        ' reference is resolved to its internal feature ID.
                        _FeatID = Me.PCDCmd.GetExpression(CType(3, PCDLRN.ENUM_FIELD_TYPES), 1)

                        If _FeatID.Contains(".ITEM[") Then
                            Dim _ESFInfo As New GiveMe.ESFInfo(_FeatID, _CoreCmds)
                            _FeatID = _ESFInfo.InternalFeatureID
                        End If

                        Dim _CSVFeature As ClsCSVFeature = ClsCSVFeatures.Find_CSVFeatureByName(_FeatID, ListOfICSVFeatures)
                        If _CSVFeature IsNot Nothing Then
                            __CSV_OPR.FeatureInExecutionOrder.Add(_CSVFeature)
                        End If


                        _Feat2ID = Me.PCDCmd.GetExpression(CType(3, PCDLRN.ENUM_FIELD_TYPES), 2)
                        If _Feat2ID.Contains(".ITEM[") Then
                            Dim _ESFInfo As New GiveMe.ESFInfo(_Feat2ID, _CoreCmds)
                            _Feat2ID = _ESFInfo.InternalFeatureID
                        End If

                        Dim _CSVFeature2 As ClsCSVFeature = ClsCSVFeatures.Find_CSVFeatureByName(_Feat2ID, ListOfICSVFeatures)
                        If _CSVFeature2 IsNot Nothing Then
                            __CSV_OPR.FeatureInExecutionOrder.Add(_CSVFeature2)
                        End If

                        ' Unlike the VA case, VC adds nothing to FeatureListForCSVExport, so only
                        ' this count decides whether an operation is returned.
                        If __CSV_OPR.FeatureInExecutionOrder.Count <> 2 Then
                            Return Nothing
                        End If

                        Dim _NewICSVFeature As New ClsCSVFeature
                        _NewICSVFeature.CSVFeatureName = Me.ID
                        _NewICSVFeature.CSVSettings = CSVSettings
                        Dim _PCDPointDataWrapper1 = New ClsPCDPointDataWrapper
                        Dim _PCDPointDataWrapper2 = New ClsPCDPointDataWrapper
                        Dim _PCDPointDataWrapper3 = New ClsPCDPointDataWrapper
                        Dim _PCDPointDataWrapper4 = New ClsPCDPointDataWrapper

                        ' Reads the feature command in CONVERT_TO_CSV mode, filling the new CSV
                        ' feature and this instance through four fresh point wrappers before the
                        ' CSV feature is derived from Me.
                        Read_VWFeatureFromIsFeatureCmd(_NewICSVFeature,
                                                       Me,
                                                       _PCDPointDataWrapper3,
                                                       _PCDPointDataWrapper4,
                                                       _PCDPointDataWrapper2,
                                                       _PCDPointDataWrapper1,
                                                       Me.PCDCmd,
                                                       ENUM_UPDATE_CASE.CONVERT_TO_CSV,
                                                       Nothing)

                        __CSV_OPR.CSVFeature = Convert_ToCSVFeature(Me, -1)
                        _RV = __CSV_OPR

                    Case ENUM_CSVEXPORTCASE.UNKNOWN
                        Return Nothing

                    Case Else
                        ' Any export case without a branch throws here; the Catch block below
                        ' shows the message and the method returns Nothing.
                        Throw New Exception("CSVExportCase not yet supported: " & Me.CSVExportCase)

                End Select

#End Region

            Catch ex As Exception
                MessageBox.Show(ex.Message & vbCrLf & vbCrLf & Me.ID,
                                                       "VWFeature - Convert_ToCSV_OPR()",
                                                       MessageBoxButton.OK,
                                                       MessageBoxImage.Exclamation)
            End Try

            ' _RV is set only at the end of the VA or VC branch, so every other path returns
            ' Nothing.
            Return _RV

        End Function

#End Region


#End Region

    End Class

End Namespace
