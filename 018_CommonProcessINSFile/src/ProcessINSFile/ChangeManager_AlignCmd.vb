' Wraps one alignment block of a part program as a list of PCDLRN commands and classifies it by
' counting the transform commands it holds. The full constructor copies the block's commands into
' the base list in order, also collects origin-to-origin commands into ListOfTransAlgns, tags the
' object as an alignment command and then runs GetAlignmentType. Depending on the counts, that
' classification registers this object with a list on the shared ChangeManager_VWFeatureInPCD or
' with CM_AlignCmds, so both must be set before it runs. Equality and the ID are both taken from
' the first command of the block.
Imports System
Imports System.Windows
Imports Common.BasisKlassen.BasisKlassen
Imports Common.ProcessThePPCommands.ProcessThePPCommands
Imports Common.ProcessThePPCommands.ProcessThePPCommands.PCDCommandClass
Imports Common.ProcessThePPCommands

Namespace ProcessINSFile


    ''' <summary>
    ''' Fields marked NonSerialized (feature context, program commands, _ID, end command, origin
    ''' list) come back as Nothing after deserialization, while the alignment type, both reference
    ''' IDs and the two manager references are stored.
    ''' </summary>
    <Serializable()> _
    Public Class ChangeManager_AlignCmd
        Inherits PCDCommandClass
        Implements IEquatable(Of ChangeManager_AlignCmd)
        Implements IChangeManagerCommand

#Region "Members"

        <NonSerialized()> _
        Protected _CM_VWFeatureInPCD As ChangeManager_VWFeatureInPCD

        Protected _CM_AlignCmds As ChangeManager_AlignCmds
        Protected _CM_VWFeatureCommands As ChangeManager_VWFeatureCommands
        <NonSerialized()> _
        Protected _CM_PPCmds As Common.ProcessThePPCommands.ProcessThePPCommands.PCDCommandClass


        ''' <summary>
        ''' Used by ID only when the command list is empty.
        ''' </summary>
        <NonSerialized()> _
        <DebuggerBrowsable(DebuggerBrowsableState.Never)> _
        Protected _ID As String

        <NonSerialized()> _
        <DebuggerBrowsable(DebuggerBrowsableState.Never)> _
        Protected _END_ALIGN As PCDLRN.Command

        ''' <summary>
        ''' GetAlignmentType classifies only while this is still NONE, so a value set beforehand
        ''' keeps classification and registration from running.
        ''' </summary>
        Protected _AlignmentType As ENUM_ALGN_TYPE = ENUM_ALGN_TYPE.NONE

        Protected _FirstRefID As String
        Protected _SecondRefID As String


        ''' <summary>
        ''' Each origin-to-origin command is held both here and in the base list.
        ''' </summary>
        <NonSerialized()> _
        Protected _ListOfTransAlgns As New PCDCommandClass

#End Region 'Members

#Region "Constructors"
        ''' <summary>
        ''' Leaves every reference unset, so START_ALIGN is Nothing and the type stays NONE until
        ''' commands are added and classified.
        ''' </summary>
        Public Sub New()
        End Sub

        Public Sub New(ByVal ListOfPCDCommands As PCDCommandClass, ByRef _ChangeManager_VWFeatureInPCD As ChangeManager_VWFeatureInPCD, ByRef _ChangeManager_AlignCmds As ChangeManager_AlignCmds)

            Try
                _CM_VWFeatureInPCD = _ChangeManager_VWFeatureInPCD
                _CM_AlignCmds = _ChangeManager_AlignCmds

                ' Reads through the property just assigned, so a Nothing feature context throws
                ' here, which skips straight to the message box with no commands added and no
                ' classification.
                _CM_PPCmds = CM_VWFeatureInPCD.CM_PPCmds

                ' Commands are appended in the block's order, so the first one becomes
                ' START_ALIGN.
                For Each _PCDCmd As PCDLRN.Command In ListOfPCDCommands
                    Me.Add(_PCDCmd)

                    Select Case _PCDCmd.Type
                        Case PCDLRN.OBTYPE.otOriginToOrigin
                            ListOfTransAlgns.Add(_PCDCmd)
                    End Select
                Next


                CommandType = ENUM_VWCMD_TYPE.ePCDALIGN


                ' Must come after the loop because classification walks the commands already added
                ' to Me.
                GetAlignmentType()
            Catch ex As Exception
                MessageBox.Show(ex.Message, "ChangeManager_AlignCmd  - Sub New()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub


#End Region 'Constructors

#Region "Properties"
        Public Property CM_VWFeatureInPCD() As ChangeManager_VWFeatureInPCD Implements IChangeManagerCommand.CM_VWFeatureInPCD
            Get
                Return _CM_VWFeatureInPCD
            End Get
            Set(ByVal value As ChangeManager_VWFeatureInPCD)
                _CM_VWFeatureInPCD = value
            End Set
        End Property


        Public Property CM_AlignCmds() As ChangeManager_AlignCmds
            Get
                Return _CM_AlignCmds
            End Get
            Set(ByVal value As ChangeManager_AlignCmds)
                _CM_AlignCmds = value
            End Set
        End Property

        Public Property CM_VWFeatureCommands() As ChangeManager_VWFeatureCommands
            Get
                Return _CM_VWFeatureCommands
            End Get
            Set(ByVal value As ChangeManager_VWFeatureCommands)
                _CM_VWFeatureCommands = value
            End Set
        End Property

        Public Property CM_PPCmds() As PCDCommandClass
            Get
                Return _CM_PPCmds
            End Get
            Set(ByVal value As PCDCommandClass)
                _CM_PPCmds = value
            End Set
        End Property


        ''' <summary>
        ''' Example: a block whose first command has ID "A1" reports "A1"; an empty block reports
        ''' _ID.
        ''' </summary>
        Public ReadOnly Property ID() As String
            Get
                If START_ALIGN IsNot Nothing Then
                    Return START_ALIGN.ID
                Else
                    Return _ID
                End If

            End Get
        End Property

        Public ReadOnly Property START_ALIGN() As PCDLRN.Command
            Get
                If MyBase.Count > 0 Then
                    Return MyBase.Item(0)
                Else
                    Return Nothing
                End If

            End Get
        End Property

        Public Property END_ALIGN() As PCDLRN.Command
            Get
                Return _END_ALIGN
            End Get
            Set(ByVal value As PCDLRN.Command)
                _END_ALIGN = value
            End Set
        End Property

        Public Property AlignmentType() As ENUM_ALGN_TYPE
            Get
                Return _AlignmentType
            End Get
            Set(ByVal value As ENUM_ALGN_TYPE)
                _AlignmentType = value
            End Set
        End Property

        Public Property FirstRefID() As String
            Get
                Return _FirstRefID
            End Get
            Set(ByVal value As String)
                _FirstRefID = value
            End Set
        End Property

        Public Property SecondRefID() As String
            Get
                Return _SecondRefID
            End Get
            Set(ByVal value As String)
                _SecondRefID = value
            End Set
        End Property

        Public Property ListOfTransAlgns() As PCDCommandClass
            Get
                Return _ListOfTransAlgns
            End Get
            Set(ByVal value As PCDCommandClass)
                _ListOfTransAlgns = value
            End Set
        End Property

#End Region 'Properties

#Region "Methods"
        ''' <summary>
        ''' Gets its result by counting command types in one pass over Me and then picking the first
        ''' matching rule below; the outcome is stored in AlignmentType rather than in the returned
        ''' flag.
        ''' </summary>
        Public Function GetAlignmentType() As Boolean
            GetAlignmentType = False

            Try


                Dim NumberOfRotTrans As Integer = 0
                Dim NumberOfTrans As Integer = 0
                Dim NumberOfRotate As Integer = 0
                Dim NumberOfOrigin As Integer = 0
                Dim NumberOfLevel As Integer = 0

                For Each _PCDCmd As PCDLRN.Command In Me

                    Select Case _PCDCmd.Type
                        ' Reference IDs come from mixed-text fields 1 and 2 of the align-from
                        ' command; if several appear, the last one wins, as it does for the end
                        ' command.
                        Case PCDLRN.OBTYPE.otAlignFrom
                            _FirstRefID = _PCDCmd.GetText(PCDLRN.ENUM_FIELD_TYPES.FLDT_MIXED, 1)
                            _SecondRefID = _PCDCmd.GetText(PCDLRN.ENUM_FIELD_TYPES.FLDT_MIXED, 2)


                        Case PCDLRN.OBTYPE.otENDALIGN
                            _END_ALIGN = _PCDCmd


                        Case PCDLRN.OBTYPE.otTransRotTRSF
                            NumberOfRotTrans = NumberOfRotTrans + 1
                        Case PCDLRN.OBTYPE.otTranslationTRSF
                            NumberOfTrans = NumberOfTrans + 1
                        Case PCDLRN.OBTYPE.otOriginToOrigin
                            NumberOfOrigin = NumberOfOrigin + 1
                        Case PCDLRN.OBTYPE.otLevelToOrigin
                            ' Level-to-origin commands are the ones counted as rotations.
                            NumberOfRotate = NumberOfRotate + 1
                        Case PCDLRN.OBTYPE.otLevelToLevel
                            NumberOfLevel = NumberOfLevel + 1

                        Case Else
                            #Disable Warning BC42016
                            Dim enumValue As PCDLRN.OBTYPE = [Enum].Parse(GetType(PCDLRN.OBTYPE), _PCDCmd.Type)
                            #Enable Warning BC42016
                            Dim strEnum As String = enumValue.ToString
                    End Select


                Next

                ' Because the type is set on the first successful run, calling this again does not
                ' register the same object a second time.
                If AlignmentType = ENUM_ALGN_TYPE.NONE Then


                    ' Example: a block with one translate-rotate command plus an align-from and an
                    ' end command counts RotTrans=1 and all others 0, so it becomes
                    ' IS_ONE_ROTOFFSET; commands of other types do not affect the counts.
                    If NumberOfRotTrans = 1 AndAlso NumberOfTrans = 0 AndAlso NumberOfOrigin = 0 AndAlso NumberOfRotate = 0 AndAlso NumberOfLevel = 0 Then
                        _AlignmentType = ENUM_ALGN_TYPE.IS_ONE_ROTOFFSET

                        If (CM_VWFeatureInPCD.CM_RotateOffset_AlignCmds Is Nothing) Then
                            ' The rotate-offset list is created lazily on the shared feature
                            ' context the first time such an alignment is found.
                            CM_VWFeatureInPCD.CM_RotateOffset_AlignCmds = New ChangeManager_RotateOffset_AlignCmds(CM_VWFeatureInPCD)
                        End If

                        Dim _RotateOffset_AlignCmd As ChangeManager_RotateOffset_AlignCmd = New ChangeManager_RotateOffset_AlignCmd(Me, CM_VWFeatureInPCD)


                        CM_VWFeatureInPCD.CM_RotateOffset_AlignCmds.Add(_RotateOffset_AlignCmd)


                    ElseIf NumberOfRotTrans = 0 AndAlso NumberOfTrans = 1 AndAlso NumberOfOrigin = 0 AndAlso NumberOfRotate = 0 AndAlso NumberOfLevel = 0 Then
                        _AlignmentType = ENUM_ALGN_TYPE.IS_ONE_TRANSOFFSET

                        If (CM_VWFeatureInPCD.CM_TransOffset_AlignCmds Is Nothing) Then
                            ' Same lazy creation as for rotate offsets, but this list is built
                            ' without the feature context.
                            CM_VWFeatureInPCD.CM_TransOffset_AlignCmds = New ChangeManager_TransOffset_AlignCmds()
                        End If

                        Dim _TransOffset_AlignCmd As ChangeManager_TransOffset_AlignCmd = New ChangeManager_TransOffset_AlignCmd(Me, CM_VWFeatureInPCD)

                        CM_VWFeatureInPCD.CM_TransOffset_AlignCmds.Add(_TransOffset_AlignCmd)


                    ElseIf NumberOfRotTrans = 0 AndAlso NumberOfTrans = 3 AndAlso NumberOfOrigin >= 0 AndAlso NumberOfRotate = 0 AndAlso NumberOfLevel = 0 AndAlso VerifyAlignment.IsNominalShiftAlignment(Me.Item(0)) Then
                        ' Three translations match whatever the origin count is, but only when the
                        ' first command is a nominal shift; otherwise the later branches are tried.
                        _AlignmentType = ENUM_ALGN_TYPE.IS_NOMINAL_SHIFT
                        ' Needs CM_AlignCmds to be set; if it is Nothing, the exception is shown
                        ' in a message box after the type has already been set.
                        CM_AlignCmds.Aln_NominalShift = Me

                    ElseIf NumberOfOrigin = 1 AndAlso NumberOfLevel = 1 Then
                        ' Matches whatever the rotation and translation counts are. Example:
                        ' Trans=3, Origin=1, Level=1 fails the nominal-shift rule because it needs
                        ' Level=0, and lands here.
                        _AlignmentType = ENUM_ALGN_TYPE.IS_LEVEL_FEATURE_AND_ONE_ORIGIN

                    ElseIf NumberOfRotTrans = 0 AndAlso NumberOfTrans = 0 AndAlso NumberOfOrigin = 0 AndAlso NumberOfRotate = 0 AndAlso NumberOfLevel = 1 Then
                        _AlignmentType = ENUM_ALGN_TYPE.IS_ONE_LEVEL_FEATURE

                    ElseIf NumberOfOrigin <> 0 Then
                        ' Catches any remaining origin count, e.g. Origin=2 with Level=1.
                        _AlignmentType = ENUM_ALGN_TYPE.HAS_TRANS_ALIGNMENT
                        'Schiebungen
                    ElseIf NumberOfRotate <> 0 Then
                        ' Reached only when no origin command is present.
                        _AlignmentType = ENUM_ALGN_TYPE.HAS_ROTATE_ALIGNMENT
                    Else
                        'Possible set value
                        If String.Equals(Me.START_ALIGN.ID, "START") Then

                        End If
                    End If
                End If

            Catch ex As Exception
                MessageBox.Show(ex.Message, "ChangeManager_AlignCmd  - GetAlignmentType", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Function

        ''' <summary>
        ''' Unlike GetAlignmentType, this checks only the first command for a nominal shift and
        ''' registers it without counting or setting AlignmentType; an empty block passes Nothing to
        ''' that check.
        ''' </summary>
        Public Function ReadAlignment() As Boolean

            ReadAlignment = False
            Try

                If VerifyAlignment.IsNominalShiftAlignment(START_ALIGN) Then
                    CM_AlignCmds.Aln_NominalShift = Me
                End If

            Catch ex As Exception
                MessageBox.Show(ex.Message, "ChangeManager_AlignCmd  - ReadAlignment", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

        End Function

        ''' <summary>
        ''' Any object that is not a ChangeManager_AlignCmd is unequal; otherwise the typed overload
        ''' decides.
        ''' </summary>
        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            Equals = False
            Try
                If obj Is Nothing Then
                    Return False
                End If

                Dim objnew As ChangeManager_AlignCmd = TryCast(obj, ChangeManager_AlignCmd)
                If objnew Is Nothing Then
                    Return False
                Else
                    Return Equals(objnew)
                End If
            Catch ex As Exception
                MessageBox.Show(ex.Message, "ChangeManager_AlignCmd - Equals()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

        End Function

        Public Overloads Function Equals(ByVal other As ChangeManager_AlignCmd) As Boolean Implements IEquatable(Of ChangeManager_AlignCmd).Equals
            Equals = False
            Try
                If other Is Nothing Then
                    Return False
                End If

                ' Two blocks are equal when their first commands have the same ID, compared
                ' case-sensitively; if either block is empty, START_ALIGN is Nothing, the
                ' exception is shown, and the result stays False.
                Return START_ALIGN.ID.Equals(other.START_ALIGN.ID)
            Catch ex As Exception
                MessageBox.Show(ex.Message, "ChangeManager_AlignCmd - Equals()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

        End Function

#End Region 'Methods


    End Class


End Namespace
