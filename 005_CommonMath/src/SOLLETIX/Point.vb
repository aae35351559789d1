' Holds a 3D point in its own X, Y and Z fields while inheriting from GeometRi's Point3d, and
' converts coordinates to and from PCDLRN PointData, GeometRi Point3d and Vektor3. The arithmetic
' operators and the tolerance-based Equals support the line tests, which build on one another:
' DistanceToLine uses ProjectToLine, IsPointOnLine compares that distance with 1e-5, and
' IsPointBetweenStartPointAndEndPoint and IsPointLaysOnBoundedLine both require IsPointOnLine.
' WriteMoveCommand and the Command overload of ToLocalCoordinates move the parent list's insertion
' point behind the given command, so the order of calls decides where later commands land.
Imports System.Runtime.InteropServices
Imports Common.Math.SOLLETIX.Structures
Imports GeometRi
Imports PCDLRN
Imports System.Windows
Imports System.Globalization

Namespace SOLLETIX
''' <summary>
''' Every constructor passes Nothing to the GeometRi base and then sets only this class's own _X, _Y
''' and _Z, so every coordinate read by members of this class comes from those fields.
''' </summary>
<Serializable()>
Public Class Point
    Inherits GeometRi.Point3d
    Implements ICloneable

    Public Sub New()
        MyBase.New(Nothing)
    End Sub

    ''' <summary>
    ''' Reads the coordinates from a feature command through GetData, relative to the alignment that
    ''' is current in the command's parent list. If cmd or its FeatureCommand is Nothing, the
    ''' constructor returns early and the point stays at (0, 0, 0), the default of the Double
    ''' fields.
    ''' </summary>
    Public Sub New(ByVal cmd As PCDLRN.Command)
        MyBase.New(Nothing)

        If cmd Is Nothing Then Exit Sub
        If cmd.FeatureCommand Is Nothing Then Exit Sub

        ' Commandkoordinaten nehmen
        Dim PointData As PCDLRN.PointData = New PCDLRN.PointData
        If PointData IsNot Nothing Then
            CType(cmd.FeatureCommand, IFeatCmd).GetData(PointData,
           CType(0, PCDLRN.FDATA_TYPES),
           CType(2, PCDLRN.FDATA_DATASET),
           CType(13, PCDLRN.FDATA_COORDSYS),
           cmd.Parent.CurrentAlignment.ID, CType(0, PCDLRN.ENUM_PLANE_TYPE))

            Me.X = PointData.X
            Me.Y = PointData.Y
            Me.Z = PointData.Z
        End If
    End Sub

    Public Sub New(ByVal X As Double, ByVal Y As Double, ByVal Z As Double)
        MyBase.New(Nothing)
        Me.X = X
        Me.Y = Y
        Me.Z = Z
    End Sub

    ''' <summary>
    ''' Copies the three values, so later changes to P do not affect the new point; P must not be
    ''' Nothing.
    ''' </summary>
    Public Sub New(ByVal P As Point)
        MyBase.New(Nothing)
        Me.X = P.X
        Me.Y = P.Y
        Me.Z = P.Z
    End Sub

    Public Sub New(ByVal PointData As PCDLRN.PointData)
        MyBase.New(Nothing)
        Me.X = PointData.X
        Me.Y = PointData.Y
        Me.Z = PointData.Z
    End Sub

    ''' <summary>
    ''' Get returns a new Point3d on every call, so changing the returned object never changes this
    ''' point. Assign the property to write back. It only mirrors X, Y and Z, which are saved
    ''' themselves, so it stays out of the XML.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore>
    Public Property Point3D As Point3d
        Get
            Return New Point3d(X, Y, Z)
        End Get
        Set(ByVal Value As Point3d)
            Me.X = Value.X
            Me.Y = Value.Y
            Me.Z = Value.Z
        End Set
    End Property

    ''' <summary>
    ''' Adds component by component, for example (1, 2, 3) + (4, 5, 6) = (5, 7, 9); every operator
    ''' here returns a new Point and leaves its operands unchanged.
    ''' </summary>
    Public Shared Operator +(ByVal P1 As Point, ByVal P2 As Point) As Point
        Dim PR As Point = New Point(P1.X + P2.X, P1.Y + P2.Y, P1.Z + P2.Z)
        Return PR
    End Operator

    Public Shared Operator +(ByVal P As Point, ByVal V As Vektor3) As Point
        Dim PR As Point = New Point(P.X + V.I, P.Y + V.J, P.Z + V.K)
        Return PR
    End Operator

    Public Shared Operator -(ByVal P1 As Point, ByVal P2 As Point) As Point
        Dim PR As Point = New Point(P1.X - P2.X, P1.Y - P2.Y, P1.Z - P2.Z)
        Return PR
    End Operator

    Public Shared Operator -(ByVal P As Point, ByVal V As Vektor3) As Point
        Dim PR As Point = New Point(P.X - V.I, P.Y - V.J, P.Z - V.K)
        Return PR
    End Operator

    ''' <summary>
    ''' Scalar multiplication is defined for both operand orders with the same result: for P = (1,
    ''' 2, 3), both 2 * P and P * 2 give (2, 4, 6).
    ''' </summary>
    Public Shared Operator *(ByVal D As Double, ByVal P As Point) As Point
        Dim PR As Point = New Point(D * P.X, D * P.Y, D * P.Z)
        Return PR
    End Operator

    Public Shared Operator *(ByVal P As Point, ByVal D As Double) As Point
        Dim PR As Point = New Point(D * P.X, D * P.Y, D * P.Z)
        Return PR
    End Operator

    ''' <summary>
    ''' Division follows Double rules and does not throw for D = 0: (1, 0, -1) / 0 gives (+Infinity,
    ''' NaN, -Infinity).
    ''' </summary>
    Public Shared Operator /(ByVal P As Point, ByVal D As Double) As Point
        Dim PR As Point = New Point(P.X / D, P.Y / D, P.Z / D)
        Return PR
    End Operator

    Public Shared Operator -(ByVal P As Point) As Point
        Dim PR As Point = New Point(-P.X, -P.Y, -P.Z)
        Return PR
    End Operator


    Protected _X As Double
    Public Property X() As Double
        Get
            Return _X
        End Get
        Set(ByVal Value As Double)
            _X = Value
        End Set
    End Property

    ' Y-Koordinate
    Protected _Y As Double
    Public Property Y() As Double
        Get
            Return _Y
        End Get
        Set(ByVal Value As Double)
            _Y = Value
        End Set
    End Property

    ' Z-Koordinate
    Protected _Z As Double
    Public Property Z() As Double
        Get
            Return _Z
        End Get
        Set(ByVal Value As Double)
            _Z = Value
        End Set
    End Property

    ''' <summary>
    ''' Two points are equal when their Euclidean distance is below 1e-9, so (0, 0, 0) and (1e-10,
    ''' 0, 0) are equal; an obj that is not a Point, including Nothing, gives False. Because the
    ''' test uses a tolerance, it is not transitive: neighbours 0.6e-9 apart are equal, while points
    ''' 1.2e-9 apart are not.
    ''' </summary>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Dim otherPoint As Point = TryCast(obj, Point)
        If otherPoint Is Nothing Then
            Return False
        End If
        Dim Differrence As Point = Me - otherPoint
        If Differrence.Lenght < 0.000000001 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' The distance is the length of (foot on the line minus this point). ProjectToLine returns
    ''' Nothing when it catches an exception, and the subtraction then throws a
    ''' NullReferenceException here.
    ''' </summary>
    Public Function DistanceToLine(_Line As Line) As Double
        Return (Me.Clone.ProjectToLine(_Line) - Me).Lenght
    End Function

    ''' <summary>
    ''' This tolerance is 1e-5, four orders of magnitude looser than the 1e-9 used by Equals.
    ''' </summary>
    Public Function IsPointOnLine(_Line As Line) As Boolean
        Return DistanceToLine(_Line) < 0.00001
    End Function

    ''' <summary>
    ''' Accepts the point only if it lies on the line, the unit direction from Line.Point to it
    ''' matches Line.Vector within 1e-5, and its distance from Line.Point is at most Line.Length.
    ''' Example with Line.Point (0, 0, 0), Vector (1, 0, 0) and Length 10: (4, 0, 0) gives direction
    ''' (1, 0, 0), difference 0 and 4 &lt;= 10, so True; (-4, 0, 0) gives a difference of length 2,
    ''' so False; (12, 0, 0) fails on 12 &gt; 10.
    ''' </summary>
    Public Function IsPointBetweenStartPointAndEndPoint(_Line As Line) As Boolean
        If IsPointOnLine(_Line) = False Then
            Return False
        End If
        Dim P_S_X = -_Line.Point + Me
        Dim VektorToPoint = P_S_X.ToNormalizedVector()


        Dim S_DirectionCorrect = _Line.Vector + VektorToPoint
        Dim S_DirectionInverted = _Line.Vector - VektorToPoint

        Dim IsDirectionCorrekt As Boolean = False
        If S_DirectionInverted.Lenght < 0.00001 Then
            IsDirectionCorrekt = True
        End If

        ' A Length of 0 or NaN fails the > 0 test, so such a line never contains a point here.
        If IsDirectionCorrekt AndAlso _Line.Length > 0 Then
            Return P_S_X.Lenght <= _Line.Length
        End If

        Return False
    End Function

    ' pcdPoint
    Public Function CreatePointData() As PCDLRN.PointData
        ' Builds a new PCDLRN PointData from X, Y and Z; ToPCDPointData produces the same values.
        Dim erg As PCDLRN.PointData = New PCDLRN.PointData
        erg.X = Me.X
        erg.Y = Me.Y
        erg.Z = Me.Z
        Return erg
    End Function

    ' Macht einen Move-Befehl
    Public Function WriteMoveCommand(ByRef Cmd As PCDLRN.Command) As PCDLRN.Command
        ' pcdOut starts as the passed command, so that if anything in the Try fails the Catch can
        ' set the caller's ByRef Cmd back to it; the function then returns Nothing.
        Dim pcdOut As PCDLRN.Command = Cmd
        Dim MethodName As String = String.Format("{0} - {1}", "Point", "WriteMoveCommand")

        Try
            If Cmd Is Nothing Then
                pcdOut = Nothing
                Return Nothing
            End If

            Dim Parent As Commands = Cmd.Parent
            ' The insertion point is set first so the new command lands behind Cmd. On success the
            ' ByRef Cmd refers to the new command and the insertion point sits behind it, so
            ' repeated calls with the same variable append commands in call order.
            Parent.InsertionPointAfter(Cmd)

            Cmd = Parent.Add(CType(150, PCDLRN.OBTYPE), True)
            Cmd.Marked = True

            ' InvariantCulture writes a period as the decimal separator whatever the system
            ' locale, so 12.5 becomes "12.5" and not "12,5".
            Cmd.PutText(CStr(X.ToString(CultureInfo.InvariantCulture)), CType(7, PCDLRN.ENUM_FIELD_TYPES), 0)
            Cmd.PutText(CStr(Y.ToString(CultureInfo.InvariantCulture)), CType(8, PCDLRN.ENUM_FIELD_TYPES), 0)
            Cmd.PutText(CStr(Z.ToString(CultureInfo.InvariantCulture)), CType(9, PCDLRN.ENUM_FIELD_TYPES), 0)

            Cmd.ReDraw()

            Parent.InsertionPointAfter(Cmd)
            pcdOut = Cmd
        Catch ex As Exception
            System.Windows.MessageBox.Show(ex.Message, MethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
            Cmd = pcdOut
            pcdOut = Nothing
        End Try


        Return pcdOut

    End Function

    ''' <summary>
    ''' Applies the forward transform of the current alignment's CadToPartMatrix, reading the
    ''' alignment after the insertion point has been placed behind Cmd; that insertion point stays
    ''' in effect after the call. A Nothing Cmd returns Nothing. Transform.CADtoPART makes the same
    ''' forward call for vectors, with transformation type 1 instead of 0.
    ''' </summary>
    Public Function ToLocalCoordinates(ByVal Cmd As PCDLRN.Command) As Point
        If Cmd Is Nothing Then
            Return Nothing
        End If

        Dim Cmnd As Commands = Cmd.Parent

        Cmnd.InsertionPointAfter(Cmd)

        Dim AlignMentCommand As AlignCmnd = Cmnd.CurrentAlignment.AlignmentCommand

        Dim PCD_Pkt As PointData = CreatePointData()
        AlignMentCommand.CadToPartMatrix.TransformDataForward(PCD_Pkt, CType(0, ENUM_TRANSFORMATION_TYPES), CType(0, ENUM_PLANE_TYPE))
        Return Point3.ConvertPointData(PCD_Pkt)
    End Function


    ''' <summary>
    ''' Applies the same transform as the overload above, but to a matrix the caller supplies, so no
    ''' command list's insertion point is touched.
    ''' </summary>
    Public Function ToLocalCoordinates(ByVal KSDmisMatrix As DmisMatrix) As Point
        If KSDmisMatrix Is Nothing Then
            Return Nothing
        End If


        Dim PCD_Pkt As PointData = CreatePointData()
        KSDmisMatrix.TransformDataForward(PCD_Pkt, CType(0, ENUM_TRANSFORMATION_TYPES), CType(0, ENUM_PLANE_TYPE))
        Return Point3.ConvertPointData(PCD_Pkt)
    End Function

    ''' <summary>
    ''' Sets all three coordinates in place, unlike the operators, which return new points.
    ''' </summary>
    Public Sub XYZ(ByVal X As Double, ByVal Y As Double, ByVal Z As Double)
        Me.X = X
        Me.Y = Y
        Me.Z = Z
    End Sub

    Public Function ToPCDPointData() As PCDLRN.PointData
        Dim erg As PCDLRN.PointData = New PCDLRN.PointData
        erg.X = Me.X
        erg.Y = Me.Y
        erg.Z = Me.Z

        Return erg
    End Function

    Public Function ToGeometRiPoint3d() As Point3d
        Dim erg As Point3d = New Point3d(Me.X, Me.Y, Me.Z)
        Return erg
    End Function

    ''' <summary>
    ''' Treats the point as a position vector from the origin; ToNormalizedVector builds the same
    ''' vector and then calls Vektor3.Normalize on it.
    ''' </summary>
    Public Function ToVector() As Vektor3

        Dim VKoord As Vektor3 = New Vektor3()
        VKoord.I = X
        VKoord.J = Y
        VKoord.K = Z

        Return VKoord
    End Function

    Public Function ToNormalizedVector() As Vektor3

        Dim VKoord As Vektor3 = New Vektor3()
        VKoord.I = X
        VKoord.J = Y
        VKoord.K = Z

        VKoord.Normalize()

        Return VKoord
    End Function

    ''' <summary>
    ''' Gives the Euclidean distance from the origin, so (3, 4, 0) gives 5. Applied to the
    ''' difference of two points it gives their distance, which is how Equals and the line tests use
    ''' it.
    ''' </summary>
    Public ReadOnly Property Lenght As Double
        Get
            Dim LenghtValue As Double = System.Math.Sqrt(X * X + Y * Y + Z * Z)

            Return LenghtValue
        End Get
    End Property

    ''' <summary>
    ''' True when the point is strictly closer than Treshold to L.Point or to L.EndPoint; a NaN
    ''' L.Length gives False without measuring. With the default 0.5 and L.Point (0, 0, 0), the
    ''' point (0.3, 0.3, 0) is about 0.424 away and counts, while (0.5, 0, 0) is exactly 0.5 away
    ''' and does not.
    ''' </summary>
    Public Function IsPointStartOrEndPointOnBoundedLine(L As Line, Optional ByVal Treshold As Double = 0.5) As Boolean
        Dim IsPointStartPoint = False

        If Double.IsNaN(L.Length) Then
            IsPointStartPoint = False
        Else
            Dim Lenght As Double = (L.Point - Me).Lenght
            If Lenght < Treshold Then
                IsPointStartPoint = True
            Else
                Lenght = (L.EndPoint - Me).Lenght
                If Lenght < Treshold Then
                    IsPointStartPoint = True
                End If
            End If
        End If

        Return IsPointStartPoint
    End Function

    ''' <summary>
    ''' Points lying opposite to L.Vector as seen from L.Point are rejected. Otherwise the point must
    ''' lie on L and its distance from L.Point must not exceed L.Length. A NaN Length gives False.
    ''' </summary>
    Public Function IsPointLaysOnBoundedLine(L As Line) As Boolean
        Dim IsPointOnLine = False
        If Double.IsNaN(L.Length) Then
            IsPointOnLine = False
        Else
            ' Test 1
            ' Test ob Punkt sich irgendwo auf der Gerade befindet
            Dim Vector1 = Me - L.Point
            Dim NVector As Vektor3 = Vector1.ToNormalizedVector()


            Dim S_IsDirectionCorrect = NVector.IstGegenläufig(L.Vector)
            If NVector.IstGegenläufig(L.Vector) = True Then
                ' Test 2
                ' Vektor zeigt auf falsche Seite
                ' Punkt befindet sich in Gegenrichtung zum Vektor vom Anfangspunkt -> Kein Punkt auf der Linie
                IsPointOnLine = False
            Else
                ' Test 3
                ' Punkt befindet sich irgendwo in der Linie
                Dim Lenght As Double = Vector1.Lenght
                ' Both conditions are needed: the distance bound alone would accept points off the
                ' line within the same radius, and IsPointOnLine alone does not compare against
                ' L.Length.
                If Lenght <= L.Length AndAlso Me.IsPointOnLine(L) Then
                    IsPointOnLine = True
                End If
            End If
        End If

        Return IsPointOnLine
    End Function


    ''' <summary>
    ''' Drops a perpendicular: a line through this point along E.Vector is intersected with E. Any
    ''' exception is swallowed and Nothing is returned, so callers must check the result.
    ''' </summary>
    Public Function ProjectToPlane(ByVal E As Plane) As Point
        Dim SchnittPunkt As Point = Nothing
        Try
            Dim LotIntoPlane As Line = New Line(Me, E.Vector)
            SchnittPunkt = Point3.IntersectLinePlane(LotIntoPlane, E)
        Catch ex As System.Exception
        End Try

        Return SchnittPunkt
    End Function

    ''' <summary>
    ''' Returns a moved copy: += assigns a new Point from the operator, so this point is unchanged.
    ''' For example, (1, 2, 3) moved along (0, 0, 1) by 5 gives (1, 2, 8). If the move throws, the
    ''' unmoved clone is returned.
    ''' </summary>
    Public Function MoveAlongVektor(ByVal V As Vektor3, ByVal Distance As Double) As Point
        Dim SchnittPunkt As Point = Clone()
        Try
            SchnittPunkt += (V * Distance)
        Catch ex As System.Exception
        End Try

        Return SchnittPunkt

    End Function

    ''' <summary>
    ''' Delegates to Point3.ProjectPointToLine; an exception there yields Nothing instead of
    ''' propagating.
    ''' </summary>
    Public Function ProjectToLine(ByVal L As Line) As Point
        Dim SchnittPunkt As Point = Nothing
        Try
            SchnittPunkt = Point3.ProjectPointToLine(Me, L)
        Catch ex As System.Exception
        End Try

        Return SchnittPunkt
    End Function

    ''' <summary>
    ''' MemberwiseClone copies the Double coordinate fields by value, so the clone's X, Y and Z can
    ''' change without touching this point.
    ''' </summary>
    Public Function Clone() As Point
        Return CType(MemberwiseClone(), Point)
    End Function

    Private Function System_ICloneable_Clone() As Object Implements System.ICloneable.Clone
        Return Clone()
    End Function

    ''' <summary>
    ''' Left-aligns the label in 8 characters and right-aligns each coordinate in 12 with four
    ''' decimals, using the current culture: (1, 2, 3) gives "XYZ =   [      1.0000,       2.0000,
    ''' 3.0000]".
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim IJK As String = String.Format("{0,-8}[{1,12:F4}, {2,12:F4}, {3,12:F4}]", "XYZ = ", X, Y, Z)
        Return IJK
    End Function

End Class
End Namespace
