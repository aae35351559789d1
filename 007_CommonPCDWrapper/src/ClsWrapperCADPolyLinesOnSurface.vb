Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Linq
Imports System.Windows
Imports System.Windows.Data
Imports Common.Math
Imports Common.Math.SOLLETIX
Imports Common.WpfCustomControlLib
Imports GeometRi


Public Class ClsWrapperCADPolyLinesOnSurface
    Inherits ObservableCollection(Of ClsWrapperCADPolyLineOnSurface)
    Implements PCDLRN.CadPolyLinesOnSurface

    Private Const ConstClassName As String = "ClsWrapperCADPolyLinesOnSurface"

    Public Property CadPolyLinesOnSurface As PCDLRN.CadPolyLinesOnSurface

    Private _AllCADPoints As ObservableCollection(Of ClsWrapperCadPointOnSurface)
    Public Property AllCADPoints As ObservableCollection(Of ClsWrapperCadPointOnSurface)
        Get
            Return _AllCADPoints
        End Get
        Set(value As ObservableCollection(Of ClsWrapperCadPointOnSurface))
            If Not Me._AllCADPoints Is value Then
                _AllCADPoints = value
                Call OnPropertyChanged(New PropertyChangedEventArgs(NameOf(AllCADPoints)))
            End If
        End Set
    End Property

    Public Property LCV_AllCADPoints As ListCollectionView
        Get
            Return _LCV_AllCADPoints
        End Get
        Set(value As ListCollectionView)
            If _LCV_AllCADPoints IsNot value Then
                _LCV_AllCADPoints = value
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(LCV_AllCADPoints)))
            End If
        End Set
    End Property
    Private _LCV_AllCADPoints As ListCollectionView

    Private DictionaryOfCircles As Dictionary(Of Double, List(Of ClsWrapperCadPointOnSurface))

    Private _CADCirclesDictionary As BasisKlassen.ObservableDictionary(Of String, ClsCADCircle)
    Public Property CADCirclesDictionary As BasisKlassen.ObservableDictionary(Of String, ClsCADCircle)
        Get
            Return _CADCirclesDictionary
        End Get
        Set(value As BasisKlassen.ObservableDictionary(Of String, ClsCADCircle))
            If Me._CADCirclesDictionary IsNot value Then
                _CADCirclesDictionary = value
                Call OnPropertyChanged(New PropertyChangedEventArgs(NameOf(CADCirclesDictionary)))
            End If
        End Set
    End Property

    Private CAD As PCDLRN.CadModel

    Public Sub New()
        ' Leerer Konstruktor für XAML-Binding
    End Sub

    Public Sub New(ByVal _CadPolyLinesOnSurface As PCDLRN.CadPolyLinesOnSurface, Optional _NumberOfPolyLines As Integer? = Nothing)
        Dim Method As String = String.Format("{0} - Sub New()", ConstClassName)
        Try
            ' Diagnostics für Performance-Messung
            Dim sw As System.Diagnostics.Stopwatch = System.Diagnostics.Stopwatch.StartNew()
            Dim swItem As New System.Diagnostics.Stopwatch()
            Dim swWrap As New System.Diagnostics.Stopwatch()
            Dim swCollect As New System.Diagnostics.Stopwatch()

            Me.DictionaryOfCircles = New Dictionary(Of Double, List(Of ClsWrapperCadPointOnSurface))
            Me.CADCirclesDictionary = New BasisKlassen.ObservableDictionary(Of String, ClsCADCircle)

            Me.CadPolyLinesOnSurface = _CadPolyLinesOnSurface
            ' Kept for FindCADHandle and for building ClsCADCircle instances.
            Me.CAD = _CadPolyLinesOnSurface.Parent

            ' --- PolyLines umwandeln (Items enthält nur die actuellen Polylines, nicht die ihre Anzahl)
            Dim _Value As Integer = Me.Count
            ' An explicit count limits how many COM polylines are wrapped. Otherwise Me.Count,
            ' the shadowed COM count, is used.
            If _NumberOfPolyLines.HasValue Then
                _Value = _NumberOfPolyLines.Value
            End If
            Trace.WriteLine($"{Method} - PolyLine Count = {_Value}")

            ' --- Liste aufbauen und ObservableCollection setzen
            Dim tmpAllCADPoints As New ObservableCollection(Of ClsWrapperCadPointOnSurface)
            ' Adding to Items directly raises no CollectionChanged per polyline. Bindings are
            ' notified once, through the AllCADPoints setter below.
            Dim tmpPolyLines As IList(Of ClsWrapperCADPolyLineOnSurface) = Me.Items

            For i As Integer = 1 To _Value
                swItem.Start()
                ' Me.Item is shadowed and reads the COM collection, whose indices start at 1,
                ' hence the loop from 1 to _Value.
                Dim wPL As PCDLRN.CadPolyLineOnSurface = Me.Item(i)
                swItem.Stop()

                swWrap.Start()
                Dim WCadPl As New ClsWrapperCADPolyLineOnSurface(wPL, i)
                swWrap.Stop()

                swCollect.Start()
                tmpPolyLines.Add(WCadPl)

                Dim pointIndexInPolyline As Integer = 0
                For Each cadpoint As ClsWrapperCadPointOnSurface In WCadPl
                    tmpAllCADPoints.Add(cadpoint)
                    ' Set after Add, so IndexInAllPoints starts at 1. IndexInPolyline starts
                    ' at 0 and restarts for each polyline.
                    cadpoint.IndexInAllPoints = tmpAllCADPoints.Count
                    cadpoint.IndexInPolyline = pointIndexInPolyline
                    ' The back reference lets the neighbour search find adjacent points of the
                    ' same polyline.
                    cadpoint.WCADPolyLineOnSurface = WCadPl
                    pointIndexInPolyline += 1
                Next
                swCollect.Stop()
            Next

            ' --- Property setzen → löst INPC aus (Binding)
            Me.AllCADPoints = tmpAllCADPoints

            ' Erzeuge LCV für die User-Interaktion
            Me.LCV_AllCADPoints = New System.Windows.Data.ListCollectionView(Me.AllCADPoints)

            sw.Stop()
            Trace.WriteLine($"{Method} - AllCADPoints.Count  = {Me.AllCADPoints.Count}")
            Trace.WriteLine($"{Method} - Timing: Item(COM)={swItem.ElapsedMilliseconds} ms, Wrap(PolyLine)={swWrap.ElapsedMilliseconds} ms, Collect={swCollect.ElapsedMilliseconds} ms, Total={sw.ElapsedMilliseconds} ms")
        Catch ex As Exception
            ' After an error the object stays partly built; AllCADPoints and the view may
            ' still be Nothing.
            MessageBox.Show(ex.Message, ConstClassName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

    Public Property EnumCadCollections As PCDLRN.ENUM_CAD_COLLECTIONS

    Public Property FilteredPointsByD1Distance As ObservableCollection(Of ClsWrapperCadPointOnSurface)
        Get
            Return _FilteredPointsByD1Distance
        End Get
        Set(value As ObservableCollection(Of ClsWrapperCadPointOnSurface))
            If Me._FilteredPointsByD1Distance IsNot value Then
                _FilteredPointsByD1Distance = value
                Call OnPropertyChanged(New PropertyChangedEventArgs(NameOf(FilteredPointsByD1Distance)))
            End If
        End Set
    End Property
    Private _FilteredPointsByD1Distance As ObservableCollection(Of ClsWrapperCadPointOnSurface)

    Public Property FilteredPointsByD2Distance As ObservableCollection(Of ClsWrapperCadPointOnSurface)
        Get
            Return _FilteredPointsByD2Distance
        End Get
        Set(value As ObservableCollection(Of ClsWrapperCadPointOnSurface))
            If Me._FilteredPointsByD2Distance IsNot value Then
                _FilteredPointsByD2Distance = value
                Call OnPropertyChanged(New PropertyChangedEventArgs(NameOf(FilteredPointsByD2Distance)))
            End If
        End Set
    End Property
    Private _FilteredPointsByD2Distance As ObservableCollection(Of ClsWrapperCadPointOnSurface)

    Public Property FilteredPointsByPolyLine As ObservableCollection(Of ClsWrapperCadPointOnSurface)
        Get
            Return _FilteredPointsByPolyLine
        End Get
        Set(value As ObservableCollection(Of ClsWrapperCadPointOnSurface))
            If Me._FilteredPointsByPolyLine IsNot value Then
                _FilteredPointsByPolyLine = value
                Call OnPropertyChanged(New PropertyChangedEventArgs(NameOf(FilteredPointsByPolyLine)))
            End If
        End Set
    End Property
    Private _FilteredPointsByPolyLine As ObservableCollection(Of ClsWrapperCadPointOnSurface)

    Public Property GroupedPointsByCadSequence As IEnumerable(Of IGrouping(Of Integer, ClsWrapperCadPointOnSurface))
        Get
            Return _GroupedPointsByCadSequence
        End Get
        Set(value As IEnumerable(Of IGrouping(Of Integer, ClsWrapperCadPointOnSurface)))
            If Me._GroupedPointsByCadSequence IsNot value Then
                _GroupedPointsByCadSequence = value
                Call OnPropertyChanged(New PropertyChangedEventArgs(NameOf(GroupedPointsByCadSequence)))
            End If
        End Set
    End Property
    Private _GroupedPointsByCadSequence As IEnumerable(Of IGrouping(Of Integer, ClsWrapperCadPointOnSurface))

    Public Overrides Function ToString() As String
        Return $"Count={Me.Count}"
    End Function

    ' Neu in ClsWrapperCADPolyLinesOnSurface
    Public Function FilterPointsByDistance(_FilterByDistance As ClsFilterByDistance) As ObservableCollection(Of ClsWrapperCadPointOnSurface)
        Dim Method As String = $"{ConstClassName} - {"FilterPointsByDistance"}"

        Try
            Dim posMax As Double = _FilterByDistance.Pos
            Dim negMax As Double = _FilterByDistance.Neg
            Dim propertyName As String = _FilterByDistance.DistanceProperty.ToString()

            If Me.LCV_AllCADPoints IsNot Nothing Then
                Dim pointsBefore = Me.LCV_AllCADPoints.Count

                Trace.WriteLine($"{Method}: === Filter für {propertyName} ===")
                Trace.WriteLine($"  - Punkte vorher: {pointsBefore}")
                Trace.WriteLine($"  - Filter-Typ: {_FilterByDistance.SelectedDistanceFilter}")
                Trace.WriteLine($"  - Pos: {posMax:F3}, Neg: {negMax:F3}")

                ' Vorherigen Filter merken (falls vorhanden)
                Dim previousFilter = Me.LCV_AllCADPoints.Filter

                ' Property-Value Funktion je nach DistanceProperty
                Dim getValue As Func(Of ClsWrapperCadPointOnSurface, Double)

                ' Any property other than D1 reads D2.
                If _FilterByDistance.DistanceProperty <> ClsFilterByDistance.ENUM_DISTANCE_PROPERTY.D1 Then
                    getValue = Function(p) p.D2
                Else
                    getValue = Function(p) p.D1
                End If

                ' Distanz-Filter erstellen
                Dim distanceFilter As Predicate(Of Object) = Nothing

                ' Distanz-Filter basierend auf ENUM
                Select Case _FilterByDistance.SelectedDistanceFilter
                    Case ENUM_DISTANCE_FILTER.OFF
                        distanceFilter = Nothing

                    Case ENUM_DISTANCE_FILTER.POS
                        distanceFilter = Function(item As Object) As Boolean
                                             Dim p As ClsWrapperCadPointOnSurface = TryCast(item, ClsWrapperCadPointOnSurface)
                                             If p IsNot Nothing Then
                                                 Dim value As Double = getValue(p)
                                                 ' Both bounds are strict and 0 is excluded. With
                                                 ' Pos=5 and Neg=-5, BOTH keeps 3 and -2 and drops 0,
                                                 ' 5 and -5. Neg is expected to be negative.
                                                 Return value > 0 AndAlso value < posMax
                                             End If
                                             Return False
                                         End Function

                    Case ENUM_DISTANCE_FILTER.NEG
                        distanceFilter = Function(item As Object) As Boolean
                                             Dim p As ClsWrapperCadPointOnSurface = TryCast(item, ClsWrapperCadPointOnSurface)
                                             If p IsNot Nothing Then
                                                 Dim value As Double = getValue(p)
                                                 Return value < 0 AndAlso value > negMax
                                             End If
                                             Return False
                                         End Function

                    Case ENUM_DISTANCE_FILTER.BOTH
                        distanceFilter = Function(item As Object) As Boolean
                                             Dim p As ClsWrapperCadPointOnSurface = TryCast(item, ClsWrapperCadPointOnSurface)
                                             If p IsNot Nothing Then
                                                 Dim value As Double = getValue(p)
                                                 Return (value > 0 AndAlso value < posMax) _
                                                OrElse (value < 0 AndAlso value > negMax)
                                             End If
                                             Return False
                                         End Function
                End Select

                ' Filter kombinieren und anwenden
                If distanceFilter Is Nothing Then
                    ' Kein spezifischer Filter angegeben => vorhandenen Filter behalten (falls vorhanden).
                    ' aktuellen Filter nicht verändern
                    Me.LCV_AllCADPoints.Filter = previousFilter
                    Trace.WriteLine($"  - Kein neuer Filter gesetzt")
                ElseIf previousFilter Is Nothing Then
                    ' Kein bestehender Filter => neuen Filter einsetzen.
                    Me.LCV_AllCADPoints.Filter = distanceFilter
                    Trace.WriteLine($"  - Nur {propertyName}-Filter aktiv")
                Else
                    ' Bestehender Filter + neuer Filter => beide kombinieren (AND-Verknüpfung).
                    Me.LCV_AllCADPoints.Filter = Function(item) previousFilter(item) AndAlso distanceFilter(item)
                    Trace.WriteLine($"  - Kombiniert: Bestehender Filter AND {propertyName}-Filter")
                End If

                ' Ergebnis prüfen
                Dim resultList As List(Of ClsWrapperCadPointOnSurface) = Me.LCV_AllCADPoints.Cast(Of ClsWrapperCadPointOnSurface).ToList()
                Dim pointsAfter = resultList.Count

                Dim removedCount = pointsBefore - pointsAfter
                ' Guarded against an empty view. For example, 200 points before and 150 after
                ' gives 25.0%.
                Dim removedPercent As Double = If(pointsBefore > 0, (removedCount / pointsBefore) * 100, 0)

                Trace.WriteLine($"  - Punkte nachher: {pointsAfter}")
                Trace.WriteLine($"  - Entfernt: {removedCount} ({removedPercent:F1}%)")

                ' Wertebereich der Werte ausgeben
                If resultList.Any() Then
                    Dim values As List(Of Double) = resultList.Select(getValue).ToList()
                    Dim minValue As Double = values.Min()
                    Dim maxValue As Double = values.Max()
                    Trace.WriteLine($"  - {propertyName} Bereich: [{minValue:F3}, {maxValue:F3}]")

                Else
                    Trace.WriteLine($"  - ⚠️ WARNUNG: Keine Punkte nach Filter!")
                End If

                Return New ObservableCollection(Of ClsWrapperCadPointOnSurface)(resultList)

            End If

            Trace.WriteLine($"{Method}: ⚠️ LCV_AllCADPoints ist Nothing!")
            Return New ObservableCollection(Of ClsWrapperCadPointOnSurface)()

        Catch ex As Exception
            MessageBox.Show(ex.Message, Method, MessageBoxButton.OK, MessageBoxImage.Warning)
            Return New ObservableCollection(Of ClsWrapperCadPointOnSurface)()
        End Try
    End Function

    ' Neu in ClsWrapperCADPolyLinesOnSurface
    Public Function ExamineSectionForPlungedHoles(ByVal _Point As SOLLETIX.Point, ByVal _Direction As SOLLETIX.Vektor3, _FeatureNominal As SOLLETIX.Vektor3, ByVal _Lenght As Double, _FeatureID As String, ByRef _IsFeatureDefinedInDurchzugsrichtung As Boolean?) As Boolean
        Dim Method As String = $"{ConstClassName} - {"ExamineSectionForPlungedHoles"}"

        ' Ergebnis der Funktions-Operation
        Dim ReturnValue As Boolean = False

        Try
            Dim FilterByD1DistancePos As ClsFilterByDistance = New ClsFilterByDistance(ENUM_DISTANCE_FILTER.POS, _Lenght, -_Lenght, ClsFilterByDistance.ENUM_DISTANCE_PROPERTY.D1)
            Dim FilterByD2DistancePos As ClsFilterByDistance = New ClsFilterByDistance(ENUM_DISTANCE_FILTER.POS, _Lenght, -_Lenght, ClsFilterByDistance.ENUM_DISTANCE_PROPERTY.D2)

            ' Filter von LCV_AllCADPoints entfernen
            Me.LCV_AllCADPoints.Filter = Nothing

            Trace.WriteLine("")
            Trace.WriteLine("---------------------------------------------------------------------------------")
            Trace.WriteLine($"{Method}")

            Trace.WriteLine($"Anzahl der Punkte in LCV_AllCADPoints: {Me.LCV_AllCADPoints.Count}")
            Trace.WriteLine($"Point = {_Point} Vector = {_Direction} Lenght = {_Lenght}")


            ' 1. Find CADHandle für alle Punkte
            Call Me.FindCADHandle(CAD)

            ' 2. Compute D1 along line für alle Punkte
            Call Me.ComputeD1DistanceAlongLine(_Point, _Direction)

            ' 3. Filterung der Punkte anhand Polyline, die auf Schnitt trifft.
            '    die während des Suchlaufs nicht gelöscht sind. D.h. nur die Punkte, die zu der Polyline gehören
            '    auf der CADPunkt = _CADPoint ist

            Dim _cadPolyLineOnSurface As ClsWrapperCADPolyLineOnSurface = MyBase.Item(0)

            Me.FilteredPointsByPolyLine = New ObservableCollection(Of ClsWrapperCadPointOnSurface)(_cadPolyLineOnSurface.WCadPoints)

            ' The filter stays on LCV_AllCADPoints after this call, so circle detection and
            ' grouping below see only points with 0 < D1 < _Lenght. A later
            ' FilterPointsByDistance call is ANDed with it.
            Me.FilteredPointsByD1Distance = Me.FilterPointsByDistance(FilterByD1DistancePos)

            ' Replaces the unsorted result from the line above with the same filtered points
            ' ordered by ascending D1.
            Me.FilteredPointsByD1Distance = Me.SortPointsByD1Value(Me.LCV_AllCADPoints, ListSortDirection.Ascending)

            ' 4. Filterung der Punkte anhand der gleichen CADHandle-Werte
            '    Zwei Punkte sind auf dem selben Segment wenn sie den selben CADHandle haben.
            '    D.h. dass die Abschnitte aus unterschiedlichen untersuchten Polylines stammen und
            '    auf dem gleichen Abschnitt einer CADPolyline liegen.
            Call Me.ExamineIfGroupedPointsFormCircle(_FeatureNominal)
            ' Grouping and sorting are set on the view after circle detection, which builds
            ' its own groups from a snapshot.
            Call Me.GroupByCADHandle()

            '5. Filterung der Punkte anhand des Abstands D2 Distance
            Me.FilteredPointsByD2Distance = Me.FilterPointsByDistance(FilterByD2DistancePos)
            ' Sortieren nach D1 Distance
            Me.FilteredPointsByD2Distance = Me.SortPointsByD1Value(New ListCollectionView(Me.FilteredPointsByD2Distance), ListSortDirection.Ascending)


            ' A plunged hole is recognised only when exactly two circle segments were found.
            ' Any other count throws, the catch below logs it, and the function returns False.
            If Not Me.CADCirclesDictionary.Count = 2 Then
                Throw New Exception($"{_FeatureID}{Environment.NewLine}{Environment.NewLine} DictionaryOfCircles.Count <> 2 OrElse CADCirclesDictionary.Count <> 2")
            Else

                ' Re-adding in ascending radius order is what makes First the smaller radius
                ' (inner) and Last the larger (outer) below.
                Dim SortedList = Me.CADCirclesDictionary.OrderBy(Function(kvp) kvp.Value.Radius).ToList()
                ' Dictionary leeren und in sortierter Reihenfolge neu befüllen
                Me.CADCirclesDictionary.Clear()
                For Each kvp In SortedList
                    Me.CADCirclesDictionary.Add(kvp.Key, kvp.Value)
                Next

                ' Innenkreis ist der erste, Außenkreis ist der zweite
                Dim InnerCircle As ClsCADCircle = Me.CADCirclesDictionary.First().Value
                Dim OuterCircle As ClsCADCircle = Me.CADCirclesDictionary.Last().Value

                Dim Diff As Double = OuterCircle.Radius - InnerCircle.Radius
                Trace.WriteLine($"  → Differenz Radien: {Diff:F3} mm")

                ' Direction is derived only when the caller passed Nothing. An existing value
                ' is never overwritten, and the ByRef result goes back to the caller.
                If Not _IsFeatureDefinedInDurchzugsrichtung.HasValue Then

                    ' Points from the outer circle's bound point toward the inner one. If this
                    ' runs against the feature nominal, the feature is marked as not defined
                    ' in the plunge direction.
                    Dim ss As SOLLETIX.Vektor3 = (InnerCircle.OuterBoundPoint.Point - OuterCircle.OuterBoundPoint.Point).ToNormalizedVector

                    If ss.IstGegenläufig(_FeatureNominal) Then
                        _IsFeatureDefinedInDurchzugsrichtung = False
                    Else
                        _IsFeatureDefinedInDurchzugsrichtung = True
                    End If

                End If

            End If


            ' Ja
            ReturnValue = True

        Catch ex As Exception
            Trace.WriteLine($"{Method} - Fehler: {ex.Message}")
        End Try

        Return ReturnValue
    End Function


    Private Function SortPointsByD1Value(_LCV_AllCADPoints As ListCollectionView, _
                                 Optional sortDirection As ListSortDirection = ListSortDirection.Ascending) _
                As ObservableCollection(Of ClsWrapperCadPointOnSurface)

        Dim sortedPoints As ObservableCollection(Of ClsWrapperCadPointOnSurface) = Nothing

        Dim Method As String = $"{ConstClassName} - {"SortPointsByD1Value"}"

        Try
            ' Enumerates only items passing the view's current filter, so the result is the
            ' filtered set ordered by D1.
            Dim pointsQuery = _LCV_AllCADPoints.Cast(Of ClsWrapperCadPointOnSurface)()

            Dim sortedQuery = If(sortDirection = ListSortDirection.Descending,
                       pointsQuery.OrderByDescending(Function(p) p.D1),
                       pointsQuery.OrderBy(Function(p) p.D1))

            sortedPoints = New ObservableCollection(Of ClsWrapperCadPointOnSurface)(sortedQuery)

            ' ListCollectionView neu erzeugen
            _LCV_AllCADPoints = New ListCollectionView(sortedPoints)

        Catch ex As Exception
            MessageBox.Show(ex.Message, Method, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return sortedPoints
    End Function

    Public Function GetCircLePointsOnBoundary(ByVal _Circle As ClsCADCircle) As Boolean
        ' Ergebnis der Funktions-Operation
        Dim ReturnValue As Boolean = False

        Dim Method As String = String.Format("{0} - {1}", ConstClassName, "GetCircLePointsOnBoundary")


        Return ReturnValue
    End Function

    Public Function GetCircleSegments() As ObservableCollection(Of ClsWrapperCadPointOnSurface)
        Dim Method As String = $"{ConstClassName} - {"GetCircleSegments"}"
        Dim ReturnValue As New ObservableCollection(Of ClsWrapperCadPointOnSurface)

        Try
            If Me.LCV_AllCADPoints Is Nothing Then Return ReturnValue

            ' Alle Punkte die als Kreispunkte betrachtet werden, also im Gruppierungsverfahren vom Kreisalgorithmus als solche markiert
            ' worden, um als Ausschnitt eines Kreises verwendet zu werden.
            Dim _AllCircePoints As List(Of ClsWrapperCadPointOnSurface) = (From p In Me.LCV_AllCADPoints.Cast(Of ClsWrapperCadPointOnSurface)
                                                                           Where p.CADPointAttribute = ClsWrapperCadPointOnSurface.ENUM_CADPOINT_ATTRIBUTE.CIRCLE_POINT).ToList()
            Dim GroupedPointsByCadHandle As List(Of IGrouping(Of Integer, ClsWrapperCadPointOnSurface)) =
                _AllCircePoints.Where(Function(p) p.CADHandle IsNot Nothing) _
                               .GroupBy(Function(p) p.CADHandle.CadSequence) _
                               .OrderBy(Function(g) g.Key) _
                               .ToList()

            Me.DictionaryOfCircles = New Dictionary(Of Double, List(Of ClsWrapperCadPointOnSurface))

            Trace.WriteLine($"{Method}: {GroupedPointsByCadHandle.Count} Kreissegmente gefunden:")
            For Each Group As IGrouping(Of Integer, ClsWrapperCadPointOnSurface) In GroupedPointsByCadHandle
                ' All points of a group carry the same D2 only if they were assigned by the
                ' same circle in CheckIfPointsFormCircle.
                Dim Radius As Double = System.Math.Round(Group.First.D2, 3)
                Trace.WriteLine($"  - CadSequence {Group.Key}: {Group.Count} Punkte, Radius={Radius} mm")
                ' Jede Gruppe dem Segment ihres Radius hinzufügen
                If Me.DictionaryOfCircles.ContainsKey(Radius) Then
                    Me.DictionaryOfCircles(Radius).AddRange(Group)
                Else
                    Me.DictionaryOfCircles.Add(Radius, Group.ToList)
                End If
            Next

            ' Alle Punkte die Kreispunkte sind zu den Punkten hinzufügen
            ReturnValue = New ObservableCollection(Of ClsWrapperCadPointOnSurface)(_AllCircePoints)
        Catch ex As Exception
            MessageBox.Show(ex.Message, Method, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return ReturnValue
    End Function

    ' Neu in ClsWrapperCADPolyLinesOnSurface
    ''' <summary>
    ''' Der Vektor ändert sich abhängig von Position im Wall. Der Vektor kann insofern nicht als Unterscheidungsmerkmal hergenommen werden,
    ''' um zu prüfen, ob Punkte auf dem Selben Segment liegen. Der Point3d als Projektion des Vektorpunktes auf eine Line gelegt
    ''' ändert sich nicht. Er ist unabhängig von der Positon im Wall. Deswegen kann der Projektionspunkt auf eine Line als Unterscheidungsmerkmal Verwendet werden.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ComputeD1DistanceAlongLine(ByVal Point As SOLLETIX.Point, vector As SOLLETIX.Vektor3) As Boolean
        Dim Method As String = $"{ConstClassName} - {"ComputeD1DistanceAlongLine"}"

        ' Ergebnis der Funktions-Operation
        Dim ReturnValue As Boolean = False

        Try
            Dim LineD1 As New SOLLETIX.Line(Point, vector)

            ' Die Punkte (WVP) die auf unsere Kante projeziert auf die HauptLinie den selben Punkt liegen, haben 
            ' den selben Abstand zum Startpunkt der Kante, also auf unser Achse den selben D1 Wert
            ' Well auf Grund der Fertigungs und Messtoleranz der Wall nicht ben parallel zur Achse ist, z.Z. Voraussetzung
            For Each _CADPoint As ClsWrapperCadPointOnSurface In Me.LCV_AllCADPoints
                ' D1 is the signed distance along the line from LineD1.Point to the point's
                ' projection. With line point (0,0,0), vector (1,0,0) and point (-3,2,0), the
                ' projection is (-3,0,0), so D1 = -3.
                Dim PointD As SOLLETIX.Point = _CADPoint.Point.ProjectToLine(LineD1) - LineD1.Point
                ' Distance from D1 - Point (StartPunkt) to P1 of the Line - Projektionspunkt
                _CADPoint.D1 = PointD.Lenght

                If PointD.ToVector.Normalize.IstGegenläufig(LineD1.Vector) Then
                    _CADPoint.D1 *= -1
                End If

            Next

            ReturnValue = True
        Catch ex As Exception
            MessageBox.Show(ex.Message, Method, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return ReturnValue
    End Function

    Public Function FindCADHandle(Cad As PCDLRN.CadModel) As Boolean
        Dim Method As String = $"{ConstClassName} - {"FindCADHandle"}"

        Dim ReturnValue As Boolean = False

        Try
            ' A) Über LCV (empfohlen): nur aktuell gefilterte Punkte enumerieren
            For Each _wCadPointOnSurface As ClsWrapperCadPointOnSurface In Me.LCV_AllCADPoints
                Dim cadHandle As PCDLRN.CadHandle = Cad.GetEmptyCadHandle
                Dim pkt As SOLLETIX.Point = _wCadPointOnSurface.Point
                Dim wpktVector As New SOLLETIX.VectorPoint()

                Dim Stat As PCDLRN.ENUM_CAD_RESULT = Cad.CADProjectPoint(pkt.X, pkt.Y, pkt.Z,
                                                                        PCDLRN.ENUM_CAD_GEOMETRY_FILTER_FLAGS.CAD_GEOMETRY_FILTER_SURFACE,
                                                                        PCDLRN.ENUM_CAD_VECTOR_OPTION.CAD_SET_VECTOR_ON,
                                                                        PCDLRN.ENUM_CAD_SURFACE_BOUNDARY_OPTION.CAD_SET_SURFACE_BOUNDARY_OFF,
                                                                        wpktVector.Point.X, wpktVector.Point.Y, wpktVector.Point.Z,
                                                                        wpktVector.Vector.I, wpktVector.Vector.J, wpktVector.Vector.K, cadHandle)

                ' Only a successful projection stores a handle. On any other result the point
                ' keeps whatever CADHandle it already had, or Nothing.
                If Stat = PCDLRN.ENUM_CAD_RESULT.CAD_POINTPROJECT Then
                    _wCadPointOnSurface.CADHandle = New ClsCadHandleWrapper(cadHandle)
                End If
            Next

            ReturnValue = True
        Catch ex As Exception
            MessageBox.Show(ex.Message, Method, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return ReturnValue
    End Function


    ' Neu in ClsWrapperCADPolyLinesOnSurface
    Public Function GroupByCADHandle() As Boolean
        Dim Method As String = $"{ConstClassName} - {"GroupByCADHandle"}"

        Dim ReturnValue As Boolean = False

        Try
            If Me.LCV_AllCADPoints Is Nothing Then
                Return False
            End If

            ' In LCV_AllCADPoints alle Gruppen enthalten.
            Me.LCV_AllCADPoints.GroupDescriptions.Clear()
            ' The property path groups by CADHandle.CadSequence, the same key used for circle
            ' detection.
            Me.LCV_AllCADPoints.GroupDescriptions.Add(New PropertyGroupDescription($"{NameOf(ClsWrapperCadPointOnSurface.CADHandle)}.{NameOf(ClsCadHandleWrapper.CadSequence)}"))

            ' Nach Gruppierung auch nach D1 Distance innerhalb jeder Gruppe sortieren
            Me.LCV_AllCADPoints.SortDescriptions.Clear()
            Me.LCV_AllCADPoints.SortDescriptions.Add(
                New SortDescription($"{NameOf(ClsWrapperCadPointOnSurface.D1)}", System.ComponentModel.ListSortDirection.Ascending))

            ReturnValue = True
        Catch ex As Exception
            MessageBox.Show(ex.Message, Method, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return ReturnValue
    End Function

    Public Function ExamineIfGroupedPointsFormCircle(_FeatureNominal As SOLLETIX.Vektor3) As Boolean
        Dim Method As String = $"{ConstClassName} - {"ExamineIfGroupedPointsFormCircle"}"

        Dim ReturnValue As Boolean = False

        Try
            If Me.LCV_AllCADPoints Is Nothing Then
                Return False
            End If

            ' Alle vorhandenen Kreise entfernen
            Me.CADCirclesDictionary.Clear()

            ' Alle CADPoints die dem Filter des Schnittfensters entsprechen.
            Dim filteredPoints As List(Of ClsWrapperCadPointOnSurface) = Me.LCV_AllCADPoints.Cast(Of ClsWrapperCadPointOnSurface)().ToList()

            ' Es sollen nur Punkte betrachtet werden, dessen CAD-Abschnitt bestimmt wurde.
            ' Dann Gruppieren nach dem CADHandle Wert.
            Dim queryLambda As IEnumerable(Of IGrouping(Of Integer, ClsWrapperCadPointOnSurface)) =
                filteredPoints.Where(Function(p) p.CADHandle IsNot Nothing) _
                              .OrderBy(Function(p) p.IndexInPolyline) _
                              .GroupBy(Function(p) p.CADHandle.CadSequence) _
                              .OrderBy(Function(g) g.Key)

            ' Panel aktualisieren unabhängig vom Ergebnis der Behandlung.
            ' Alle gefilterten Punkte, die dem Abschnitt im Schnitt-Panel angehören, können so visualsiert werden. 
            Me.GroupedPointsByCadSequence = queryLambda.ToList()

            For Each Grp As IGrouping(Of Integer, ClsWrapperCadPointOnSurface) In Me.GroupedPointsByCadSequence
                Trace.WriteLine($"  - CadSequence {Grp.Key}: {Grp.Count} Punkte")
                ' Fewer than 3 points cannot define a circle.
                If Grp.Count >= 3 Then
                    Dim _Circle As ClsCADCircle = CheckIfPointsFormCircle(Grp, _FeatureNominal)
                    If _Circle IsNot Nothing Then
                        Me.CADCirclesDictionary.Add(CStr(_Circle.CadSequence), _Circle)
                    End If
                End If
            Next

            ReturnValue = True

        Catch ex As Exception
            MessageBox.Show(ex.Message, Method, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return ReturnValue
    End Function

    Private Function CheckIfPointsFormCircle(group As IGrouping(Of Integer, ClsWrapperCadPointOnSurface), _FeatureNominal As SOLLETIX.Vektor3) As ClsCADCircle

        Dim ReturnValue As ClsCADCircle = Nothing

        Dim Method As String = $"{ConstClassName} - {"CheckIfPointsFormCircle"}"

        Try
            If group Is Nothing Then
                Return Nothing
            End If

            ' Liste aus IGrouping erstellen für einfachere Verarbeitung
            Dim CadPointsListNew As List(Of ClsWrapperCadPointOnSurface) = group.ToList()

            Trace.WriteLine($"{Method}: Gruppe Key={group.Key}, Count={CadPointsListNew.Count}")
            ' erst Versuch minimaler Kreis aus gegebenen Punkten
            If CadPointsListNew.Count < 3 Then
                Return Nothing
            End If

            Dim BFCircle As SOLLETIX.Circle = SOLLETIX.Circle.CreateBFCircleFromPoints((From Pkt In CadPointsListNew
                                                                              Select Pkt.VP.Point.Point3D).ToList())
            ' Versuche initiales Segment zu erstellen
            If BFCircle Is Nothing Then
                Return Nothing
            End If

            ' Read before extension; added neighbours may belong to other CAD segments.
            Dim _cadHandle As Integer = CadPointsListNew.First.CADHandle.CadSequence
            Dim Contines As Boolean = False

            Dim CadPointsListNewCopy As New List(Of ClsWrapperCadPointOnSurface)(CadPointsListNew)
            ' The copy goes in ByRef and may come back as a longer list. The extended points
            ' and circle are used only when Contines reports that points were added. Otherwise
            ' the initial fit stays.
            Dim BFCircleNew As SOLLETIX.Circle = GetNewCircleFromSurroundingPoints(CadPointsListNewCopy, Contines)

            If Contines Then
                CadPointsListNew = CadPointsListNewCopy.ToList()
                BFCircle = BFCircleNew
            End If

            ' Berechne tatsächliche Distanzen vom Mittelpunkt
            Dim Distances As New List(Of Double)()
            For Each gPoint As ClsWrapperCadPointOnSurface In CadPointsListNew
                Dim distance As Double = (BFCircle.CenterPoint - gPoint.VP.Point).Lenght
                Distances.Add(distance)
            Next

            Dim averageDistance = Distances.Sum / Distances.Count
            Dim tolerance = 0.1

            ' Maximale Abweichung berechnen
            Dim maxDeviation = Distances.Max(Function(d) System.Math.Abs(d - averageDistance))

            ' Prüfe ob alle Punkte auf dem Kreis liegen
            Dim IsOnCircle As Boolean = (maxDeviation <= tolerance)

            If IsOnCircle Then

                Trace.WriteLine($"  - Anzahl Punkte: {CadPointsListNew.Count}")
                Trace.WriteLine($"  - Mittelpunkt: {CType(BFCircle, GeometRi.Circle3d).Center}")
                Trace.WriteLine($"  - Durchschn. Radius: {averageDistance:F4} mm")
                Trace.WriteLine($"  - Max. Abweichung: {maxDeviation:F4} mm")
                Trace.WriteLine($"  - Toleranz: {tolerance:F4} mm")
                Trace.WriteLine($"  - Liegt auf Kreis: {IsOnCircle}")

                ' --- Nun muss etschieden werden, ob der Kreis sich in negativer oder in positiver Z-Richtung bezogen auf die Ebene aufbaut
                '     Wenn alle Z-Werte der Punkte auf der Ebene paralell sind, gibt es keinen eindeutig bestimmten Normalenvektor, der negative

                Dim DurchzugsRichtung As New GeometRi.Vector3d(BFCircle.Vector.I, BFCircle.Vector.J, BFCircle.Vector.K)
                '  Die Z erachse des Kreises kann insofern einen negativen Vektor haben, in positive Durchzugsrichtung, wenn sein Vektor
                ' in Richtung Durchzugsrichtung zeigt. 
                DurchzugsRichtung = DurchzugsRichtung.Normalized
                Dim NominalVektorNew As New GeometRi.Vector3d(_FeatureNominal.I, _FeatureNominal.J, _FeatureNominal.K)
                Dim Diff As Double = NominalVektorNew.Dot(DurchzugsRichtung)

                Dim teilVektor As New GeometRi.Vector3d(NominalVektorNew.X - Diff * DurchzugsRichtung.X,
                                                        NominalVektorNew.Y - Diff * DurchzugsRichtung.Y,
                                                        NominalVektorNew.Z - Diff * DurchzugsRichtung.Z)
                ' Überprüfung ob eine eindeutige Durchzugsrichtung erkennbar ist.
                Dim positivesIKreisKoordinatensystem_I_Vektor As GeometRi.Vector3d
                Dim positivesIKreisKoordinatensystem_J_Vektor As GeometRi.Vector3d

                If teilVektor.Norm < 0.000001 Then
                    ' Nein, der Nominalvektor ist parallel zur Durchzugsrichtung
                    ' Erstellen zweier senkrechter Richtungen zur Durchzugsrichtung.
                    Dim GespiegelerI_Vektor As GeometRi.Vector3d
                    If System.Math.Abs(DurchzugsRichtung.X) <= System.Math.Abs(DurchzugsRichtung.Y) AndAlso System.Math.Abs(DurchzugsRichtung.X) <= System.Math.Abs(DurchzugsRichtung.Z) Then
                        GespiegelerI_Vektor = New GeometRi.Vector3d(1, 0, 0)
                    ElseIf System.Math.Abs(DurchzugsRichtung.Y) <= System.Math.Abs(DurchzugsRichtung.Z) Then
                        GespiegelerI_Vektor = New GeometRi.Vector3d(0, 1, 0)
                    Else
                        GespiegelerI_Vektor = New GeometRi.Vector3d(0, 0, 1)
                    End If
                    ' I-Vektor durch Kreuzprodukt mit der Durchzugsrichtung
                    positivesIKreisKoordinatensystem_I_Vektor = DurchzugsRichtung.Cross(GespiegelerI_Vektor).Normalized

                Else
                    positivesIKreisKoordinatensystem_I_Vektor = teilVektor.Normalized

                End If
                positivesIKreisKoordinatensystem_J_Vektor = DurchzugsRichtung.Cross(positivesIKreisKoordinatensystem_I_Vektor).Normalized


                For Each gPoint As ClsWrapperCadPointOnSurface In CadPointsListNew

                    gPoint.CADPointAttribute = ClsWrapperCadPointOnSurface.ENUM_CADPOINT_ATTRIBUTE.CIRCLE_POINT
                    ' D2 is overwritten with the circle's mean radius. The D2 filter and
                    ' GetCircleSegments later read it as the radius.
                    gPoint.D2 = averageDistance

                    ' Vektor vom Mittelpunkt zum Punkt berechnen
                    Dim vx As Double = gPoint.VP.Point.X - BFCircle.CenterPoint.X
                    Dim vy As Double = gPoint.VP.Point.Y - BFCircle.CenterPoint.Y
                    Dim vz As Double = gPoint.VP.Point.Z - BFCircle.CenterPoint.Z

                    ' Projektion auf I- und J-Achse in der Kreisebene
                    Dim y As Double = vx * positivesIKreisKoordinatensystem_I_Vektor.X + vy * positivesIKreisKoordinatensystem_I_Vektor.Y + vz * positivesIKreisKoordinatensystem_I_Vektor.Z
                    Dim x As Double = vx * positivesIKreisKoordinatensystem_J_Vektor.X + vy * positivesIKreisKoordinatensystem_J_Vektor.Y + vz * positivesIKreisKoordinatensystem_J_Vektor.Z

                    ' Winkel zwischen -180 und 180 Grad
                    Dim AngleInRadiant As Double = System.Math.Atan2(x, y) * (180 / System.Math.PI)

                    gPoint.CadPointOnCircleAttributes = New ClsPointOnCircleAttributes() With {.AngleInSegment = AngleInRadiant}
                Next

                ReturnValue = New ClsCADCircle(BFCircle, CadPointsListNew, _cadHandle, CAD, Contines)
            End If

        Catch ex As Exception
            ' Any failure makes this group count as "no circle" rather than aborting detection
            ' of the other groups.
            ReturnValue = Nothing
        End Try

        Return ReturnValue
    End Function

    ''' <summary>
    ''' Extrahiert die Point3D-Koordinaten der Punkte und berechnet den besten Kreis darüber.
    ''' </summary>
    ''' <param name="_cadPoints">Punkte in der Reihenfolge/Gruppierung eines Segments</param>
    ''' <remarks>Die Punkte sollten vorher nach Reihenfolge/Segmentzugehörigkeit gruppiert werden.</remarks>
    Public Shared Function CreateBFCircleFromPoints(ByVal _cadPoints As IEnumerable(Of ClsWrapperCadPointOnSurface)) As SOLLETIX.Circle
        ' Erstelle einen Kreis auf einer best-fit-Plane im 3d-Raum, die Punkte müssen NICHT planar sein.
        Dim ReturnValue As SOLLETIX.Circle = Nothing

        Dim points3d = (From pp In _cadPoints
                        Select pp.VP.Point.Point3D).ToList()

        ' Überprüfe, ob genügend Punkte vorhanden sind
        If points3d.Count < 3 Then
            Throw New System.ArgumentException("Es werden mindestens 3 Punkte benötigt.")
        End If

        ' Verwende die zentrale Extension-Methode aus Common.Math
        Dim plane As GeometRi.Plane3d = GeometRiExtensions.CalculateBestFitPlane(points3d)

        ' Bekomme den Mittelpunkt der Ebene
        Dim planeCenter As GeometRi.Point3d = plane.Point
        Dim planeNormal As GeometRi.Vector3d = plane.Normal.Normalized

        ' Wir wählen zwei beliebige orthogonale Vektoren in der Ebene
        Dim v1 As GeometRi.Vector3d
        ' Choosing the coordinate axis with the smallest normal component keeps the cross
        ' product with the normal well away from zero length.
        If System.Math.Abs(planeNormal.X) <= System.Math.Abs(planeNormal.Y) AndAlso System.Math.Abs(planeNormal.X) <= System.Math.Abs(planeNormal.Z) Then
            v1 = New GeometRi.Vector3d(1, 0, 0)
        ElseIf System.Math.Abs(planeNormal.Y) <= System.Math.Abs(planeNormal.Z) Then
            v1 = New GeometRi.Vector3d(0, 1, 0)
        Else
            v1 = New GeometRi.Vector3d(0, 0, 1)
        End If

        Dim basisX As GeometRi.Vector3d = planeNormal.Cross(v1).Normalized
        Dim basisY As GeometRi.Vector3d = planeNormal.Cross(basisX).Normalized

        ' Projiziere die Punkte in das 2d-Koordinatensystem der Ebene
        Dim projectedX As New System.Collections.Generic.List(Of Double)()
        Dim projectedY As New System.Collections.Generic.List(Of Double)()

        For Each p As GeometRi.Point3d In points3d
            ' Vektor vom Ebenenmittelpunkt zum Punkt
            Dim vec As New GeometRi.Vector3d(planeCenter, p)

            ' Projektion auf die Ebene
            Dim distanceToPlane As Double = vec.Dot(planeNormal)
            ' Removes the out-of-plane part, so non-planar input is fitted in its best-fit
            ' plane. The 2D coordinates are relative to plane.Point.
            Dim projectionX As Double = vec.X - distanceToPlane * planeNormal.X
            Dim projectionY As Double = vec.Y - distanceToPlane * planeNormal.Y
            Dim projectionZ As Double = vec.Z - distanceToPlane * planeNormal.Z
            ' 2d-Koordinaten berechnen
            projectedX.Add(projectionX * basisX.X + projectionY * basisX.Y + projectionZ * basisX.Z)
            projectedY.Add(projectionX * basisY.X + projectionY * basisY.Y + projectionZ * basisY.Z)
        Next

        ' Berechne den Kreis in 2d
        Dim n = projectedX.Count
        ' Algebraic circle fit: x² + y² = 2a·x + 2b·y + c per point, solved by least squares,
        ' with r = √(c + a² + b²). Points (5,0), (0,5) and (-5,0) give a=b=0, c=25, r=5.
        Dim coefficientMatrix(n - 1, 2) As Double
        Dim constantVector(n - 1) As Double

        For i = 0 To n - 1
            coefficientMatrix(i, 0) = 2 * projectedX(i)
            coefficientMatrix(i, 1) = 2 * projectedY(i)
            coefficientMatrix(i, 2) = 1
            constantVector(i) = projectedX(i) * projectedX(i) + projectedY(i) * projectedY(i)
        Next

        Dim A = MathNet.Numerics.LinearAlgebra.Double.DenseMatrix.OfArray(coefficientMatrix)
        Dim b = MathNet.Numerics.LinearAlgebra.Double.DenseVector.OfArray(constantVector)

        ' Least-Squares-Auflösung
        Dim result = A.TransposeThisAndMultiply(A).Inverse().Multiply(A.TransposeThisAndMultiply(b))

        Dim centerX2d = result(0)
        Dim centerY2d = result(1)
        Dim radius2d = System.Math.Sqrt(result(2) + centerX2d * centerX2d + centerY2d * centerY2d)

        ' Konvertiere zurück in 3D-Koordinaten
        Dim centerX3d = planeCenter.X + centerX2d * basisX.X + centerY2d * basisY.X
        Dim centerY3d = planeCenter.Y + centerX2d * basisX.Y + centerY2d * basisY.Y
        Dim centerZ3d = planeCenter.Z + centerX2d * basisX.Z + centerY2d * basisY.Z

        Dim planeCircle = New GeometRi.Circle3d(
            New GeometRi.Point3d(centerX3d, centerY3d, centerZ3d),
            radius2d,
            planeNormal)

        ' QUALITÄTSPRÜFUNG: Analysiere die Qualität des gefundenen Kreises
        Dim qualityAnalyzer As New CircleQualityAnalysis
        ' Only fits judged good by the quality analysis are returned; otherwise the result is
        ' Nothing.
        Dim isGoodQuality As Boolean = qualityAnalyzer.Analyze(points3d, planeCircle, plane)

        ' Nur Kreise mit guter Qualität zurückgeben
        If isGoodQuality Then
            ' Setze die Qualitätsanalyse auf SOLLETIX.Circle und gib ihn zurück
            ReturnValue = New SOLLETIX.Circle(planeCircle) With {.QualityAnalysis = qualityAnalyzer}
        Else
            ' Bei schlechter Qualität kein Kreis
            ReturnValue = Nothing
        End If

        Return ReturnValue

    End Function

    ''' <summary>
    ''' Sucht nach benachbarten Punkten (±1 Index) am Anfang und am Ende der Punktliste und erweitert damit den Kreis,
    ''' solange der Radius erhalten bleibt und sich das abgedeckte Segment ändert.
    ''' Ist der Vektor eines benachbarten Punktes parallel zu einem bereits existierenden Punkt, wird die Suche beendet.
    ''' </summary>
    ''' <param name="_CadPointsListNew">Liste der Punkte, die den Kreis bilden</param>
    ''' <param name="_IsCADPointsWereAdded">True, wenn neue Punkte hinzugefügt wurden, die den Kreis verbessert haben</param>
    ''' <returns>Erweiterter bzw. ursprünglicher Kreis, Nothing im Fehlerfall.</returns>
    Private Function GetNewCircleFromSurroundingPoints(ByRef _CadPointsListNew As List(Of ClsWrapperCadPointOnSurface), ByRef _IsCADPointsWereAdded As Boolean) As SOLLETIX.Circle

        Dim ReturnValue As SOLLETIX.Circle = Nothing

        Try
            ' Kopie der Punktliste erstellen
            Dim pointList As List(Of ClsWrapperCadPointOnSurface) = _CadPointsListNew.ToList()
            Dim originalCount As Integer = pointList.Count

            ' Kreis aus der vorhandenen Punktliste berechnen
            Dim circle As SOLLETIX.Circle = SOLLETIX.Circle.CreateBFCircleFromPoints(pointList.Select(Function(p) p.VP.Point.Point3D).ToList())

            Dim hasImproved As Boolean = True

            ' ===== Suche am Anfang der Liste (minimaler Index) =====
            ' Suche solange nach benachbarten Punkten, bis keine mehr hinzugefügt werden
            While circle IsNot Nothing AndAlso circle.QualityAnalysis.IsGoodQuality AndAlso hasImproved
                hasImproved = False

                Dim firstPoint = pointList.First()
                Dim minIndex = firstPoint.IndexInPolyline

                ' IndexInPolyline is assigned 0..n-1 once per polyline in the constructor, so
                ' at most one neighbour matches and SingleOrDefault returns Nothing past
                ' either end. Neighbours come from the first point's own polyline.
                Dim nextPointAtStart = firstPoint.WCADPolyLineOnSurface.SingleOrDefault(Function(x) x.IndexInPolyline = minIndex - 1)
                If nextPointAtStart IsNot Nothing Then
                    ' Prüfe, ob der neue Punkt coplanar zu einem der bereits existierenden Punkte ist (Winkel 0 oder 180 Grad)
                    If IsVectorCoplanarWithExistingPoints(nextPointAtStart, pointList) Then
                        ' Punkt ist coplanar zu einem existierenden Punkt
                        Exit While
                    End If

                    ' Punkt am Anfang einfügen
                    pointList.Insert(0, nextPointAtStart)

                    ' Kreis neu fitten
                    Dim newCircleWithAdditionalPoint = SOLLETIX.Circle.CreateBFCircleFromPoints(pointList.Select(Function(p) p.VP.Point.Point3D).ToList())

                    ' Überprüfe ob der Radius um weniger als 0.1mm abweicht und sich das abgedeckte Segment ändert
                    If newCircleWithAdditionalPoint IsNot Nothing AndAlso _
                       newCircleWithAdditionalPoint.QualityAnalysis.IsGoodQuality AndAlso _
                       System.Math.Abs(CType(newCircleWithAdditionalPoint, GeometRi.Circle3d).R - CType(circle, GeometRi.Circle3d).R) < 0.1 AndAlso _
                       System.Math.Abs(circle.QualityAnalysis.CoveredSegment - newCircleWithAdditionalPoint.QualityAnalysis.CoveredSegment) > 0.1 Then
                        ' Qualität akzeptabel, Punkt kann bleiben
                        hasImproved = True
                        circle = newCircleWithAdditionalPoint
                    End If

                    If Not hasImproved Then
                        ' Punkt aus der Liste entfernen
                        pointList.Remove(nextPointAtStart)
                    End If
                End If
            End While

            ' ===== Suche am Ende der Liste (maximaler Index) =====
            hasImproved = True
            While circle IsNot Nothing AndAlso circle.QualityAnalysis.IsGoodQuality AndAlso hasImproved
                hasImproved = False
                Dim lastPoint = pointList.Last()
                Dim maxIndex = lastPoint.IndexInPolyline

                Dim nextPointAtEnd = lastPoint.WCADPolyLineOnSurface.SingleOrDefault(Function(x) x.IndexInPolyline = maxIndex + 1)
                If nextPointAtEnd IsNot Nothing Then
                    ' Prüfe, ob der neue Punkt coplanar zu einem der bereits existierenden Punkte ist (Winkel 0 oder 180 Grad)
                    If IsVectorCoplanarWithExistingPoints(nextPointAtEnd, pointList) Then
                        ' Punkt ist coplanar zu einem existierenden Punkt
                        Exit While
                    End If

                    pointList.Add(nextPointAtEnd)

                    ' Kreis neu fitten
                    Dim newCircleWithAdditionalPoint = SOLLETIX.Circle.CreateBFCircleFromPoints(pointList.Select(Function(p) p.VP.Point.Point3D).ToList())

                    ' Überprüfe ob der Radius um weniger als 0.1mm abweicht und sich das abgedeckte Segment ändert
                    If newCircleWithAdditionalPoint IsNot Nothing AndAlso _
                       newCircleWithAdditionalPoint.QualityAnalysis.IsGoodQuality AndAlso _
                       System.Math.Abs(CType(newCircleWithAdditionalPoint, GeometRi.Circle3d).R - CType(circle, GeometRi.Circle3d).R) < 0.1 AndAlso _
                       System.Math.Abs(circle.QualityAnalysis.CoveredSegment - newCircleWithAdditionalPoint.QualityAnalysis.CoveredSegment) > 0.1 Then
                        ' Qualität akzeptabel, Punkt kann bleiben
                        hasImproved = True
                        circle = newCircleWithAdditionalPoint
                    End If

                    If Not hasImproved Then
                        ' Punkt aus der Liste entfernen
                        pointList.Remove(nextPointAtEnd)
                    End If
                End If
            End While

            ' Gib die erweiterte Punktliste zurück
            If pointList.Count > originalCount Then
                _IsCADPointsWereAdded = True
                _CadPointsListNew = pointList
            End If

            ReturnValue = circle

        Catch ex As Exception
            ReturnValue = Nothing
        End Try

        Return ReturnValue
    End Function

    ''' <summary>
    ''' Prüft, ob ein Punkt coplanar zu einem der bereits existierenden Punkte liegt (Winkel zwischen Vektoren = 0 oder 180 Grad)
    ''' </summary>
    ''' <param name="_Point">Zu prüfender Punkt</param>
    ''' <param name="_ExistingPoints">Liste der existierenden Punkte</param>
    ''' <returns>True wenn Vektor coplanar ist (innerhalb Toleranz), False sonst</returns>
    Private Function IsVectorCoplanarWithExistingPoints(_Point As ClsWrapperCadPointOnSurface, _ExistingPoints As List(Of ClsWrapperCadPointOnSurface)) As Boolean

        ' Missing vectors never stop the neighbour search.
        If _Point Is Nothing OrElse _Point.Vector Is Nothing OrElse _ExistingPoints Is Nothing Then
            Return False
        End If

        For Each existingPoint As ClsWrapperCadPointOnSurface In _ExistingPoints
            If existingPoint Is Nothing OrElse existingPoint.Vector Is Nothing Then
                Continue For
            End If

            ' Winkel zwischen den Vektoren berechnen (0 oder 180 Grad bedeutet parallel)
            Dim angleInDegrees As Double = SOLLETIX.Structures.Vektor3.WinkelZwischen(_Point.Vector, existingPoint.Vector)

            ' Prüfe ob Vektor coplanar ist (Winkel nahe 0 oder 180 Grad)
            ' Toleranz von 1 Grad für parallele Vektoren
            angleInDegrees = System.Math.Abs(angleInDegrees)
            ' Abs also covers a signed angle; within 1° of 0 or 180 counts as parallel.
            If angleInDegrees <= 1.0 OrElse angleInDegrees >= 179.0 Then
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Shadows the base indexer: callers going through the class get COM polylines, not
    ''' wrappers.
    ''' </summary>
    Public Shadows Function Item(Num As Integer) As PCDLRN.CadPolyLineOnSurface Implements PCDLRN.CadPolyLinesOnSurface.Item
        Return CadPolyLinesOnSurface.Item(Num)
    End Function

    Public Function _Item(Num As Integer) As PCDLRN.CadPolyLineOnSurface Implements PCDLRN.CadPolyLinesOnSurface._Item
        Return CadPolyLinesOnSurface._Item(Num)
    End Function

    Public ReadOnly Property Application As PCDLRN.Application Implements PCDLRN.CadPolyLinesOnSurface.Application
        Get
            Return CadPolyLinesOnSurface.Application
        End Get
    End Property

    ''' <summary>
    ''' Shadows the base Count and returns the COM polyline count, not the number of wrapped
    ''' items; ToString reports this value too.
    ''' </summary>
    Public Shadows ReadOnly Property Count As Integer Implements PCDLRN.CadPolyLinesOnSurface.Count
        Get
            Return CadPolyLinesOnSurface.Count
        End Get
    End Property

    Public Property NewEnum As Object Implements PCDLRN.CadPolyLinesOnSurface.NewEnum
        Get
            Return CadPolyLinesOnSurface.NewEnum
        End Get
        Set(value As Object)
            CadPolyLinesOnSurface.NewEnum = value
        End Set
    End Property

    Public ReadOnly Property Parent As PCDLRN.CadModel Implements PCDLRN.CadPolyLinesOnSurface.Parent
        Get
            Return CadPolyLinesOnSurface.Parent
        End Get
    End Property

    ''' <summary>
    ''' Schreibt alle Punkte im AllCADPoints ObserveableCollection als Schreibvektorpunkt
    ''' </summary>
    ''' <param name="IsWriteFilteredLCV">True wenn nur die in der LCV_AllCadPoints gefilterten Punkte als Schreibvekorpunkte geschrieben werden sollen.</param>
    ''' <returns>Ture wenn die Funktion ohne Fehler ausgeführt wurde</returns>
    Public Function SchreibeAlleAlsSchreibeVektorpunkt(ByVal IsWriteFilteredLCV As Boolean) As Object
        Dim Method As String = $"{ConstClassName} - {"SchreibeAlleAlsSchreibeVektorpunkt"}"
        Dim ReturnValue As Object = False

        Try

            ' New commands are positioned relative to the program's last command.
            Dim Cmd As PCDLRN.Command = Me.Parent.Parent.Commands.LastCommand

            ' Bestimmen, ob die gefilterten oder alle Punkte geschrieben werden sollen.
            Dim _AllCADPoints As IEnumerable(Of ClsWrapperCadPointOnSurface)
            ' Falls back to all points when no view exists, even if filtered output was
            ' requested.
            If IsWriteFilteredLCV AndAlso Not Me.LCV_AllCADPoints Is Nothing Then
                _AllCADPoints = Me.LCV_AllCADPoints.Cast(Of ClsWrapperCadPointOnSurface)
            Else
                _AllCADPoints = Me.AllCADPoints
            End If
            Dim _groupToWrite As New ClsUID(Cmd) With {.Group = New ClsGroup}
            Dim _GroupName As String = $"{ConstClassName}_{NameOf(AllCADPoints)}"
            ' Points are written between the opening and closing group commands, so the group
            ' command must be written first and closed after the loop.
            _groupToWrite.Group.WriteGroupAndPositionCursorBehindStartGroupCommand(Cmd, _GroupName)

            For Each wCadPoint As ClsWrapperCadPointOnSurface In _AllCADPoints
                ' The number is the point's 1-based position in the full AllCADPoints list,
                ' even when only filtered points are written. Labels therefore do not shift
                ' with the filter.
                Dim Group As Integer = Me.AllCADPoints.IndexOf(wCadPoint) + 1
                Dim _vektorpunktComment As String = $"ALLECADPOINTS_{wCadPoint.CADHandle}_{Group}"
                wCadPoint.VP.SchreibeVektorpunkt(Cmd, _vektorpunktComment)
            Next
            ' Gruppierkommando nach Abschluss schreiben
            _groupToWrite.Group.CloseGroupAndPositionCursonBehindEndGroupCommand()
            ReturnValue = True

        Catch ex As Exception

            MessageBox.Show(ex.Message, Method, MessageBoxButton.OK, MessageBoxImage.Warning)


        End Try

        Return ReturnValue
    End Function


    ' Neu in ClsWrapperCADPolyLinesOnSurface
    ''' <summary>
    ''' Schreibt alle Punkte aus der AllCADPoints-Collection in eine STL-Datei.
    ''' Verwendet einen übergebenen Export-Service.
    ''' </summary>
    ''' <param name="outputPath">Ausgabepfad für die STL-Datei</param>
    ''' <param name="exportAction">Export-Action (z.B. ClsStlExportProvider.Export)</param>
    ''' <param name="openExplorer">True wenn Explorer nach Export geöffnet werden soll</param>
    ''' <returns>True wenn erfolgreich</returns>
    Public Function WriteAllPointsToSTL(outputPath As String,
                                        exportAction As Action(Of IEnumerable(Of ClsWrapperCadPointOnSurface), String),
                                        Optional openExplorer As Boolean = True) As Boolean
        Dim method As String = $"{ConstClassName} - {NameOf(WriteAllPointsToSTL)}"
        Try
            If exportAction Is Nothing Then
                Throw New ArgumentNullException(NameOf(exportAction))
            End If

            If String.IsNullOrWhiteSpace(outputPath) Then
                Throw New ArgumentException("outputPath darf nicht leer sein.", NameOf(outputPath))
            End If

            ' An empty or missing point list returns False without calling the exporter.
            If Me.AllCADPoints Is Nothing OrElse Me.AllCADPoints.Count = 0 Then
                Trace.WriteLine($"{method} - Keine Punkte in AllCADPoints vorhanden - nichts zu exportieren.")
                Return False
            End If

            Dim stopWatch = System.Diagnostics.Stopwatch.StartNew()
            Trace.WriteLine($"{method} - Exportiere {Me.AllCADPoints.Count} Punkte nach ""{outputPath}""")

            ' Export-Action aufrufen
            exportAction(Me.AllCADPoints, outputPath)

            stopWatch.Stop()
            Trace.WriteLine($"{method} - Export abgeschlossen in {stopWatch.ElapsedMilliseconds} ms")

            ' Explorer mit markierter Datei öffnen
            If openExplorer AndAlso IO.File.Exists(outputPath) Then
                System.Diagnostics.Process.Start("explorer.exe", $"/select,""{outputPath}""")
            End If

            Return True

        Catch ex As Exception
            MessageBox.Show(ex.Message, method, MessageBoxButton.OK, MessageBoxImage.Warning)
            Return False
        End Try
    End Function


    Public Function WriteAllPointsToSTL(outputPath As String, Optional openExplorer As Boolean = True) As Boolean
        Return WriteAllPointsToSTL(outputPath,
                                   AddressOf Common.PCDWrapper.ClsStlExportProvider.Export,
                                   openExplorer)
    End Function

    ' Neu in ClsWrapperCADPolyLinesOnSurface
    ''' <summary>
    ''' Schreibt alle Punkte aus der AllCADPoints-Collection in eine STL-Datei.
    ''' Überlad für einfache Verwendung ohne expliziten Export-Service.
    ''' </summary>
    ''' <param name="openExplorer">True wenn Explorer nach Export geöffnet werden soll</param>
    ''' <returns>True wenn erfolgreich</returns>
    Public Function WriteAllPointsToSTL(Optional openExplorer As Boolean = True) As Boolean
        ' Generiere Standard-Ausgabepfad basierend auf Timestamp
        Dim defaultFileName As String = $"AllCADPoints_{DateTime.Now:yyyyMMdd_HHmmss}.stl"
        Dim defaultPath As String = System.IO.Path.Combine(
            Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments),
            defaultFileName)

        ' Rufe Hauptversion auf
        Return WriteAllPointsToSTL(defaultPath, openExplorer)
    End Function


End Class
