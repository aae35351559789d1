' Builds section planes for a hole measurement, writes them into the PCDLRN command list as line
' features, and computes measuring points for one hole type. ClsSchnittebenen turns each boundary
' point into a ClsSchnittebene, which projects the point onto the CAD surface plane along the
' feature normal and derives a cut vector from the point's direction and that normal.
' SchreibeAlleSchnittebenenNachPCD opens a group, writes every line behind the previous one
' through a ByRef command, then closes the group. ClsSchreibeHitPatternForMP inserts a group pair
' behind the feature's "_S" command, and Cls_EG_EH fills the shared ClsVWLochMessung with boundary
' points and then hits.
Imports System.Collections.ObjectModel
Imports System.Text.Json
Imports System.Windows
Imports Common.ProcessIPDFile
Imports PCDLRN
Imports Common.Math
Imports Common.PCDWrapper
Imports Common.ProcessINSFile.ProcessINSFile

Namespace VWLochmessung
''' <summary>
''' One section plane per boundary point: its ID and PCD name come from the point's ID, and all
''' geometry is computed once in the constructor from the CAD attributes of the shared CSV feature.
''' </summary>
Public Class ClsSchnittebene
    Private Const ConstClassName As String = "ClsSchnittebene"
    Private ReadOnly MP As ClsMP
    Private ReadOnly IsFlipped As Boolean
    Private cmd As Command
    Public ReadOnly cmds As Commands
    Public ReadOnly PCDFeatureName As String
    Public WStartGroup As ClsCommandWrapper
    Private ReadOnly CSVFeature As ClsCSVFeature
    Private _ID As String
    Public ReadOnly Property ID As String
        Get
            Return _ID
        End Get
    End Property

    Public Sub New()

    End Sub

    Public Sub New(_BoundaryPoint As ClsVectorPoint, _VWLochmessung As ClsVWLochMessung)
        _ID = $"{_BoundaryPoint.ID}_Schnittebene"
        PCDFeatureName = $"Schnittebene_{_BoundaryPoint.ID}"
        CSVFeature = _VWLochmessung.CSVFeature
        cmds = CSVFeature.Cmds
        cmd = cmds.LastCommand


        ' Point is where a line through the boundary point along FeatureVektorCAD meets
        ' SurfacePlaneCAD, that is, the boundary point moved along the feature normal onto the
        ' surface.
        Dim MBerechnetePlane As Math.SOLLETIX.Plane = CSVFeature.MathAttibutesMTA.SurfacePlaneCAD
        Direction = _BoundaryPoint.Vector
        NormalVector = CSVFeature.MathAttibutesMTA.FeatureVektorCAD
        Dim MZuBerechnendeLine As Math.SOLLETIX.Line = New Math.SOLLETIX.Line(_BoundaryPoint.Point, NormalVector)
        Point = MZuBerechnendeLine.Intersect(MBerechnetePlane)
        ' The cross product is perpendicular to both Direction and the normal. For example,
        ' Direction (1,0,0) and normal (0,0,1) give (0,-1,0); a Direction parallel to the normal
        ' gives the zero vector.
        SectionCutVector = Math.SOLLETIX.Vektor3.Cross(Direction, NormalVector)

    End Sub

    Public Property Point As Math.SOLLETIX.Point

    Public Property NormalVector As Math.SOLLETIX.Vektor3

    Public Property SectionCutVector As Math.SOLLETIX.Vektor3

    Public Property Direction As Math.SOLLETIX.Vektor3

    ''' <summary>
    ''' Inserts an infinite line feature behind cmd. Because cmd is ByRef, the caller's cmd points
    ''' at the new line afterwards, so repeated calls append lines one after another. If cmd is
    ''' Nothing, nothing is written. Errors are shown and swallowed, which can leave a partly filled
    ''' line in place.
    ''' </summary>
    Public Sub WriteToPCDAsAutoLineFeature(ByRef cmd As Command, Optional ID As String = Nothing)
        Dim sErrorDescription As String = $"{ConstClassName} - {NameOf(WriteToPCDAsAutoLineFeature)}"
        Try
            If cmd Is Nothing Then Return
            Dim Y0 As Math.SOLLETIX.Point = New Math.SOLLETIX.Point(10, 0, 0)    'wird nicht von mir bereitgestellt
            ' Second point of the line, 10 units from Point along the normal; it is also the
            ' second hit, so the line runs along the feature normal.
            Dim P3 As Math.SOLLETIX.Point = Point + 10 * NormalVector

            Dim cmds = cmd.Parent
            ' Places the insertion point right behind the given command, so the new feature lands
            ' there and not at the end of the program.
            cmds.InsertionPointAfter(cmd)

            'ELEMTYPE_LINE_INFINITE                []      = 614;
            cmd = cmds.Add(CType(614, OBTYPE), True)
            cmd.Marked = True
            Dim fc = cmd.FeatureCommand
            ' All five values go into the same dataset and coordinate-system codes; only the
            ' data-type code differs per value.
            fc.PutData(NormalVector.ToPCDPointData, CType(1, FDATA_TYPES), CType(100, FDATA_DATASET), CType(13, FDATA_COORDSYS), "", CType(0, ENUM_PLANE_TYPE))
            fc.PutData(Point.ToPCDPointData, CType(0, FDATA_TYPES), CType(100, FDATA_DATASET), CType(13, FDATA_COORDSYS), "", CType(0, ENUM_PLANE_TYPE))
            fc.PutData(P3.ToPCDPointData, CType(9, FDATA_TYPES), CType(100, FDATA_DATASET), CType(13, FDATA_COORDSYS), "", CType(0, ENUM_PLANE_TYPE))
            fc.PutData(Y0.ToPCDPointData, CType(14, FDATA_TYPES), CType(100, FDATA_DATASET), CType(13, FDATA_COORDSYS), "", CType(0, ENUM_PLANE_TYPE))
            fc.PutData(SectionCutVector.ToPCDPointData, CType(19, FDATA_TYPES), CType(100, FDATA_DATASET), CType(13, FDATA_COORDSYS), "", CType(0, ENUM_PLANE_TYPE))

            ' UpdateEdgeVector rethrows on failure, so the catch below shows a second message and
            ' the hits are never set or evaluated.
            UpdateEdgeVector(cmd, Direction)

            fc.SetHit(1, CType(0, FHITDATA_TYPES), CType(100, FDATA_DATASET), Point.X, Point.Y, Point.Z)
            fc.SetHit(2, CType(0, FHITDATA_TYPES), CType(100, FDATA_DATASET), P3.X, P3.Y, P3.Z)
            fc.GenerateHits()
            fc.Evaluate(CType(3, EVALUATION_TYPES))

            ' The ID is overwritten only when one is passed. SchreibeSchnittebenenAlsPCDAutoLines
            ' passes the upper-cased ID, so boundary point "P1" gives "P1_SCHNITTEBENE".
            If ID IsNot Nothing Then
                fc.ID = ID    'Nur bei neuen PCDs
            End If
            cmd.ReDraw()
            ' Moving the insertion point behind the new line lets the next call insert after it.
            cmds.InsertionPointAfter(cmd)

        Catch ex As Exception
            MessageBox.Show(ex.Message, sErrorDescription, MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the same vector as text into three I/J/K field triples, marked i, last and first.
    ''' Unlike the other methods it rethrows after showing its message, so the caller stops writing
    ''' that feature.
    ''' </summary>
    Private Sub UpdateEdgeVector(cmd As Command, vector As Math.SOLLETIX.Vektor3)
        Dim sErrorDescription As String = $"{ConstClassName} - {NameOf(UpdateEdgeVector)}"
        Try
            'i
            cmd.PutText(CStr(vector.I), CType(337, ENUM_FIELD_TYPES), 0)
            cmd.PutText(CStr(vector.J), CType(338, ENUM_FIELD_TYPES), 0)
            cmd.PutText(CStr(vector.K), CType(339, ENUM_FIELD_TYPES), 0)
            'last
            cmd.PutText(CStr(vector.I), CType(341, ENUM_FIELD_TYPES), 0)
            cmd.PutText(CStr(vector.J), CType(342, ENUM_FIELD_TYPES), 0)
            cmd.PutText(CStr(vector.K), CType(343, ENUM_FIELD_TYPES), 0)
            'first
            cmd.PutText(CStr(vector.I), CType(333, ENUM_FIELD_TYPES), 0)
            cmd.PutText(CStr(vector.J), CType(334, ENUM_FIELD_TYPES), 0)
            cmd.PutText(CStr(vector.K), CType(335, ENUM_FIELD_TYPES), 0)
        Catch ex As Exception
            MessageBox.Show(ex.Message, sErrorDescription, MessageBoxButton.OK, MessageBoxImage.Exclamation)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' The base ToString adds the type name after the ID.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return $"{ID} ({MyBase.ToString()})"
    End Function

End Class

''' <summary>
''' Ordered collection of section planes built from one set of boundary points; it also writes all
''' of them into a single PCD group.
''' </summary>
Public Class ClsSchnittebenen
    Inherits Collection(Of ClsSchnittebene)

    Private ReadOnly MP As ClsMP
    Private ReadOnly IsFlipped As Boolean
    Private cmd As Command
    Public ReadOnly cmds As Commands
    Public ReadOnly PCDGroupName As String
    Public WStartGroup As ClsCommandWrapper
    Private ReadOnly CSVFeature As ClsCSVFeature

    Public Sub New()

    End Sub

    Public Sub New(_BoundaryPoints As ClsVectorPoints, _VWLochmessung As ClsVWLochMessung, _Name As String, Optional _FlipVektorSchnittebene As Boolean = False)
        CSVFeature = _VWLochmessung.CSVFeature
        PCDGroupName = $"Schnittebenen_{_Name}_{CSVFeature.ID}"
        cmds = CSVFeature.Cmds
        cmd = cmds.LastCommand

        ' Each point is cloned, so flipping changes only the plane's input. For example, vector
        ' (0,1,0) becomes (0,-1,0), which flips Direction and the cut vector. The original
        ' boundary point keeps its vector but receives a reference to the new plane.
        For Each MBoundaryPoint As ClsVectorPoint In _BoundaryPoints
            Dim MVectorPoint As ClsVectorPoint = MBoundaryPoint.Clone()
            If _FlipVektorSchnittebene Then
                MVectorPoint.Vector = -MVectorPoint.Vector
            End If
            Dim Schnittebene As New ClsSchnittebene(MVectorPoint, _VWLochmessung)
            MBoundaryPoint.Schnittebene = Schnittebene
            Add(Schnittebene)
        Next

    End Sub

    Public Overrides Function ToString() As String
        Return $"{MyBase.ToString} ({Count})"
    End Function

    ''' <summary>
    ''' Order matters: the group is written after the last command, the cursor is placed behind its
    ''' start, the lines are written from the current command, and only then is the group closed.
    ''' Returns True whenever it completes; exceptions from the group calls are not caught here.
    ''' </summary>
    Public Function SchreibeAlleSchnittebenenNachPCD() As Boolean
        Dim bOK As Boolean = True
        cmd = cmds.LastCommand
        ClsSchreibeGruppe.SchreibeGruppe(cmd, PCDGroupName)
        ClsSchreibeGruppe.wStartGroup.Uid.FindCommandAndPositionCursorBehindIt()
        WStartGroup = ClsSchreibeGruppe.wStartGroup
        cmd = cmds.CurrentCommand
        SchreibeSchnittebenenAlsPCDAutoLines(cmd)
        WStartGroup.Uid.Group.CloseGroupAndPositionCursonBehindEndGroupCommand()
        Return bOK
    End Function

    ''' <summary>
    ''' The local cmd is advanced ByRef by WriteToPCDAsAutoLineFeature, so each plane is inserted
    ''' behind the previous one in collection order. The returned command is still the starting one,
    ''' not the last line written. A failure in one plane is handled inside that call and the loop
    ''' goes on. A Nothing cmd is reported through the catch and nothing is written.
    ''' </summary>
    Friend Function SchreibeSchnittebenenAlsPCDAutoLines(cmd As Command) As Command
        Dim rCommand As Command = cmd
        Dim sErrorDescription As String = $"{NameOf(ClsVWHits)} - {NameOf(SchreibeSchnittebenenAlsPCDAutoLines)}"

        Try
            If cmd Is Nothing Then Throw New Exception("cmd Is Nothing")

            Dim cmds = cmd.Parent
            cmds.InsertionPointAfter(cmd)

            For Each MSchnittebene As ClsSchnittebene In Me
                MSchnittebene.WriteToPCDAsAutoLineFeature(cmd, MSchnittebene.ID.ToUpper())
            Next

        Catch ex As Exception
            MessageBox.Show(ex.Message, sErrorDescription, MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try

        Return rCommand
    End Function

End Class


''' <summary>
''' Holds the MP whose hit pattern is to be written; SchreibeGruppe places a new group pair right
''' behind that MP's "_S" command.
''' </summary>
Public Class ClsSchreibeHitPatternForMP
    Private _Cmd As Command
    Private _MP As ClsMP

    Public Sub New(_MP As ClsMP)
        Dim sErrorDescription As String = $"{NameOf(ClsSchreibeHitPatternForMP)} - Sub New()"
        Try
            Me.MP = _MP
        Catch ex As Exception
            MessageBox.Show(ex.Message, sErrorDescription, MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
    End Sub

    Public Property Cmd As Command
        Get
            Return _Cmd
        End Get
        Set(value As Command)
            _Cmd = value
        End Set
    End Property

    Public Property MP As ClsMP
        Get
            Return _MP
        End Get
        Set(value As ClsMP)
            _MP = value
        End Set
    End Property

    ''' <summary>
    ''' Looks up, in Cmd's command list, the command whose ID is the feature ID plus "_S" ("L12"
    ''' gives "L12_S"). It inserts two commands behind it, stored as start and end group, hands both
    ''' UIDs back ByRef, and returns the command found when positioning behind the start group. A
    ''' Nothing Cmd returns Nothing. If "_S" is missing, a message is shown, Cmd is returned
    ''' unchanged and the UIDs are not assigned.
    ''' </summary>
    Public Function SchreibeGruppe(Cmd As Command, sGroupID As String, ByRef uidStartGroup As ClsUID, ByRef uidEndGroup As ClsUID) As Command

        Dim rCommand = Cmd
        Dim sErrorDescription As String = $"{NameOf(ClsSchreibeHitPatternForMP)} - {NameOf(SchreibeGruppe)}"
        Try
            If Cmd Is Nothing Then

                rCommand = Nothing
                Exit Try
            End If

            'Cmd selektieren'
            Dim MUIDMpPCD As New ClsUID(Cmd)


            'MP_attr_POINTER'
            Dim cmds As Commands = Cmd.Parent
            Dim cmdMP As Command = cmds.Item(MP.CSVFeature.ID & "_S")
            If cmdMP Is Nothing Then Throw New Exception(MP.CSVFeature.ID & "_S not found")

            'Gruppe schreiben'
            cmds.InsertionPointAfter(cmdMP)

            Dim startgruppe As Command = cmds.Add(CType(752, OBTYPE), True)
            uidStartGroup = New ClsUID(startgruppe)
            Dim endgruppe As Command = cmds.Add(CType(753, OBTYPE), True)
            uidEndGroup = New ClsUID(endgruppe)
            ' The name is set only on the start group, after both commands exist.
            startgruppe.ID = sGroupID

            rCommand = uidStartGroup.FindCommandAndPositionCursorBehindIt


        Catch ex As Exception
            MessageBox.Show(ex.Message, sErrorDescription, MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
        Return rCommand
    End Function

End Class
''' <summary>
''' Measuring-point rules for one hole type; the state is kept in the inherited ClsMP members and
''' the shared VWLochmessung.
''' </summary>
Public Class Cls_EG_EH
    Inherits ClsMP

    Sub New(_CSVFeature As ClsCSVFeature, ByRef _VWLochMessung As ClsVWLochMessung)
        MyBase.New(_CSVFeature, _VWLochMessung)
        Dim ConstProcedureName As String = $"{NameOf(Cls_EG_EH)} - Sub New()"
    End Sub

    Public Overrides Function BerechneMesspunkte() As Boolean
        Dim bOK As Boolean = False
        Dim sErrorDescription As String = $"{NameOf(ClsMP)} - {NameOf(BerechneMesspunkte)}"

        Try

            'Diese beiden Zeilen dürfen erst hintendran kommen! Sonsit geht es nicht'
            If Not String.IsNullOrEmpty(CSVFeature.Var1) Then
                ' CDbl follows the current culture and throws on non-numeric text, so the catch
                ' reports it and the method returns False; an empty Var1 or Var2 leaves W or L
                ' unchanged.
                W = CDbl(CSVFeature.Var1)
            End If
            If Not String.IsNullOrEmpty(CSVFeature.Var2) Then
                L = CDbl(CSVFeature.Var2)
            End If

            ' The shorter side sets the flag. W=5, L=12 gives 5, so the flag is False. W=8, L=12
            ' gives 8 > 7, so the flag is True, and only then are alignment boundary points
            ' computed.
            Dim MKuerzereSeite As Double = If(W < L, W, L)
            CSVFeature.IsLangesRechteckloch = False
            If MKuerzereSeite > 7 Then CSVFeature.IsLangesRechteckloch = True

            ' Surface boundary points use four relative angles in 90° steps; the VAP boundary
            ' point uses a single angle of 90.
            Dim WinkelSurf() As Double = {0, -90, -180, -270}    'Relative Winkel'
            VWLochmessung.SurfHitsBP = GetSurfaceBoundaryPointsForSquareSlot(WinkelSurf)
            VWLochmessung.FeatHitsBP = GetFeatureBoundaryPointsForSquareSlot()
            Dim WinkelVAP() As Double = {90}
            VWLochmessung.VapBP = GetVAPBoundaryPointForRoundSlot(WinkelVAP)
            VWLochmessung.LagebestHitsBP = GetLageBestBoundaryPointsForSquareSlot()
            If CSVFeature.IsLangesRechteckloch Then VWLochmessung.AlignHitsBP = GetOrientationAlignmentPointsForSquareSlot()

            ' Hits are computed only after all boundary points above are set. GetLageBestHits
            ' returns nothing that is stored here, and VerifyPlaneHitsDirection runs last on the
            ' finished SurfHits.
            VWLochmessung.VapHits = GetVAPHits(5.0)    '5 mm Tiefe Einfahren in Zielposition.
            VWLochmessung.SurfHits = GetSurfaceHits()
            VWLochmessung.FeatHits = GetFeatHits()
            VWLochmessung.AlignHits = GetAlignHits()
            GetLageBestHits()
            VWLochmessung.SurfHits.VerifyPlaneHitsDirection()
            bOK = True

        Catch ex As Exception
            MessageBox.Show(ex.Message, sErrorDescription, MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
        Return bOK
    End Function

    Public Overrides Function BerechneMoves() As Boolean
        Dim bOK As Boolean = False
        Dim sErrorDescription As String = $"{NameOf(ClsMP)} - {NameOf(BerechneMoves)}"
        Try
            ' Replaces the inherited Moves with a new ClsFeatureMoves built from the CSV feature;
            ' the result is False only if that constructor throws.
            MyBase.Moves = New ClsFeatureMoves(CSVFeature)
            bOK = True
        Catch ex As Exception
            MessageBox.Show(ex.Message, sErrorDescription, MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
        Return bOK
    End Function

    Public Function SchreibeFeature() As Boolean
        Dim bOK As Boolean = False
        Dim sErrorDescription As String = $"{NameOf(ClsMP)} - {NameOf(SchreibeFeature)}"

        Try
            ' VAP hits are written as vector points at the inherited Cmd, then a measured plane
            ' named "IstEbene1"; if either throws, the message is shown and False is returned.
            VWLochmessung.VapHits.SchreibeHitsAlsVektorpunkt(Cmd)
            VWLochmessung.IstEbene1Hits.SchreibeMeasPlane("IstEbene1")
            bOK = True

        Catch ex As Exception
            MessageBox.Show(ex.Message, sErrorDescription, MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
        Return bOK
    End Function

    Public Function SchreibeFeatureFlipped() As Boolean
        Dim bOK As Boolean = False
        Dim sErrorDescription As String = $"{NameOf(ClsMP)} - {NameOf(SchreibeFeatureFlipped)}"

        Try

            bOK = True

        Catch ex As Exception
            MessageBox.Show(ex.Message, sErrorDescription, MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
        Return bOK
    End Function

    Public Overrides Function ToString() As String
        ' Combines the ID with the CAD feature center so that instances of this hole type can be
        ' told apart in lists.
        Return $"ID = {ID} - {CSVFeature.MathAttibutesMTA.FeatureCenterCAD}"
    End Function

End Class
End Namespace
