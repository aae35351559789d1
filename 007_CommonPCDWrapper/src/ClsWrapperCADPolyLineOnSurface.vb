' Wraps a PCDLRN polyline-on-surface COM object as an observable collection of point wrappers so
' WPF views can bind to its points, while the interface members are forwarded to the wrapped
' object. Both the constructor and CreateAsync set the wrapped object, derive the ID "PL_n", build
' WCadPoints from the COM CadPoints, copy those wrappers into Items, look up the localization
' resource and build a ListCollectionView over WCadPoints, in that order. The write command runs
' on a worker task, finds the current command through GetCurrentCommand, GetPartProgramm and
' Application, then writes two nested groups holding the points.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Threading
Imports System.Threading.Tasks
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Input
Imports Common.Helper.nRelayCommand
Imports Common.Localization.CSVConverterView.ViewModel


Public Class ClsWrapperCADPolyLineOnSurface
    Inherits ObservableCollection(Of ClsWrapperCadPointOnSurface)
    Implements PCDLRN.CadPolyLineOnSurface, INotifyPropertyChanged

    ''' <summary>
    ''' Prefix for the captions of message boxes and the trace line, combined with the method name
    ''' in each MethodeName.
    ''' </summary>
    Private Const ConstClassName As String = "ClsWrapperCADPolyLineOnSurface"

    ''' <summary>
    ''' Set only as the last step of construction, so it stays Nothing if an earlier step failed.
    ''' </summary>
    Private _LCV_CADPoints As ListCollectionView

    Public ReadOnly Property LCV_CADPoints As ListCollectionView
        Get
            Return _LCV_CADPoints
        End Get
    End Property

    Private _Localize As LocalizeCSV
    ''' <summary>
    ''' Raises PropertyChanged because the resource is assigned after bindings may already have read
    ''' this property.
    ''' </summary>
    Public Property Localize As LocalizeCSV
        Get
            Return _Localize
        End Get
        Set(ByVal value As LocalizeCSV)
            _Localize = value
            OnPropertyChanged(NameOf(Localize))
        End Set
    End Property

    ''' <summary>
    ''' Used by CreateAsync; CadPolyLineOnSurface is still Nothing here, so every forwarded member
    ''' throws until it is set.
    ''' </summary>
    Public Sub New()
        SelectedItems = New ObservableCollection(Of ClsWrapperCadPointOnSurface)
    End Sub


    ''' <summary>
    ''' _I becomes the ID suffix and is passed on to the point wrappers; for _I = 3 the ID is
    ''' "PL_3". Exceptions are shown rather than rethrown, so the caller can receive a partly built
    ''' object.
    ''' </summary>
    Public Sub New(ByVal _CadPolyLineOnSurface As PCDLRN.CadPolyLineOnSurface, ByVal _I As Integer)
        SelectedItems = New ObservableCollection(Of ClsWrapperCadPointOnSurface)
        Try
            Dim MethodeName As String = $"{ConstClassName} - Sub New(PL_{_I})"
            Dim total = Stopwatch.StartNew() ' Gesamtzeit

            ' Must come first, because CadPoints below reads through this object.
            Me.CadPolyLineOnSurface = _CadPolyLineOnSurface

            ' ID für die WrapperList setzen
            Me.ID = $"PL_{_I}"

            ' CADPoints holen
            Dim tPoints = Stopwatch.StartNew()
            ' Timed on its own to separate the COM access from the wrapping cost in the trace
            ' output.
            Dim cadPoints = Me.CadPoints
            tPoints.Stop()

            ' WrapperCadPoints initialisieren (jetzt kommt der Indexparameter mit)
            Dim tWrap = Stopwatch.StartNew()
            Me.WCadPoints = New ClsWrapperCadPointsOnSurface(cadPoints, Me.ID, _I)
            tWrap.Stop()

            ' -> Items explizit filllen (erzeugt CollectionChanged mit einzelnen NewItems)
            Dim tAdd = Stopwatch.StartNew()
            ' Items is the underlying list of Collection(Of T), so adding to it bypasses
            ' ObservableCollection's InsertItem and raises no CollectionChanged per item;
            ' afterwards this collection holds the same elements as WCadPoints.
            Dim items = Me.Items
            For Each wp In Me.WCadPoints
                items.Add(wp)
            Next
            tAdd.Stop()

            ' Localize setzen
            Localize = TryCast(System.Windows.Application.Current.TryFindResource("AppLocalize"), LocalizeCSV)

            ' The view wraps WCadPoints, not this collection, so sorting or filtering the view
            ' leaves the order of Items unchanged.
            _LCV_CADPoints = New ListCollectionView(WCadPoints)

            total.Stop()
            Trace.WriteLine($"{MethodeName} - Points={items.Count}, CadPoints(COM)={tPoints.ElapsedMilliseconds} ms, WrapPoints={tWrap.ElapsedMilliseconds} ms, LocalAdd={tAdd.ElapsedMilliseconds} ms, Total={total.ElapsedMilliseconds} ms")

        Catch ex As Exception
            MessageBox.Show(ex.Message, NameOf(ClsWrapperCADPolyLinesOnSurface), MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub


    ''' <summary>
    ''' Every Implements member below reads or writes through this object.
    ''' </summary>
    Public Property CadPolyLineOnSurface As PCDLRN.CadPolyLineOnSurface


#Region "Properties full defined"

    Public Property WCadPoints As ClsWrapperCadPointsOnSurface

    Public Property ID As String

    Public Property Index As Integer

    ''' <summary>
    ''' Its setter raises no PropertyChanged, so bindings keep whichever instance they first read.
    ''' </summary>
    Private _SelectedItems As ObservableCollection(Of ClsWrapperCadPointOnSurface)
    ''' <summary>
    ''' Aktuell selektiere Punkte in der List
    ''' </summary>
    Public Property SelectedItems() As ObservableCollection(Of ClsWrapperCadPointOnSurface)
        Get
            Return _SelectedItems
        End Get
        Set(ByVal value As ObservableCollection(Of ClsWrapperCadPointOnSurface))
            _SelectedItems = value

        End Set
    End Property

    ''' <summary>
    ''' Notifies so a bound sort indicator follows changes.
    ''' </summary>
    Private _SortDirectionD1 As ListSortDirection
    Public Property SortDirectionD1 As ListSortDirection
        Get
            Return _SortDirectionD1
        End Get
        Set(ByVal value As ListSortDirection)
            _SortDirectionD1 = value
            OnPropertyChanged(NameOf(SortDirectionD1))
        End Set
    End Property

#End Region
    Public ReadOnly Property Application As PCDLRN.Application _
        Implements PCDLRN.CadPolyLineOnSurface.Application
        Get
            Return CadPolyLineOnSurface.Application
        End Get
    End Property

    Public ReadOnly Property CadPoints As PCDLRN.CadPointsOnSurface _
        Implements PCDLRN.CadPolyLineOnSurface.CadPoints
        Get
            Return CadPolyLineOnSurface.CadPoints
        End Get
    End Property

    ''' <summary>
    ''' Reads and writes go straight to the COM object; no value is cached here.
    ''' </summary>
    Public Property Closed As Boolean _
        Implements PCDLRN.CadPolyLineOnSurface.Closed
        Get
            Return CadPolyLineOnSurface.Closed
        End Get
        Set(value As Boolean)
            CadPolyLineOnSurface.Closed = value
        End Set
    End Property

    Public ReadOnly Property Parent As PCDLRN.CadPolyLinesOnSurface _
        Implements PCDLRN.CadPolyLineOnSurface.Parent
        Get
            Return CadPolyLineOnSurface.Parent
        End Get
    End Property


    ''' <summary>
    ''' Casts Application to IApplication and throws for a missing application or active part
    ''' program; the catch shows the message and the function returns Nothing instead.
    ''' </summary>
    Private Function GetPartProgramm() As PCDLRN.PartProgram
        Dim MethodeName As String = $"{ConstClassName} - {NameOf(GetPartProgramm)}"
        GetPartProgramm = Nothing
        Try
            ' PartProgramm holen
            Dim PCD = CType(Application, PCDLRN.IApplication)
            If PCD Is Nothing Then Throw New Exception($"{NameOf(PCD)} Is Nothing")
            Dim Pp As PCDLRN.PartProgram = PCD.ActivePartProgram
            If Pp Is Nothing Then Throw New Exception($"{NameOf(Pp)} Is Nothing")
            GetPartProgramm = Pp
        Catch ex As Exception
            MessageBox.Show(ex.Message, MethodeName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Function

    ''' <summary>
    ''' Returns Nothing when no part program was found, so the caller must check for Nothing.
    ''' </summary>
    Private Function GetCurrentCommand() As PCDLRN.Command
        Dim MethodeName As String = $"{ConstClassName} - {NameOf(GetCurrentCommand)}"
        GetCurrentCommand = Nothing
        Try
            '// Grundsätzliche Variablen
            Dim PP As PCDLRN.PartProgram = GetPartProgramm()
            If PP Is Nothing Then
                Return Nothing
            End If

            '// aktuellen Befehl holen
            GetCurrentCommand = PP.Commands.CurrentCommand

        Catch ex As Exception
            MessageBox.Show(ex.Message, MethodeName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Function


    Public Overrides Function ToString() As String
        ' Count comes from the COM point list on each call, not from this collection.
        Return $"Name={ID} Count={CadPoints.Count} Closed={Closed}"
    End Function

#Region "INotify Property"
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Protected Sub OnPropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

#End Region

#Region "MVVM Commands Implement"


    ''' <summary>
    ''' The command is created on first access and the same instance is returned afterwards;
    ''' CanExecute is always True.
    ''' </summary>
    Public ReadOnly Property Command_WriteCadPolyLineOnSurface() As RelayCommand
        Get
            If _Command_WriteCadPolyLineOnSurface Is Nothing Then
                _Command_WriteCadPolyLineOnSurface = New RelayCommand(
                Async Sub(obj)

                    '--> Warten als Task/Thread starten, dann übergeordnete Methode beenden
                    Dim methodeName As String = $"{ConstClassName} - {NameOf(Command_WriteCadPolyLineOnSurface)}"
                    ' Captured before the await so the cursor can be reset on the same window in
                    ' Finally.
                    Dim win As Window = System.Windows.Application.Current.MainWindow
                    Try
                        win.Cursor = Cursors.Wait
                        ' Exceptions thrown inside WriteCadPolyLineOnSurface surface at this Await
                        ' and are shown by the catch below.
                        Await Task.Run(AddressOf WriteCadPolyLineOnSurface)
                    Catch ex As Exception
                        MessageBox.Show(ex.Message, methodeName, MessageBoxButton.OK, MessageBoxImage.Warning)
                    Finally
                        win.Cursor = Cursors.Arrow
                    End Try

                End Sub,
                Function() True)
            End If
            Return _Command_WriteCadPolyLineOnSurface
        End Get
    End Property
    Private _Command_WriteCadPolyLineOnSurface As RelayCommand

    ''' <summary>
    ''' Writes an outer group, then an inner group at the command position returned by the outer
    ''' one, so the inner group is nested; for ID "PL_3" the labels are "PL_3_CadPolyLinesOnSurface"
    ''' and "PL_3".
    ''' </summary>
    Private Sub WriteCadPolyLineOnSurface()
        '--> Grundsätzliche Variablen
        Dim curCmd As PCDLRN.Command = GetCurrentCommand()
        If curCmd Is Nothing Then
            ' Throws so the awaiting command shows the failure instead of writing groups at an
            ' undefined position.
            Throw New ArgumentNullException(NameOf(curCmd))
        End If
        ' This ClsUID instance keeps the outer group so it can be closed last.
        Dim uid As New ClsUID(curCmd)

        Dim GrpLabel As String = $"{ID}_CadPolyLinesOnSurface"
        curCmd = uid.CreateAndWriteGroupToPCD(curCmd, GrpLabel)

        Dim uid_PolyLineOnSurface As New ClsUID(curCmd)
        GrpLabel = ID
        curCmd = uid_PolyLineOnSurface.CreateAndWriteGroupToPCD(curCmd, GrpLabel)

        '--> Punkte in die Gruppe schreiben
        For Each wItem As ClsWrapperCadPointOnSurface In Me.WCadPoints
            ' Each point is written at the current command position inside the inner group under
            ' its own ID.
            wItem.VP.SchreibeVektorpunkt(curCmd, wItem.ID)
        Next

        ' PCD Ansicht auf die geschriebene Gruppe fixieren
        curCmd = uid_PolyLineOnSurface.Group.CloseGroupAndPositionCursonBehindEndGroupCommand
        uid.Group.CloseGroupAndPositionCursonBehindEndGroupCommand()
    End Sub

    Public ReadOnly Property Command_Sorting As RelayCommand
        Get
            If _Command_Sorting Is Nothing Then
                _Command_Sorting = New RelayCommand(
                Sub(obj)
                    Dim methodeName As String = $"{ConstClassName} - {NameOf(Command_Sorting)}"
                End Sub,
                Function() True)
            End If
            Return _Command_Sorting
        End Get
    End Property
    Protected _Command_Sorting As RelayCommand


    ''' <summary>
    ''' Sets IsSelected on each element of this collection; SelectedItems itself is not changed.
    ''' CanExecute is False for an empty collection.
    ''' </summary>
    Public ReadOnly Property Command_SelectAll As RelayCommand
        Get
            If _Command_SelectAll Is Nothing Then
                _Command_SelectAll = New RelayCommand(
                Sub(obj)
                    Dim methodeName As String = $"{ConstClassName} - {NameOf(Command_SelectAll)}"
                    Try

                        For Each item As ClsWrapperCadPointOnSurface In Me
                            item.IsSelected = True
                        Next

                    Catch ex As Exception
                        MessageBox.Show(ex.Message, methodeName, MessageBoxButton.OK, MessageBoxImage.Warning)
                    End Try

                End Sub,
                              Function() Me.Count > 0)
            End If
            Return _Command_SelectAll
        End Get
    End Property
    Private _Command_SelectAll As RelayCommand


    ''' <summary>
    ''' Clears IsSelected on each element; CanExecute is False for an empty collection, as for
    ''' Command_SelectAll.
    ''' </summary>
    Public ReadOnly Property Command_UnSelectAll As RelayCommand
        Get
            If _Command_UnSelectAll Is Nothing Then
                _Command_UnSelectAll = New RelayCommand(
                Sub(obj)
                    Dim methodeName As String = $"{ConstClassName} - {NameOf(Command_UnSelectAll)}"
                    Try

                        For Each item As ClsWrapperCadPointOnSurface In Me
                            item.IsSelected = False
                        Next

                    Catch ex As Exception
                        MessageBox.Show(ex.Message, methodeName, MessageBoxButton.OK, MessageBoxImage.Warning)
                    End Try

                End Sub,
                              Function() Me.Count > 0)
            End If
            Return _Command_UnSelectAll
        End Get
    End Property
    Private _Command_UnSelectAll As RelayCommand

#End Region

#Region "Async factories"

    ''' <summary>
    ''' Performs the same steps as the constructor but builds the point wrappers asynchronously with
    ''' the cancellation token. Unlike the constructor, an exception is shown and then rethrown, so
    ''' the returned task faults instead of yielding a partial object.
    ''' </summary>
    Public Shared Async Function CreateAsync(
    ByVal _CadPolyLineOnSurface As PCDLRN.CadPolyLineOnSurface,
    ByVal _I As Integer,
    Optional ByVal cancellationToken As CancellationToken = Nothing) As System.Threading.Tasks.Task(Of ClsWrapperCADPolyLineOnSurface)

        Dim MethodeName As String = String.Format("{0} - {1}", ConstClassName, NameOf(CreateAsync))

        Try
            Dim wp = New ClsWrapperCADPolyLineOnSurface
            '-----------------------------------------------------------------------------------------
            '                               CADPolyLine On Surface
            '-----------------------------------------------------------------------------------------
            ' Methoden in ein WrapperCadPoint übernehmen
            wp.CadPolyLineOnSurface = _CadPolyLineOnSurface

            '-----------------------------------------------------------------------------------------
            '                               CADPolyLinesOnSurface
            '-----------------------------------------------------------------------------------------
            wp.ID = String.Format("PL_{0}", _I)

            '-----------------------------------------------------------------------------------------
            '                               CADPoint(s)OnSurface
            '-----------------------------------------------------------------------------------------
            wp.WCadPoints = Await ClsWrapperCadPointsOnSurface.CreateAsync(
                            wp.CadPoints,
                            wp.ID,
                            _I,
                            cancellationToken)

            ' Items direkt füllen, wie im Konstruktor; die Instanz ist hier noch nicht herausgegeben.
            For Each pt In wp.WCadPoints
                ' Adding through Items raises no CollectionChanged; no observer can be attached
                ' yet because the instance has not been returned.
                wp.Items.Add(pt)
            Next


            ' Localize setzen
            wp.Localize = TryCast(System.Windows.Application.Current.TryFindResource("AppLocalize"), LocalizeCSV)
            ' Built last, after WCadPoints holds its points, as in the constructor.
            wp._LCV_CADPoints = New ListCollectionView(wp.WCadPoints)

            Return wp
        Catch ex As Exception
            MessageBox.Show(ex.Message, MethodeName, MessageBoxButton.OK, MessageBoxImage.Warning)
            Throw
        End Try
    End Function

#End Region
End Class
