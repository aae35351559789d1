' Plans the measuring points of a hole or slot feature and writes them into a PCDLRN command list
' as named groups. ClsIK derives from ClsMP and does the work in its constructor: it lays out
' boundary points, fetches CAD hits for plunged holes, then computes the measuring points, storing
' results on the shared ClsVWLochMessung. The other classes read normal or flipped hit sets from
' that object, or snapshot its boundary-point sets. Their write methods all follow one sequence:
' open a group after the last command, write each set in list order, then close the group. ClsMove
' writes a single move point.
Imports Common.Math.SOLLETIX
Imports Common.PCDWrapper
Imports Common.WpfCustomControlLib.SimplePropertyGrid
Imports System.ComponentModel

Namespace VWLochmessung

    ''' <summary>
    ''' Measuring-point setup whose constructor runs the steps in a fixed order and records each
    ''' step's success in the IsDone flags. Later calls such as BerechneMesspunkte can check those
    ''' flags.
    ''' </summary>
    Public Class ClsIK
        Inherits ClsMP

        ''' <summary>
        ''' Konstruktor für ClsIK
        ''' </summary>
        ''' <param name="_CSVFeature"></param>
        ''' <param name="_VWLochMessung"></param>
        Sub New(_CSVFeature As ProcessINSFile.ClsCSVFeature, ByRef _VWLochMessung As ClsVWLochMessung)
            ' The base constructor runs first, so CSVFeature, VWLochmessung and Cmd are available
            ' to every step below.
            MyBase.New(_CSVFeature, _VWLochMessung)
            Dim MethodeName As String = $"{NameOf(ClsMP)} - Sub New()"
            Try
                'IK
                Me.IsDoneLayoutMesspunkte = LayoutMesspunkte()
                If Me.IsDoneLayoutMesspunkte = False Then
                    Exit Sub
                End If

                ' The calculation needs the CAD hits. If fetching them fails, the constructor
                ' returns before BerechneMesspunkte runs.
                Me.IsDoneGetHitsFromCAD = GetHitsFromCADForPlungedHoles()
                If Me.IsDoneGetHitsFromCAD = False Then
                    Exit Sub
                End If
                ' Any return value of this check is not used, so it never stops the sequence.
                IsPlungedHoleIsDefinedInDurchzugsrichtung()

                ' A failure here is shown by the flag only. Construction itself still completes.
                Me.IsDoneBerechneMesspunkte = BerechneMesspunkte()

            Catch ex As Exception
                MessageBox.Show(ex.Message, MethodeName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        ''' <summary>
        ''' LayoutMesspunkte
        ''' </summary>
        ''' <returns></returns>
        Function LayoutMesspunkte() As Boolean
            Dim IsDone As Boolean = False
            Dim MethodeName As String = $"{NameOf(ClsMP)} - {NameOf(LayoutMesspunkte)}"
            Try
                ' An empty Var1 or Var2 leaves W or L at its current value. A non-numeric string
                ' makes CType throw, and the Catch below then shows a message and returns False.
                If String.IsNullOrEmpty(Me.CSVFeature.Var1) = False Then W = CType(Me.CSVFeature.Var1, Double)
                If String.IsNullOrEmpty(Me.CSVFeature.Var2) = False Then L = CType(Me.CSVFeature.Var2, Double)
                ' The flag is reset before classifying, so an earlier True from a previous call
                ' cannot survive a re-layout.
                Me.CSVFeature.IsLangesLangloch = False

                ' Slot length minus width decides whether the slot counts as long. W=5, L=11 gives
                ' a difference of 6, which exceeds W, so it is long. W=8, L=16 gives 8, not above
                ' 8, but at least 7 with W below 10, so it is long. W=10, L=21 gives 11, which is
                ' under 12, so it is not long.
                Dim DeltaWL As Double = (L - W)
                If (DeltaWL > W) Then
                    Me.CSVFeature.IsLangesLangloch = True
                ElseIf (DeltaWL >= 7 AndAlso W < 10) Then
                    Me.CSVFeature.IsLangesLangloch = True
                ElseIf (DeltaWL >= 12 AndAlso W >= 10) Then
                    Me.CSVFeature.IsLangesLangloch = True
                End If

                ' Surface and feature boundary points use the same six angles, so each feature
                ' point has a surface point at a matching angle.
                Dim angles As Double() = {-70, 0, 70, 110, 180, -110}
                Me.VWLochmessung.SurfHitsBP = Me.GetSixSurfaceBoundaryPointsForRoundSlot(angles)
                ' Each call gets its own new array, so nothing one call does to its array can
                ' change the angles the next call receives.
                angles = {-70, 0, 70, 110, 180, -110}
                Me.VWLochmessung.FeatHitsBP = Me.GetFeatureBoundaryPointsForRoundSlot(angles)
                ' The VAP set is laid out at a single angle.
                angles = {90}
                Me.VWLochmessung.VapBP = Me.GetVAPBoundaryPointForRoundSlot(angles)

                ' Four Lagebest points at 90, 180, -90 and 0.
                angles = {90, 180, -90, 0}
                Me.VWLochmessung.LagebestHitsBP = Me.LayoutFourLageBestBoundaryPointsForRoundSlot(angles)
                ' Alignment points are laid out only for long slots. For short slots AlignHitsBP
                ' keeps whatever value VWLochmessung already held.
                If Me.CSVFeature.IsLangesLangloch Then
                    angles = {90, 90, 0, 180}
                    Me.VWLochmessung.AlignHitsBP = Me.LayoutFourOrientationAlignmentPointsForRoundSlot(angles)
                End If

                ' Built last because the ClsMessungLayoutFeature constructor reads the
                ' boundary-point sets assigned above. Building it earlier would capture the old
                ' sets.
                Me.VWLochmessung.LayoutFeature = New ClsMessungLayoutFeature(Me.VWLochmessung)
                IsDone = True
            Catch ex As Exception
                MessageBox.Show(ex.Message, MethodeName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return IsDone
        End Function

        ''' <summary>
        ''' BerechneMesspunkte
        ''' </summary>
        ''' <returns></returns>
        Public Overrides Function BerechneMesspunkte() As Boolean
            Dim IsDone As Boolean = False
            Dim MethodeName As String = $"{NameOf(ClsMP)} - {NameOf(BerechneMesspunkte)}"
            Try

                ' Re-runs the layout when the constructor's attempt failed or the method is called
                ' on its own. The edge-point step runs even if this retry fails.
                If Me.IsDoneLayoutMesspunkte = False Then
                    Me.IsDoneLayoutMesspunkte = Me.LayoutMesspunkte()
                End If

                ' The return value comes from the edge-point calculation alone.
                IsDone = Me.BerechneMesspunkteFürEdgePoints()
            Catch ex As Exception
                MessageBox.Show(ex.Message, MethodeName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return IsDone
        End Function

        ''' <summary>
        ''' BerechneMoves
        ''' </summary>
        ''' <returns></returns>
        Overrides Function BerechneMoves() As Boolean
            Dim IsDone As Boolean = False
            Dim MethodeName As String = $"{NameOf(ClsMP)} - {NameOf(BerechneMoves)}"
            Try

                ' Each call replaces Moves with a new set built only from the CSV feature.
                Moves = New ClsFeatureMoves(CSVFeature)

                IsDone = True
            Catch ex As Exception
                MessageBox.Show(ex.Message, MethodeName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return IsDone
        End Function

        ''' <summary>
        ''' SchreibeCAFeature
        ''' </summary>
        ''' <returns></returns>
        Public Function SchreibeCAFeature() As Boolean
            Dim IsDone As Boolean = False
            Dim MethodeName As String = $"{NameOf(ClsMP)} - {NameOf(SchreibeCAFeature)}"
            Try
                ' Writes the VAP hits as vector points starting at Cmd, then the plane and two
                ' circles under fixed names. An exception in any write skips the remaining ones
                ' and returns False.
                Me.VWLochmessung.VapHits.SchreibeHitsAlsVektorpunkt(Cmd)
                Me.VWLochmessung.IstEbene1Hits.SchreibeMeasPlane("IstEbene1")
                Me.VWLochmessung.LagebestHits.SchreibeMeasCircke("Suchlauf1")
                Me.VWLochmessung.FeatureHitsAtMeasureDepth.SchreibeMeasCircke("Element")
                IsDone = True
            Catch ex As Exception
                MessageBox.Show(ex.Message, MethodeName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return IsDone
        End Function

        ''' <summary>
        ''' SchreibeCAFeatureFlipped
        ''' </summary>
        ''' <returns></returns>
        Public Function SchreibeCAFeatureFlipped() As Boolean
            Dim IsDone As Boolean = False
            Dim MethodeName As String = $"{NameOf(ClsMP)} - {NameOf(SchreibeCAFeatureFlipped)}"
            Try
                Me.VWLochmessung.VapHitsFlipped.SchreibeHitsAlsVektorpunkt(Cmd)
                ' Uses the flipped hit sets and names with a Flipped suffix, so these commands can
                ' sit in the same program as those from SchreibeCAFeature without name clashes.
                Me.VWLochmessung.IstEbene1HitsFlipped.SchreibeMeasPlane("IstEbene1Flipped")
                Me.VWLochmessung.LagebestHitsFlipped.SchreibeMeasCircke("Suchlauf1Flipped")
                Me.VWLochmessung.FeatureHitsAtMeasureDepthFlipped.SchreibeMeasCircke("ElementFlipped")
                IsDone = True
            Catch ex As Exception
                MessageBox.Show(ex.Message, MethodeName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return IsDone
        End Function

        Public Overrides Function ToString() As String
            ' Shows the feature ID with the CAD feature centre, e.g. for lists or the property
            ' grid.
            Return $"ID = {Me.ID} - {Me.CSVFeature.MathAttibutesMTA.FeatureCenterCAD}"
        End Function
    End Class

    ''' <summary>
    ''' Für eine Kostraktionsfeature (VapHits, SurfHit, FeatHit, AlignSurfHit, Align, LagebestHits
    ''' </summary>
    Public Class ClsMessungHoleTELRILIN
        ''' <summary>
        ''' MP and IsFlipped together decide which of the shared hit sets on MP.VWLochmessung each
        ''' property below returns.
        ''' </summary>
        ReadOnly MP As ClsMP
        ReadOnly IsFlipped As Boolean
        Dim cmd As PCDLRN.Command
        Public ReadOnly cmds As PCDLRN.Commands
        Public ReadOnly PCDGroupName As String
        Public WStartGroup As ClsCommandWrapper
        ReadOnly CSVFeature As ProcessINSFile.ClsCSVFeature

        Public Sub New()
        End Sub
        ''' <summary>
        ''' Einige readonly Eigenschaften müssen sofort festgelegt werden.
        ''' </summary>
        ''' <param name="_ClsMP"></param>
        ''' <param name="_IsFlipped"></param>
        Sub New(_ClsMP As ClsMP, _IsFlipped As Boolean)
            MP = _ClsMP
            IsFlipped = _IsFlipped
            cmd = MP.Cmd
            cmds = cmd.Parent
            CSVFeature = MP.CSVFeature
            ' The group name carries the ID and the side, e.g. ID 12 flipped gives
            ' HITPATTERN_12_Flipped, so normal and flipped groups stay apart.
            PCDGroupName = $"HITPATTERN_{CSVFeature.ID}_{If(IsFlipped, "Flipped", "Normal")}"
        End Sub

        ''' <summary>
        ''' Each hit property returns the flipped or normal set of the shared object at call time,
        ''' so it always reflects the current contents.
        ''' </summary>
        Public ReadOnly Property VAPHits As ClsVWHits
            Get
                If IsFlipped Then
                    Return Me.MP.VWLochmessung.VapHitsFlipped
                End If
                Return Me.MP.VWLochmessung.VapHits
            End Get
        End Property

        Public ReadOnly Property SurfHits As ClsVWHits
            Get
                If IsFlipped Then
                    Return Me.MP.VWLochmessung.SurfHitsFlipped
                End If
                Return Me.MP.VWLochmessung.SurfHits
            End Get
        End Property

        Public ReadOnly Property FeatHits As ClsVWHits
            Get
                If IsFlipped Then
                    Return Me.MP.VWLochmessung.FeatHitsFlipped
                End If
                Return Me.MP.VWLochmessung.FeatHits
            End Get
        End Property

        Public ReadOnly Property AlignHits As ClsVWHits
            Get
                If IsFlipped Then
                    Return Me.MP.VWLochmessung.AlignHitsFlipped
                End If
                Return Me.MP.VWLochmessung.AlignHits
            End Get
        End Property

        Public ReadOnly Property AlignSurfHits As ClsVWHits
            Get
                If IsFlipped Then
                    Return Me.MP.VWLochmessung.AlignSurfHitsFlipped
                End If
                Return Me.MP.VWLochmessung.AlignSurfHits
            End Get
        End Property

        Public ReadOnly Property LagebestHits As ClsVWHits
            Get
                If IsFlipped Then
                    Return Me.MP.VWLochmessung.LagebestHitsFlipped
                End If
                Return Me.MP.VWLochmessung.LagebestHits
            End Get
        End Property

        Public Function GetAllHits() As List(Of ClsVWHits)
            ' The list order is the order in which WriteAllHitsToPCD writes the sets into the
            ' program. AlignSurfHits is written before AlignHits.
            Dim AllHits As New List(Of ClsVWHits) From {
            VAPHits,
            SurfHits,
            FeatHits,
            AlignSurfHits,
            AlignHits,
            LagebestHits
        }
            Return AllHits
        End Function

        Public Function WriteAllHitsToPCD() As Boolean
            Dim IsDone = True
            ' The group is opened after the last command in the list, so the block is appended at
            ' the end of the program.
            Me.cmd = cmds.LastCommand
            ProcessINSFile.ClsSchreibeGruppe.SchreibeGruppe(cmd, Me.PCDGroupName)
            ' SchreibeGruppe leaves its start command in the shared wStartGroup. It is read right
            ' away, before any other group can be written and overwrite it.
            ProcessINSFile.ClsSchreibeGruppe.wStartGroup.Uid.FindCommandAndPositionCursorBehindIt()
            Me.WStartGroup = ProcessINSFile.ClsSchreibeGruppe.wStartGroup
            Me.cmd = Me.cmds.CurrentCommand
            ' A set that returns Nothing marks the result as failed, but the remaining sets are
            ' still written.
            For Each hits In GetAllHits()
                cmd = hits.SchreibeHitsAlsVektorpunkt(cmd)
                If cmd Is Nothing Then
                    IsDone = False
                End If
                ' cmd and Me.cmd are the same field, so the command returned above only feeds the
                ' failure check. The next set is anchored after the command that PCDLRN reports as
                ' current.
                Me.cmd = Me.cmds.CurrentCommand
                Me.cmds.InsertionPointAfter(cmd)
            Next
            ' Closes the group opened above and leaves the cursor after its end command, ready for
            ' whatever is written next.
            WStartGroup.Uid.Group.CloseGroupAndPositionCursonBehindEndGroupCommand()
            Return IsDone
        End Function

    End Class

    ''' <summary>
    ''' Holds the boundary-point sets as they were when the layout finished, plus their cut planes,
    ''' and writes them into a LayoutFeature group.
    ''' </summary>
    Public Class ClsMessungLayoutFeature
        ReadOnly MP As ClsMP
        ReadOnly IsFlipped As Boolean
        Dim cmd As PCDLRN.Command
        Public ReadOnly cmds As PCDLRN.Commands
        Public ReadOnly PCDGroupName As String
        Public WStartGroup As ClsCommandWrapper
        ReadOnly CSVFeature As ProcessINSFile.ClsCSVFeature
        Public ReadOnly Property VapBP As ClsVectorPoints
        Public ReadOnly Property SurfHitsBP As ClsVectorPoints
        Public ReadOnly Property FeatHitsBP As ClsVectorPoints
        Public ReadOnly Property LagebestHitsBP As ClsVectorPoints
        Public ReadOnly Property AlignHitsBP As ClsVectorPoints
        Public ReadOnly Property LayoutSchnittebenen As ClsMessungLayoutSchnittebenen

        Sub New()
        End Sub
        ''' <summary>
        ''' Einige readonly Eigenschaften müssen sofort festgelegt werden.
        ''' </summary>
        ''' <param name="_VWLochmessung"></param>
        Sub New(_VWLochmessung As ClsVWLochMessung)
            ' The sets are taken from the measurement once, at construction. A later change to a
            ' property on ClsVWLochMessung is not seen here.
            Me.VapBP = _VWLochmessung.VapBP
            Me.SurfHitsBP = _VWLochmessung.SurfHitsBP
            Me.FeatHitsBP = _VWLochmessung.FeatHitsBP
            Me.AlignHitsBP = _VWLochmessung.AlignHitsBP
            Me.LagebestHitsBP = _VWLochmessung.LagebestHitsBP

            Dim asdf = New ClsVWHits
            asdf.Add(New ClsVWHit)

            ' The command list comes from the CSV feature rather than from an MP command, because
            ' this class is built without a ClsMP.
            CSVFeature = _VWLochmessung.CSVFeature
            PCDGroupName = $"LayoutFeature_{CSVFeature.ID}"
            cmds = CSVFeature.Cmds
            Me.cmd = cmds.LastCommand
            ' Built last so the cut planes use the same boundary-point sets just copied.
            LayoutSchnittebenen = New ClsMessungLayoutSchnittebenen(_VWLochmessung)
        End Sub

        Public Function GetAllHits() As List(Of ClsVectorPoints)
            ' Write order: VAP, surface, feature, Lagebest, alignment.
            Dim AllHits As New List(Of ClsVectorPoints) From {
            VapBP,
            SurfHitsBP,
            FeatHitsBP,
            LagebestHitsBP,
            AlignHitsBP
                }
            Return AllHits
        End Function

        Public Function WriteAllHitsToPCD() As Boolean
            Dim IsDone = True
            ' Same group-writing sequence as in ClsMessungHoleTELRILIN, here with the
            ' boundary-point sets written as vector points.
            Me.cmd = cmds.LastCommand
            ProcessINSFile.ClsSchreibeGruppe.SchreibeGruppe(cmd, Me.PCDGroupName)
            ProcessINSFile.ClsSchreibeGruppe.wStartGroup.Uid.FindCommandAndPositionCursorBehindIt()
            Me.WStartGroup = ProcessINSFile.ClsSchreibeGruppe.wStartGroup
            Me.cmd = Me.cmds.CurrentCommand
            For Each hits In GetAllHits()
                cmd = hits.SchreibeHitsAlsVektorpunkt(cmd)
                If cmd Is Nothing Then
                    IsDone = False
                End If
                Me.cmd = Me.cmds.CurrentCommand
                Me.cmds.InsertionPointAfter(cmd)
            Next
            WStartGroup.Uid.Group.CloseGroupAndPositionCursonBehindEndGroupCommand()
            Return IsDone
        End Function

    End Class

    ''' <summary>
    ''' Creates one ClsSchnittebenen per boundary-point set and writes all of them as auto lines in
    ''' a Schnittebenen group.
    ''' </summary>
    Public Class ClsMessungLayoutSchnittebenen
        ReadOnly MP As ClsMP
        ReadOnly IsFlipped As Boolean
        Dim cmd As PCDLRN.Command
        Public ReadOnly cmds As PCDLRN.Commands
        Public ReadOnly PCDGroupName As String
        Public WStartGroup As ClsCommandWrapper
        ReadOnly CSVFeature As ProcessINSFile.ClsCSVFeature
        Public ReadOnly Property VapBP_Schnittebenen As ClsSchnittebenen
        Public ReadOnly Property SurfHitsBP_Schnittebenen As ClsSchnittebenen
        Public ReadOnly Property FeatHitsBP_Schnittebenen As ClsSchnittebenen
        Public ReadOnly Property LagebestHitsBP_Schnittebenen As ClsSchnittebenen
        Public ReadOnly Property AlignHitsBP_Schnittebenen As ClsSchnittebenen

        Sub New()
        End Sub

        ''' <summary>
        ''' Einige readonly Eigenschaften müssen sofort festgelegt werden.
        ''' </summary>
        ''' <param name="_VWLochmessung"></param>
        Sub New(_VWLochmessung As ClsVWLochMessung)
            ' The backing fields of the read-only properties are set directly. The last argument
            ' is False for the VAP and surface sets and True for the feature, alignment and
            ' Lagebest sets.
            _VapBP_Schnittebenen = New ClsSchnittebenen(_VWLochmessung.VapBP, _VWLochmessung, "VapBP", False)
            _SurfHitsBP_Schnittebenen = New ClsSchnittebenen(_VWLochmessung.SurfHitsBP, _VWLochmessung, "SurfHitsBP", False)
            _FeatHitsBP_Schnittebenen = New ClsSchnittebenen(_VWLochmessung.FeatHitsBP, _VWLochmessung, "FeatHitsBP", True)
            _AlignHitsBP_Schnittebenen = New ClsSchnittebenen(_VWLochmessung.AlignHitsBP, _VWLochmessung, "AlignHitsBP", True)
            _LagebestHitsBP_Schnittebenen = New ClsSchnittebenen(_VWLochmessung.LagebestHitsBP, _VWLochmessung, "LagebestHitsBP", True)
            ' One group per feature ID, e.g. Schnittebenen_12.
            PCDGroupName = $"Schnittebenen_{_VWLochmessung.CSVFeature.ID}"

            cmds = _VWLochmessung.CSVFeature.Cmds
            cmd = cmds.LastCommand
        End Sub

        Public Function GetAllHits() As List(Of ClsSchnittebenen)
            Dim AllHits As New List(Of ClsSchnittebenen) From {
            VapBP_Schnittebenen,
            SurfHitsBP_Schnittebenen,
            FeatHitsBP_Schnittebenen,
            LagebestHitsBP_Schnittebenen,
            AlignHitsBP_Schnittebenen
                }
            Return AllHits
        End Function

        Public Function SchreibeAlleSchnittebenenNachPCD() As Boolean
            Dim IsDone = True
            cmd = cmds.LastCommand
            ProcessINSFile.ClsSchreibeGruppe.SchreibeGruppe(cmd, Me.PCDGroupName)
            ProcessINSFile.ClsSchreibeGruppe.wStartGroup.Uid.FindCommandAndPositionCursorBehindIt()
            Me.WStartGroup = ProcessINSFile.ClsSchreibeGruppe.wStartGroup
            Me.cmd = Me.cmds.CurrentCommand
            For Each hits In GetAllHits()
                ' Each set is written as auto lines instead of vector points. Cursor handling and
                ' failure tracking match the other write methods.
                cmd = hits.SchreibeSchnittebenenAlsPCDAutoLines(cmd)
                If cmd Is Nothing Then
                    IsDone = False
                End If
                Me.cmd = Me.cmds.CurrentCommand
                Me.cmds.InsertionPointAfter(cmd)
            Next
            WStartGroup.Uid.Group.CloseGroupAndPositionCursonBehindEndGroupCommand()
            Return IsDone
        End Function

    End Class

    ''' <summary>
    ''' Für die Klasse FeatureEdgePoints und AlignmentEdgePoints gibt es 2 Instanzen für die Eigenschaft IsFlipped. AlignmentEdgePoints wurde immer parallel
    ''' berechnet. TELRILINEdgePoints sind der Kehrwert von AlignmentEdgePoints
    ''' Die 4 EdgeHits werden in der Rehenfolge gespeichert, wie sie ins Exe-Order eingelassen werden. Dann wird in der vorgesehenen Reihenfolge (Surf, Feat, Align, Lagebest  usw.)
    ''' Mit der Methode GetHitsInExecutionOrder kann man dann die Hits ohne Sortierung bekommen.
    ''' </summary>
    Public Class ClsMessungPlungedHoleWithEdgePoints
        ''' <summary>
        ''' MP and IsFlipped select which of the normal or flipped hit and edge-point sets the
        ''' properties below return.
        ''' </summary>
        ReadOnly MP As ClsMP
        ReadOnly IsFlipped As Boolean
        Dim cmd As PCDLRN.Command
        Public ReadOnly cmds As PCDLRN.Commands
        Public ReadOnly PCDGroupName As String
        Public WStartGroup As ClsCommandWrapper
        ReadOnly CSVFeature As ProcessINSFile.ClsCSVFeature

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Einige readonly Eigenschaften müssen sofort festgelegt werden.
        ''' </summary>
        ''' <param name="_ClsMP"></param>
        ''' <param name="_IsFlipped"></param>
        Sub New(_ClsMP As ClsMP, _IsFlipped As Boolean)
            Me.MP = _ClsMP
            Me.IsFlipped = _IsFlipped
            Me.cmd = MP.Cmd
            Me.cmds = Me.cmd.Parent
            Me.CSVFeature = Me.MP.CSVFeature
            ' Same naming scheme as the hit-pattern groups, e.g. EDGEPOINTS_12_Normal.
            PCDGroupName = $"EDGEPOINTS_{CSVFeature.ID}_{If(IsFlipped, "Flipped", "Normal")}"
        End Sub

        ''' <summary>
        ''' PropertyOrder fixes the display order in the property grid. It matches the order used in
        ''' GetAllHits.
        ''' </summary>
        <PropertyOrder(0)>
        Public ReadOnly Property VAPHits As ClsVWHits
            Get
                If Me.IsFlipped Then
                    Return Me.MP.VWLochmessung.VapHitsFlipped
                End If
                Return Me.MP.VWLochmessung.VapHits
            End Get
        End Property

        <PropertyOrder(1)>
        Public ReadOnly Property LagebestHits As ClsVWHits
            Get
                If Me.IsFlipped Then
                    Return Me.MP.VWLochmessung.LagebestHitsFlipped
                End If
                Return Me.MP.VWLochmessung.LagebestHits
            End Get
        End Property

        <PropertyOrder(2)>
        Public ReadOnly Property AlignmentHitsInExecutionOrder As ClsVWHits
            Get
                ' The edge points are returned in execution order rather than in stored order.
                Return Me.AlignmentEdgePoints.GetHitsInExecutionOrder
            End Get
        End Property

        <PropertyOrder(3)>
        Public ReadOnly Property FeatureHitsInExecutionOrder As ClsVWHits
            Get
                Return Me.FeatureEdgePoints.GetHitsInExecutionOrder
            End Get
        End Property

        ''' <summary>
        ''' AllignmentEdgePoints für IsFlipped oder normal
        ''' </summary>
        ''' <returns></returns>
        Private ReadOnly Property AlignmentEdgePoints As ClsVWEdgePoints
            Get
                ' The flipped side reads TELRILINEdgePointsAlignFlipped, the normal side
                ' TELRILINEdgePointsAlign.
                If Me.IsFlipped Then
                    Return Me.MP.VWLochmessung.TELRILINEdgePoints.TELRILINEdgePointsAlignFlipped
                End If
                Return Me.MP.VWLochmessung.TELRILINEdgePoints.TELRILINEdgePointsAlign
            End Get
        End Property

        Private ReadOnly Property FeatureEdgePoints As ClsVWEdgePoints
            Get
                If Me.IsFlipped Then
                    Return Me.MP.VWLochmessung.TELRILINEdgePoints.TELRILINEdgePointsFlipped
                End If
                Return Me.MP.VWLochmessung.TELRILINEdgePoints.TELRILINEdgePoints
            End Get
        End Property

        Public Function GetAllHits() As List(Of ClsVWHits)
            ' Four sets are written in this order: VAP, Lagebest, alignment edge points, feature
            ' edge points.
            Dim AllHits As New List(Of ClsVWHits) From {
            VAPHits,
            LagebestHits,
            Me.AlignmentEdgePoints.GetHitsInExecutionOrder,
            Me.FeatureEdgePoints.GetHitsInExecutionOrder
        }
            Return AllHits
        End Function

        Public Function WriteAllHitsToPCD() As Boolean
            Dim IsDone = True
            Me.cmd = cmds.LastCommand
            ProcessINSFile.ClsSchreibeGruppe.SchreibeGruppe(cmd, Me.PCDGroupName)
            ProcessINSFile.ClsSchreibeGruppe.wStartGroup.Uid.FindCommandAndPositionCursorBehindIt()
            Me.WStartGroup = ProcessINSFile.ClsSchreibeGruppe.wStartGroup
            Me.cmd = Me.cmds.CurrentCommand           'hier eingefügtes Kommando
            For Each hits In GetAllHits()
                ' Each set starts from the current command and reports failure with Nothing. The
                ' group is closed even after a failure.
                cmd = hits.SchreibeHitsAlsVektorpunkt(cmd)
                If cmd Is Nothing Then
                    IsDone = False
                End If
                Me.cmd = Me.cmds.CurrentCommand
                Me.cmds.InsertionPointAfter(cmd)
            Next
            WStartGroup.Uid.Group.CloseGroupAndPositionCursonBehindEndGroupCommand()
            Return IsDone
        End Function

    End Class

    ''' <summary>
    ''' A point that can write itself into the program as a move command.
    ''' </summary>
    Public Class ClsMove
        Inherits Point

        Sub New(_Point As Point)
            MyBase.New(_Point)
            Dim MethodeName As String = $"{NameOf(ClsVWHits)} - Sub New()"
        End Sub

        ''' <summary>
        ''' Schreibt einen Move-Punkt in lokalen Koordinaten hinter das übergebene Kommando.
        ''' </summary>
        ''' <param name="cmd"></param>
        ''' <returns></returns>
        Public Function WriteMove(ByRef cmd As PCDLRN.Command) As PCDLRN.Command
            Dim NewCmd As PCDLRN.Command = Nothing
            Dim MethodeName As String = $"{NameOf(ClsVWHits)} - {NameOf(WriteMove)}"
            Try
                ' The point is converted to local coordinates using the given command before the
                ' move is created.
                Dim LocalPoint As Point = MyBase.ToLocalCoordinates(cmd)
                Dim cmds As PCDLRN.Commands = cmd.Parent
                ' cmd is passed ByRef, so the caller's variable already points to the new move
                ' command once Add succeeds, even if a later step throws and Nothing is returned.
                cmd = cmds.Add(PCDLRN.OBTYPE.MOVE_POINT, True)
                cmd.Marked = True
                cmd.PutText(LocalPoint.X.ToString(), PCDLRN.ENUM_FIELD_TYPES.X_VALUE, 0)
                cmd.PutText(LocalPoint.Y.ToString(), PCDLRN.ENUM_FIELD_TYPES.Y_VALUE, 0)
                cmd.PutText(LocalPoint.Z.ToString(), PCDLRN.ENUM_FIELD_TYPES.Z_VALUE, 0)
                cmd.ReDraw()
                ' Moving the insertion point behind the move means the next command added follows
                ' it.
                cmds.InsertionPointAfter(cmd)
                NewCmd = cmd
            Catch ex As Exception
                MessageBox.Show(ex.Message, MethodeName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return NewCmd
        End Function
    End Class

End Namespace
