' Pairs a Point with a Vektor3 direction and an optional ID. It turns that pair into planes,
' lines, moved copies, local-coordinate copies, text, or new commands in a PCDLRN command list.
' The geometric methods hand the work to Point and Vektor3 and return new VectorPoint objects. The
' two writer methods add a command behind the one passed in, move the insertion point behind the
' new command and return it, so passing each result into the next call builds commands in order.
Imports Common.Math.SOLLETIX
Imports Common.Math.SOLLETIX.Structures
Imports PCDLRN

Namespace SOLLETIX
Public Class VectorPoint
    Implements ICloneable

    Private Const ConstClassName As String = "VectorPoint"

    ''' <summary>
    ''' Leaves _Vector and _Point at the new objects from their field initializers, so Vector and
    ''' Point are not Nothing right after this constructor.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Stores the given Point object itself rather than a copy, so later changes to P show through
    ''' this VectorPoint's Point.
    ''' </summary>
    Public Sub New(ByVal P As Point, ByVal V As Vektor3)
        Me.Vector = V
        Me.Point = P
    End Sub

    Public Sub New(ByVal P As Point, ByVal V As Vektor3, ByVal _ID As String)
        Me.Vector = V
        Me.Point = P
        Me.ID = _ID
    End Sub

    ''' <summary>
    ''' Field initializers run before this body, so IJK and XYZ fill the objects created there
    ''' without creating new ones.
    ''' </summary>
    Public Sub New(ByVal X As Double, ByVal Y As Double, ByVal Z As Double, ByVal I As Double, ByVal J As Double, ByVal K As Double)
        Me.Vector.IJK(I, J, K)
        Me.Point.XYZ(X, Y, Z)
    End Sub

    Protected _ID As String
    Public Property ID() As String
        Get
            Return _ID
        End Get
        Set(ByVal Value As String)
            _ID = Value
        End Set
    End Property


    Protected _Vector As New Vektor3()
    Public Property Vector() As Vektor3
        Get
            Return _Vector
        End Get
        Set(ByVal Value As Vektor3)
            _Vector = Value
        End Set
    End Property

    Protected _Point As New Point()
    Public Property Point() As Point
        Get
            Return _Point
        End Get
        Set(ByVal Value As Point)
            _Point = Value
        End Set
    End Property

    ''' <summary>
    ''' Makes a shallow copy: the clone shares the same Point object with this instance, so moving
    ''' the clone's Point moves this one's too. The result is typed Object.
    ''' </summary>
    Public Function Clone() As Object Implements System.ICloneable.Clone
        Return TryCast(MemberwiseClone(), VectorPoint)

    End Function

    Public Function ToPlane() As Plane
        Dim E As New Plane(Point, Vector, "")
        Return E
    End Function

    Public Function ToLine() As Line
        Dim L As Line = New Line(Point, Vector)
        Return L
    End Function

    ''' <summary>
    ''' Projects both parts onto the plane separately. If Point.ProjectToPlane fails, the new
    ''' VectorPoint's Point is Nothing, because that method returns Nothing on any exception.
    ''' </summary>
    Public Function ProjectIntoToPlane(ByVal _Plane As Plane) As VectorPoint
        Dim V As New VectorPoint(Point.ProjectToPlane(_Plane), Vector.ProjectIntoPlane(_Plane))
        Return V
    End Function

    ''' <summary>
    ''' Point.ToLocalCoordinates moves the insertion point behind Cmd before the vector is
    ''' converted, and that position remains after the call. With a Nothing Cmd the Point part
    ''' becomes Nothing.
    ''' </summary>
    Public Function ToLocalCoordinates(ByVal Cmd As PCDLRN.Command) As VectorPoint
        Dim V As VectorPoint = New VectorPoint()
        V.Point = Me.Point.ToLocalCoordinates(Cmd)
        V.Vector = Me.Vector.ToLocalCoordinates(Cmd)
        Return V
    End Function

    Public Function ToLocalCoordinates(ByVal KSDmisMatrix As DmisMatrix) As VectorPoint
        Dim V As VectorPoint = New VectorPoint()
        V.Point = Me.Point.ToLocalCoordinates(KSDmisMatrix)
        V.Vector = Me.Vector.ToLocalCoordinates(KSDmisMatrix)
        Return V
    End Function


    Public Overrides Function ToString() As String
        Return String.Format(" {0} {1}", Point, Vector)
    End Function


    ''' <summary>
    ''' Each format string must contain a {0} placeholder. The six values are joined by Separator
    ''' with none after the last, so FormatCoord "{0:F2}", FormatVector "{0:F1}" and ";" give
    ''' "1.00;2.00;3.00;0.0;0.0;1.0" for point (1, 2, 3) and vector (0, 0, 1). Formatting uses the
    ''' current culture.
    ''' </summary>
    Public Function GetDebugString(ByVal FormatCoord As String,
                                   ByVal FormatVector As String,
                                   ByVal Separator As String) As String


        Dim sDebugString As String = String.Empty
        sDebugString += String.Format(FormatCoord, Point.X) + Separator
        sDebugString += String.Format(FormatCoord, Point.Y) + Separator
        sDebugString += String.Format(FormatCoord, Point.Z) + Separator

        sDebugString += String.Format(FormatVector, Vector.I) + Separator
        sDebugString += String.Format(FormatVector, Vector.J) + Separator

        sDebugString += String.Format(FormatVector, Vector.K)
        Return sDebugString
    End Function

    ''' <summary>
    ''' Moves along this VectorPoint's own Vector by Distance and keeps the same Vector; a negative
    ''' Distance moves the other way. Only Point is recomputed.
    ''' </summary>
    Public Function MoveAlongVektor(ByVal Distance As Double) As VectorPoint
        Dim ResultPoint As New VectorPoint
        ResultPoint.Point = Me.Point.MoveAlongVektor(Me.Vector, Distance)
        ResultPoint.Vector = Me.Vector
        Return ResultPoint
    End Function


    Public Function SchreibeVektorpunkt(ByRef Cmd As PCDLRN.Command, ByVal sID As String) As PCDLRN.Command
        ' pcdOut holds the passed command until the end, so any exception returns the passed
        ' command. The ByRef Cmd may already refer to the new command if parent.Add succeeded.
        Dim pcdOut As PCDLRN.Command = Cmd
        Dim MethodName As String = String.Format(System.Globalization.CultureInfo.CurrentCulture, "{0} - {1}", ConstClassName, "SchreibeVektorpunkt")

        Try
            If Cmd Is Nothing Then
                pcdOut = Nothing
                Return Nothing
            End If

            Dim parent As Commands = Cmd.Parent

            parent.InsertionPointAfter(Cmd)

            Cmd = parent.Add(CType(602, PCDLRN.OBTYPE), True)
            Cmd.Marked = True
            Cmd.ID = sID

            ' Zeitdiagramm
            Dim AlignmentID As String
            ' The alignment ID is read after the insertion point is set and is passed to every
            ' PutData call, so the vector and the point are written relative to the same
            ' alignment.
            AlignmentID = parent.CurrentAlignment.ID

            Cmd.SetToggleString(3, CType(41, PCDLRN.ENUM_FIELD_TYPES), 0)
            ' Verschmierung
            Cmd.PutText("0", CType(77, PCDLRN.ENUM_FIELD_TYPES), 0)

            ' Vektor und Punktdaten aufbereiten
            Dim pfCmd As FeatCmd = CType(Cmd.FeatureCommand, FeatCmd)
            Dim pcdVektor As PointData = Nothing
            Dim pcdPoint As PointData = Nothing

            Try
                ' The same vector PointData is written under three data types before the toggle
                ' fields are set and the command is first redrawn; the point itself is written
                ' only after that redraw.
                pcdVektor = Me.Vector.ToPCDPointData()
                pfCmd.PutData(pcdVektor, CType(1, PCDLRN.FDATA_TYPES), CType(100, PCDLRN.FDATA_DATASET), CType(13, PCDLRN.FDATA_COORDSYS),
                                   AlignmentID, CType(0, PCDLRN.ENUM_PLANE_TYPE))

                pfCmd.PutData(pcdVektor, CType(36, PCDLRN.FDATA_TYPES), CType(100, PCDLRN.FDATA_DATASET), CType(13, PCDLRN.FDATA_COORDSYS),
                                   AlignmentID, CType(0, PCDLRN.ENUM_PLANE_TYPE))


                pfCmd.PutData(pcdVektor, CType(43, PCDLRN.FDATA_TYPES), CType(100, PCDLRN.FDATA_DATASET), CType(13, PCDLRN.FDATA_COORDSYS),
                                   AlignmentID, CType(0, PCDLRN.ENUM_PLANE_TYPE))

                ' Textfelder nachbearbeiten
                Cmd.SetToggleString(1, CType(39, PCDLRN.ENUM_FIELD_TYPES), 0)

                ' Sollmesspunkt voreinstellen
                Cmd.SetToggleString(3, CType(233, PCDLRN.ENUM_FIELD_TYPES), 0)

                ' Label 
                Cmd.SetToggleString(1, CType(533, PCDLRN.ENUM_FIELD_TYPES), 0)
                Cmd.PutText("NO", CType(512, PCDLRN.ENUM_FIELD_TYPES), 0)

                ' Hide cmd
                Cmd.SetToggleString(1, CType(162, PCDLRN.ENUM_FIELD_TYPES), 0)

                ' Ignore values moved
                Cmd.SetToggleString(1, CType(287, PCDLRN.ENUM_FIELD_TYPES), 0)

                ' Complete plane
                Cmd.SetToggleString(1, CType(288, PCDLRN.ENUM_FIELD_TYPES), 0)

                Cmd.PutText("", CType(189, PCDLRN.ENUM_FIELD_TYPES), 0)

                ' GO ahead, continue
                Cmd.PutText("0", CType(73, PCDLRN.ENUM_FIELD_TYPES), 0)

                ' Use minimum number of measured points
                Cmd.PutText("2", CType(75, PCDLRN.ENUM_FIELD_TYPES), 0)

                ' Compensate for form errors
                Cmd.SetToggleString(1, CType(45, PCDLRN.ENUM_FIELD_TYPES), 0)

                ' Measure angular orietation (1=help color)
                Cmd.PutText("0", CType(79, PCDLRN.ENUM_FIELD_TYPES), 0)

                ' Decimals, compliant with...
                Cmd.PutText("NO", CType(236, PCDLRN.ENUM_FIELD_TYPES), 0)

                ' Description
                Cmd.PutText("1", CType(70, PCDLRN.ENUM_FIELD_TYPES), 0)

                ' Automatically increment sequence number
                Cmd.SetToggleString(1, CType(136, PCDLRN.ENUM_FIELD_TYPES), 0)
                ' WRITE Sollvektorpunkt
                Cmd.ReDraw()

                ' Setze Punkt
                pcdPoint = Me.Point.ToPCDPointData()

                pfCmd.PutData(pcdPoint, CType(0, PCDLRN.FDATA_TYPES), CType(100, PCDLRN.FDATA_DATASET), CType(13, PCDLRN.FDATA_COORDSYS),
                AlignmentID, CType(0, PCDLRN.ENUM_PLANE_TYPE))

                ' Nach Ausführung SON, dann auf DAT stellen

                ' Data pair geprüft
                Cmd.SetToggleString(2, CType(41, PCDLRN.ENUM_FIELD_TYPES), 0)

                ' Measure as pair
                Cmd.SetToggleString(3, CType(41, PCDLRN.ENUM_FIELD_TYPES), 0)

                ' WRITE Istvektorpunkt, Dreh
                Cmd.ReDraw()
            Finally
                ' Runs even when a PutData call throws, so both point data are released before
                ' the outer Catch reports the error.
                PCDPointDataExtensions.ReleasePointData(pcdPoint)
                PCDPointDataExtensions.ReleasePointData(pcdVektor)
            End Try

            ' Reached only when the inner block did not throw; the insertion point then follows
            ' the new command, ready for the next call.
            parent.InsertionPointAfter(Cmd)
            pcdOut = Cmd
        Catch ex As Exception
            System.Windows.MessageBox.Show(ex.Message, MethodName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
        End Try

        Return pcdOut

    End Function

    ''' <summary>
    ''' Adds one command behind Cmd holding the point shifted along Vector by _Distance, so point
    ''' (10, 0, 0), vector (0, 0, 1) and distance 5 give (10, 0, 5). The coordinates go in through
    ''' MoveCommand.XYZ as PointData, not as text as in Point.WriteMoveCommand, which adds the same
    ''' command type 150. On failure the passed command is returned.
    ''' </summary>
    Public Function SchreibeVektorpunktAsMovePoint(ByRef Cmd As PCDLRN.Command, ByVal _Distance As Double) As PCDLRN.Command
        Dim pcdOut As PCDLRN.Command = Cmd
        Dim MethodName As String = String.Format(System.Globalization.CultureInfo.CurrentCulture, "{0} - {1}", ConstClassName, "SchreibeVektorpunktAsMovePoint")

        Try
            If Cmd Is Nothing Then
                pcdOut = Nothing
                Return Nothing
            End If


            Dim parent As Commands = Cmd.Parent
            parent.InsertionPointAfter(Cmd)

            Dim NewPoint = Me.Point + (Me.Vector * _Distance)

            Cmd = parent.Add(CType(150, PCDLRN.OBTYPE), True)
            Cmd.Marked = True

            Dim pcdPoint As PointData = NewPoint.ToPCDPointData
            Cmd.MoveCommand.XYZ = pcdPoint
            PCDPointDataExtensions.ReleasePointData(pcdPoint)

            parent.InsertionPointAfter(Cmd)
            pcdOut = Cmd
        Catch ex As Exception
            System.Windows.MessageBox.Show(ex.Message, MethodName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
        End Try

        Return pcdOut
    End Function

End Class
End Namespace
