Imports System.Globalization
Imports System.Windows
Imports Common.Math.SOLLETIX
Imports Point = Common.Math.SOLLETIX.Point

''' <summary>
''' An edge point keeps its surface vector in the inherited Vector and the edge direction
''' separately in EdgeVektor.
''' </summary>
Public Class ClsEdgePoint
    Inherits VectorPoint

#Region "Const"

    Private Const ConstClassName As String = "ClsEdgePoint"

#End Region

#Region "Constructors"

    Public Sub New()

    End Sub

    ''' <summary>
    ''' The surface vector goes to the base class. The edge vector is stored as given, with no
    ''' normalizing or check.
    ''' </summary>
    Public Sub New(_point As Point, _edgevector As Vektor3, _surfacevector As Vektor3, _id As String)
        MyBase.New(_point, _surfacevector, _id)

        ' Initalisierung
        Me.EdgeVektor = _edgevector
    End Sub

#End Region

#Region "Properties, Attributes"

    Public Property EdgeVektor As Vektor3

    ''' <summary>
    ''' Returns the inherited Vector, so it always equals the surface vector passed to the
    ''' constructor.
    ''' </summary>
    Public ReadOnly Property SurfaceVektor As Vektor3
        Get
            Return MyBase.Vector
        End Get
    End Property

#End Region

#Region "Methods, Functions"

    Public Overrides Function ToString() As String
        Return String.Format("Point={0}{1}EdgeVector={2}{3}SurfaceVector={4}",
                             MyBase.Point, Environment.NewLine,
                             EdgeVektor, Environment.NewLine,
                             Me.SurfaceVektor)
    End Function

    ''' <summary>
    ''' ClsEdgePoint in Vectorpoint umwandeln
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property VP As VectorPoint
        Get
            ' This builds a new base-class object, so the edge vector is not carried over.
            Return New VectorPoint(MyBase.Point, MyBase.Vector, MyBase.ID)
        End Get
    End Property

    ''' <summary>
    ''' Schreibt den Kantenpunkt als Auto-Linien-Feature-Command (ID 614) in die PCD.LRN.
    ''' </summary>
    Public Sub WriteToPCDAsAutoLineFeature(ByRef cmd As PCDLRN.Command, Optional ID As String = Nothing)
        ' cmd is ByRef. On success the caller's variable refers to the new line feature, not
        ' the command passed in. A null cmd returns without any message.
        Dim msgbxtitle As String = String.Format("{0} - {1}", ConstClassName, "WriteToPCDAsAutoLineFeature")

        Try
            If cmd Is Nothing Then Exit Sub

            ' Info-Vektor: Kreuzprodukt EdgeVector x SurfaceVektor
            Dim InfoVektor As Vektor3 = Structures.Vektor3.Cross(Me.EdgeVektor, MyBase.Vector)

            ' The angle vector always points along +X, whatever the edge orientation. AP lies
            ' 10 units along the surface vector: Point (5,0,0) with vector (0,0,1) gives
            ' (5,0,10). That is 10 mm only for a unit-length vector.
            Dim XVektor As New Point(10.0, 0.0, 0.0)

            ' Creating an auxiliary point 10mm away from the Point parallel to the surface vector of the cloudpoint. 
            Dim AP As Point = Point + 10 * Me.SurfaceVektor

            ' new command ID
            Dim cmds As PCDLRN.Commands
            cmds = cmd.Parent

            ' continue ID: create line 
            cmds.InsertionPointAfter(cmd)
            ' The insertion point set just before makes the new feature land directly after
            ' the original command.
            cmd = cmds.Add(PCDLRN.OBTYPE.OBTYPE_FEAUTO_CROSSLINE3D, True)
            cmd.Marked = True

            Dim FeatureCmd As PCDLRN.FeatCmd
            FeatureCmd = cmd.FeatureCommand

            ' Surface Vector
            FeatureCmd.PutData(Me.Vector.ToPCDPointData, PCDLRN.FDATA_TYPES.FDATA_TYPE_VECTOR, 100, 13, "", 0)

            ' x / On
            FeatureCmd.PutData(MyBase.Point.ToPCDPointData, PCDLRN.FDATA_TYPES.FDATA_TYPE_POINT, 100, 13, "", 0)

            ' Zweiten Referenzpunkt auf Oberfläche in Hit 2 ablegen ?.
            FeatureCmd.PutData(AP.ToPCDPointData, PCDLRN.FDATA_TYPES.FDATA_TYPE_XHIT2, 100, 13, "", 0)

            ' Angle Vector
            FeatureCmd.PutData(XVektor.ToPCDPointData, PCDLRN.FDATA_TYPES.FDATA_TYPE_XVECTOR, 100, 13, "", 0)

            ' Info-Vektor = Kreuzprodukt EdgeVector x SurfaceVektor
            FeatureCmd.PutData(InfoVektor.ToPCDPointData, PCDLRN.FDATA_TYPES.FDATA_TYPE_INFO, 100, 13, "", 0)

            ' Update Edge Vector in Feature-Felder 
            UpdateEdgeVector(cmd, Me.EdgeVektor)

            ' Hit 1 is the edge point and hit 2 the auxiliary point, matching the point and
            ' XHIT2 data above. Both hits must be set before GenerateHits transfers them.
            FeatureCmd.SetHit(1, PCDLRN.FHITDATA_TYPES.FHITDATA_1, 100, Me.Point.X, Me.Point.Y, Me.Point.Z)

            FeatureCmd.SetHit(2, PCDLRN.FHITDATA_TYPES.FHITDATA_1, 100, AP.X, AP.Y, AP.Z)

            ' Hits in Command übertragen 
            FeatureCmd.GenerateHits()

            ' Evaluate ( without iteration )
            FeatureCmd.Evaluate(PCDLRN.EVALUATION_TYPES.EVAluateCreate)

            ' Without an ID, the feature keeps the ID it received when it was added.
            If ID IsNot Nothing Then FeatureCmd.ID = ID

            ' cmd now refers to the new feature, so the following InsertionPointAfter moves
            ' insertion behind it.
            cmd.ReDraw()

            ' remove insertion point
            cmds.InsertionPointAfter(cmd)

        Catch ex As Exception
            ' Errors are only shown, not rethrown. If one occurs after the Add, cmd already
            ' refers to the partly filled new feature.
            MessageBox.Show(ex.Message, msgbxtitle, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

    End Sub

    ''' <summary>
    ''' Berechneten Kantenvektor in die vorhandene Datenzeile der Unterfeatures eintragen
    ''' </summary>
    ''' <param name="vector">Kantenvektor</param>
    Private Sub UpdateEdgeVector(cmd As PCDLRN.Command, vector As Vektor3)
        Dim msgbxtitle As String = String.Format("{0} - {1}", ConstClassName, "UpdateEdgeVector")

        Try
            ' The same edge vector goes into three I/J/K field triples, which must stay
            ' identical. Errors here get their own message box and are then passed on to
            ' the caller.
            cmd.PutText(CStr(vector.I), 337, 0)
            cmd.PutText(CStr(vector.J), 338, 0)
            cmd.PutText(CStr(vector.K), 339, 0)

            cmd.PutText(CStr(vector.I), 341, 0)
            cmd.PutText(CStr(vector.J), 342, 0)
            cmd.PutText(CStr(vector.K), 343, 0)

            cmd.PutText(CStr(vector.I), 333, 0)
            cmd.PutText(CStr(vector.J), 334, 0)
            cmd.PutText(CStr(vector.K), 335, 0)

        Catch ex As Exception
            MessageBox.Show(ex.Message, msgbxtitle, MessageBoxButton.OK, MessageBoxImage.Warning)
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Schreibt den Kantenpunkt als Feature-Command (ID 614) in die PCD.LRN
    ''' </summary>
    Public Function SchreibeKantenpunkt(ByRef Cmd As PCDLRN.Command, sID As String) As PCDLRN.Command
        ' This is the preset result. If an exception is caught, the function returns
        ' Nothing, while the ByRef Cmd may already refer to the new feature.
        SchreibeKantenpunkt = Cmd
        Dim msgbxtitle As String = String.Format(CultureInfo.CurrentCulture, "{0} - {1}", ConstClassName, "SchreibeKantenpunkt")

        Try
            ' A null command returns Nothing without a message.
            If Cmd Is Nothing Then Return Nothing

            Dim cmds As PCDLRN.Commands = Cmd.Parent

            cmds.InsertionPointAfter(Cmd)
            Cmd = cmds.Add(PCDLRN.OBTYPE.OBTYPE_FEAUTO_CROSSLINE3D, True)
            Cmd.Marked = True
            Cmd.ID = sID

            ' All PutData calls below are written relative to the alignment that is current at
            ' insertion time.
            Dim AlignID As String = cmds.CurrentAlignment.ID

            Cmd.SetToggleString(3, 41, 0)
            Cmd.PutText("0", 77, 0)

            Dim FeatureCmd As PCDLRN.FeatCmd = Cmd.FeatureCommand

            FeatureCmd.PutData(MyBase.Vector.ToPCDPointData, PCDLRN.FDATA_TYPES.FDATA_TYPE_VECTOR, 100, 13, AlignID, 0)
            FeatureCmd.PutData(MyBase.Vector.ToPCDPointData, 36, 100, 13, AlignID, 0)
            FeatureCmd.PutData(MyBase.Vector.ToPCDPointData, 43, 100, 13, AlignID, 0)

            Cmd.SetToggleString(1, 39, 0)
            Cmd.SetToggleString(3, 233, 0)
            Cmd.SetToggleString(1, 533, 0)
            Cmd.PutText("NO", 512, 0)
            Cmd.SetToggleString(1, 162, 0)
            Cmd.SetToggleString(1, 287, 0)
            Cmd.SetToggleString(1, 288, 0)
            Cmd.PutText("", 189, 0)
            Cmd.PutText("0", 73, 0)
            Cmd.PutText("2", 75, 0)
            Cmd.SetToggleString(1, 45, 0)
            Cmd.PutText("0", 79, 0)
            Cmd.PutText("NO", 236, 0)
            Cmd.PutText("1", 70, 0)
            Cmd.SetToggleString(1, 136, 0)

            Cmd.ReDraw()

            FeatureCmd.PutData(MyBase.Point.ToPCDPointData, PCDLRN.FDATA_TYPES.FDATA_TYPE_POINT, 100, 13, AlignID, 0)

            Cmd.SetToggleString(2, 41, 0)
            Cmd.SetToggleString(3, 41, 0)

            Cmd.ReDraw()

            ' This moves insertion behind the new feature, so later inserts follow it.
            cmds.InsertionPointAfter(Cmd)

            Return Cmd

        Catch ex As Exception
            MessageBox.Show(ex.Message, msgbxtitle, MessageBoxButton.OK, MessageBoxImage.Warning)
            Return Nothing
        End Try

    End Function

#End Region

End Class
