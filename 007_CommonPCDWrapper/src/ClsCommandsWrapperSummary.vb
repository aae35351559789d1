' Exposes live counts and status of a ClsCommandsWrapper as read-only, categorized properties for
' a property grid or data binding, without caching any values. The constructor stores the source
' and subscribes to its collection and property change events. Either event raises a single
' PropertyChanged with an empty name, so bound views re-read every property. Each getter queries
' the source on demand, and list counts go through GetListCount, which turns a missing source, a
' Nothing list or a failing accessor into zero.
Imports System.Collections.Specialized
Imports System.ComponentModel

''' <summary>
''' Eigenstaendige, observable Zusammenfassungs-ViewModel-Hilfe fuer ClsCommandsWrapper.
''' Sie haelt KEINE eigene Datenquelle, sondern liest live aus dem uebergebenen Wrapper
''' und berechnet alle Werte on-the-fly. Abonniert jedoch Changed-Events, um UI-Bindings
''' zu aktualisieren.
'''
''' Exposet:
''' - Uebersicht: Gesamtanzahl, Ladezustand, Features vorhanden
''' - Listen: Anzahl der Commands nach Typ (Features, Dimensions, Kommentare, Labels, Attach-Commands, etc.)
''' - Diagnose: Doppelte Features, Label-Fehler
''' </summary>
Public NotInheritable Class ClsCommandsWrapperSummary
    Implements System.ComponentModel.INotifyPropertyChanged

    ''' <summary>
    ''' This is the wrapper that every getter queries. It may be Nothing, in which case each
    ''' property reports its empty default.
    ''' </summary>
    Private ReadOnly _source As ClsCommandsWrapper
    ''' <summary>
    ''' These flags keep AttachSourceHandlers from subscribing the same handler twice, which would
    ''' double every change notification.
    ''' </summary>
    Private _sourceCollectionChangedAttached As Boolean
    Private _sourcePropertyChangedAttached As Boolean

    ''' <summary>
    ''' Subscribing here means the source's event handlers hold a reference to this summary from
    ''' construction on.
    ''' </summary>
    Public Sub New(source As ClsCommandsWrapper)
        _source = source
        AttachSourceHandlers()
    End Sub

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Private Sub AttachSourceHandlers()
        ' With no source there is nothing to observe, and both flags stay False.
        If _source Is Nothing Then Exit Sub

        ' Viewing the source through each interface separately lets collection edits and the
        ' wrapper's own property changes notify independently. Both routes end in RaiseAllChanged.
        Dim collectionChanged As INotifyCollectionChanged = _source
        If collectionChanged IsNot Nothing AndAlso Not _sourceCollectionChangedAttached Then
            AddHandler collectionChanged.CollectionChanged, AddressOf OnSourceCollectionChanged
            _sourceCollectionChangedAttached = True
        End If

        Dim notifyPropertyChanged As INotifyPropertyChanged = _source
        If notifyPropertyChanged IsNot Nothing AndAlso Not _sourcePropertyChangedAttached Then
            AddHandler notifyPropertyChanged.PropertyChanged, AddressOf OnSourcePropertyChanged
            _sourcePropertyChangedAttached = True
        End If
    End Sub

    ''' <summary>
    ''' The event arguments are ignored because any change, of whatever kind, can alter every count,
    ''' so a full refresh is requested.
    ''' </summary>
    Private Sub OnSourceCollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs)
        RaiseAllChanged()
    End Sub

    Private Sub OnSourcePropertyChanged(sender As Object, e As PropertyChangedEventArgs)
        RaiseAllChanged()
    End Sub

    Private Sub RaiseAllChanged()
        ' An empty property name tells INotifyPropertyChanged listeners that all properties
        ' changed. One event therefore refreshes TotalCount, the list counts and the diagnostics
        ' together.
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(String.Empty))
    End Sub

    <CategoryAttribute("Uebersicht")>
    <DisplayNameAttribute("Commands gesamt")>
    <DescriptionAttribute("Anzahl aller eingelesenen Wrapper-Commands im Messprogramm.")>
    Public ReadOnly Property TotalCount As Integer
        Get
            ' Count is read live from the source. For example, a wrapper holding 12 commands
            ' yields 12, and a Nothing source yields 0.
            Return If(_source Is Nothing, 0, _source.Count)
        End Get
    End Property

    <CategoryAttribute("Uebersicht")>
    <DisplayNameAttribute("Hat Features")>
    <DescriptionAttribute("True, wenn das Messprogramm mindestens ein Feature enthaelt.")>
    Public ReadOnly Property HasFeatures As Boolean
        Get
            Return If(_source Is Nothing, False, _source.HasFeatures)
        End Get
    End Property

    <CategoryAttribute("Uebersicht")>
    <DisplayNameAttribute("Lesevorgang")>
    <DescriptionAttribute("Ergebnis des letzten Einlese-/Initialisierungslaufs.")>
    Public ReadOnly Property ReadResult As ENUM_MESSPROGRAMME_EINLESEN
        Get
            ' UNBEKANNT is the fallback when there is no source to ask.
            Return If(_source Is Nothing, ENUM_MESSPROGRAMME_EINLESEN.UNBEKANNT, _source.ReadResult)
        End Get
    End Property

    <CategoryAttribute("Listen")>
    <DisplayNameAttribute("Features")>
    <DescriptionAttribute("Anzahl der Feature-Wrapper.")>
    Public ReadOnly Property FeaturesCount As Integer
        Get
            ' The null-conditional access makes the lambda return Nothing when the source is
            ' missing, and GetListCount turns that into 0.
            Return GetListCount(Of ClsCommandWrapper)(Function() _source?.FeatureListWrapped)
        End Get
    End Property

    <CategoryAttribute("Listen")>
    <DisplayNameAttribute("Dimensions")>
    <DescriptionAttribute("Anzahl der Dimension-Wrapper.")>
    Public ReadOnly Property DimensionsCount As Integer
        Get
            Return GetListCount(Of ClsCommandWrapper)(Function() _source?.DimensionListWrapped)
        End Get
    End Property

    <CategoryAttribute("Listen")>
    <DisplayNameAttribute("Comments")>
    <DescriptionAttribute("Anzahl der Comment-Wrapper.")>
    Public ReadOnly Property CommentsCount As Integer
        Get
            Return GetListCount(Of ClsCommandWrapper)(Function() _source?.CommentListWrapped)
        End Get
    End Property

    <CategoryAttribute("Listen")>
    <DisplayNameAttribute("Fides-Comments")>
    <DescriptionAttribute("Anzahl der Fides-Comment-Wrapper.")>
    Public ReadOnly Property FidesCommentsCount As Integer
        Get
            Return GetListCount(Of ClsCommandWrapper)(Function() _source?.FidesCommentListWrapped)
        End Get
    End Property

    <CategoryAttribute("Listen")>
    <DisplayNameAttribute("Labels")>
    <DescriptionAttribute("Anzahl der Label-Wrapper.")>
    Public ReadOnly Property LabelsCount As Integer
        Get
            Return GetListCount(Of ClsCommandWrapper)(Function() _source?.LabelListWrapped)
        End Get
    End Property

    <CategoryAttribute("Listen")>
    <DisplayNameAttribute("ESF-Features")>
    <DescriptionAttribute("Anzahl der ESF-Feature-Wrapper.")>
    Public ReadOnly Property ESFFeaturesCount As Integer
        Get
            Return GetListCount(Of ClsCommandWrapper)(Function() _source?.ESFFeatureListWrapped)
        End Get
    End Property

    <CategoryAttribute("Listen")>
    <DisplayNameAttribute("Workplanes")>
    <DescriptionAttribute("Anzahl der Workplane-Wrapper.")>
    Public ReadOnly Property WorkplanesCount As Integer
        Get
            Return GetListCount(Of ClsCommandWrapper)(Function() _source?.WorkplaneListWrapped)
        End Get
    End Property

    <CategoryAttribute("Listen")>
    <DisplayNameAttribute("Attach-Commands")>
    <DescriptionAttribute("Anzahl der Attach-Commands (verlinkte Messprogramme).")>
    Public ReadOnly Property AttachCommandsCount As Integer
        Get
            Return GetListCount(Of ClsCommandWrapper)(Function() _source?.AttachCommandsList)
        End Get
    End Property

    <CategoryAttribute("Diagnose")>
    <DisplayNameAttribute("Label-Fehler")>
    <DescriptionAttribute("Anzahl der Commands, deren Label-Verweis nicht aufgeloest werden konnte.")>
    Public ReadOnly Property LabelErrorsCount As Integer
        Get
            ' Diagnostic counts follow the same zero-on-failure rule, so 0 can mean either no
            ' label errors or a list that could not be read.
            Return GetListCount(Of ClsCommandWrapper)(Function() _source?.LabelErrorList)
        End Get
    End Property

    <CategoryAttribute("Diagnose")>
    <DisplayNameAttribute("Doppelte Features")>
    <DescriptionAttribute("Anzahl der als doppelt erkannten Feature-Wrapper.")>
    Public ReadOnly Property DuplicateFeaturesCount As Integer
        Get
            Return GetListCount(Of ClsCommandWrapper)(Function() _source?.DuplicateFeaturesList)
        End Get
    End Property

    ''' <summary>
    ''' Invokes the accessor only when a count is requested and returns the list's Count. A Nothing
    ''' list and any exception thrown while fetching both give 0, so property reads never throw from
    ''' here.
    ''' </summary>
    Private Shared Function GetListCount(Of T)(
    accessor As Func(Of IList(Of T))
) As Integer
        Try
            Dim list = accessor.Invoke()
            Return If(list Is Nothing, 0, list.Count)
        Catch
            Return 0
        End Try
    End Function

    Public Overrides Function ToString() As String
        If _source Is Nothing Then Return "(keine Commands)"
        ' Every placeholder calls its getter again, so the text reflects the source at call time.
        ' For example, a wrapper with 12 commands, of which 5 are features, 4 dimensions and 2
        ' comments, gives "12 Commands (5 F / 4 D / 2 C)".
        Return $"{TotalCount} Commands ({FeaturesCount} F / {DimensionsCount} D / {CommentsCount} C)"
    End Function
End Class
