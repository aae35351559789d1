' Gathers the CAD points that lie on one fitted circle, orders them along their polyline by D1,
' and builds an edge point at each end of that run. Each edge point is added to the list only when
' IsPointOnCircle accepts it. GetCircleBoundaryPoint gets each edge direction from the cross
' product of the point's surface vector and the circle's vector. IsPointOnCircle checks radial and
' out-of-plane distance against one 0.05 tolerance. The finished list is what WriteCadCircleToPCD
' writes into a named group at the current command of the CAD model's parent. That write runs on a
' background task started by the command property.
Imports Common.BasisKlassen


Imports Common.Math.SOLLETIX.Point.Extensions
Imports Common.Math.SOLLETIX.Vektor3.Extensions
Imports PCDLRN
Imports Common.Math.SOLLETIX
Imports System.Text.RegularExpressions
Imports Common.Helper.FileTools
Imports GeometRi
Imports Common.Math
Imports System.ComponentModel

Public Class ClsCADCircle

    ''' <summary>
    ''' Prefix for the Trace messages written by the catch blocks.
    ''' </summary>
    Const ConstClassName As String = "ClsCADCircle"
    ''' <summary>
    ''' Single tolerance, in the units of the coordinates, used by IsPointOnCircle both for the
    ''' radial deviation from R and for the offset along the circle normal.
    ''' </summary>
    Const constDistanceVallicePoint As Double = 0.05
    ''' <summary>
    ''' COM CAD model used for point projection in GetBoundaryPoint and, through Parent.Commands, to
    ''' find the write position in WriteCadCircleToPCD.
    ''' </summary>
    Private ReadOnly CAD As PCDLRN.CadModel

    ''' <summary>
    ''' Fitted circle supplied by the caller; its CenterPoint, R, Normal and Vector drive every
    ''' geometric check in this class.
    ''' </summary>
    ReadOnly Property Circle As Math.SOLLETIX.Circle
    ''' <summary>
    ''' A Breakline forms a CurveSlope and gets a number<br></br>. 
    ''' </summary>
    ReadOnly Property CadSequence As Integer

    ''' <summary>
    ''' The Radius 
    ''' </summary>
    ReadOnly Property Radius As Double

    ''' <summary>
    ''' Minimal 2
    ''' </summary>
    ReadOnly Property CadPoints As List(Of ClsWrapperCadPointOnSurface)


    ''' <summary>
    ''' Boundspoint is the first not needed CADPoint
    ''' </summary>
    ReadOnly Property InnerBoundPoint As ClsEdgePoint

    ''' <summary>
    ''' Boundspoint ist der letzte nicht nötige CADPoint
    ''' </summary>
    ReadOnly Property OuterBoundPoint As ClsEdgePoint

    ''' <summary>
    ''' Wird im Zuge der Kreis aereitung eingefügt
    ''' </summary>
    ReadOnly Property IsCADPointsWereAdded As Boolean

    ''' <summary>
    ''' Underlying Line
    ''' </summary>
    Property WCADPolyLineOnSurface As ClsWrapperCADPolyLineOnSurface

    ''' <summary>
    ''' Find all CADPoint which lies on Circle with a CAD Point
    ''' </summary>
    Public Sub New(_Circle As SOLLETIX.Circle, _
           group As IEnumerable(Of ClsWrapperCadPointOnSurface), _
                 _CadSequence As Integer, _
        _CAD As PCDLRN.CadModel, _
        _IsCADPointsWereAdded As Boolean)

        Dim strFileName As String = $"{ConstClassName} - Sub New()"

        Me._Circle = _Circle
        Me._CadSequence = _CadSequence
        Me._IsCADPointsWereAdded = _IsCADPointsWereAdded ' Kreis aufbereitung gibt es Aufbereitete XY oder Z Kreise, NormalOnSurface

        Me.CAD = _CAD

        ' Always Nothing at this point because nothing has assigned the backing field yet, so this
        ' block always runs.
        If CadPoints Is Nothing Then
            Dim lstCadPointGroup As IEnumerable(Of ClsWrapperCadPointOnSurface) = group

            ' When group is Nothing the list stays Nothing and the OrderBy below throws, so
            ' callers must pass a group. First and Last further down also need at least one point.
            If Not lstCadPointGroup Is Nothing Then
                _CadPoints = lstCadPointGroup.ToList
            End If

            ' Mehrere CADPoints/EdgePoints, die bereits einem Kreis auf der Geraden zugewiesen sind.
            ' Nach D1 sortieren
            Me._CadPoints = Me.CadPoints.OrderBy(Function(p) p.D1).ToList()
            ' The polyline is taken from the first point after sorting, the one with the smallest
            ' D1.
            Me.WCADPolyLineOnSurface = Me.CadPoints.First().WCADPolyLineOnSurface


            ' Um welche Kreis Grenzpunkte handelt es sich?
            Dim vecInnerBuenany As SOLLETIX.Vektor3 = (Me.Circle.CenterPoint - Me.CadPoints.Last.Point).ToNormalizedVector
            ' Both directions point from an end of the run toward the circle centre. The one from
            ' the last point is passed with the first point, and the one from the first point with
            ' the last point.
            Dim vecOuterBuenany As SOLLETIX.Vektor3 = (Me.Circle.CenterPoint - Me.CadPoints.First.Point).ToNormalizedVector

            ' Bei einem Kreis ist jeder Punkt, der nicht am Kreis liegt ein BoundPoint
            _InnerBoundPoint = GetCircleBoundaryPoint(Me.CadPoints.First, vecInnerBuenany, "InnerBoundPoint")
            _OuterBoundPoint = GetCircleBoundaryPoint(Me.CadPoints.Last, vecOuterBuenany, "OuterBoundPoint")

            ' The inner edge point is inserted at index 0, so the list still runs from the inner
            ' end to the outer end, and only when its position passes IsPointOnCircle.
            If Not Me.InnerBoundPoint Is Nothing Then
                If IsPointOnCircle(Me.InnerBoundPoint.Point) Then
                    Dim vec = Circle.CenterPoint - Me.InnerBoundPoint.Point

                    Dim edgePoint As ClsWrapperCadPointOnSurface = New ClsWrapperCadPointOnSurface(Me.InnerBoundPoint)
                    ' The fixed IDs Inner_BP and Outer_BP become the feature names when the list
                    ' is written out.
                    edgePoint.ID = "Inner_BP"
                    edgePoint.CADPointAttribute = ClsWrapperCadPointOnSurface.ENUM_CADPOINT_ATTRIBUTE.IS_POINT_ON_CIRCLE
                    edgePoint.CADPointAttribute = ClsWrapperCadPointOnSurface.ENUM_CADPOINT_ATTRIBUTE.IS_POINT_ON_CIRCLE
                    Me.CadPoints.Insert(0, edgePoint)

                End If
            End If

            ' Appended so that the outer edge point is written last.
            If Not Me.OuterBoundPoint Is Nothing Then
                If IsPointOnCircle(Me.OuterBoundPoint.Point) Then
                    Dim edgePoint As ClsWrapperCadPointOnSurface = New ClsWrapperCadPointOnSurface(Me.OuterBoundPoint)
                    edgePoint.ID = "Outer_BP"
                    edgePoint.CADPointAttribute = ClsWrapperCadPointOnSurface.ENUM_CADPOINT_ATTRIBUTE.IS_POINT_ON_CIRCLE
                    Me.CadPoints.Add(edgePoint)
                End If
            End If
        End If

        ' Rounded to three decimals, e.g. R = 12.34567 gives 12.346. Circle keeps the unrounded R,
        ' which IsPointOnCircle uses.
        Me._Radius = System.Math.Round(Circle.R, 3)

    End Sub

    ''' <summary>
    ''' Accepts a point when two tests pass with tolerance 0.05. Its distance from the centre may
    ''' differ from R by at most that much, and its offset along the normalised circle normal may be
    ''' at most that much. Example with R = 10: a point 10.03 from the centre and 0.02 out of plane
    ''' passes, while one 10.07 from the centre fails the first test. Null inputs and exceptions
    ''' give False.
    ''' </summary>
    Private Function IsPointOnCircle(_Point As Math.SOLLETIX.Point) As Boolean
        Dim strFileName As String = $"{ConstClassName} - {NameOf(IsPointOnCircle)}"
        Try
            If _Point Is Nothing OrElse Me.Circle Is Nothing OrElse Me.Circle.CenterPoint Is Nothing Then
                Return False
            End If
            Dim VecPointToCircleCenter = (_Point - Me.Circle.CenterPoint).ToVector
            If System.Math.Abs(System.Math.Sqrt(VecPointToCircleCenter.DotProduct(VecPointToCircleCenter)) - Circle.R) > constDistanceVallicePoint Then Return False
            Dim VecCircleCenterToPoint = New Math.SOLLETIX.Vektor3(Circle.Normal.X, Circle.Normal.Y, Circle.Normal.Z)
            VecCircleCenterToPoint = VecCircleCenterToPoint.Normalize
            ' Out-of-plane test: the dot product with the unit normal is the signed height of the
            ' point above the circle plane.
            If System.Math.Abs(VecPointToCircleCenter.DotProduct(VecCircleCenterToPoint)) > constDistanceVallicePoint Then Return False
            Return True
        Catch ex As Exception
            Trace.WriteLine($"{strFileName} - {ex.Message}")
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Ermittlung der Richtung mittels Kreuzprodukt der beiden projizierten Vektoren am CAD-Punkt.
    ''' </summary>
    ''' <param name="_CadPoint"></param>
    ''' <param name="_Richtung">Erwartete Richtung</param>
    ''' <returns>VectorPoint Pont with Vector from _Richtung</returns>
    Private Function GetBoundaryPoint(_CadPoint As ClsWrapperCadPointOnSurface, _Richtung As SOLLETIX.Vektor3) As SOLLETIX.VectorPoint
        Dim result As New SOLLETIX.VectorPoint
        Dim strFileName As String = $"{ConstClassName} - {NameOf(GetBoundaryPoint)}"
        Try
            Dim _KreisVector, _VectorPointFirstPoint As SOLLETIX.Vektor3
            Dim result_VectorPoint As New SOLLETIX.VectorPoint
            Dim _Point As New SOLLETIX.Point
            Dim _Vector As New SOLLETIX.Vektor3
            Dim VectorPointFirstPoint As SOLLETIX.VectorPoint = Nothing
            Dim VectorPointLastPoint As SOLLETIX.VectorPoint = Nothing
            ' First projection onto CAD curves asks for the surface normal at the projected point;
            ' _Point and _Vector receive the outputs.
            Dim crFirst As PCDLRN.ENUM_CAD_RESULT = CAD.CADProjectPoint(_CadPoint.X,
                                                                    _CadPoint.Y,
                                                                    _CadPoint.Z,
                                                                    (ENUM_CAD_GEOMETRY_FILTER_FLAGS.CAD_GEOM_CURVE_MASK),
                                                                    PCDLRN.ENUM_CAD_VECTOR_OPTION.CAD_VECTOR_SURFACE_NORMAL_POINT,
                                                                    PCDLRN.ENUM_CAD_SURFACE_BOUNDARY_OPTION.CAD_SURFACE_BOUNDARY_NONE,
                                    _Point.X, _Point.Y, _Point.Z,
                                    _Vector.I, _Vector.J, _Vector.K, Nothing)

            If crFirst = PCDLRN.ENUM_CAD_RESULT.CAD_OK Then
                ' Cloned because the second projection writes into the same _Point and _Vector
                ' variables.
                VectorPointFirstPoint = New SOLLETIX.VectorPoint(_Point.Clone(), _Vector.Clone())
            End If

            ' Den Vector ins Günstig Ergebniss rechen
            Dim crLast As PCDLRN.ENUM_CAD_RESULT = CAD.CADProjectPoint(_CadPoint.X,
                                                                    _CadPoint.Y,
                                                                    _CadPoint.Z,
                                                                    (ENUM_CAD_GEOMETRY_FILTER_FLAGS.CAD_GEOM_CURVE_MASK),
                                                                    PCDLRN.ENUM_CAD_VECTOR_OPTION.CAD_VECTOR_NO_VECTOR,
                                                                    PCDLRN.ENUM_CAD_SURFACE_BOUNDARY_OPTION.CAD_SURFACE_BOUNDARY_NONE,
                                    _Point.X, _Point.Y, _Point.Z,
                                    _Vector.I, _Vector.J, _Vector.K, Nothing)

            If crLast = PCDLRN.ENUM_CAD_RESULT.CAD_OK Then
                VectorPointLastPoint = New SOLLETIX.VectorPoint(_Point.Clone(), _Vector.Clone())
            End If

            'fehler abfrage
            If VectorPointFirstPoint Is Nothing Or VectorPointLastPoint Is Nothing Then Throw New Exception($"Fehler beim Suchen der Kreis Boundarypunkte")

            ' The cross product of the two returned vectors gives the circle direction. The
            ' result's vector is the negated projection of _Richtung onto it, placed at the first
            ' projected point.
            _KreisVector = SOLLETIX.Structures.Vektor3.Cross(VectorPointFirstPoint.Vector, VectorPointLastPoint.Vector)
            _VectorPointFirstPoint = -_Richtung.ProjectedToVector(_KreisVector)
            result = New SOLLETIX.VectorPoint(VectorPointFirstPoint.Point, _VectorPointFirstPoint.Clone())

        Catch ex As Exception
            Trace.WriteLine($"{strFileName} - {ex.Message}")
            result = Nothing
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Builds the edge point at _CadPoint's own position. Its end vector is the expected direction
    ''' projected onto the normalised cross product of the point's surface vector and the circle's
    ''' vector, an axis perpendicular to both. The point's surface vector is kept as the edge
    ''' point's normal and _ID as its name. Any exception, such as a missing Circle or point, is
    ''' traced and Nothing is returned.
    ''' </summary>
    Private Function GetCircleBoundaryPoint(_CadPoint As ClsWrapperCadPointOnSurface, _ErwarteteRichtung As SOLLETIX.Vektor3, _ID As String) As ClsEdgePoint
        Dim result As ClsEdgePoint = New ClsEdgePoint
        Dim strFileName As String = $"{ConstClassName} - {NameOf(GetBoundaryPoint)}"

        Try
            Dim result_VectorPoint As New SOLLETIX.VectorPoint
            Dim _Point As New SOLLETIX.Point
            Dim _Vector As New SOLLETIX.Vektor3
            Dim VecToCircleCenter As SOLLETIX.Vektor3 = (Me.Circle.CenterPoint - _CadPoint.Point).ToNormalizedVector
            Dim vecTorsionCAD As SOLLETIX.Vektor3 = SOLLETIX.Structures.Vektor3.Cross(_CadPoint.Vector, Me.Circle.Vector)
            vecTorsionCAD = vecTorsionCAD.Normalize
            Dim _EndVector As SOLLETIX.Vektor3 = _ErwarteteRichtung.ProjectedToVector(vecTorsionCAD)
            result = New ClsEdgePoint(_CadPoint.Point, _EndVector, _CadPoint.Vector, _ID)
        Catch ex As Exception
            Trace.WriteLine($"{strFileName} - {ex.Message}")
            result = Nothing
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Created on first access and cached in _Command_WriteCadCircleToPCD; the can-execute function
    ''' always returns True.
    ''' </summary>
    Public ReadOnly Property Command_WriteCadCircleToPCD As RelayCommand.RelayCommand
        Get
            If _Command_WriteCadCircleToPCD Is Nothing Then
                _Command_WriteCadCircleToPCD = New RelayCommand.RelayCommand(
                                Async Sub(obj)
                                    Dim strFileName As String = $"{NameOf(ClsWrapperCADPolyLineOnSurface)} - {NameOf(Command_WriteCadCircleToPCD)}"
                                    Dim mainWindow As System.Windows.Window = System.Windows.Application.Current.MainWindow
                                    Try
                                        mainWindow.Cursor = System.Windows.Input.Cursors.Wait
                                        Await Task.Run(AddressOf WriteCadCircleToPCD)
                                    Catch ex As Exception
                                        ' Exceptions from the task, including a missing current
                                        ' command, reach the user only as this warning box.
                                        System.Windows.MessageBox.Show(ex.Message, strFileName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
                                    Finally
                                        mainWindow.Cursor = System.Windows.Input.Cursors.Arrow
                                    End Try

                                End Sub,
                                Function() True)
            End If
            Return _Command_WriteCadCircleToPCD
        End Get
    End Property
    ''' <summary>
    ''' Writes the circle as one group at the current command, with the group name taken from
    ''' CadSequence (sequence 4 gives 4_CadCircle_Segment). It then writes each point in list order,
    ''' with the inner edge point first and the outer one last when present.
    ''' </summary>
    Private Sub WriteCadCircleToPCD()
        Dim curCmd As PCDLRN.Command = CAD.Parent.Commands.CurrentCommand
        ' Without a current command there is no insertion position, so the write stops before any
        ' group is created.
        If curCmd Is Nothing Then Throw New ArgumentNullException($"curCmd")

        Dim cadWriter As ClsUID = New ClsUID(curCmd)
        Dim strGroupName As String = $"{Me.CadSequence}_CadCircle_Segment"
        ' The command returned for the new group is the position passed to every point write
        ' below.
        curCmd = cadWriter.CreateAndWriteGroupToPCD(curCmd, strGroupName)

        For Each wcadPoint As ClsWrapperCadPointOnSurface In Me.CadPoints
            ' Edge points are written as auto line features from their edge vector; all other
            ' points are written as vector points.
            If wcadPoint.IsEdgePoint Then
                wcadPoint.EdgeVector.WriteToPCDAsAutoLineFeature(curCmd, wcadPoint.ID)
            Else
                wcadPoint.VP.SchreibeVektorpunkt(curCmd, wcadPoint.ID)

            End If
        Next

        ' Closing the group and moving the cursor past its end command keeps later insertions
        ' outside the group.
        cadWriter.Group.CloseGroupAndPositionCursonBehindEndGroupCommand()
    End Sub

    Private _Command_WriteCadCircleToPCD As RelayCommand.RelayCommand
End Class
