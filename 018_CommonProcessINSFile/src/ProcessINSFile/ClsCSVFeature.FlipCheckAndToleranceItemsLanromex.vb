' Decides whether a CSV feature's vector points opposite to the nominal vector of the matching
' measurement-program feature, and prepares the per-tolerance-item E-rule flags for the company
' set in the CSV settings. Verify_IfVectorIsFlipped takes the nominal from IppDmsFeature when one
' is present and otherwise reuses the IUnflipped/JUnflipped/KUnflipped fields. For listed
' measuring strategies it first walks back through the program, collecting alignment commands in
' TransOffset_List. It writes IsFlipped, _TargetPoint and _ReportVectorSoll.
' InitializeERuleDimensions clears the five OutputFlags E-rule flags and then dispatches; the
' Lanromex path turns the direction-of-check letter into mandatory axes, each handled by
' Process_AxisLanromex.
Imports System.Text.Json
Imports System.Text.Json.Serialization
Imports System.Windows
Imports System.Xml.Serialization
Imports Common.BasisKlassen.ClsFamFix3DPoint
Imports Common.CommonEnumerations
Imports Common.Math
Imports Common.Math.SOLLETIX
Imports Common.PCDWrapper
Imports Common.ProcessThePPCommands
Imports Common.SerializableCommentClasses
Imports PCDLRN

Namespace ProcessINSFile
    Partial Public Class ClsCSVFeature

        ''' <summary>
        ''' Returns True when the vector is judged flipped, and also when two matching alignment
        ''' commands are collected during the backward walk. That second case leaves the loop
        ''' through Exit Try, so the vector comparison is skipped and IsFlipped stays False.
        ''' </summary>
        Public Function Verify_IfVectorIsFlipped(ByVal DI As Double, ByVal DJ As Double, ByVal DK As Double,
                                                 ByVal WCmd As ClsCommandWrapper) As Boolean
            Dim returnValue As Boolean = False
            Dim IVornegativ As Boolean = False
            Dim JVornegativ As Boolean = False
            Dim KVornegativ As Boolean = False

            ' Cleared at the start of every call, so a result from an earlier call never survives;
            ' only the all-components-negative branch sets it again.
            IsFlipped = False


            Try
                TransOffset_List = New List(Of PCDLRN.Command)
                Dim Mylist As New List(Of AlignCmnd)


                Dim CSVFeatureVector As New Vektor3(DI, DJ, DK)
                Dim PCDVector As Vektor3

                ' With no IppDmsFeature or no nominal vector, the three unflipped fields keep
                ' whatever they held before this call, and those values are used below.
                If Me.IppDmsFeature IsNot Nothing Then
                    Dim PCDNomVector As IppDMSServiceLibraryNS.IppDmsNS.Vector3D = Me.IppDmsFeature.GetNominalVector()
                    If PCDNomVector IsNot Nothing Then
                        IUnflipped = PCDNomVector.x
                        JUnflipped = PCDNomVector.y
                        KUnflipped = PCDNomVector.z
                    End If
                End If

                PCDVector = New Vektor3(IUnflipped, JUnflipped, KUnflipped)
                Dim CommandType As String = WCmd.Type.ToString

                ' The backward alignment search runs only for features that pass all five checks:
                ' not an ES feature for VW, not a LASER command type, ID not ending in _PO or
                ' _PO_N, and not a DCC feature.
                If VerifyIf.IsESFeatureForVW(WCmd) = False AndAlso
                   CommandType.StartsWith("LASER") = False AndAlso
                   WCmd.ID.EndsWith("_PO") = False AndAlso
                   WCmd.ID.EndsWith("_PO_N") = False AndAlso
                   WCmd.IsDCCFeature = False Then

                    Select Case GetMessStrategyName()
                        Case "TELRILIN_DG", "TELRILIN_DH", "TELRILIN_DI",
                             "TELRILIN_EG", "TELRILIN_EH", "TELRILIN_EI",
                             "TELRILIN_IG", "TELRILIN_IH", "TELRILIN_II",
                             "TELRILIN_CA", "TELRILIN_CB", "TELRILIN_CD",
                             "TELRILIN_GA", "TELRILIN_GB", "TELRILIN_GD",
                             "TELRILIN_HA", "TELRILIN_HB", "TELRILIN_HD",
                             "TELRILIN_LD", "TELRILIN_LE", "TELRILIN_HM"


                            Dim tempAlignCmd As PCDLRN.Command = Nothing
                            Dim uid1 As Integer = 0
                            Dim uid2 As Integer = 0

                            TransOffset_List.Clear()
                            ' Scans at most 200 steps, calling WCmd.Prev() before each inspection,
                            ' so the command passed in is never inspected itself.
                            For counter As Integer = 1 To 200
                                WCmd.Prev()


                                ' The count is tested at the top of the next pass. After the
                                ' second Add, one more Prev() runs before the method exits with
                                ' True.
                                If TransOffset_List.Count = 2 Then
                                    returnValue = True
                                    Exit Try
                                End If

                                If WCmd.IsAlignment Then ' Alignment-Kommandos
                                    Select Case WCmd.Type
                                        ' For a command of type value 5, its unique ID is looked
                                        ' up in the parent program and held as a candidate for the
                                        ' next type-1 alignment met while walking back.
                                        Case CType(5, OBTYPE)
                                            WCmd.GetUniqueID(uid1, uid2)
                                            tempAlignCmd = WCmd.Parent.FindByUniqueID(uid1, uid2)

                                        ' On a type-1 alignment, the held candidate is kept only
                                        ' if its axis is the level axis for the nominal vector or
                                        ' for its negation.
                                        Case CType(1, OBTYPE)

                                            Dim aCmd As AlignCmnd = WCmd.AlignmentCommand
                                            If tempAlignCmd IsNot Nothing Then

                                                Dim axisVW As PCDLRN.ENUM_AXIS_TYPE = CType(Vektor3.GetPCDLevelAxisForVW(
                                                                                New Vektor3(IUnflipped, JUnflipped, KUnflipped), False), PCDLRN.ENUM_AXIS_TYPE)
                                                Dim axisVW_Flipped As PCDLRN.ENUM_AXIS_TYPE = CType(Vektor3.GetPCDLevelAxisForVW(
                                                                                -New Vektor3(IUnflipped, JUnflipped, KUnflipped), False), PCDLRN.ENUM_AXIS_TYPE)

                                                ' Both signs are accepted, so the candidate matches
                                                ' whether or not the nominal is flipped.
                                                If tempAlignCmd.AlignmentCommand.AXIS = axisVW OrElse
                                                   tempAlignCmd.AlignmentCommand.AXIS = axisVW_Flipped Then
                                                    TransOffset_List.Add(tempAlignCmd)

                                                End If
                                            End If


                                            ' Walking stops at the base alignment, identified by
                                            ' its InitID or by a field text containing WKS, so
                                            ' alignments before it are never collected.
                                            If String.Equals(aCmd.InitID, "WKS") = True OrElse
                                               String.Equals(aCmd.InitID, "WKS_") = True Then
                                                ' stop at the (Level-)WKS-Alignment
                                                Exit For
                                            End If

                                            If WCmd.GetText(CType(3, ENUM_FIELD_TYPES), 2).Contains("WKS") = True Then
                                                Exit For
                                            End If

                                        ' Any other alignment type discards the candidate.
                                        ' Non-alignment commands skip this Select and leave the
                                        ' candidate in place.
                                        Case Else
                                            tempAlignCmd = Nothing
                                    End Select
                                End If
                            Next
                    End Select
                End If


                ' The flip test compares each component of this helper's result with the negated
                ' nominal.
                Dim fromCalculatedI As Vektor3 = Vektor3.GetOrthoganalProjectedVector(CSVFeatureVector, PCDVector)

                ' A component counts as negative when the result plus the nominal is within 0.1 of
                ' zero. Example: nominal (0, 0, 1) and result (0.02, -0.03, -0.98) give 0.02, 0.03
                ' and 0.02, so all three pass. A result of (0, 0, 1) gives 2 for K, so it is not
                ' flipped.
                If System.Math.Abs(IUnflipped + fromCalculatedI.I) < 0.1 Then
                    IVornegativ = True
                End If

                If System.Math.Abs(JUnflipped + fromCalculatedI.J) < 0.1 Then
                    JVornegativ = True
                End If


                If System.Math.Abs(KUnflipped + fromCalculatedI.K) < 0.1 Then
                    KVornegativ = True
                End If

                'Is the calculated vector more or less a mirrored vector?
                If IVornegativ Then
                    If JVornegativ Then
                        If KVornegativ Then
                            returnValue = True
                            IsFlipped = True

                            Dim thickness As Double
                            ' An empty or Nothing Thick means no offset, so the target point
                            ' equals the CSV coordinates. A non-numeric Thick makes CDbl throw,
                            ' and the exception ends up in the Catch below.
                            If String.IsNullOrEmpty(Me.Thick) Then
                                thickness = 0
                            Else
                                thickness = CDbl(Me.Thick)
                            End If

                            ' The target point is shifted along the computed vector by the
                            ' thickness. Example: X = 100, thickness 2, I = -1 gives 98.
                            _TargetPoint.X = CDbl(Me.X) + thickness * fromCalculatedI.I
                            _TargetPoint.Y = CDbl(Me.Y) + thickness * fromCalculatedI.J
                            _TargetPoint.Z = CDbl(Me.Z) + thickness * fromCalculatedI.K

                            ' The report nominal keeps the unflipped vector, not the computed one.
                            Me._ReportVectorSoll.I = IUnflipped
                            Me._ReportVectorSoll.J = JUnflipped
                            Me._ReportVectorSoll.K = KUnflipped

                        End If
                    End If
                End If

            Catch ex As Exception
                ' Errors only show a warning. The method then returns whatever returnValue held
                ' when the exception occurred.
                MessageBox.Show(ex.Message & vbCrLf & vbCrLf & CSVFeatureName,
                                "Verify_IfVectorIsFlipped", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try


            Return returnValue
        End Function

        ''' <summary>
        ''' Returns early when CSVFeatureName is Nothing, leaving all flags as they were. Otherwise
        ''' the five E-rule flags are cleared before the company branch, so each branch sets only
        ''' the ones it needs.
        ''' </summary>
        Public Sub InitializeERuleDimensions()
            Try
                If CSVFeatureName Is Nothing Then
                    Return
                End If

                OutputFlags.Is_TolItem_1_ERuleDimension = False
                OutputFlags.Is_TolItem_2_ERuleDimension = False
                OutputFlags.Is_TolItem_3_ERuleDimension = False
                OutputFlags.Is_TolItem_4_ERuleDimension = False
                OutputFlags.Is_TolItem_5_ERuleDimension = False

                Select Case CSVSettings.Firma
                    Case ENUM_COMPANIES.VW, ENUM_COMPANIES.VALVIVIA, ENUM_COMPANIES.SAAB
                        If TG IsNot Nothing Then
                            For Each TolItem As CSV_TOL In TG.TolItems
                                ' IndexOf returns the first match, so a tolerance item listed
                                ' twice passes the same index both times.
                                ProcessTOLItem(TolItem, MP, TG.TolItems.IndexOf(TolItem))
                            Next
                        End If

                    Case ENUM_COMPANIES.LANROMEX
                        ProcessTOLItemLanromex()

                    Case ENUM_COMPANIES.DAIMLER
                        ProcessTOLItemEvlelix()

                    Case ENUM_COMPANIES.GM
                        ProcessTOLItemGM()

                    ' No company selected: flags stay cleared and nothing is processed.
                    Case ENUM_COMPANIES.NONE

                    Case Else
                        MessageBox.Show("Not yet suported company: " & CInt(Parent.CSVSettings.Firma),
                                        "InitializeERuleDimensions", MessageBoxButton.OK, MessageBoxImage.Warning)
                End Select

            Catch ex As Exception
                MessageBox.Show(ex.Message, "InitializeERuleDimensions", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        ''' <summary>
        ''' Returns True only when IppDmsFeature is set, in which case nothing else is done. Every
        ''' other path returns False, even when all axes are processed without error.
        ''' </summary>
        Private Function ProcessTOLItemLanromex() As Boolean
            Dim returnValue As Boolean = False

            Try
                Dim IsXMandatory As Boolean = False
                Dim IsYMandatory As Boolean = False
                Dim IsZMandatory As Boolean = False
                Dim IsVMandatory As Boolean = False
                Dim IsDMandatory As Boolean = False
                Dim IsWMandatory As Boolean = False
                Dim IsLMandatory As Boolean = False
                Dim IsNMandatory As Boolean = False

                If IppDmsFeature IsNot Nothing Then
                    returnValue = True
                    Exit Try
                End If

                If IsNewRTRuleForPointLabelActive Then
                    OutputFlags.IsXAddedMandatory = True
                    OutputFlags.IsYAddedMandatory = True
                    OutputFlags.IsZAddedMandatory = True
                End If

                ' One letter selects the mandatory axes. P gives X and Y, F gives Y and Z, S gives
                ' X and Z, and A gives all three. V, D, W, L and N each select one non-axis check.
                Select Case LanromexIDAttributes.DirectionOfCheck
                    Case "X"
                        IsXMandatory = True
                    Case "Y"
                        IsYMandatory = True
                    Case "Z"
                        IsZMandatory = True
                    Case "P"
                        IsXMandatory = True
                        IsYMandatory = True
                    Case "F"
                        IsYMandatory = True
                        IsZMandatory = True
                    Case "S"
                        IsXMandatory = True
                        IsZMandatory = True
                    Case "A"
                        IsXMandatory = True
                        IsYMandatory = True
                        IsZMandatory = True
                    Case "V"
                        IsVMandatory = True
                    Case "D"
                        IsDMandatory = True
                    Case "W"
                        IsWMandatory = True
                    Case "L"
                        IsLMandatory = True
                    Case "N"
                        IsNMandatory = True
                    ' An unknown letter only warns; the two overrides below can still make axes
                    ' mandatory.
                    Case Else
                        MessageBox.Show("Not yet supported: " & LanromexIDAttributes.DirectionOfCheck,
                                        "ClsCSVFeature - ProcessTOLItemLanromex()", MessageBoxButton.OK, MessageBoxImage.Warning)
                End Select

                ' The new RT rule forces the V check and sets the first three flags up front, so
                ' the axis blocks below do not need to set them.
                If IsNewRTRuleForPointLabelActive Then
                    IsVMandatory = True
                    OutputFlags.Is_TolItem_1_ERuleDimension = True
                    OutputFlags.Is_TolItem_2_ERuleDimension = True
                    OutputFlags.Is_TolItem_3_ERuleDimension = True
                End If

                ' For assemblies not marked old, X, Y and Z are mandatory whatever letter was
                ' given.
                If Not Parent.CSVFileHeader.LanromexIsOldAssembly Then
                    IsXMandatory = True
                    IsYMandatory = True
                    IsZMandatory = True
                    OutputFlags.Is_TolItem_1_ERuleDimension = True
                    OutputFlags.Is_TolItem_2_ERuleDimension = True
                    OutputFlags.Is_TolItem_3_ERuleDimension = True
                End If

                ' A lone TOL with no group is wrapped in a new CSV_TG, so TG is not Nothing in the
                ' processing below.
                If TOL IsNot Nothing AndAlso TG Is Nothing Then
                    TG = New CSV_TG()
                    TG.TolItems.Add(TOL)
                End If

                ' The same tolIndex and dimIndex go to every Process_AxisLanromex call, in the order
                ' X, Y, Z, RT, D, L, W.
                Dim tolIndex As Integer = 0
                Dim dimIndex As Integer = 0

                If IsXMandatory Then
                    If Not IsNewRTRuleForPointLabelActive Then
                        OutputFlags.Is_TolItem_1_ERuleDimension = True
                    End If
                    Process_AxisLanromex("10", "X", tolIndex, dimIndex)
                End If

                If IsYMandatory Then
                    If Not IsNewRTRuleForPointLabelActive Then
                        OutputFlags.Is_TolItem_2_ERuleDimension = True
                    End If
                    Process_AxisLanromex("11", "Y", tolIndex, dimIndex)
                End If

                If IsZMandatory Then
                    If Not IsNewRTRuleForPointLabelActive Then
                        OutputFlags.Is_TolItem_3_ERuleDimension = True
                    End If
                    Process_AxisLanromex("12", "Z", tolIndex, dimIndex)
                End If

                If IsVMandatory Then
                    OutputFlags.Is_TolItem_4_ERuleDimension = True
                    ' Code "1" is tried first; if Process_AxisLanromex returns False, the same RT
                    ' check is retried with code "3".
                    If Not Process_AxisLanromex("1", "RT", tolIndex, dimIndex) Then
                        Process_AxisLanromex("3", "RT", tolIndex, dimIndex)
                    End If
                End If

                ' D, L and W all use code "4" and tolerance item 4's flag, differing only in the
                ' axis label passed.
                If IsDMandatory Then
                    OutputFlags.Is_TolItem_4_ERuleDimension = True
                    Process_AxisLanromex("4", "D", tolIndex, dimIndex)
                End If

                If IsLMandatory Then
                    OutputFlags.Is_TolItem_4_ERuleDimension = True
                    Process_AxisLanromex("4", "L", tolIndex, dimIndex)
                End If

                If IsWMandatory Then
                    OutputFlags.Is_TolItem_4_ERuleDimension = True
                    Process_AxisLanromex("4", "W", tolIndex, dimIndex)
                End If

                ' N is recognised by the letter mapping but only raises a warning; nothing is
                ' processed for it.
                If IsNMandatory Then
                    MessageBox.Show("Not yet supported: IsNMandatory",
                                    "ClsCSVFeature - ProcessTOLItemLanromex()", MessageBoxButton.OK, MessageBoxImage.Warning)
                End If

            Catch ex As Exception
                MessageBox.Show(ex.Message, "ClsCSVFeature - ProcessTOLItemLanromex()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return returnValue
        End Function

    End Class
End Namespace
