' Defines a 3D line (a base point, a direction vector and an optional length) and a plane derived
' from it, in which the same point and vector serve as a point on the plane and its normal.
' Constructors copy components into the object's own point and vector through the X/Y/Z and I/J/K
' properties, and the geometry is delegated to shared helpers in the
' Common.Math.SOLLETIX.Structures namespace. The Write methods and InsMessprogrammSchreiben insert
' new feature commands into a PC-DMIS program after a given command. Most methods catch
' exceptions, show them in a message box and return Nothing or False instead of throwing.
Imports PCDLRN
Imports GeometRi
Imports System.Windows

Namespace SOLLETIX
    Public Class Line
        Private _ID As String
        Protected _Point As New Point
        Protected _Vector As New Vektor3
        Protected _I As Double
        ''' <summary>
        ''' NaN marks a line with no known length; EndPoint, MidPoint and WriteGenericLine test for
        ''' it.
        ''' </summary>
        Private _Length As Double = Double.NaN

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Values are copied into this line's own point and vector objects, so later changes to the
        ''' arguments do not affect the line. The vector is stored as given and is not normalized.
        ''' </summary>
        Public Sub New(Point As Point, Vector As Vektor3, Optional LineLength As Double = Double.NaN, Optional sID As String = "")
            Me.X = Point.X
            Me.Y = Point.Y
            Me.Z = Point.Z
            Me.I = Vector.I
            Me.J = Vector.J
            Me.K = Vector.K
            Me.Length = LineLength
            Me.ID = sID
        End Sub
        ''' <summary>
        ''' Length stays NaN, so EndPoint and MidPoint both return the base point.
        ''' </summary>
        Public Sub New(Point As Point, Vector As Vektor3)
            Me.X = Point.X
            Me.Y = Point.Y
            Me.Z = Point.Z
            Me.I = Vector.I
            Me.J = Vector.J
            Me.K = Vector.K

        End Sub
        ''' <summary>
        ''' The direction is normalized and the length is the distance between the points. Example:
        ''' (0,0,0) and (3,4,0) give the direction (0.6,0.8,0) and Length 5. The line starts at
        ''' Point1.
        ''' </summary>
        Public Sub New(Point1 As Point, Point2 As Point)
            Me.X = Point1.X
            Me.Y = Point1.Y
            Me.Z = Point1.Z
            Dim v As Vektor3 = (Point2 - Point1).ToVector.Normalize
            Me.I = v.I
            Me.J = v.J
            Me.K = v.K
            Me.Length = (Point1 - Point2).Lenght
        End Sub
        Public Sub New(ByVal dX As Double, ByVal dY As Double, ByVal dZ As Double, ByVal dI As Double, ByVal dJ As Double, ByVal dK As Double)
            Me.X = dX
            Me.Y = dY
            Me.Z = dZ
            Me.I = dI
            Me.J = dJ
            Me.K = dK
        End Sub

        Public Sub New(ByVal E1 As Plane, ByVal E2 As Plane)
        End Sub
        ''' <summary>
        ''' Gets the intersection line of two planes. Its direction is the cross product of the two
        ''' normals. Each helper line lies in its own plane, since Cross(normal, ve) is
        ''' perpendicular to that plane's normal. Both helper lines are also perpendicular to ve, so
        ''' where they meet lies on both planes. Returns Nothing if IntersectLineLine gives Nothing
        ''' or an exception occurs.
        ''' </summary>
        Public Shared Function IntersetctPlanePlane(ByVal E1 As Plane, ByVal E2 As Plane) As Line
            Dim ls As Line = Nothing
            Try
                Dim ve As Vektor3 = Common.Math.SOLLETIX.Structures.Vektor3.Cross(E1.Vector, E2.Vector)
                Dim L1 As New Line(E1.Point, Common.Math.SOLLETIX.Structures.Vektor3.Cross(E1.Vector, ve))
                Dim L2 As New Line(E2.Point, Common.Math.SOLLETIX.Structures.Vektor3.Cross(E2.Vector, ve))
                Dim s As Point = Common.Math.SOLLETIX.Structures.Point3.IntersectLineLine(L1, L2)
                If Not IsNothing(s) Then
                    ls = New Line(s, ve)
                End If
            Catch ex As Exception
                Call MessageBox.Show(ex.Message, "Class Line - IntersectPlanePlane()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return ls
        End Function
        Public Overrides Function ToString() As String
            ' The length is padded to 10 characters with 2 decimals. A NaN length is printed as
            ' the culture's NaN symbol.
            ToString = String.Format("ID={0} {1} {2}  Lenght={3,10:F2}", ID, Me.Point, Me.Vector, Me.Length)
        End Function
        Public Function Intersect(ByVal E As Plane) As Point
            ' Schnittpunkt Gerade-Ebene
            Intersect = New Point
            If Not E Is Nothing Then
                Return Common.Math.SOLLETIX.Structures.Point3.IntersectLinePlane(Me, E)
            End If
        End Function
        Public Function IntersectLine(ByVal L As Line) As Point
            If Not L Is Nothing Then
                Return Common.Math.SOLLETIX.Structures.Point3.IntersectLineLine_New(Me, L)
            End If
            Return New Point
        End Function

        ''' <summary>
        ''' E must not be Nothing, because E.Vector is read directly. The result pairs the
        ''' intersection point with the plane's normal, not with the line's direction.
        ''' </summary>
        Public Function IntersectAsVectorPoint(ByVal E As Plane) As VectorPoint
            Dim P As New VectorPoint
            P.Point = Me.Intersect(E)
            P.Vector = E.Vector
            Return P
        End Function
        Public Function ToGeometRiLine3d() As Line3d
            Return New Line3d(Me.Point.ToGeometRiPoint3d, Me.Vector.ToGeometRiVector3d)
        End Function
#Region "Geometrische Operationen"
        ''' <summary>
        ''' Both the base point and the direction are projected onto E. The length is carried over
        ''' unchanged, even though the projected segment may be shorter.
        ''' </summary>
        Public Function ProjectToPlane(ByVal E As Plane) As Line
            Dim L1 As Line = Nothing
            Dim errormessage As String
            Try
                Dim p As Point = Common.Math.SOLLETIX.Structures.Point3.ProjectPointToPlane(Me.Point, E)
                Dim v As Vektor3 = Common.Math.SOLLETIX.Structures.Vektor3.GetOrthoganalProjectedVectorToPlane(Me.Vector, E.Vector, True)
                L1 = New Line(p, v, Me.Length)
            Catch ex As Exception
                errormessage = String.Format("Class {0} - {1}()", "Line", "ProjectToPlane")
                Call MessageBox.Show(ex.Message, errormessage, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return L1
        End Function
#End Region
        ' Ebene zurückgeben
        Public Function ToPlane() As Plane
            Dim pL As Plane = Nothing
            Dim errormessage As String
            Try
                ' The line's point and direction become the plane's point and normal. The ID and
                ' Length are not passed on.
                pL = New Plane(Me.Point, Me.Vector)
            Catch ex As Exception
                errormessage = String.Format("Class {0} - {1}()", "Line", "ToPlane")
                Call MessageBox.Show(ex.Message, errormessage, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return pL
        End Function
        Public Function ToLocalCoordinates(ByVal cmd As Command) As Line
            Dim N_LK As Line = Nothing
            Dim errormessage As String = String.Format("Class {0} - {1}()", "Line", "ToLocalCoordinates")
            Try
                ' The point and the direction are each transformed using cmd. The length is kept,
                ' which assumes the transform does not scale.
                N_LK = New Line(Me.Point.ToLocalCoordinates(cmd), Me.Vector.ToLocalCoordinates(cmd), Length)
            Catch ex As Exception
                Call MessageBox.Show(ex.Message, errormessage, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return N_LK
        End Function
#Region "Programmerstellung in Ipc/pc2"
        ''' <summary>
        ''' Returns Nothing if cmd is Nothing, or if an exception is raised before the result is
        ''' assigned.
        ''' </summary>
        Public Function WriteGenericPlane(ByVal cmd As PCDLRN.Command, ByVal sID As String) As PCDLRN.Command
            Dim cmdnew As PCDLRN.Command = Nothing
            Dim errormessage As String = String.Format("Class {0} - {1}()", "Line", "WriteGenericPlane")
            Try
                If cmd Is Nothing Then
                    Return Nothing
                End If
                With cmd.Parent
                    ' The new command is added directly after cmd in cmd's parent command list.
                    .InsertionPointAfter(cmd)
                    cmdnew = .Add(CType(597, OBTYPE), True)
                    cmdnew.Marked = True
                    With cmdnew.FeatureCommand
                        ' The base point is written as data type 0 and the vector as data type 1,
                        ' both in the same dataset and coordinate-system codes used throughout
                        ' this file.
                        .PutDataRelease(Me.Point.ToPCDPointData, CType(0, FDATA_TYPES), CType(100, FDATA_DATASET), CType(13, FDATA_COORDSYS), "", CType(0, ENUM_PLANE_TYPE))
                        .PutDataRelease(Me.Vector.ToPCDPointData, CType(1, FDATA_TYPES), CType(100, FDATA_DATASET), CType(13, FDATA_COORDSYS), "", CType(0, ENUM_PLANE_TYPE))
                        .Evaluate(CType(3, EVALUATION_TYPES))
                        .ID = sID
                    End With
                    ' These toggle fields are set only after the data is written and evaluated.
                    ' WriteGenericLine sets them first and uses 3 instead of 2 for the first one.
                    cmdnew.SetToggleString(2, CType(63, ENUM_FIELD_TYPES), 0)
                    cmdnew.SetToggleString(1, CType(64, ENUM_FIELD_TYPES), 0)
                    cmdnew.SetToggleString(1, CType(39, ENUM_FIELD_TYPES), 0)
                    cmdnew.Compute()
                    cmdnew.ReDraw()
                    WriteGenericPlane = cmdnew
                    ' Moving the insertion point past the new command makes the next insertion
                    ' follow it.
                    .InsertionPointAfter(cmdnew)
                End With
            Catch ex As Exception
                Call MessageBox.Show(ex.Message, errormessage, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return WriteGenericPlane
        End Function
        Public Function WriteGenericLine(ByVal cmd As PCDLRN.Command, ByVal sID As String) As PCDLRN.Command
            Dim cmdnew As PCDLRN.Command = Nothing
            Dim errormessage As String = String.Format("{0} - {1}()", "Line", "WriteGenericLine")

            Try
                If cmd Is Nothing Then
                    Return Nothing
                End If
                ' A NaN length cannot be written, so an unbounded line returns Nothing before the
                ' program is touched.
                If Double.IsNaN(Length) Then
                    Return Nothing
                End If
                With cmd.Parent
                    .InsertionPointAfter(cmd)
                    cmdnew = .Add(CType(597, OBTYPE), True)
                    cmdnew.Marked = True
                    cmdnew.SetToggleString(3, CType(63, ENUM_FIELD_TYPES), 0)
                    cmdnew.SetToggleString(1, CType(64, ENUM_FIELD_TYPES), 0)
                    cmdnew.SetToggleString(1, CType(39, ENUM_FIELD_TYPES), 0)
                    ' The segment length is written as the X component of the point passed as data
                    ' type 14.
                    Dim SecondPoint As New Point(Length, 0, 0)
                    With cmdnew.FeatureCommand
                        ' The midpoint is written, not the base point. Example: base (0,0,0),
                        ' direction (1,0,0), length 10 gives (5,0,0).
                        .PutDataRelease(Me.MidPoint.ToPCDPointData, CType(0, FDATA_TYPES), CType(100, FDATA_DATASET), CType(13, FDATA_COORDSYS), "", CType(0, ENUM_PLANE_TYPE))
                        .PutDataRelease(Me.Vector.ToPCDPointData, CType(1, FDATA_TYPES), CType(100, FDATA_DATASET), CType(13, FDATA_COORDSYS), "", CType(0, ENUM_PLANE_TYPE))
                        .PutDataRelease(SecondPoint.ToPCDPointData, CType(14, FDATA_TYPES), CType(100, FDATA_DATASET), CType(13, FDATA_COORDSYS), "", CType(0, ENUM_PLANE_TYPE))
                        .Evaluate(CType(3, EVALUATION_TYPES))
                        .ID = sID
                    End With
                    cmdnew.Compute()
                    cmdnew.ReDraw()
                    WriteGenericLine = cmdnew
                    .InsertionPointAfter(cmdnew)
                End With
            Catch ex As Exception
                Call MessageBox.Show(ex.Message, errormessage, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return WriteGenericLine
        End Function
        ''' <summary>
        ''' Unlike WriteGenericLine, this does not check Length. When Length is NaN, MidPoint falls
        ''' back to the base point.
        ''' </summary>
        Public Function WriteEdgePointInCenterOfLine(ByVal cmd As PCDLRN.Command, ByVal sID As String, _SurfaceVektor As Vektor3) As PCDLRN.Command
            Dim cmdnew As PCDLRN.Command = Nothing
            Dim errormessage As String = String.Format("{0} - {1}()", "Line", "WriteEdgePointInCenterOfLine")

            Try
                If cmd Is Nothing Then
                    Return Nothing
                End If
                With cmd.Parent
                    .InsertionPointAfter(cmd)
                    cmdnew = .Add(CType(604, OBTYPE), True)
                    cmdnew.Marked = True
                    'Mittelpunkt eines Vektors wie folgt bestimmen:
                    cmdnew.SetToggleString(3, CType(63, ENUM_FIELD_TYPES), 0)
                    cmdnew.SetToggleString(1, CType(64, ENUM_FIELD_TYPES), 0)
                    cmdnew.SetToggleString(1, CType(39, ENUM_FIELD_TYPES), 0)
                    Dim SecondPoint As New Point(Length, 0, 0)
                    With cmdnew.FeatureCommand
                        .PutDataRelease(Me.MidPoint.ToPCDPointData, CType(0, FDATA_TYPES), CType(100, FDATA_DATASET), CType(13, FDATA_COORDSYS), "", CType(0, ENUM_PLANE_TYPE))
                        .PutDataRelease(Me.Vector.ToPCDPointData, CType(1, FDATA_TYPES), CType(100, FDATA_DATASET), CType(13, FDATA_COORDSYS), "", CType(0, ENUM_PLANE_TYPE))
                        ' The surface vector passed by the caller is written as data type 19, next
                        ' to the line's direction as data type 1.
                        .PutDataRelease(_SurfaceVektor.ToPCDPointData, CType(19, FDATA_TYPES), CType(100, FDATA_DATASET), CType(13, FDATA_COORDSYS), "", CType(0, ENUM_PLANE_TYPE))
                        .Evaluate(CType(3, EVALUATION_TYPES))
                        .ID = sID
                    End With
                    cmdnew.Compute()
                    cmdnew.ReDraw()
                    WriteEdgePointInCenterOfLine = cmdnew
                    .InsertionPointAfter(cmdnew)
                End With
            Catch ex As Exception
                Call MessageBox.Show(ex.Message, errormessage, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return WriteEdgePointInCenterOfLine
        End Function
#End Region
#Region "Properties"
        Public Property ID() As String
            Get
                Return _ID
            End Get
            Set(ByVal Value As String)
                _ID = Value
            End Set
        End Property
        Public Property Point() As Point
            Get
                Return _Point
            End Get
            Set(ByVal Value As Point)
                _Point = Value
            End Set
        End Property
        ''' <summary>
        ''' Returns the base point when Length is NaN. Otherwise the result is base + Vector ×
        ''' Length, which is Length units away only if Vector is a unit vector. Example: (1,0,0),
        ''' (0,0,1), length 10 gives (1,0,10).
        ''' </summary>
        Public ReadOnly Property EndPoint As Point
            Get
                EndPoint = Me.Point
                If Not Double.IsNaN(Length) Then
                    EndPoint = Me.Point + Vector * Length
                    Return EndPoint
                End If
            End Get
        End Property
        ''' <summary>
        ''' Same rule as EndPoint, but for half the length. Example: (1,0,0), (0,0,1), length 10
        ''' gives (1,0,5).
        ''' </summary>
        Public ReadOnly Property MidPoint As Point
            Get
                MidPoint = Me.Point
                If Not Double.IsNaN(Length) Then
                    MidPoint = Me.Point + Vector * (Length / 2)
                    Return MidPoint
                End If
            End Get
        End Property
        Public Property Vector() As Vektor3
            Get
                Return _Vector
            End Get
            Set(ByVal Value As Vektor3)
                _Vector = Value
            End Set
        End Property
        Public Property X() As Double
            Get
                Return Me.Point.X
            End Get
            Set(ByVal Value As Double)
                ' Sets the component on the current point object itself. Any other holder of that
                ' object sees the change.
                Me.Point.X = Value
            End Set
        End Property
        Public Property Y() As Double
            Get
                Return Me.Point.Y
            End Get
            Set(ByVal Value As Double)
                Me.Point.Y = Value
            End Set
        End Property
        Public Property Z() As Double
            Get
                Return Me.Point.Z
            End Get
            Set(ByVal Value As Double)
                Me.Point.Z = Value
            End Set
        End Property
        Public Property I() As Double
            Get
                Return Me.Vector.I
            End Get
            Set(ByVal Value As Double)
                ' The direction components are set one at a time, so the vector is only normalized
                ' if the caller passes normalized values.
                Me.Vector.I = Value
            End Set
        End Property
        Public Property J() As Double
            Get
                Return Me.Vector.J
            End Get
            Set(ByVal Value As Double)
                Me.Vector.J = Value
            End Set
        End Property
        Public Property K() As Double
            Get
                Return Me.Vector.K
            End Get
            Set(ByVal Value As Double)
                Me.Vector.K = Value
            End Set
        End Property

        Public Property Length() As Double
            Get
                Return _Length
            End Get
            Set(ByVal Value As Double)
                _Length = Value
            End Set
        End Property
#End Region
    End Class

    ''' <summary>
    ''' A plane reuses Line's storage: Point is a point on the plane and Vector is its normal.
    ''' Length is never set and stays NaN.
    ''' </summary>
    Public Class Plane
        Inherits Line
        Private Const ConstClassName As String = "Plane"
        Public Sub New()
            ' Ebene im 3-dimensionalen Raum
        End Sub
        Public Sub New(Point As Point, Vector As Vektor3, Optional Name As String = "")
            X = Point.X
            Y = Point.Y
            Z = Point.Z
            I = Vector.I
            J = Vector.J
            K = Vector.K
            ID = Name
        End Sub
        Public Sub New(ByVal dX As Double, ByVal dY As Double, ByVal dZ As Double, ByVal dI As Double, ByVal dJ As Double, ByVal dK As Double, Optional Name As String = "")
            X = dX
            Y = dY
            Z = dZ
            I = dI
            J = dJ
            K = dK
            ID = Name
        End Sub
        ''' <summary>
        ''' The normal is (B−A)×(C−A) and is not normalized. Example: A=(0,0,0), B=(1,0,0),
        ''' C=(0,1,0) gives (0,0,1). Swapping B and C reverses the normal, and collinear points give
        ''' a zero vector.
        ''' </summary>
        Public Sub New(ByVal A As Point, ByVal B As Point, ByVal C As Point, Optional ByVal Name As String = "")
            Dim errormessage As String = "ConstClassName - Sub New(A As Point, B As Point, C As Point)"
            Try
                ' Ebene aus 3 Punkten berechnen
                ' Richtungsvektoren der Ebene
                Dim v As New Vektor3(B.X - A.X, B.Y - A.Y, B.Z - A.Z)
                Dim w As New Vektor3(C.X - A.X, C.Y - A.Y, C.Z - A.Z)
                ' Normalvektor der Ebene durch Kreuzprodukt der beiden Richtungsvektoren:
                Dim n As Vektor3 = Common.Math.SOLLETIX.Structures.Vektor3.Cross(v, w)
                ' C is stored as the object itself, not as a copy. Later X/Y/Z setters on this
                ' plane therefore change the caller's C.
                Point = C
                Vector = n
                ID = Name
            Catch ex As Exception
                Call MessageBox.Show(ex.Message, errormessage, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub
        ''' <summary>
        ''' Keeps the point and negates the normal, so the plane is the same but faces the other
        ''' way. The ID is not carried over.
        ''' </summary>
        Public Function Reverse() As Plane
            ' Drehen der Ebene
            Return New Plane(Me.Point, -Me.Vector)
        End Function
#Region "Programmerstellung in IPC/PC2"
        Public Function OffsetVerschiebung(ByVal Offset As Double) As Plane
            ' Moves the point along the normal. Example: point (0,0,0), normal (0,0,1), offset 2
            ' gives (0,0,2). The distance equals Offset only for a unit normal.
            Dim P As Point = Me.Point + Me.Vector * Offset
            Return New Plane(P, Me.Vector)
        End Function
        ''' <summary>
        ''' cmd is passed ByRef and replaced by the new command, so the caller's variable then
        ''' refers to the inserted plane. Returns True only if every step completes. Unlike
        ''' WriteGenericPlane, the insertion point is not moved past the new command.
        ''' </summary>
        Public Function InsMessprogrammSchreiben(ByRef cmd As PCDLRN.Command, ByVal PlaneID As String) As Boolean
            Dim bOk As Boolean = False
            Dim errormessage As String = String.Format("{0} - {1}", ConstClassName, "InsMessprogrammSchreiben")
            Try
                ' Einfügen der Ebene im Messprogramm
                If cmd Is Nothing Then
                    Return False
                End If
                With cmd.Parent
                    .InsertionPointAfter(cmd)
                    cmd = .Add(CType(597, OBTYPE), True)

                    cmd.Marked = True
                    With cmd.FeatureCommand
                        .PutDataRelease(Me.Point.ToPCDPointData, CType(0, FDATA_TYPES), CType(100, FDATA_DATASET), CType(13, FDATA_COORDSYS), "", CType(0, ENUM_PLANE_TYPE))
                        .PutDataRelease(Me.Vector.ToPCDPointData, CType(1, FDATA_TYPES), CType(100, FDATA_DATASET), CType(13, FDATA_COORDSYS), "", CType(0, ENUM_PLANE_TYPE))
                        .Evaluate(CType(3, EVALUATION_TYPES))
                    End With
                    cmd.SetToggleString(2, CType(63, ENUM_FIELD_TYPES), 0)
                    cmd.SetToggleString(1, CType(64, ENUM_FIELD_TYPES), 0)
                    cmd.SetToggleString(1, CType(39, ENUM_FIELD_TYPES), 0)
                    cmd.Compute()
                    ' The ID is set on the command after Compute, not on FeatureCommand before it
                    ' as the Write methods do.
                    cmd.ID = PlaneID
                    cmd.ReDraw()
                    bOk = True
                End With
            Catch ex As Exception
                Call MessageBox.Show(ex.Message, errormessage, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return bOk
        End Function
#End Region
    End Class

End Namespace
