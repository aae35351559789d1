Imports System.Collections.Concurrent
Imports System.ComponentModel
Imports System.Threading
Imports System.Windows.Data
Imports Common.BasisKlassen

''' <summary>
''' Wraps one open routine: its commands (wrapped on request), whether the active routine attaches
''' it, and what the export found in it.
''' </summary>
Public Class ClsPPWrapper
    Implements INotifyPropertyChanged

    Public Sub New(_PP As PCDLRN.PartProgram, Optional _WParent As ClsPPsWrapper = Nothing)
        PP = _PP
        WParent = _WParent
    End Sub

    ''' <summary>
    ''' Wraps the routine and, when asked, all its commands (off the calling thread) and the
    ''' alignment each is measured in. A cancelled token throws OperationCanceledException.
    ''' </summary>
    Public Shared Async Function CreateAsync(_WParent As ClsPPsWrapper, _IsCreateWrappedCommands As Boolean, _PP As PCDLRN.PartProgram, progress As IProgress(Of ClsStatusBarInfo), ct As CancellationToken) As Task(Of ClsPPWrapper)
        Dim wpp As New ClsPPWrapper(_PP, _WParent)
        If _IsCreateWrappedCommands Then
            progress?.Report(New ClsStatusBarInfo With {.Message = $"{_PP.Name} …"})
            wpp.WrappedCommands = Await Task.Run(Function() New ClsCommandsWrapper(wpp, ct), ct)
            wpp.BrowseForAlignmentID(ct)
            wpp.LCVWrappedCommands = New ListCollectionView(wpp.WrappedCommands)
        End If
        Return wpp
    End Function

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Protected Sub OnPropertyChanged(propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

    Public ReadOnly Property PP As PCDLRN.PartProgram
    Public Property WParent As ClsPPsWrapper

    Public ReadOnly Property FullName As String
        Get
            Return PP.FullName
        End Get
    End Property

    Public ReadOnly Property Name As String
        Get
            Return PP.Name
        End Get
    End Property

    Public Property WrappedCommands As ClsCommandsWrapper

    Private _LCVWrappedCommands As ListCollectionView
    Public Property LCVWrappedCommands As ListCollectionView
        Get
            Return _LCVWrappedCommands
        End Get
        Set(value As ListCollectionView)
            _LCVWrappedCommands = value
            OnPropertyChanged(NameOf(LCVWrappedCommands))
        End Set
    End Property

    Public Property IsAttached As Boolean
    Public Property AttachInfo As ClsAttachInfo
    Public Property DictionaryWithFeaturesOfInterest As ConcurrentDictionary(Of Object, ClsCommandWrapper)
    Public Property ListOfIterAlignments As List(Of ClsAlignmentCommandWrapper)

    ''' <summary>
    ''' Walks the wrapped commands in routine order and gives each the alignment in force there.
    ''' An iterative alignment (type 12) is hung on the alignment that holds it.
    ''' </summary>
    Public Sub BrowseForAlignmentID(Optional cancellationToken As CancellationToken = Nothing)
        If WrappedCommands Is Nothing Then Exit Sub
        Dim current As ClsAlignmentCommandWrapper = Nothing
        For Each w As ClsCommandWrapper In WrappedCommands
            cancellationToken.ThrowIfCancellationRequested()
            If w.Type = PCDLRN.OBTYPE.START_ALIGN Then
                current = New ClsAlignmentCommandWrapper(w.Cmd)
            ElseIf CInt(w.Type) = 12 AndAlso current IsNot Nothing Then
                current.WIteratAlignCommand = New ClsAlignmentCommandWrapper(w.Cmd) With {
                    .IterAligAttributes = New ClsIterAligAttributes With {.StartLabel = w.AlignmentCommand.StartLabel, .ParentAlignment = current}}
            End If
            w.WAlignment = current
        Next
    End Sub

    Public Overrides Function ToString() As String
        Return FullName
    End Function

End Class

''' <summary>An attach command of the active routine and the routine it lives in.</summary>
Public Class ClsAttachInfo

    Public Sub New(_Description As String, _AttachCommand As ClsCommandWrapper, _ParentPPFullName As String)
        Description = _Description
        AttachCommand = _AttachCommand
        ParentPPFullName = _ParentPPFullName
    End Sub

    Public ReadOnly Property Description As String
    Public ReadOnly Property AttachCommand As ClsCommandWrapper
    Public ReadOnly Property ParentPPFullName As String

    ''' <summary>The prefix that the attach command gives the attached routine's IDs.</summary>
    Public ReadOnly Property partProgramPrefix As String
        Get
            Return AttachCommand.GetText(CType(152, PCDLRN.ENUM_FIELD_TYPES), 0)
        End Get
    End Property

End Class
