' Wraps each part program of a PCDLRN application in a ClsPPWrapper. The wrappers are held both in
' this observable collection and in WrappedPPList, and the merged command list is exposed through
' two ListCollectionViews for WPF binding. The public constructor wraps programs synchronously by
' index, while CreateAsync runs InitAsync. InitAsync wraps the active program first, fills the
' shared AttachedPPDictionary from its commands, then wraps the other programs and flags those
' found in that dictionary as attached, before building the views. FindFeatureByID, IsGoodToExport
' and BrowseForAlignmentID walk the wrappers in collection order. The IPartPrograms members
' forward to PartPrograms, which only the public constructor assigns.
Option Explicit On
Option Strict On

Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Threading
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Threading
Imports Common.BasisKlassen
Imports Common.Localization.ClsLocalization
Imports PCDLRN

Public Class ClsPPsWrapper

    Inherits ObservableCollection(Of ClsPPWrapper)
    Implements INotifyPropertyChanged
    Implements PCDLRN.IPartPrograms

#Region "Const for class"

    ''' <summary>
    ''' Prefix for the captions of the warning message boxes and for the trace output, so each
    ''' message names its class and method.
    ''' </summary>
    Private Const ConstClassName As String = "ClsPPsWrapper"

#End Region 'Const for class

#Region "Variables"
    Private ReadOnly IsCreateWrappedCommands As Boolean
    Private AsyncWorker As BackgroundWorker

#End Region 'Variables

#Region "Properties"

    Private _WPPs As ClsPPsWrapper
    Public Property WPPs As ClsPPsWrapper
        Get
            Return _WPPs
        End Get
        Set(value As ClsPPsWrapper)
            _WPPs = value
        End Set
    End Property


#End Region 'Properties

#Region "Private Shared Property"
    ''' <summary>
    ''' Maps an upper-cased identifier, read from commands of the active program, to its attach
    ''' info. It is Shared, so it belongs to the class rather than to one wrapper set. It stays
    ''' Nothing until the private constructor runs with True, and InitAsync checks for Nothing
    ''' before reading it.
    ''' </summary>
    Private Shared AttachedPPDictionary As Dictionary(Of String, ClsAttachInfo)
#End Region ' Private Shared Property

    ''' <summary>
    ''' Konstruktor
    ''' </summary>
    ''' <param name="_Application"></param>
    ''' <remarks></remarks>
    Public Sub New(ByRef _Application As PCDLRN.Application)
        ' Used as the caption of the warning box if wrapping fails.
        Dim StrFuncName As String = $"{ConstClassName} - Sub New(ByRef _Application As PCDLRN.MyApplication)"

        Try
            ' Stored so that Count, Add, _Item and ActiveWrappedPP can reach the live PCDLRN
            ' collection.
            PartPrograms = _Application.PartPrograms
            Dim countPPPartPrograms As Integer = PartPrograms.Count
            ' wenn alle Mp geschlossen sind.
            For i = 1 To countPPPartPrograms
                Dim Pp As PartProgram

                ' Every program gets a wrapper through the synchronous constructor, with no
                ' special handling of the active program and no attach lookup, since this path
                ' never creates AttachedPPDictionary.
                Pp = _Application.PartPrograms.Item(i)
                Dim WPP As ClsPPWrapper
                WPP = New ClsPPWrapper(Pp, Me)
                If WrappedPPList Is Nothing Then WrappedPPList = New List(Of ClsPPWrapper)

                ' Each wrapper goes into both lists: WrappedPPList serves the lookups, and the
                ' collection itself raises change notifications for bound views.
                Me.WrappedPPList.Add(WPP)
                Me.Add(WPP)

            Next

        Catch ex As Exception
            ' An exception leaves the wrappers added so far in place and only shows a warning; the
            ' constructor still completes.
            MessageBox.Show(ex.Message, StrFuncName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

    End Sub

    Private Sub New(_IsCreateWrappedCommands As Boolean)
        ' With True the shared dictionary is replaced by a new empty one, which affects every
        ' instance. With False the dictionary keeps whatever an earlier instance left in it.
        IsCreateWrappedCommands = _IsCreateWrappedCommands
        If _IsCreateWrappedCommands Then
            AttachedPPDictionary = New Dictionary(Of String, ClsAttachInfo)
        End If

    End Sub

    ''' <summary>
    '''  Asynchrone Factory – wird vom ViewModel aufgerufen.
    ''' </summary>
    ''' <param name="isCreateWrappedCommands"></param>
    ''' <param name="partPrograms">Vom UI‑Thread geholtes ActivePP‑Objekt</param>
    ''' <param name="progress"></param>
    ''' <param name="ct"></param>
    ''' <returns></returns>
    Public Shared Async Function CreateAsync(isCreateWrappedCommands As Boolean, partPrograms As IPartPrograms, progress As IProgress(Of ClsStatusBarInfo), ct As CancellationToken) As Task(Of ClsPPsWrapper)
        ' The private constructor prepares the shared attach dictionary before InitAsync reads and
        ' fills it.
        Dim loader As New ClsPPsWrapper(isCreateWrappedCommands)
        Dim ok = Await loader.InitAsync(partPrograms, isCreateWrappedCommands, progress, ct)
        ' Callers receive Nothing both on cancellation and on any failure, so they must test the
        ' result before using it.
        If Not ok Then
            Return Nothing
        End If
        Return loader
    End Function

    ''' <summary>
    ''' Private Hilfs‑Methode – identisch zu deiner alten Init,
    '''
    ''' </summary>
    ''' <param name="partProgs"></param>
    ''' <param name="isCreateWrappedCommands"></param>
    ''' <param name="progress"></param>
    ''' <param name="ct"></param>
    ''' <returns></returns>
    Private Async Function InitAsync(partProgs As IPartPrograms, isCreateWrappedCommands As Boolean, progress As IProgress(Of ClsStatusBarInfo), ct As CancellationToken) As Task(Of Boolean)

        Dim StrFuncName = $"{ConstClassName} - {NameOf(InitAsync)}"

        Try
            partProgs = CType(partProgs, PartPrograms)
            WrappedPPList = New List(Of ClsPPWrapper)
            ' Empty when there is no active program. The null-conditional access keeps this line
            ' from throwing in that case.
            Dim ActivePPFullName As String = partProgs.Parent.ActivePartProgram?.FullName

            ' The active program is wrapped before all others, so its entries are in
            ' AttachedPPDictionary by the time the other programs are matched against it in the
            ' loop below.
            If Not partProgs.Parent.ActivePartProgram Is Nothing Then
                ct.ThrowIfCancellationRequested()
                Dim activePPWrapper = ClsPPWrapper.CreateAsync(Me, isCreateWrappedCommands, partProgs.Parent.ActivePartProgram, progress, ct)
                Dim ActivePP As ClsPPWrapper = Await activePPWrapper
                ' Nothing from the child factory ends the whole load with False. A pending
                ' cancellation instead throws and is caught below, which also returns False.
                If ActivePP Is Nothing OrElse ct.IsCancellationRequested Then
                    ct.ThrowIfCancellationRequested()
                    Return False
                End If
                ' Sets the backing field directly, so the ActiveWrappedPP getter returns this
                ' wrapper without a name lookup.
                _ActiveWrappedPP = ActivePP
                WrappedPPList.Add(ActivePP)
                Me.Add(ActivePP)
                If isCreateWrappedCommands Then
                    ' Optimierte LINQ-Abfrage
                    Dim directives = ActiveWrappedPP.WrappedCommands _
                        .Where(Function(x) x.Type = CType(22, OBTYPE)).ToList()
                    ActiveWrappedPP.WrappedCommands.AttachCommandsList = directives

                    ' Verbesserte foreach-Schleife
                    For Each item As ClsCommandWrapper In ActiveWrappedPP.WrappedCommands.AttachCommandsList
                        Dim item1 = item.GetText(CType(152, ENUM_FIELD_TYPES), 0)
                        Dim Desc As String = item.GetText(CType(2, ENUM_FIELD_TYPES), 0)
                        Dim Ident As String = item.GetText(CType(152, ENUM_FIELD_TYPES), 0)
                        ' The key is upper-cased, so matching against program names below ignores
                        ' case. A repeated identifier makes Dictionary.Add throw an
                        ' ArgumentException, which the general handler shows in a message box
                        ' before returning False.
                        AttachedPPDictionary.Add(Ident.ToUpper, New ClsAttachInfo(Desc, item, ActivePPFullName))
                    Next
                End If

            End If

            'Alle Messprogramme abarbeiten ohne das aktive.
            Dim ContPPPartPrograms As Integer = partProgs.Count

            For i = 1 To ContPPPartPrograms
                ct.ThrowIfCancellationRequested()
                Dim _Pp As PartProgram
                _Pp = partProgs.Item(i)
                ' String.Equals is an ordinal, case-sensitive comparison, so only the program with
                ' exactly the active full name is skipped. With no active program the name is
                ' Nothing, and a program is skipped only if its FullName is Nothing too.
                If Not String.Equals(_Pp.FullName, ActivePPFullName) Then
                    Dim childPPWrapper = ClsPPWrapper.CreateAsync(Me, isCreateWrappedCommands, _Pp, progress, ct)
                    Dim _NewPP As ClsPPWrapper = Await childPPWrapper
                    If _NewPP Is Nothing OrElse ct.IsCancellationRequested Then
                        ct.ThrowIfCancellationRequested()
                        Return False
                    End If
                    WrappedPPList.Add(_NewPP)
                    Me.Add(_NewPP)
                    ' Example: if the active program yielded the identifier "partb", the key is
                    ' "PARTB". A program whose FullName is "PartB" upper-cases to the same key, so
                    ' it is flagged attached and receives that ClsAttachInfo.
                    If AttachedPPDictionary IsNot Nothing AndAlso AttachedPPDictionary.ContainsKey(_NewPP.FullName.ToUpper) Then
                        _NewPP.IsAttached = True
                        _NewPP.AttachInfo = AttachedPPDictionary.Item(_NewPP.FullName.ToUpper)
                    End If
                End If
            Next

            Dim sw As New Stopwatch()
            Dim swLocal As New Stopwatch()

            sw.Start()

            swLocal.Restart()
            ' Flattens the commands in WrappedPPList order: the active program's commands first,
            ' then the others in PCDLRN index order. Wrappers without a command list are skipped,
            ' so this never fails on them.
            AllWrappedCommands = New ObservableCollection(Of ClsCommandWrapper)(WrappedPPList.Where(Function(WPP) WPP.WrappedCommands IsNot Nothing).SelectMany(Function(WPP) WPP.WrappedCommands))
            swLocal.Stop()
            Dim tmsAllCmds As Long = swLocal.ElapsedMilliseconds
            Dim cntAllCmds As Integer = If(AllWrappedCommands?.Count, 0)

            swLocal.Restart()
            ' The flat view and the grouped view below are two separate views over the same
            ' collection, so sorting or filtering one does not change the other.
            LCVWrappedCommands = New ListCollectionView(AllWrappedCommands)
            swLocal.Stop()
            Dim tmsLCVCmds As Long = swLocal.ElapsedMilliseconds

            swLocal.Restart()
            Dim lcvGroupedByMR As New ListCollectionView(AllWrappedCommands)
            swLocal.Stop()
            Dim tmsCreateLCV As Long = swLocal.ElapsedMilliseconds

            ' Warm‑Up: einmal linear durchlaufen (populates WPPNameCache)
            swLocal.Restart()
            ' Reading WPPName once for each command fills the name cache before grouping, when the
            ' group description evaluates that property for every item.
            For Each cmd As ClsCommandWrapper In AllWrappedCommands
                ' Zugriff auf das Property, damit der Cache gefüllt wird
                Dim warm = cmd.WPPName
            Next
            swLocal.Stop()
            Dim tmsWarmString = swLocal.ElapsedMilliseconds

            swLocal.Restart()
            ' Each distinct WPPName becomes one group, which gives one group per program.
            lcvGroupedByMR.GroupDescriptions.Add(New PropertyGroupDescription("WPPName"))
            swLocal.Stop()
            Dim tmsGroupDescriptions = swLocal.ElapsedMilliseconds

            swLocal.Restart()
            ' The property is assigned only after the grouping is set up. Its setter raises
            ' PropertyChanged, so bound controls receive the finished grouped view in one step.
            LCVWrappedCommandsGroupedByMR = lcvGroupedByMR
            swLocal.Stop()

            Dim tmsSetProperty = swLocal.ElapsedMilliseconds

            ' Adds up the four steps of the grouped view for the trace line; the flat view time is
            ' reported separately.
            Dim tmsSumLCVCmds As Long = tmsCreateLCV + tmsWarmString + tmsGroupDescriptions + tmsSetProperty

            swLocal.Restart()
            ' Searches this collection by exact full name. The result is Nothing when there is no
            ' active program, and SingleOrDefault throws if two wrappers share that name.
            ActiveMessprogrammWrapper = Me.Where(Function(x) String.Equals(x.FullName, ActivePPFullName)).SingleOrDefault
            swLocal.Stop()
            Dim tmsActiveWPP As Long = swLocal.ElapsedMilliseconds

            sw.Stop()

            ' Writes the measured times to the trace listeners; nothing here depends on the
            ' values.
            Trace.WriteLine("───────────────────────────────────────────────────────────────────────────")
            Trace.WriteLine($"{StrFuncName} - InitAsync Finalize-Block:")
            Trace.WriteLine($"  AllWrappedCommands (Flatten):                {tmsAllCmds,6} ms  (Count={cntAllCmds})")
            Trace.WriteLine($"  LCVWrappedCommands (Flat ListCollectionView):{tmsLCVCmds,6} ms")
            Trace.WriteLine($"  LCVWrappedCommandsGroupedByMR (mit Group):   {tmsSumLCVCmds,6} ms")
            Trace.WriteLine($"    ├─ ctor ListCollectionView:                {tmsCreateLCV,6} ms")
            Trace.WriteLine($"    ├─ WPPName-Cache vorwärmen:                {tmsWarmString,6} ms")
            Trace.WriteLine($"    ├─ GroupDescriptions.Add:                  {tmsGroupDescriptions,6} ms")
            Trace.WriteLine($"    └─ Property setzen (OnPropertyChanged):    {tmsSetProperty,6} ms")
            Trace.WriteLine($"  ActiveMessprogrammWrapper (Linq Where):      {tmsActiveWPP,6} ms")
            Trace.WriteLine($"  TOTAL Finalize-Block:                        {sw.ElapsedMilliseconds,6} ms")
            Trace.WriteLine("───────────────────────────────────────────────────────────────────────────")

            Return True

        Catch ex As OperationCanceledException
            ' Cancel = kein Fehler
            Return False
        Catch ex As Exception
            MessageBox.Show(ex.Message, StrFuncName, MessageBoxButton.OK, MessageBoxImage.Warning)
            Return False
        End Try
    End Function

#Region "ViewModel spezifische Properties"

#Region "INotifyPropertyChanged Members"
    Public Event PropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Only the LCV setters call this. The other property setters change their fields without
    ''' raising a notification.
    ''' </summary>
    Protected Sub OnPropertyChanged(ByVal propertyName As String)

        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))

    End Sub

#End Region ' INotifyPropertyChanged Members

    Private _ActiveWrappedPP As ClsPPWrapper
    Public ReadOnly Property ActiveWrappedPP As ClsPPWrapper
        Get
            ' Returns the cached wrapper if it is set. Otherwise it looks the wrapper up once and
            ' caches it, but only when both WrappedPPList and PartPrograms exist.
            If _ActiveWrappedPP IsNot Nothing Then
                Return _ActiveWrappedPP
            ElseIf WrappedPPList IsNot Nothing AndAlso PartPrograms IsNot Nothing Then

                ' Throws NullReferenceException if PCDLRN reports no active program, because
                ' FullName is read without a null check.
                Dim ActivePPName As String = PartPrograms.Parent.ActivePartProgram.FullName


                ' Matches by case-sensitive full name. The result is Nothing if the active program
                ' was never wrapped, and SingleOrDefault throws on duplicate names.
                _ActiveWrappedPP = WrappedPPList.Where(Function(x) String.Equals(x.FullName, ActivePPName)).SingleOrDefault
                Return _ActiveWrappedPP


            Else
                Return Nothing
            End If

        End Get
    End Property

    Private _WrappedPPList As List(Of ClsPPWrapper)
    Public Property WrappedPPList As List(Of ClsPPWrapper)
        Get
            Return _WrappedPPList
        End Get
        Set(value As List(Of ClsPPWrapper))
            _WrappedPPList = value
        End Set
    End Property

    Private _PartPrograms As PartPrograms
    ''' <summary>
    ''' Set only by the public constructor. After CreateAsync it stays Nothing, which changes what
    ''' Count returns and makes Add fail.
    ''' </summary>
    Public Property PartPrograms As PartPrograms
        Get
            Return _PartPrograms
        End Get
        Set(value As PartPrograms)
            _PartPrograms = value
        End Set
    End Property

    Private _ActiveMessprogrammWrapper As ClsPPWrapper
    Public Property ActiveMessprogrammWrapper As ClsPPWrapper
        Get
            Return _ActiveMessprogrammWrapper
        End Get
        Set(value As ClsPPWrapper)
            _ActiveMessprogrammWrapper = value
        End Set
    End Property


    Private _LCVWrappedCommands As ListCollectionView
    Public Property LCVWrappedCommands As ListCollectionView
        Get
            Return _LCVWrappedCommands
        End Get
        Set(value As ListCollectionView)

            _LCVWrappedCommands = value
            OnPropertyChanged("LCVWrappedCommands")
        End Set
    End Property

    Private _LCVWrappedCommandsGroupedByMR As ListCollectionView
    Public Property LCVWrappedCommandsGroupedByMR As ListCollectionView
        Get
            Return _LCVWrappedCommandsGroupedByMR
        End Get
        Set(value As ListCollectionView)

            _LCVWrappedCommandsGroupedByMR = value
            OnPropertyChanged("LCVWrappedCommandsGroupedByMR")
        End Set
    End Property

    Private _AllWrappedCommands As ObservableCollection(Of ClsCommandWrapper)
    Public Property AllWrappedCommands As ObservableCollection(Of ClsCommandWrapper)
        Get
            Return _AllWrappedCommands
        End Get
        Set(value As ObservableCollection(Of ClsCommandWrapper))
            _AllWrappedCommands = value
        End Set
    End Property

    ''' <summary>
    ''' The default token is CancellationToken.None, which never cancels. A cancelled token stops
    ''' before the next wrapper with OperationCanceledException, which is not caught here.
    ''' </summary>
    Public Sub BrowseForAlignmentID(Optional cancellationToken As CancellationToken = Nothing)
        For Each wpp As ClsPPWrapper In Me
            ' Hier kannst du einen Check einbauen, ob die Task abgebrochen werden soll
            cancellationToken.ThrowIfCancellationRequested()
            wpp.BrowseForAlignmentID(cancellationToken)
        Next

    End Sub


    ''' <summary>
    ''' Returns the first match in collection order; after InitAsync that is the active program
    ''' first. The ID is upper-cased to match the dictionary keys. The result is Nothing when no
    ''' wrapper knows the ID, or when an exception is shown as a warning, for example for a Nothing
    ''' ID.
    ''' </summary>
    Public Function FindFeatureByID(_ID As String) As ClsCommandWrapper
        Dim StrFuncName As String = $"{ConstClassName} - {NameOf(FindFeatureByID)}"
        Dim _retCW As ClsCommandWrapper = Nothing
        Try

            For Each Wpp As ClsPPWrapper In Me
                If Wpp IsNot Nothing Then
                    ' The null-conditional chain skips wrappers without commands or without an ID
                    ' dictionary; TryGetValue leaves _retCW as Nothing on a miss.
                    Wpp.WrappedCommands?.CommandIdDictionary?.TryGetValue(_ID.ToUpper, _retCW)
                End If
                If _retCW IsNot Nothing Then
                    FindFeatureByID = _retCW
                    Exit Function
                End If

            Next

        Catch ex As Exception
            MessageBox.Show(ex.Message, StrFuncName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Function

    ''' <summary>
    ''' True only when no wrapper reports any duplicate features. Example: one duplicate in any
    ''' single program gives a count of 1 and the result False.
    ''' </summary>
    Public Function IsGoodToExport() As Boolean
        Dim StrFuncName As String = $"{ConstClassName} - {NameOf(IsGoodToExport)}"

        Try
            ' Starts as False, so an exception, such as a wrapper whose WrappedCommands is
            ' Nothing, also yields False after the warning.
            IsGoodToExport = False
            Dim NotGoodCW As New List(Of ClsCommandWrapper)

            For Each item As ClsPPWrapper In Me
                If item.WrappedCommands.DuplicateFeaturesList IsNot Nothing Then
                    NotGoodCW.AddRange(item.WrappedCommands.DuplicateFeaturesList)
                End If

            Next

            If NotGoodCW.Count = 0 Then
                IsGoodToExport = True
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, StrFuncName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Function

#End Region 'ViewModel spezifische Properties

#Region "IPartPrograms - Methods"

    Public Sub CloseAll() Implements IPartPrograms.CloseAll
        Throw New NotImplementedException()
    End Sub

    Private Function IPartPrograms_Item(NameorNum As Object) As PartProgram Implements IPartPrograms.Item
        Throw New NotImplementedException()
    End Function

    ''' <summary>
    ''' Only an argument of exactly type ClsPPWrapper is acted on, because the GetType comparison
    ''' rejects subclasses. That program is closed in PCDLRN and dropped from WrappedPPList; it
    ''' stays in this observable collection. Any other argument returns True without doing anything.
    ''' After a shown exception the result is False.
    ''' </summary>
    Public Overloads Function Remove(NameorNum As Object) As Boolean
        Dim StrFuncName As String = $"{ConstClassName} - {NameOf(Remove)}"
        Try

            If NameorNum.GetType Is GetType(ClsPPWrapper) Then
                Dim WPP As ClsPPWrapper = TryCast(NameorNum, ClsPPWrapper)
                WPP.PP.Close()
                WrappedPPList.Remove(WPP)

            End If

            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message, StrFuncName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

    End Function

    Public Function Open(FileName As String, MachineName As String) As PartProgram Implements IPartPrograms.Open
        Throw New NotImplementedException()
    End Function

    ''' <summary>
    ''' Creates the program through the live PCDLRN collection and assumes the new one sits at the
    ''' last index. It throws NullReferenceException when PartPrograms is Nothing, as after
    ''' CreateAsync.
    ''' </summary>
    Public Overloads Function Add(Name As String, Units As UNITTYPE, Machine As String, ProbeFile As String) As PartProgram Implements IPartPrograms.Add
        PartPrograms.Add(Name, Units, Machine, ProbeFile)
        Dim NewPP As PartProgram = PartPrograms.Item(PartPrograms.Count)

        ' The wrapper is built with the one-argument constructor and given its parent afterwards.
        Dim MyNewPP As New ClsPPWrapper(NewPP)
        If WrappedPPList Is Nothing Then WrappedPPList = New List(Of ClsPPWrapper)

        MyNewPP.WParent = Me

        ' The wrapper goes into WrappedPPList only, so this collection, AllWrappedCommands and
        ' both views do not show it until they are rebuilt.
        WrappedPPList.Add(MyNewPP)

        Return NewPP ' PCDLRN.PartProgram

    End Function

    Public Function OpenRoutine(FileName As String, CadFileName As String, MachineName As String) As PartProgram Implements IPartPrograms.OpenRoutine
        Throw New NotImplementedException()
    End Function

    Public Function OpenInspectionPlan(FileName As String, CadFileName As String, PlanFileName As String) As PartProgram Implements IPartPrograms.OpenInspectionPlan
        Throw New NotImplementedException()
    End Function

    Public Function CreateRoutine(FileName As String, CadFileName As String, MachineName As String, ProbeFile As String) As PartProgram Implements IPartPrograms.CreateRoutine
        Throw New NotImplementedException()
    End Function

    Public Function CreateRoutineFromInspectionPlan(FileName As String, CadFileName As String, PlanFileName As String, MachineName As String) As PartProgram Implements IPartPrograms.CreateRoutineFromInspectionPlan
        Throw New NotImplementedException()
    End Function

    Public Function CreateInspectionPlan(FileName As String, CadFileName As String) As PartProgram Implements IPartPrograms.CreateInspectionPlan
        Throw New NotImplementedException()
    End Function

    Public Function CreateInspectionPlanFromPlanXml(FileName As String, CadFileName As String, PlanXmlFile As String) As PartProgram Implements IPartPrograms.CreateInspectionPlanFromPlanXml
        Throw New NotImplementedException()
    End Function

    Public Function OpenEx(FileName As String, MachineName As String, IncludeCAD As Boolean, ByRef out_StatusCode As OpenRoutineStatus) As PartProgram Implements IPartPrograms.OpenEx
        Throw New NotImplementedException()
    End Function

    Public Function OpenRoutineEx(FileName As String, CadFileName As String, MachineName As String, ByRef out_StatusCode As OpenRoutineStatus) As PartProgram Implements IPartPrograms.OpenRoutineEx
        Throw New NotImplementedException()
    End Function

    Public Function GetMiniRoutineInfoList(RoutineFullPath As String) As MiniroutineInfoList Implements IPartPrograms.GetMiniRoutineInfoList
        Throw New NotImplementedException()
    End Function

    Public Function GetMarkedSetInfoList(RoutineFullPath As String) As MarkedSetInfoList Implements IPartPrograms.GetMarkedSetInfoList
        Throw New NotImplementedException()
    End Function

    Public Function _Item(NameorNum As Object) As PartProgram Implements IPartPrograms._Item
        ' Forwards directly to the PCDLRN collection, so name or 1-based index handling is
        ' whatever PCDLRN does.
        Return PartPrograms._Item(NameorNum)
    End Function

    Public ReadOnly Property Count As Integer Implements IPartPrograms.Count
        Get
            ' Without a live PCDLRN collection, as after CreateAsync, this counts the wrappers
            ' held here. Otherwise it returns the count of programs open in PCDLRN, which can
            ' differ from the wrapper count after Add or Remove.
            If PartPrograms Is Nothing Then
                Return MyBase.Count
            Else
                Return PartPrograms.Count
            End If

        End Get
    End Property

    Public ReadOnly Property Application As PCDLRN.Application Implements IPartPrograms.Application
        Get
            Throw New NotImplementedException()
        End Get
    End Property

    Public ReadOnly Property Parent As PCDLRN.Application Implements IPartPrograms.Parent
        Get
            Throw New NotImplementedException()
        End Get
    End Property

    Public Property NewEnum As Object Implements IPartPrograms.NewEnum
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Object)
            Throw New NotImplementedException()
        End Set
    End Property

    Public Function MigrateRoutine(FileName As String, MachineName As String, MigratedWithReportPath As String, MigratedWithoutReportPath As String, ByRef out_StatusCode As OpenRoutineStatus) As Integer Implements IPartPrograms.MigrateRoutine
        Throw New NotImplementedException()
    End Function

    Public Function Add2(Name As String, Units As UNITTYPE, STANDARD As GDTTYPE, Machine As String, ProbeFile As String) As PartProgram Implements IPartPrograms.Add2
        Throw New NotImplementedException()
    End Function

#End Region '/IPartPrograms - Methods

End Class
