Imports System.Collections.ObjectModel
Imports System.Threading

''' <summary>
''' All commands of one routine, each wrapped, in routine order, with the lists and lookups the
''' parts read: by kind, by upper-case ID, alignments by place, duplicates and broken references.
''' </summary>
Public Class ClsCommandsWrapper
    Inherits ObservableCollection(Of ClsCommandWrapper)

    ''' <summary>
    ''' The parameterless form leaves every list empty, WPP and Cmds at Nothing, and ReadResult at
    ''' UNBEKANNT.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>Wraps every command of the routine; a cancelled token stops with OperationCanceledException.</summary>
    Public Sub New(_WPP As ClsPPWrapper, Optional ct As CancellationToken = Nothing)
        WPP = _WPP
        Cmds = _WPP.PP.Commands
        ' ReadResult reads ABGEBROCHEN for as long as wrapping or the reference check is still
        ' running, and becomes ERFOLGREICH only after both have finished.
        ReadResult = ENUM_MESSPROGRAMME_EINLESEN.ABGEBROCHEN
        ' Positions count from 1, so the first command of the routine gets IndexInPP 1.
        Dim index As Integer = 0
        For Each cmd As PCDLRN.Command In Cmds
            ' The token is checked once per command, so a cancellation throws before the next
            ' command is wrapped, and the commands already wrapped stay in the collection.
            ct.ThrowIfCancellationRequested()
            index += 1
            Dim w As New ClsCommandWrapper(cmd, _WPP) With {.IndexInPP = index}
            ' The wrapper and its Uid carry the same position, and SortedAlignmentUidDictionary is
            ' keyed by that number.
            w.Uid.IndexInPP = index
            ' Adding to the inner Items list skips ObservableCollection's CollectionChanged event,
            ' so no notice is raised for each command.
            Items.Add(w)
            Sort(w)
        Next
        ' This runs only after every command is filed, because a reference may name a command that
        ' stands later in the routine.
        FindBrokenReferences()
        ReadResult = ENUM_MESSPROGRAMME_EINLESEN.ERFOLGREICH
    End Sub

    ''' <summary>
    ''' One wrapper can land in several lists at once, for example a feature that is also ESF.
    ''' </summary>
    Private Sub Sort(w As ClsCommandWrapper)
        Dim cmd As PCDLRN.Command = w.Cmd
        ' Commands with an empty ID stay out of the ID lookup and the duplicate check.
        If Not String.IsNullOrEmpty(w.ID) Then
            Dim key As String = w.ID.ToUpper
            Dim first As ClsCommandWrapper = Nothing
            ' The first command keeps its key. For three features "F1", "f1" and "F1", the first
            ' and second are listed as duplicates on the second, and the Contains check means only
            ' the third is added next. A same-ID pair in which either command is not a feature is
            ' not recorded.
            If Not CommandIdDictionary.TryGetValue(key, first) Then
                CommandIdDictionary.Add(key, w)
            ElseIf cmd.IsFeature AndAlso first.Cmd.IsFeature Then
                If Not DuplicateFeaturesList.Contains(first) Then DuplicateFeaturesList.Add(first)
                DuplicateFeaturesList.Add(w)
            End If
        End If
        If cmd.IsFeature Then FeatureListWrapped.Add(w)
        If cmd.IsDimension Then DimensionListWrapped.Add(w)
        ' Add throws on a repeated key, but IndexInPP grows by one per command, so keys cannot
        ' repeat within one reading.
        If cmd.IsAlignment Then SortedAlignmentUidDictionary.Add(w.IndexInPP, w.Uid)
        If w.IsESF Then ESFFeatureListWrapped.Add(w)
        If CInt(cmd.Type) = 72 Then LabelListWrapped.Add(w)
        If cmd.Type = PCDLRN.OBTYPE.WORKPLANE Then WorkplaneListWrapped.Add(w)
        If cmd.IsComment Then
            CommentListWrapped.Add(w)
            ' Fides comments are the subset of comments whose text contains the indicator string.
            If cmd.CommentCommand.Comment.Contains(Common.ProcessThePPCommands.SharedPattern.SharedStrings.CSVFidesLineIndicator) Then FidesCommentListWrapped.Add(w)
        End If
    End Sub

    ''' <summary>Commands whose relative-measurement reference names no command of the routine.</summary>
    Private Sub FindBrokenReferences()
        For Each w In Items
            Dim ref As String = w.GetText(PCDLRN.ENUM_FIELD_TYPES.REF_ID, 0)
            ' Empty references and those starting with "<" are skipped. The ID is upper-cased like
            ' the keys, so "pln1" finds "PLN1".
            If ref <> "" AndAlso Not ref.StartsWith("<") AndAlso Not CommandIdDictionary.ContainsKey(ref.ToUpper) Then LabelErrorList.Add(w)
        Next
    End Sub

    Public Property WPP As ClsPPWrapper
    Public Property Cmds As PCDLRN.Commands
    Public Property ReadResult As ENUM_MESSPROGRAMME_EINLESEN = ENUM_MESSPROGRAMME_EINLESEN.UNBEKANNT

    ''' <summary>First command per upper-case ID.</summary>
    Public ReadOnly Property CommandIdDictionary As New Dictionary(Of String, ClsCommandWrapper)
    ''' <summary>Alignment commands by their place in the routine.</summary>
    Public ReadOnly Property SortedAlignmentUidDictionary As New SortedDictionary(Of Integer, ClsUID)
    ''' <summary>
    ''' This is the only list that can be replaced, and the constructor does not fill it.
    ''' </summary>
    Public Property AttachCommandsList As New List(Of ClsCommandWrapper)
    Public ReadOnly Property DuplicateFeaturesList As New List(Of ClsCommandWrapper)
    Public ReadOnly Property FeatureListWrapped As New List(Of ClsCommandWrapper)
    Public ReadOnly Property DimensionListWrapped As New List(Of ClsCommandWrapper)
    Public ReadOnly Property CommentListWrapped As New List(Of ClsCommandWrapper)
    Public ReadOnly Property FidesCommentListWrapped As New List(Of ClsCommandWrapper)
    Public ReadOnly Property LabelListWrapped As New List(Of ClsCommandWrapper)
    Public ReadOnly Property ESFFeatureListWrapped As New List(Of ClsCommandWrapper)
    Public ReadOnly Property WorkplaneListWrapped As New List(Of ClsCommandWrapper)
    Public ReadOnly Property LabelErrorList As New List(Of ClsCommandWrapper)

    Public ReadOnly Property HasFeatures As Boolean
        Get
            Return FeatureListWrapped.Count > 0
        End Get
    End Property

End Class
