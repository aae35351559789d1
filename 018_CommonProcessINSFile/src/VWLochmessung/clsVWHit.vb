' Holds one measuring or CAD result as a point with a direction vector and an ID. It also carries
' the objects that later steps attach to it: a CAD handle, slice polylines, an approach move, two
' related run-out hits and a section plane. Hits are built from a CSV feature, from an explicit
' point and vector, or by reading the target point and vector of an existing feature command. The
' CAD methods send this hit's point (and for some, its vector) to a CAD model and return a new hit
' or polyline wrapper, leaving this hit unchanged. The write methods insert new commands after a
' given command and move the insertion point along, so chained calls build an ordered sequence.
' Constructors and the write and CAD methods catch their own errors and show them in a message box
' instead of raising them to the caller.
Imports Common.Math
Imports Common.PCDWrapper
Imports System.Globalization
Imports System.Windows

Namespace VWLochmessung
''' <summary>
''' Repräsentiert ein Ergebnis einer CAD Operation. (Schnittpunkt, ProjectOnBoundary, ShortestPath, ....)
''' </summary>
''' <remarks></remarks>
Public Class ClsVWHit
    Implements ICloneable

    ''' <summary>
    ''' Prefix of the message box and trace titles built as "ClsVWHit - &lt;method&gt;".
    ''' </summary>
    Private Const ConstClassName As String = "ClsVWHit"

#Region "Feldvariablen..."
    ''' <summary>
    ''' Eindeutigen Identifier einscheiben. 
    ''' </summary>
    ''' <remarks></remarks>
    Protected _ID As String

    ''' <summary>
    ''' Winkel zum Flankenvektor
    ''' </summary>
    ''' <remarks></remarks>
    Protected _Winkel As Double

    ''' <summary>
    ''' Punkt und Vektor
    ''' </summary>
    ''' <remarks></remarks>
    Protected _VP As SOLLETIX.VectorPoint = New SOLLETIX.VectorPoint 'Punkt mit Vektor

    ''' <summary>
    ''' Cad Handle verweist immer auf den CadModel auf das durchgeführte CAD Operationen abzielen. 
    ''' </summary>
    ''' <remarks></remarks>
    Private _WCadHandle As ClsCadHandleWrapper

    ''' <summary>
    ''' Ergebnis der CADSliceEx Operation
    ''' </summary>
    ''' <remarks></remarks>
    Private _WCADPolyLinesOnSurface As ClsWrapperCADPolyLinesOnSurface

    ''' <summary>
    ''' Bewegung die an diesen Punkt führt. 
    ''' </summary>
    ''' <remarks></remarks>
    Private _MoveToApproachHit As ClsMove

    ''' <summary>
    ''' Schnittpunkt des Radienauslaufes mit dem HitPunkt
    ''' </summary>
    ''' <remarks></remarks>
    Private _PointOnRadienauslaufForSurfaceHit As ClsVWHit

    ''' <summary>
    ''' Tatsächlicher Auslaufradiuspunkt am Feature, der zur Bestimmung der Tastrichtung verwendet wird.
    ''' </summary>
    ''' <remarks></remarks>
    Private _PointOnRadienauslaufForFeatureHit As ClsVWHit

    ''' <summary>
    ''' Querschnittsebene auf dem Hit liegt.
    ''' </summary>
    ''' <remarks></remarks>
    Private _Schnittebene As ClsSchnittebene
#End Region

#Region "Konstruktoren..."
    ''' <summary>
    ''' Leaves ID Nothing, Winkel 0 and VP as the empty VectorPoint from the field initializer; the
    ''' CAD methods create their result hits this way before the CAD call fills them.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Erzeugt einen MELLETOR Hit aus einem CSVFeature
    ''' </summary>
    ''' <param name="_CSVFeature"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal _CSVFeature As ProcessINSFile.ClsCSVFeature)

        ' A failure here is shown to the user, not rethrown, so the caller still receives an
        ' object whose point, vector or ID may be unset.
        Try

            ' Coordinates X, Y, Z become the point and I, J, K the direction; the CSV feature name
            ' becomes the hit ID.
            Me.VP.Point = New SOLLETIX.Point(_CSVFeature.X, _CSVFeature.Y, _CSVFeature.Z)
            Me.VP.Vector = New SOLLETIX.Vektor3(_CSVFeature.I, _CSVFeature.J, _CSVFeature.K)
            Me.ID = _CSVFeature.CSVFeatureName

        Catch ex As Exception
            MessageBox.Show(ex.Message, "clsVWHit - Sub New()", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Erzeugt eine Meßhit mit bestimmten Punkt und Vektor
    ''' </summary>
    ''' <param name="_Point"></param>
    ''' <param name="_Vektor"></param>
    ''' <param name="_ID"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal _Point As SOLLETIX.Point, ByVal _Vektor As SOLLETIX.Vektor3, ByVal _ID As String)
        ' As in the other constructors, an error only shows a message box and the half-set object
        ' is still returned.
        Try
            ' Point and Vector write into the existing VP, so this overload keeps the VectorPoint
            ' instance created by the field initializer.
            Me.Point = _Point
            Me.Vector = _Vektor
            Me.ID = _ID
        Catch ex As Exception
            MessageBox.Show(ex.Message, "clsVWHit - Sub New()", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Public Sub New(ByVal _VectorPount As SOLLETIX.VectorPoint, ByVal _ID As String)
        Try
            ' Replaces the VectorPoint instance itself, unlike the point/vector overload, which
            ' writes into the one from the field initializer.
            Me.VP = _VectorPount
            Me.ID = _ID
        Catch ex As Exception
            MessageBox.Show(ex.Message, "clsVWHit - Sub New()", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Erzeugt ein Hit aus einem Command
    ''' </summary>
    ''' <param name="_cmd"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal _cmd As PCDLRN.Command)
        Try
            ' The command before _cmd is fetched only to reach the Commands collection through its
            ' Parent; if that call yields Nothing, reading Parent throws and ends in the message
            ' box.
            Dim cmd As PCDLRN.Command = CType(_cmd.GetCommandBefore, PCDLRN.Command)
            Dim cmdParent As PCDLRN.Commands = cmd.Parent

            ' Buffers that GetData fills, one with the point and one with the vector.
            Dim pt As PCDLRN.PointData = CType(New PCDLRN.PointData, PCDLRN.PointData)
            Dim ve As PCDLRN.PointData = CType(New PCDLRN.PointData, PCDLRN.PointData)

            ' For a command that is not a feature nothing is read, so the hit keeps the empty
            ' default VectorPoint and a Nothing ID.
            If _cmd.IsFeature Then

                ' Side effect: the part program's insertion point is left right after _cmd, which
                ' decides where later Add calls on this collection insert.
                cmdParent.InsertionPointAfter(_cmd)
                Dim CurrentAlignment As PCDLRN.Command = cmdParent.CurrentAlignment
                ' Reads the target dataset, first the point and then the vector, both converted
                ' with FD_CS_KOSY_ACTUAL_TO_BASE against the current alignment's ID.
                _cmd.FeatureCommand.GetData(pt, _
                     PCDLRN.FDATA_TYPES.FD_POINT, _
                     PCDLRN.FDATA_DATASET.FD_DATASET_TARGET, _
                     PCDLRN.FDATA_COORDSYS.FD_CS_KOSY_ACTUAL_TO_BASE, _
                     CurrentAlignment.ID, PCDLRN.ENUM_PLANE_TYPE.ENUM_INVALID_PLANE)
                _cmd.FeatureCommand.GetData(ve, _
                     PCDLRN.FDATA_TYPES.FD_VECTOR, _
                     PCDLRN.FDATA_DATASET.FD_DATASET_TARGET, _
                     PCDLRN.FDATA_COORDSYS.FD_CS_KOSY_ACTUAL_TO_BASE, _
                     CurrentAlignment.ID, PCDLRN.ENUM_PLANE_TYPE.ENUM_INVALID_PLANE)
                ' The filled PointData buffers are turned into SOLLETIX types, and the command ID
                ' becomes the hit ID.
                Me.VP.Point = New SOLLETIX.Point(pt)
                Me.VP.Vector = New SOLLETIX.Vektor3(ve)
                Me.ID = _cmd.ID
            End If


        Catch ex As Exception
            MessageBox.Show(ex.Message, "clsVWHit - Sub New()", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub
#End Region

#Region "Eigenschaften..."
    ''' <summary>
    ''' Eindeutigen Identifier speichern. 
    ''' </summary>
    ''' <remarks></remarks>
    Public Property ID() As String
        Get
            Return Me._ID
        End Get
        Set(ByVal Value As String)
            Me._ID = Value
        End Set
    End Property

    ''' <summary>
    ''' Punkt am Flankenhit
    ''' </summary>
    ''' <value>Point Objekt</value>
    ''' <returns>Point Objekt</returns>
    ''' <remarks></remarks>
    Public Property Point() As SOLLETIX.Point
        Get
            ' Point and Vector are views onto VP; replacing VP through its own property changes
            ' what both of them return.
            Return Me.VP.Point
        End Get
        Set(ByVal Value As SOLLETIX.Point)
            Me.VP.Point = Value
        End Set
    End Property

    ''' <summary>
    ''' Richtungsvektor am Flankenhit
    ''' </summary>
    ''' <value>Vektor Objekt</value>
    ''' <returns>Vektor Objekt</returns>
    ''' <remarks></remarks>
    Public Property Vector() As SOLLETIX.Vektor3
        Get
            Return Me.VP.Vector
        End Get
        Set(ByVal Value As SOLLETIX.Vektor3)
            Me.VP.Vector = Value
        End Set
    End Property

    ''' <summary>
    ''' Winkel zwischen Flankenhitvektor und Basisvektor
    ''' </summary>
    ''' <value>Double</value>
    ''' <returns>Double</returns>
    ''' <remarks></remarks>
    Public Property Winkel() As Double
        Get
            ' Only stored here; nothing in this class computes or reads the angle, and Clone does
            ' not copy it.
            Return Me._Winkel
        End Get
        Set(ByVal Value As Double)
            Me._Winkel = Value
        End Set
    End Property

    Public Property VP() As SOLLETIX.VectorPoint
        Get
            Return _VP
        End Get
        Set(ByVal value As SOLLETIX.VectorPoint)
            _VP = value
        End Set
    End Property

    ''' <summary>
    ''' Cad Handle verweist immer auf den CadModel auf das durchgeführte CAD Operationen abzielen. 
    ''' </summary>
    ''' <remarks></remarks>
    Public Property WCadHandle() As ClsCadHandleWrapper
        Get
            ' Set on the result hits of the CAD methods from the handle the CAD call filled; a hit
            ' made by a constructor or by Clone has Nothing here.
            Return Me._WCadHandle
        End Get
        Set(ByVal Value As ClsCadHandleWrapper)
            Me._WCadHandle = Value
        End Set
    End Property

    ''' <summary>
    ''' Ergebnis der CADSliceEx Operation
    ''' </summary>
    ''' <remarks></remarks>
    Public Property WCADPolyLinesOnSurface() As ClsWrapperCADPolyLinesOnSurface
        Get
            ' CADSliceEx does not fill this; it only returns the wrapper, and the caller has to
            ' store it here.
            Return Me._WCADPolyLinesOnSurface
        End Get
        Set(ByVal Value As ClsWrapperCADPolyLinesOnSurface)
            Me._WCADPolyLinesOnSurface = Value
        End Set
    End Property

    ''' <summary>
    ''' Bewegung die an diesen Punkt führt. 
    ''' </summary>
    ''' <remarks></remarks>
    Public Property MoveToApproachHit() As ClsMove
        Get
            ' Read by SchreibeVectorpunkt, which writes this move both before and after the vector
            ' point; Nothing means no move is written.
            Return Me._MoveToApproachHit
        End Get
        Set(ByVal Value As ClsMove)
            Me._MoveToApproachHit = Value
        End Set
    End Property

    ''' <summary>
    ''' Schnittpunkt des Radienauslaufes mit dem HitPunkt
    ''' </summary>
    ''' <remarks></remarks>
    Public Property PointOnRadienauslaufForSurfaceHit() As ClsVWHit
        Get
            ' Only stored and returned here; Clone does not carry this or the feature run-out hit
            ' over.
            Return _PointOnRadienauslaufForSurfaceHit
        End Get
        Set(ByVal Value As ClsVWHit)
            _PointOnRadienauslaufForSurfaceHit = Value
        End Set
    End Property

    ''' <summary>
    ''' Tatsächlicher Auslaufradiuspunkt am Feature, der zur Bestimmung der Tastrichtung verwendet wird.
    ''' </summary>
    ''' <remarks></remarks>
    Public Property PointOnRadienauslaufForFeatureHit() As ClsVWHit
        Get
            Return _PointOnRadienauslaufForFeatureHit
        End Get
        Set(ByVal Value As ClsVWHit)
            _PointOnRadienauslaufForFeatureHit = Value
        End Set
    End Property

    ''' <summary>
    ''' Querschnittsebene auf dem Hit liegt.
    ''' </summary>
    ''' <remarks></remarks>
    Public Property Schnittebene() As ClsSchnittebene
        Get
            Return _Schnittebene
        End Get
        Set(ByVal Value As ClsSchnittebene)
            _Schnittebene = Value
        End Set
    End Property

#End Region

#Region "Schreibe Methoden in Punkten..."

    ''' <summary>
    ''' Erzeugt einen Vektor Punkt im Part Program Sheet
    ''' </summary>
    ''' <param name="cmd">Kommando in das der MeßPunkt geschrieben werden soll. </param>
    ''' <remarks></remarks>
    Public Function SchreibeVectorpunkt(ByRef cmd As PCDLRN.Command) As Boolean

        ' Stays False when cmd is Nothing or when any step throws, so True means the moves and the
        ' vector point were all written.
        SchreibeVectorpunkt = False

        Dim _CURRENT_METHOD_ As String = String.Format(CultureInfo.CurrentCulture, "{0} - {1}", ConstClassName, "SchreibeVectorpunkt")

        Try
            If cmd Is Nothing Then SchreibeVectorpunkt = False : Exit Function

            ' Writing starts right after cmd.
            cmd.Parent.InsertionPointAfter(cmd)
            ' The null-conditional call skips the move when none is set; the same move object is
            ' written again after the point.
            Me.MoveToApproachHit?.WriteMove(cmd)
            ' Delegates the actual point command to VectorPoint, labelled with this hit's ID.
            Me.VP.SchreibeVektorpunkt(cmd, Me.ID)
            Me.MoveToApproachHit?.WriteMove(cmd)

            SchreibeVectorpunkt = True

        Catch ex As Exception
            MessageBox.Show(ex.Message, _CURRENT_METHOD_, MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
    End Function

    ''' <summary>
    ''' Erzeugt ein Punkt im Part Program Sheet
    ''' </summary>
    ''' <param name="cmd">Kommando in das der MeßPunkt geschrieben werden soll. </param>
    ''' <remarks></remarks>
    Public Function SchreibeGenericPunkt(ByRef cmd As PCDLRN.Command) As PCDLRN.Command

        ' If a later step fails, the function returns Nothing and the ByRef cmd is set to Nothing,
        ' so no caller keeps writing behind a half-built feature.
        SchreibeGenericPunkt = cmd

        Dim _CURRENT_METHOD_ As String = String.Format(CultureInfo.CurrentCulture, "{0} - {1}", ConstClassName, "SchreibeGenericPunkt")

        Try
            ' A Nothing input returns Nothing without touching the part program.
            If cmd Is Nothing Then SchreibeGenericPunkt = Nothing : Exit Function

            Dim _cmds As PCDLRN.Commands = cmd.Parent

            _cmds.InsertionPointAfter(cmd)

            ' cmd now refers to the new OB_MERS command, and the caller sees this through ByRef;
            ' it is marked right away.
            cmd = _cmds.Add(PCDLRN.OBTYPE.OB_MERS, True)
            cmd.Marked = True

            With cmd.FeatureCommand
                ' Vector is put before point, both in the device dataset and base coordinate
                ' system with an empty alignment ID; Evaluate runs on the stored data, and the ID
                ' is set last.
                .PutData(Me.Vector.ToPCDPointData(), PCDLRN.FDATA_TYPES.FD_VECTOR, PCDLRN.FDATA_DATASET.FD_DATASET_DEVICE, PCDLRN.FDATA_COORDSYS.FD_CS_BASE, "")
                .PutData(Me.Point.ToPCDPointData(), PCDLRN.FDATA_TYPES.FD_POINT, PCDLRN.FDATA_DATASET.FD_DATASET_DEVICE, PCDLRN.FDATA_COORDSYS.FD_CS_BASE, "")
                .Evaluate(True)
                .ID = Me.ID

            End With

            ' Toggle fields are set by index: sub type 1 for this point, while SchreibeGenericLine
            ' uses 3 for its line. The NOMINAL_PLUG and MEASPLAN_..._BRUTTO toggles use 1 in both.
            cmd.SetToggleString(1, PCDLRN.ENUM_FIELD_TYPES.ENUM_SUB_TYPE, 0)
            cmd.SetToggleString(1, PCDLRN.ENUM_FIELD_TYPES.ENUM_NOMINAL_PLUG, 0)
            cmd.SetToggleString(1, PCDLRN.ENUM_FIELD_TYPES.ENUM_MEASPLAN_FIELDS_FEAT_MANSP_BRUTTO, 0)
            cmd.ReDraw()

            ' Leaves the insertion point after the new command, so a following write, such as the
            ' line in SchreibeGenericLineWithPoint, lands behind it.
            _cmds.InsertionPointAfter(cmd)

            SchreibeGenericPunkt = cmd

        Catch ex As Exception
            SchreibeGenericPunkt = Nothing
            cmd = Nothing
            MessageBox.Show(ex.Message, _CURRENT_METHOD_, MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Function

    ''' <summary>
    ''' Erzeugt eine Line vom Typ GENERIC. 
    ''' </summary>
    ''' <param name="cmd">Kommando in das der MeßPunkt geschrieben werden soll. </param>
    ''' <remarks></remarks>
    Public Function SchreibeGenericLine(ByRef cmd As PCDLRN.Command) As PCDLRN.Command

        ' On a failure after the Add, the function still returns the command passed in, while the
        ' ByRef cmd may already refer to the new command; only a Nothing input yields Nothing.
        SchreibeGenericLine = cmd

        Dim _CURRENT_METHOD_ As String = String.Format(CultureInfo.CurrentCulture, "{0} - {1}", ConstClassName, "SchreibeGenericLine")

        Try
            If cmd Is Nothing Then SchreibeGenericLine = Nothing : Exit Function

            Dim _Mittelpunkt As SOLLETIX.Point = Nothing
            ' Fixed line length, also sent as FD_LENGTH below.
            Dim _Laenge As Double = 10

            ' Offset is half the length along Vector: Point (100, 20, 5) with unit Vector (1, 0,
            ' 0) gives 10 / 2 = 5 and so (105, 20, 5). If that point is taken as the line centre,
            ' the 10-long line runs from the hit to (110, 20, 5).
            _Mittelpunkt = Point + Vector * _Laenge / 2

            Dim _cmds As PCDLRN.Commands = cmd.Parent

            _cmds.InsertionPointAfter(cmd)

            cmd = _cmds.Add(PCDLRN.OBTYPE.OB_MERS, True)
            cmd.Marked = True

            With cmd.FeatureCommand
                ' The ID is suffixed with "_GenericLine", so the point from SchreibeGenericPunkt
                ' and this line written from the same hit get different IDs.
                .ID = ID & "_GenericLine"

                ' Here the toggles are set before the data, the reverse of the order used in
                ' SchreibeGenericPunkt.
                cmd.SetToggleString(3, PCDLRN.ENUM_FIELD_TYPES.ENUM_SUB_TYPE, 0)
                cmd.SetToggleString(1, PCDLRN.ENUM_FIELD_TYPES.ENUM_NOMINAL_PLUG, 0)
                cmd.SetToggleString(1, PCDLRN.ENUM_FIELD_TYPES.ENUM_MEASPLAN_FIELDS_FEAT_MANSP_BRUTTO, 0)

                .PutData(Vector.ToPCDPointData(), PCDLRN.FDATA_TYPES.FD_VECTOR, PCDLRN.FDATA_DATASET.FD_DATASET_DEVICE, PCDLRN.FDATA_COORDSYS.FD_CS_BASE, "")
                ' The line length is passed as the X of a Point.
                .PutData(New SOLLETIX.Point(_Laenge, 0, 0).ToPCDPointData, PCDLRN.FDATA_TYPES.FD_LENGTH, PCDLRN.FDATA_DATASET.FD_DATASET_DEVICE, PCDLRN.FDATA_COORDSYS.FD_CS_BASE, "")
                ' The computed midpoint, not the hit point itself, is put as FD_POINT, after
                ' vector and length, and then Evaluate runs.
                .PutData(_Mittelpunkt.ToPCDPointData, PCDLRN.FDATA_TYPES.FD_POINT, PCDLRN.FDATA_DATASET.FD_DATASET_DEVICE, PCDLRN.FDATA_COORDSYS.FD_CS_BASE, "")
                .Evaluate(True)

            End With

            cmd.ReDraw()
            ' Moves the insertion point past the line, so a following write goes behind it.
            _cmds.InsertionPointAfter(cmd)

            SchreibeGenericLine = cmd

        Catch ex As Exception
            MessageBox.Show(ex.Message, _CURRENT_METHOD_, MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
    End Function

    ''' <summary>
    ''' Erzeugt einen Generic Punkt und eine Generic Line im Part Program Sheet.
    ''' </summary>
    ''' <param name="cmd">Kommando in das erzeugt werden soll</param>
    ''' <remarks></remarks>
    Public Function SchreibeGenericLineWithPoint(ByRef cmd As PCDLRN.Command) As PCDLRN.Command

        ' Relies on the ByRef updates: after SchreibeGenericPunkt, cmd is the new point, so the
        ' line is added behind the point and not behind the original command.
        SchreibeGenericLineWithPoint = cmd

        Dim _CURRENT_METHOD_ As String = String.Format(CultureInfo.CurrentCulture, "{0} - {1}", ConstClassName, "SchreibeGenericLineWithPoint")

        Try
            If cmd Is Nothing Then SchreibeGenericLineWithPoint = Nothing : Exit Function

            ' Return values are ignored. If the point fails, cmd becomes Nothing and
            ' SchreibeGenericLine returns at once, so no line is written and Nothing is returned.
            Me.SchreibeGenericPunkt(cmd)
            Me.SchreibeGenericLine(cmd)


            ' Returns whatever cmd holds after both calls, normally the line command.
            SchreibeGenericLineWithPoint = cmd
        Catch ex As Exception
            MessageBox.Show(ex.Message, _CURRENT_METHOD_, MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
    End Function

#End Region

#Region "CAD Methoden..."

    ''' <summary>
    ''' Schnittpunkt des _NewUnendlichLineVP mit der Linie _VPLine
    ''' </summary>
    ''' <param name="_CadModel">Schnittpunkt ist im Bezug auf diesen Basis CAD Model zu bestimmen</param>
    ''' <returns>Schnittpunkt als NewFlankenHit</returns>
    ''' <remarks></remarks>
    Public Function CADIntersectLine(ByVal _CadModel As PCDLRN.CadModel, Optional ByVal _HitID As String = Nothing) As ClsVWHit

        Dim _CURRENT_METHOD_ As String = String.Format(CultureInfo.CurrentCulture, "{0} - {1}", "ClsVWEdgePoints", "CADIntersectLine")

        ' The result hit exists before the call, so its point and vector components can be handed
        ' to the CAD call as result arguments; its ID stays Nothing unless _HitID is given.
        CADIntersectLine = New ClsVWHit

        Try

            With _CadModel
                ' The handle starts empty and is passed to the call, which intersects the infinite
                ' line through Point along Vector with all geometry types, using the REVERSE
                ' vector option and asking for a single intersection point.
                Dim lHandle As PCDLRN.CadHandle = .GetEmptyCadHandle

                'unendliche Gerade
                If .CADIntersectLine(Point.X, Point.Y, Point.Z, Vector.I, Vector.J, Vector.K, _
                                     PCDLRN.ENUM_CAD_GEOMETRY_FILTER_FLAGS.ENUM_CAD_GEOMETRY_FILTER_ALL, _
                                     PCDLRN.ENUM_CAD_VECTOR_OPTION.ENUM_CAD_VECTOR_REVERSE, _
                                     PCDLRN.ENUM_CAD_SURFACE_BOUNDARY_OPTION.ENUM_CAD_SINGLE_INTERSECTION_POINT, _
                                     PCDLRN.ENUM_CAD_LINE_INTERSECT_FLAGS.ENUM_CAD_LINE_INFINITE_LINE, _
                                     CADIntersectLine.Point.X, CADIntersectLine.Point.Y, CADIntersectLine.Point.Z, _
                                     CADIntersectLine.Vector.I, CADIntersectLine.Vector.J, CADIntersectLine.Vector.K, _
                                     lHandle) _
                                     <> PCDLRN.ENUM_CAD_RESULT.ENUM_CAD_SUCCESS Then
                    ' Any result other than success sets the return value to Nothing and throws,
                    ' so after the message box the caller receives Nothing and must check for it.
                    CADIntersectLine = Nothing : Throw New Exception("Couldn't find InterSectPoint for  - " & ID)
                End If

                ' Reached only on success; the handle from the call is wrapped and kept on the
                ' result hit.
                CADIntersectLine.WCadHandle = New ClsCadHandleWrapper(lHandle)
                If Not _HitID Is Nothing _
                Then
                    CADIntersectLine.ID = _HitID
                End If

            End With

        Catch ex As Exception
            MessageBox.Show(ex.Message, _CURRENT_METHOD_, MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Function

    Public Function CADSliceEx(ByVal _CSVFeature As ProcessINSFile.ClsCSVFeature, Optional ByVal _NumberOfPolyLines As Integer? = Nothing) As ClsWrapperCADPolyLinesOnSurface
        Dim _CURRENT_METHOD_ As String = String.Format("{0} - {1}", ConstClassName, "CADSliceEx")

        ' Stays Nothing when the slice returns nothing or any step throws.
        CADSliceEx = Nothing

        Try
            ' The CAD model comes from the part program that owns the feature's Commands
            ' collection, not from a model passed in as in the other CAD methods.
            With CType(_CSVFeature.Cmds.Parent(), PCDLRN.PartProgram).CadModel
                Dim _Point As SOLLETIX.Point = Me.Point
                Dim _Vector As SOLLETIX.Vektor3 = Me.Vector
                ' Fixed slice settings are tolerance 0, projection and sorting on, and
                ' tessellation factor 0.1; only the cutoff distance comes from the feature's CSV
                ' settings.
                Dim _Tolerance As Double = 0
                Dim _SortPolylines As Boolean = True
                Dim _ProjectPoints As Boolean = True
                Dim _CutoffDistance As Double = _CSVFeature.CSVSettings.CutoffDistanceForPlungedHoles
                Dim _TessellationFactor As Double = 0.1

                ' Builds parameter text for the trace only. Coordinates use 3 decimals and vector
                ' components 6, right-aligned to 12 characters: X 12.5 becomes "12.500" with six
                ' leading spaces. String.Format uses the current culture here, so the decimal
                ' separator can vary.
                Dim _InfoText As String = "X = " & String.Format("{0:F3}", _Point.X).PadLeft(12) & Constants.vbCrLf &
                    "Y = " & String.Format("{0:F3}", _Point.Y).PadLeft(12) & Constants.vbCrLf &
                    "Z = " & String.Format("{0:F3}", _Point.Z).PadLeft(12) & Constants.vbCrLf &
                    Constants.vbCrLf &
                    "I = " & String.Format("{0:F6}", _Vector.I).PadLeft(12) & Constants.vbCrLf &
                    "J = " & String.Format("{0:F6}", _Vector.J).PadLeft(12) & Constants.vbCrLf &
                    "K = " & String.Format("{0:F6}", _Vector.K).PadLeft(12) & Constants.vbCrLf &
                    Constants.vbCrLf &
                    "Tolerance = " & String.Format("{0:F3}", _Tolerance) & Constants.vbCrLf &
                    "ProjectPoints = " & _ProjectPoints.ToString & Constants.vbCrLf &
                    "SortPolylines = " & _SortPolylines.ToString & Constants.vbCrLf &
                    "CutoffDistance = " & String.Format("{0:F2}", _CutoffDistance) & Constants.vbCrLf &
                    "TessellationFactor = " & String.Format("{0:F3}", _TessellationFactor)

                Trace.WriteLine("")
                Trace.WriteLine("+---------------------------------------------------------------------------------")
                Trace.WriteLine(String.Format("{0} - Current Parameter:{1}{2}", _CURRENT_METHOD_, Environment.NewLine, _InfoText))
                Trace.WriteLine("+---------------------------------------------------------------------------------")

                ' Times only the CAD call; the wrapper construction is timed separately with sw2.
                Dim sw As Stopwatch = Stopwatch.StartNew()

                ' Slices the CAD model at this hit's point and vector with the settings above.
                Dim _MyCadPolyLinesOnSurface As PCDLRN.CadPolyLinesOnSurface = .CADSliceEx(_Point.X, _Point.Y, _Point.Z,
                                                                                           _Vector.I, _Vector.J, _Vector.K,
                                                                                           _Tolerance, _ProjectPoints,
                                                                                           _SortPolylines, _CutoffDistance,
                                                                                           _TessellationFactor)

                sw.Stop()

                Trace.WriteLine(String.Format("{0} - cad.CADSliceEx(...) = {1} ms", _CURRENT_METHOD_, sw.ElapsedMilliseconds))

                ' A Nothing result throws, which ends in the message box and leaves the return
                ' value Nothing.
                If _MyCadPolyLinesOnSurface Is Nothing Then
                    Throw New Exception("MyCadPolyLinesOnSurface Is Nothing")
                Else
                    Dim sw2 = Stopwatch.StartNew()

                    ' _NumberOfPolyLines is passed through unchanged and is Nothing when omitted.
                    CADSliceEx = New ClsWrapperCADPolyLinesOnSurface(_MyCadPolyLinesOnSurface, _NumberOfPolyLines)

                    sw2.Stop()

                    Trace.WriteLine(String.Format("{0} - New ClsWrapperCADPolyLinesOnSurface(...) = {1} ms", _CURRENT_METHOD_, sw2.ElapsedMilliseconds))
                    ' CADSliceEx here reads the function's own return value, so the count is taken
                    ' from the wrapper just built.
                    Trace.WriteLine(String.Format("{0} - Anzahl der Punkte:{1}", _CURRENT_METHOD_, CADSliceEx.AllCADPoints.Count))
                End If
            End With


        Catch ex As Exception
            MessageBox.Show(ex.Message, _CURRENT_METHOD_, MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
    End Function

    ''' <summary>
    ''' Projeziert den Punkt auf die Oberfläche oder Kurve. 
    ''' </summary>
    ''' <param name="_CadModel">Bezugs CAD Model</param>
    ''' <param name="_HitID">Name des Ergebnis Hits</param>
    ''' <returns>EinProjektionspunkt als NewFlankenHit</returns>
    ''' <remarks></remarks>
    Public Function CADProjectPointOnBoundary(ByVal _CadModel As PCDLRN.CadModel, Optional ByVal _HitID As String = Nothing) As ClsVWHit

        Dim _CURRENT_METHOD_ As String = String.Format(CultureInfo.CurrentCulture, "{0} - {1}", "ClsVWEdgePoints", "CADProjectPointOnBoundary")

        ' As in CADIntersectLine, the result hit exists first so its components can receive the
        ' projection; its ID stays Nothing without _HitID.
        CADProjectPointOnBoundary = New ClsVWHit

        Try

            With _CadModel
                ' Projects only this hit's point, with the REVERSE vector option and
                ' POINT_ON_BOUNDARY; the hit's own vector is not sent. CADProjectPoint instead
                ' uses RETAIN and NO_BOUNDARY.
                Dim lHandle As PCDLRN.CadHandle = .GetEmptyCadHandle

                'Projection auf Rand (PointOnBoundary) und Richtung (vector = AllPoint)
                If .CADProjectPoint(Point.X, Point.Y, Point.Z, _
                                    PCDLRN.ENUM_CAD_GEOMETRY_FILTER_FLAGS.ENUM_CAD_GEOMETRY_FILTER_ALL, _
                                    PCDLRN.ENUM_CAD_VECTOR_OPTION.ENUM_CAD_VECTOR_REVERSE, _
                                    PCDLRN.ENUM_CAD_SURFACE_BOUNDARY_OPTION.ENUM_CAD_POINT_ON_BOUNDARY, _
                                    CADProjectPointOnBoundary.Point.X, CADProjectPointOnBoundary.Point.Y, CADProjectPointOnBoundary.Point.Z, _
                                    CADProjectPointOnBoundary.Vector.I, CADProjectPointOnBoundary.Vector.J, CADProjectPointOnBoundary.Vector.K, _
                                    lHandle) _
                <> PCDLRN.ENUM_CAD_RESULT.ENUM_CAD_SUCCESS Then
                    ' A non-success result returns Nothing to the caller after the message box.
                    CADProjectPointOnBoundary = Nothing : Throw New Exception("Couldn't find CADProjectPoint for  - " & ID)
                End If

                CADProjectPointOnBoundary.WCadHandle = New ClsCadHandleWrapper(lHandle)
                If Not _HitID Is Nothing _
                Then
                    CADProjectPointOnBoundary.ID = _HitID
                End If

            End With

        Catch ex As Exception
            MessageBox.Show(ex.Message, _CURRENT_METHOD_, MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Function

    ''' <summary>
    ''' Projeziert den Punkt auf die Oberfläche auf der der Punkt liegt.
    ''' </summary>
    ''' <param name="_CadModel">Bezugs CAD Model</param>
    ''' <param name="_HitID">Name des Ergebnis Hits</param>
    ''' <returns>Projektionspunkt als NewFlankenHit</returns>
    ''' <remarks></remarks>
    Public Function CADProjectPoint(ByVal _CadModel As PCDLRN.CadModel, Optional ByVal _HitID As String = Nothing) As ClsVWHit

        Dim _CURRENT_METHOD_ As String = String.Format(CultureInfo.CurrentCulture, "{0} - {1}", "ClsVWEdgePoints", "CADProjectPoint")

        ' Same pattern as CADProjectPointOnBoundary, with an empty result hit that receives the
        ' projected point and vector.
        CADProjectPoint = New ClsVWHit

        Try

            With _CadModel
                ' Projects only the point, with ENUM_CAD_VECTOR_RETAIN and ENUM_CAD_NO_BOUNDARY,
                ' onto all geometry types.
                Dim lHandle As PCDLRN.CadHandle = .GetEmptyCadHandle

                'punktlote (vector = AllPoints)
                If .CADProjectPoint(Point.X, Point.Y, Point.Z, _
                                    PCDLRN.ENUM_CAD_GEOMETRY_FILTER_FLAGS.ENUM_CAD_GEOMETRY_FILTER_ALL, _
                                    PCDLRN.ENUM_CAD_VECTOR_OPTION.ENUM_CAD_VECTOR_RETAIN, _
                                    PCDLRN.ENUM_CAD_SURFACE_BOUNDARY_OPTION.ENUM_CAD_NO_BOUNDARY, _
                                    CADProjectPoint.Point.X, CADProjectPoint.Point.Y, CADProjectPoint.Point.Z, _
                                    CADProjectPoint.Vector.I, CADProjectPoint.Vector.J, CADProjectPoint.Vector.K, _
                                    lHandle) <> PCDLRN.ENUM_CAD_RESULT.ENUM_CAD_SUCCESS Then
                    ' A non-success result returns Nothing to the caller after the message box.
                    CADProjectPoint = Nothing : Throw New Exception("Couldn't find CADProjectPoint for  - " & ID)
                End If

                CADProjectPoint.WCadHandle = New ClsCadHandleWrapper(lHandle)

                ' The If and its Then form one statement continued over two lines, so only the ID
                ' assignment depends on _HitID.
                If Not _HitID Is Nothing _
                Then CADProjectPoint.ID = _HitID

            End With

        Catch ex As Exception
            MessageBox.Show(ex.Message, _CURRENT_METHOD_, MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

    End Function

#End Region

#Region "ICloneable..."
    Public Function Clone() As Object Implements System.ICloneable.Clone
        ' Builds a fresh Point and Vektor3 from the components, so editing the clone's coordinates
        ' does not reach this hit. Only point, vector and ID carry over; Winkel, CAD handle,
        ' polylines, move, run-out hits and section plane start empty.
        Return New ClsVWHit(New SOLLETIX.Point(Me.Point.X, Me.Point.Y, Me.Point.Z), New SOLLETIX.Vektor3(Me.Vector.I, Me.Vector.J, Me.Vector.K), Me.ID)
    End Function

#End Region

#Region "Overrides..."
    Public Overrides Function ToString() As String
        ' Combines the ID with VP's own text: an ID of H1 gives "ID = H1 - " followed by whatever
        ' VP.ToString returns.
        Return $"ID = {Me.ID} - {Me.VP}"
    End Function
#End Region

End Class
End Namespace
