Imports System.ComponentModel

''' <summary>
''' Wraps one PC-DMIS command: its ID, type, fields and typed views, the routine it belongs to and
''' the alignment it is measured in. Prev moves the wrapper itself to the previous command.
''' The wrapper is itself a command of the routine: the one it wraps.
''' </summary>
Public Class ClsCommandWrapper
    Inherits PCDLRN.Command
    Implements PCDLRN.ICommand, INotifyPropertyChanged

    Public Sub New()
        MyBase.New(Nothing)
    End Sub

    ''' <summary>Wrapping Nothing gives a wrapper without command or Uid.</summary>
    Public Sub New(_Cmd As PCDLRN.Command, Optional _WPP As ClsPPWrapper = Nothing)
        MyBase.New(_Cmd)
        Cmd = _Cmd
        WPP = _WPP
        If _Cmd IsNot Nothing Then Uid = New ClsUID(_Cmd) With {.WrappedCmd = Me}
    End Sub

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Protected Sub OnPropertyChanged(propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

    Public Property Cmd As PCDLRN.Command

    Public ReadOnly Property Command As PCDLRN.Command
        Get
            Return Cmd
        End Get
    End Property

    Public Property Uid As ClsUID
    Public Property WPP As ClsPPWrapper

    Private _WPPName As String
    ''' <summary>The routine's name, read once.</summary>
    Public ReadOnly Property WPPName As String
        Get
            If _WPPName Is Nothing Then _WPPName = If(WPP?.Name, String.Empty)
            Return _WPPName
        End Get
    End Property

    ''' <summary>1-based place in the routine, set when the routine's commands are wrapped.</summary>
    Public Property IndexInPP As Integer

    Public ReadOnly Property I As Integer
        Get
            Return IndexInPP
        End Get
    End Property

    Public Shadows Property ID As String Implements PCDLRN.ICommand.ID
        Get
            Return Cmd.ID
        End Get
        Set(value As String)
            Cmd.ID = value
            If Uid IsNot Nothing Then Uid.ID = value
            OnPropertyChanged(NameOf(ID))
        End Set
    End Property

    Public Shadows ReadOnly Property Type As PCDLRN.OBTYPE Implements PCDLRN.ICommand.Type
        Get
            Return Cmd.Type
        End Get
    End Property

    Public Shadows ReadOnly Property Parent As PCDLRN.Commands Implements PCDLRN.ICommand.Parent
        Get
            Return Cmd.Parent
        End Get
    End Property

    Public Shadows ReadOnly Property IsTraceField As Boolean Implements PCDLRN.ICommand.IsTraceField
        Get
            Return Cmd.IsTraceField
        End Get
    End Property

    Public Shadows ReadOnly Property IsAlignment As Boolean
        Get
            Return Cmd.IsAlignment
        End Get
    End Property

    Public Shadows ReadOnly Property IsComment As Boolean
        Get
            Return Cmd.IsComment
        End Get
    End Property

    Public ReadOnly Property IsDistancDimension As Boolean
        Get
            Select Case Cmd.Type
                Case PCDLRN.OBTYPE.OB_TYPE_DISTANCE_DIM, PCDLRN.OBTYPE.OBTYPE_LIN_DIST, PCDLRN.OBTYPE.OBTYPE_DIS
                    Return True
            End Select
            Return False
        End Get
    End Property

    Public ReadOnly Property IsESF As Boolean
        Get
            Return Cmd.Type = PCDLRN.OBTYPE.PCD_CM_ESFEATURE
        End Get
    End Property

    ''' <summary>True when the alignment this command is measured in is iterative.</summary>
    Public ReadOnly Property IsFeatureInIteratAlignment As Boolean
        Get
            Return WAlignment?.WIteratAlignCommand IsNot Nothing
        End Get
    End Property

    Public Shadows ReadOnly Property AlignmentCommand As PCDLRN.AlignCmnd
        Get
            Return Cmd.AlignmentCommand
        End Get
    End Property

    Private _WFeature As ClsFeatureCommandWrapper
    ''' <summary>Nothing when the command is no feature.</summary>
    Public ReadOnly Property WFeature As ClsFeatureCommandWrapper
        Get
            If _WFeature Is Nothing AndAlso Cmd.FeatureCommand IsNot Nothing Then _WFeature = New ClsFeatureCommandWrapper(Cmd.FeatureCommand, Me)
            Return _WFeature
        End Get
    End Property

    ''' <summary>Nothing when the command is no comment.</summary>
    Public ReadOnly Property WComment As ClsCommentWrapper
        Get
            Return If(MyBase.IsComment, New ClsCommentWrapper(MyBase.CommentCommand), Nothing)
        End Get
    End Property

    ''' <summary>Nothing when the command is no dimension.</summary>
    Public ReadOnly Property WDimension As ClsDimensionCommandWrapper
        Get
            Return If(IsDimension, New ClsDimensionCommandWrapper(Me, WPP), Nothing)
        End Get
    End Property

    Public ReadOnly Property WMove As ClsMoveCommandWrapper
        Get
            Return If(Cmd.MoveCommand Is Nothing, Nothing, New ClsMoveCommandWrapper(Cmd.MoveCommand))
        End Get
    End Property

    ''' <summary>The alignment this command is measured in, as BrowseForAlignmentID found it.</summary>
    Public Property WAlignment As ClsAlignmentCommandWrapper

    ''' <summary>
    ''' The ID of WAlignment; for an iterative alignment "current:base", the base being the
    ''' alignment it starts from.
    ''' </summary>
    Public ReadOnly Property AlignmentIDFromWrappedCommands As String
        Get
            If WAlignment Is Nothing Then Return String.Empty
            If WAlignment.WIteratAlignCommand IsNot Nothing AndAlso Not String.IsNullOrEmpty(WAlignment.InitID) Then
                Return $"{WAlignment.ID}:{WAlignment.InitID}"
            End If
            Return WAlignment.ID
        End Get
    End Property

    ''' <summary>The ID of the alignment in force at this command in the routine.</summary>
    Public ReadOnly Property AlignmentID As String
        Get
            Dim c As PCDLRN.Command = Uid.FindCommandFromUid()
            Do While c IsNot Nothing
                If c.Type = PCDLRN.OBTYPE.START_ALIGN Then Return c.ID
                If Not c.Prev() Then Exit Do
            Loop
            Return String.Empty
        End Get
    End Property

    Public Shadows Function ReDraw() As Boolean
        Return Cmd.ReDraw()
    End Function

    Public Shadows Function SetToggleString(ToggleIndex As Integer, FieldType As PCDLRN.ENUM_FIELD_TYPES, TypeIndex As Integer) As Boolean
        Return Cmd.SetToggleString(ToggleIndex, FieldType, TypeIndex)
    End Function

    Public Shadows Function SetExpression(Expression As String, FieldType As PCDLRN.ENUM_FIELD_TYPES, TypeIndex As Integer) As Boolean
        Return Cmd.SetExpression(Expression, FieldType, TypeIndex)
    End Function

    Public Shadows Function GetText(FieldType As PCDLRN.ENUM_FIELD_TYPES, TypeIndex As Integer) As String Implements PCDLRN.ICommand.GetText
        Return Cmd.GetText(FieldType, TypeIndex)
    End Function

    Public Shadows Function GetToolkitData(Key As String) As Object Implements PCDLRN.ICommand.GetToolkitData
        Return Cmd.GetToolkitData(Key)
    End Function

    Public Shadows Function SolveExpression(Expression As String) As PCDLRN.Variable Implements PCDLRN.ICommand.SolveExpression
        Return Cmd.SolveExpression(Expression)
    End Function

    Public Shadows Sub GetUniqueID(ByRef SequenceNumber As Integer, ByRef PackageNumber As Integer)
        Cmd.GetUniqueID(SequenceNumber, PackageNumber)
    End Sub

    ''' <summary>Moves this wrapper to the previous command; False at the start.</summary>
    Public Shadows Function Prev() As Boolean
        If Not Cmd.Prev() Then Return False
        MyBase.Prev()
        Uid = New ClsUID(Cmd) With {.WrappedCmd = Me}
        _WFeature = Nothing
        Return True
    End Function

    Public Function GetCurrentPrehit() As Double
        Return Cmd.SolveExpression("GetSetting(""Prehit"")").DoubleValue
    End Function

    Public Function GetCurrentTheoProbeRad() As Double
        Return Cmd.SolveExpression("PROBEDATA(""TDIAM"")").DoubleValue / 2.0
    End Function

    ''' <summary>Makes the command's routine the active one, so that its commands may be read and written.</summary>
    Public Function ToggleArmEnvironmentToGrantReadWriteAccess(_PP As PCDLRN.PartProgram) As Boolean
        If _PP.Application.ActivePartProgram Is _PP Then Return True
        Return _PP.Activate()
    End Function

    Public Overrides Function ToString() As String
        Return $"{ID} ({Type})"
    End Function

End Class

''' <summary>A move command: the position it moves to.</summary>
Public Class ClsMoveCommandWrapper

    Public Sub New(_MoveCmd As PCDLRN.MoveCmd)
        MoveCmd = _MoveCmd
    End Sub

    Public ReadOnly Property MoveCmd As PCDLRN.MoveCmd

    Public ReadOnly Property WXYZ As Ppmodel.Point
        Get
            Return New Ppmodel.Point(MoveCmd.XYZ)
        End Get
    End Property

End Class

''' <summary>A comment command: its text and its lines.</summary>
Public Class ClsCommentWrapper

    Public Sub New(_CommentCmd As PCDLRN.Comment)
        CommentCmd = _CommentCmd
    End Sub

    Public ReadOnly Property CommentCmd As PCDLRN.Comment

    Public ReadOnly Property Comment As String
        Get
            Return CommentCmd.Comment
        End Get
    End Property

    Public ReadOnly Property CommentLines As List(Of String)
        Get
            Dim t As String = Comment
            Return If(t = "", New List(Of String), t.Split({vbCrLf}, StringSplitOptions.None).ToList())
        End Get
    End Property

End Class

''' <summary>A dimension command: the feature it refers to and, for a location dimension, its axis.</summary>
Public Class ClsDimensionCommandWrapper
    Inherits ClsCommandWrapper

    Public Sub New(_Cmd As PCDLRN.Command, _WPP As ClsPPWrapper)
        MyBase.New(_Cmd, _WPP)
    End Sub

    Public ReadOnly Property Feat1 As String
        Get
            Return DimensionCommand.Feat1
        End Get
    End Property

    Public ReadOnly Property AxisLetter As String
        Get
            Return DimensionCommand.AxisLetter
        End Get
    End Property

    ''' <summary>True for an axis line of a location dimension: a dimension behind its start, before its end.</summary>
    Public ReadOnly Property IsLocationAxis As Boolean
        Get
            If Type = PCDLRN.OBTYPE.DIMENSION_START_LOCATION Then Return False
            Dim c As PCDLRN.Command = GetCommandBefore()
            Do While c IsNot Nothing AndAlso c.IsDimension AndAlso c.Type <> PCDLRN.OBTYPE.DIMENSION_END_LOCATION
                If c.Type = PCDLRN.OBTYPE.DIMENSION_START_LOCATION Then Return Type <> PCDLRN.OBTYPE.DIMENSION_END_LOCATION
                If Not c.Prev() Then Exit Do
            Loop
            Return False
        End Get
    End Property

End Class
