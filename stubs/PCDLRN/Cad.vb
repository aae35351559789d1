' Stand-in for PC-DMIS's automation interface (PCDLRN): the CAD model of a routine, held in
' memory as polylines of surface points (position and surface normal).

Public Interface ICadHandle
    Property Collection As Integer
    Property PartInstanceId As Integer
    Property SubCadId As Integer
    Property CadSequence As Integer
End Interface

Public Interface CadHandle
    Inherits ICadHandle
End Interface

Public Interface CadPointOnSurface
    Property X As Double
    Property Y As Double
    Property Z As Double
    Property I As Double
    Property J As Double
    Property K As Double
    ReadOnly Property Application As Application
    ReadOnly Property Parent As CadPointsOnSurface
End Interface

Public Interface CadPointsOnSurface
    Function Item(Num As Integer) As CadPointOnSurface
    Function _Item(Num As Integer) As CadPointOnSurface
    ReadOnly Property Application As Application
    ReadOnly Property Count As Integer
    Property NewEnum As Object
    ReadOnly Property Parent As CadPolyLineOnSurface
End Interface

Public Interface CadPolyLineOnSurface
    ReadOnly Property Application As Application
    ReadOnly Property CadPoints As CadPointsOnSurface
    Property Closed As Boolean
    ReadOnly Property Parent As CadPolyLinesOnSurface
End Interface

Public Interface CadPolyLinesOnSurface
    Function Item(Num As Integer) As CadPolyLineOnSurface
    Function _Item(Num As Integer) As CadPolyLineOnSurface
    ReadOnly Property Application As Application
    ReadOnly Property Count As Integer
    Property NewEnum As Object
    ReadOnly Property Parent As CadModel
End Interface

''' <summary>Where a CAD result lies in the model.</summary>
Partial Public Class CadHandleClass
    Implements CadHandle
    Public Property Collection As Integer Implements ICadHandle.Collection
    Public Property PartInstanceId As Integer Implements ICadHandle.PartInstanceId
    Public Property SubCadId As Integer Implements ICadHandle.SubCadId
    Public Property CadSequence As Integer Implements ICadHandle.CadSequence
End Class

Partial Public Class CadPointOnSurfaceClass
    Implements CadPointOnSurface

    Private ReadOnly m_Parent As CadPointsOnSurfaceClass

    Friend Sub New(parent As CadPointsOnSurfaceClass, x As Double, y As Double, z As Double, i As Double, j As Double, k As Double)
        m_Parent = parent
        Me.X = x : Me.Y = y : Me.Z = z
        Me.I = i : Me.J = j : Me.K = k
    End Sub

    Public Property X As Double Implements CadPointOnSurface.X
    Public Property Y As Double Implements CadPointOnSurface.Y
    Public Property Z As Double Implements CadPointOnSurface.Z
    Public Property I As Double Implements CadPointOnSurface.I
    Public Property J As Double Implements CadPointOnSurface.J
    Public Property K As Double Implements CadPointOnSurface.K

    Public ReadOnly Property Application As Application Implements CadPointOnSurface.Application
        Get
            Return m_Parent.Application
        End Get
    End Property

    Public ReadOnly Property Parent As CadPointsOnSurface Implements CadPointOnSurface.Parent
        Get
            Return m_Parent
        End Get
    End Property

End Class

Partial Public Class CadPointsOnSurfaceClass
    Implements CadPointsOnSurface

    Private ReadOnly m_Parent As CadPolyLineOnSurfaceClass
    Friend ReadOnly m_Points As New List(Of CadPointOnSurfaceClass)

    Friend Sub New(parent As CadPolyLineOnSurfaceClass)
        m_Parent = parent
    End Sub

    ''' <summary>1-based.</summary>
    Public Function Item(Num As Integer) As CadPointOnSurface Implements CadPointsOnSurface.Item
        Return m_Points(Num - 1)
    End Function

    Public Function _Item(Num As Integer) As CadPointOnSurface Implements CadPointsOnSurface._Item
        Return Item(Num)
    End Function

    Public ReadOnly Property Application As Application Implements CadPointsOnSurface.Application
        Get
            Return m_Parent.Application
        End Get
    End Property

    Public ReadOnly Property Count As Integer Implements CadPointsOnSurface.Count
        Get
            Return m_Points.Count
        End Get
    End Property

    Public Property NewEnum As Object Implements CadPointsOnSurface.NewEnum
        Get
            Return m_Points.GetEnumerator()
        End Get
        Set(value As Object)
            Throw New NotSupportedException()
        End Set
    End Property

    Public ReadOnly Property Parent As CadPolyLineOnSurface Implements CadPointsOnSurface.Parent
        Get
            Return m_Parent
        End Get
    End Property

End Class

Partial Public Class CadPolyLineOnSurfaceClass
    Implements CadPolyLineOnSurface

    Private ReadOnly m_Parent As CadPolyLinesOnSurfaceClass
    Private ReadOnly m_Points As CadPointsOnSurfaceClass

    Friend Sub New(parent As CadPolyLinesOnSurfaceClass)
        m_Parent = parent
        m_Points = New CadPointsOnSurfaceClass(Me)
    End Sub

    ''' <summary>Appends a surface point with its normal.</summary>
    Friend Sub AddPoint(x As Double, y As Double, z As Double, i As Double, j As Double, k As Double)
        m_Points.m_Points.Add(New CadPointOnSurfaceClass(m_Points, x, y, z, i, j, k))
    End Sub

    Public ReadOnly Property Application As Application Implements CadPolyLineOnSurface.Application
        Get
            Return m_Parent.Application
        End Get
    End Property

    Public ReadOnly Property CadPoints As CadPointsOnSurface Implements CadPolyLineOnSurface.CadPoints
        Get
            Return m_Points
        End Get
    End Property

    Public Property Closed As Boolean Implements CadPolyLineOnSurface.Closed

    Public ReadOnly Property Parent As CadPolyLinesOnSurface Implements CadPolyLineOnSurface.Parent
        Get
            Return m_Parent
        End Get
    End Property

End Class

Partial Public Class CadPolyLinesOnSurfaceClass
    Implements CadPolyLinesOnSurface

    Private ReadOnly m_Parent As CadModel
    Friend ReadOnly m_Lines As New List(Of CadPolyLineOnSurfaceClass)

    Friend Sub New(parent As CadModel)
        m_Parent = parent
    End Sub

    Friend Function AddPolyLine() As CadPolyLineOnSurfaceClass
        Dim pl As New CadPolyLineOnSurfaceClass(Me)
        m_Lines.Add(pl)
        Return pl
    End Function

    ''' <summary>1-based.</summary>
    Public Function Item(Num As Integer) As CadPolyLineOnSurface Implements CadPolyLinesOnSurface.Item
        Return m_Lines(Num - 1)
    End Function

    Public Function _Item(Num As Integer) As CadPolyLineOnSurface Implements CadPolyLinesOnSurface._Item
        Return Item(Num)
    End Function

    Public ReadOnly Property Application As Application Implements CadPolyLinesOnSurface.Application
        Get
            Return m_Parent.Application
        End Get
    End Property

    Public ReadOnly Property Count As Integer Implements CadPolyLinesOnSurface.Count
        Get
            Return m_Lines.Count
        End Get
    End Property

    Public Property NewEnum As Object Implements CadPolyLinesOnSurface.NewEnum
        Get
            Return m_Lines.GetEnumerator()
        End Get
        Set(value As Object)
            Throw New NotSupportedException()
        End Set
    End Property

    Public ReadOnly Property Parent As CadModel Implements CadPolyLinesOnSurface.Parent
        Get
            Return m_Parent
        End Get
    End Property

End Class

''' <summary>The CAD model of a routine: the surface polylines it holds.</summary>
Partial Public Class CadModel

    Private ReadOnly m_PartProgram As PartProgram
    Friend ReadOnly m_PolyLineSets As New List(Of CadPolyLinesOnSurfaceClass)

    Friend Sub New(pp As PartProgram)
        m_PartProgram = pp
    End Sub

    Public ReadOnly Property Application As Application
        Get
            Return m_PartProgram.Application
        End Get
    End Property

    Public ReadOnly Property Parent As PartProgram
        Get
            Return m_PartProgram
        End Get
    End Property

    ''' <summary>A new set of polylines that belongs to this model.</summary>
    Friend Function NewPolyLines() As CadPolyLinesOnSurfaceClass
        Dim s As New CadPolyLinesOnSurfaceClass(Me)
        m_PolyLineSets.Add(s)
        Return s
    End Function

    Public Function GetEmptyCadHandle() As CadHandle
        Return New CadHandleClass()
    End Function

    ''' <summary>
    ''' Projects X, Y, Z onto the nearest surface point the model holds and gives its position
    ''' and, unless no vector is asked for, its normal. Fails when the model holds no points.
    ''' </summary>
    Public Function CADProjectPoint(X As Double, Y As Double, Z As Double, Filter As ENUM_CAD_GEOMETRY_FILTER_FLAGS, VectorOption As ENUM_CAD_VECTOR_OPTION, BoundaryOption As ENUM_CAD_SURFACE_BOUNDARY_OPTION,
                                    ByRef OutX As Double, ByRef OutY As Double, ByRef OutZ As Double, ByRef OutI As Double, ByRef OutJ As Double, ByRef OutK As Double, Handle As CadHandle) As ENUM_CAD_RESULT
        Dim best As CadPointOnSurfaceClass = Nothing
        Dim bestD As Double = Double.MaxValue
        Dim bestLine, bestSet As Integer
        For s = 0 To m_PolyLineSets.Count - 1
            For l = 0 To m_PolyLineSets(s).m_Lines.Count - 1
                Dim pts = CType(m_PolyLineSets(s).m_Lines(l).CadPoints, CadPointsOnSurfaceClass).m_Points
                For Each p In pts
                    ' Every candidate is a stored polyline point, so the result is always one of
                    ' the held points and never a point between them, whereas PC-DMIS projects
                    ' onto the CAD surfaces themselves. BoundaryOption is ignored, and Filter only
                    ' picks the return code.
                    Dim d As Double = (p.X - X) ^ 2 + (p.Y - Y) ^ 2 + (p.Z - Z) ^ 2
                    If d < bestD Then
                        bestD = d : best = p : bestLine = l + 1 : bestSet = s + 1
                    End If
                Next
            Next
        Next
        If best Is Nothing Then Return ENUM_CAD_RESULT.CAD_NO_GEOMETRY
        OutX = best.X : OutY = best.Y : OutZ = best.Z
        If VectorOption <> ENUM_CAD_VECTOR_OPTION.CAD_VECTOR_NO_VECTOR Then
            Dim sign As Double = If(VectorOption = ENUM_CAD_VECTOR_OPTION.ENUM_CAD_VECTOR_REVERSE, -1.0, 1.0)
            OutI = sign * best.I : OutJ = sign * best.J : OutK = sign * best.K
        End If
        If Handle IsNot Nothing Then
            Handle.Collection = bestSet
            Handle.CadSequence = bestLine
        End If
        Return If(Filter = ENUM_CAD_GEOMETRY_FILTER_FLAGS.CAD_GEOMETRY_FILTER_SURFACE, ENUM_CAD_RESULT.CAD_POINTPROJECT, ENUM_CAD_RESULT.CAD_OK)
    End Function

    ''' <summary>
    ''' Where the line through X, Y, Z along I, J, K meets the surface: the model point nearest to
    ''' the line gives the surface there (its tangent plane), and the line is cut with it. Fails
    ''' when the model holds no points; with CAD_ITX_SLICE_ALL the hit counts as the primary
    ''' of the alternatives along the line.
    ''' </summary>
    Public Function CADIntersectLine(X As Double, Y As Double, Z As Double, I As Double, J As Double, K As Double, Filter As ENUM_CAD_GEOMETRY_FILTER_FLAGS, VectorOption As ENUM_CAD_VECTOR_OPTION, BoundaryOption As ENUM_CAD_SURFACE_BOUNDARY_OPTION, Flags As ENUM_CAD_LINE_INTERSECT_FLAGS,
                                     ByRef OutX As Double, ByRef OutY As Double, ByRef OutZ As Double, ByRef OutI As Double, ByRef OutJ As Double, ByRef OutK As Double, Handle As CadHandle) As ENUM_CAD_RESULT
        Dim l As Double = System.Math.Sqrt(I * I + J * J + K * K)
        Dim best As CadPointOnSurfaceClass = Nothing
        Dim bestD As Double = Double.MaxValue
        Dim bestLine, bestSet As Integer
        For st = 0 To m_PolyLineSets.Count - 1
            For pl = 0 To m_PolyLineSets(st).m_Lines.Count - 1
                For Each p In CType(m_PolyLineSets(st).m_Lines(pl).CadPoints, CadPointsOnSurfaceClass).m_Points
                    ' The hit comes from the tangent plane at the stored point nearest the line,
                    ' not from the CAD surface the line meets as in PC-DMIS, so it drifts from the
                    ' true surface away from that point. BoundaryOption is ignored, and Flags and
                    ' Filter only pick the return code.
                    Dim t As Double = ((p.X - X) * I + (p.Y - Y) * J + (p.Z - Z) * K) / (l * l)
                    Dim d As Double = (p.X - X - t * I) ^ 2 + (p.Y - Y - t * J) ^ 2 + (p.Z - Z - t * K) ^ 2
                    If d < bestD Then bestD = d : best = p : bestLine = pl + 1 : bestSet = st + 1
                Next
            Next
        Next
        If best Is Nothing Then Return ENUM_CAD_RESULT.CAD_NO_GEOMETRY
        If Handle IsNot Nothing Then
            Handle.Collection = bestSet
            Handle.CadSequence = bestLine
        End If
        Dim dn As Double = I * best.I + J * best.J + K * best.K
        Dim s As Double = If(System.Math.Abs(dn) < 0.000000001, ((best.X - X) * I + (best.Y - Y) * J + (best.Z - Z) * K) / (l * l),
                             ((best.X - X) * best.I + (best.Y - Y) * best.J + (best.Z - Z) * best.K) / dn)
        OutX = X + s * I : OutY = Y + s * J : OutZ = Z + s * K
        Dim sign As Double = If(VectorOption = ENUM_CAD_VECTOR_OPTION.ENUM_CAD_VECTOR_REVERSE, -1.0, 1.0)
        OutI = sign * best.I : OutJ = sign * best.J : OutK = sign * best.K
        Return If(Flags = ENUM_CAD_LINE_INTERSECT_FLAGS.CAD_ITX_SLICE_ALL, ENUM_CAD_RESULT.CAD_SUCCESS_FOUND_PRIMARY_ALT, ENUM_CAD_RESULT.CAD_OK)
    End Function

    ''' <summary>
    ''' The model cut with the plane through X, Y, Z with normal I, J, K: of each polyline the points
    ''' within Tolerance of the plane (and within CutoffDistance of X, Y, Z when that is above 0),
    ''' laid onto the plane when ProjectPoints is set. Sorting and tessellation leave the held points as they are.
    ''' </summary>
    Public Function CADSliceEx(X As Double, Y As Double, Z As Double, I As Double, J As Double, K As Double, Tolerance As Double, ProjectPoints As Boolean, SortPolylines As Boolean, CutoffDistance As Double, TessellationFactor As Double) As CadPolyLinesOnSurface
        Dim l As Double = System.Math.Sqrt(I * I + J * J + K * K)
        Dim result As New CadPolyLinesOnSurfaceClass(Me)
        For Each st In m_PolyLineSets
            For Each pl In st.m_Lines
                Dim cut As CadPolyLineOnSurfaceClass = Nothing
                For Each p In CType(pl.CadPoints, CadPointsOnSurfaceClass).m_Points
                    Dim d As Double = ((p.X - X) * I + (p.Y - Y) * J + (p.Z - Z) * K) / l
                    If System.Math.Abs(d) > Tolerance Then Continue For
                    If CutoffDistance > 0 AndAlso (p.X - X) ^ 2 + (p.Y - Y) ^ 2 + (p.Z - Z) ^ 2 > CutoffDistance ^ 2 Then Continue For
                    Dim f As Double = If(ProjectPoints, d / l, 0.0)
                    If cut Is Nothing Then cut = result.AddPolyLine()
                    cut.AddPoint(p.X - f * I, p.Y - f * J, p.Z - f * K, p.I, p.J, p.K)
                Next
            Next
        Next
        Return result
    End Function

End Class
