' Turns one feature's CSV values into probe point layouts for a hole or slot measurement, and
' writes the results back as measurement commands. ClsDG, ClsDH and ClsDK all derive from ClsMP.
' Each parses Var1 into W and Var2 into L, decides whether the slot counts as long, and lays out
' boundary points at fixed angle lists. These go into the shared ClsVWLochMessung object, which
' collects the hit sets. SchreibeFeature reads VapHits and AlignHits, which the calculation step
' assigns, so the calculation step must run first. ClsDG and ClsDH are identical; ClsDK does its
' layout in the constructor and then calculates edge points.
Imports Common.ProcessINSFile.ProcessINSFile

Namespace VWLochmessung
    ''' <summary>
    ''' Calculation is not started from the constructor; the caller must call BerechneMesspunkte
    ''' before BerechneMoves or SchreibeFeature.
    ''' </summary>
    Public Class ClsDG
        Inherits ClsMP
        ''' <summary>
        ''' The measurement object is passed on to the base class, which keeps it; every hit set
        ''' this class produces is stored on that shared object.
        ''' </summary>
        Public Sub New(_CSVFeature As ClsCSVFeature, ByRef _VWLochMessung As ClsVWLochMessung)
            MyBase.New(_CSVFeature, _VWLochMessung)
            Dim MethodeName As String = String.Format(System.Globalization.CultureInfo.CurrentCulture, "{0} - {1}", "ClsMP", "Sub New()")
        End Sub

#Region "Methoden"
        ''' <summary>
        ''' Returns True only if every step succeeds. Any exception is shown to the user as a
        ''' warning and returns False, which can leave VWLochmessung partly updated.
        ''' </summary>
        Public Overrides Function BerechneMesspunkte() As Boolean
            Dim IsDone As Boolean = False
            Dim MethodeName As String = String.Format(System.Globalization.CultureInfo.CurrentCulture, "{0} - {1}", "ClsMP", "BerechneMesspunkte")
            Try
                ' If Var1 or Var2 is empty, W or L keeps the value it already held. If the text is
                ' not numeric, CType throws InvalidCastException, which the Catch below turns into
                ' a False result.
                If Not String.IsNullOrEmpty(CSVFeature.Var1) Then
                    W = CType(CSVFeature.Var1, Double)
                End If
                If Not String.IsNullOrEmpty(CSVFeature.Var2) Then
                    L = CType(CSVFeature.Var2, Double)
                End If
                CSVFeature.IsLangesLangloch = False
                ' dL is how far L exceeds W. Three cases mark the slot as long: dL > W; dL >= 7
                ' with W < 10; or dL >= 12 with W >= 10. Example: W=8, L=16 gives dL=8, which is
                ' not > 8 but is >= 7 with W < 10, so the slot is long.
                Dim dL As Double = L - W
                ' Further examples: W=12, L=23 gives dL=11, which fails all three tests, so the
                ' slot stays short. W=12, L=24 gives dL=12, which passes the third test.
                If dL > W Then
                    CSVFeature.IsLangesLangloch = True
                Else
                    If dL >= 7 AndAlso W < 10 Then
                        CSVFeature.IsLangesLangloch = True
                    Else
                        If dL >= 12 AndAlso W >= 10 Then
                            CSVFeature.IsLangesLangloch = True
                        End If
                    End If
                End If
#Region "Berechne Messpunkte VWLochmessung"
                ' The single array variable is reassigned before each layout call, so each call
                ' receives its own literal. The order of the angles inside each literal decides
                ' the order of the resulting points.
                Dim AlAngles As Double()
                AlAngles = {0, -90, -180, -270} ' 4 Hauptlage erkennung
                VWLochmessung.SurfHitsBP = Me.GetFourSurfaceBoundaryPointsForRoundSlot(AlAngles)
                AlAngles = {-70, 0, 70, 110, 180, -110} ' 6 Hauptelement
                VWLochmessung.FeatHitsBP = Me.GetFeatureBoundaryPointsForRoundSlot(AlAngles)
                AlAngles = {90} ' 1 VAP
                VWLochmessung.VapBP = Me.GetVAPBoundaryPointForRoundSlot(AlAngles)
                AlAngles = {90, 180, -90, 0} ' 4 Nebenlagebestimmung
                VWLochmessung.LagebestHitsBP = Me.LayoutFourLageBestBoundaryPointsForRoundSlot(AlAngles)
                ' Alignment points are laid out only for long slots. For short slots AlignHitsBP
                ' is left as it is, and GetAlignHits below still runs in both cases.
                If CSVFeature.IsLangesLangloch Then ' 4 Ausrichtung
                    AlAngles = {90, 90, 0, 180} ' Lochkreisebene
                    VWLochmessung.AlignHitsBP = Me.LayoutFourOrientationAlignmentPointsForRoundSlot(AlAngles)
                End If
                ' The hit sets are built after all boundary point sets have been assigned, because
                ' they read from VWLochmessung.
                VWLochmessung.VapHits = GetVAPHits(5)
                VWLochmessung.SurfHits = GetSurfaceHits()
                VWLochmessung.FeatHits = GetFeatHits()
                VWLochmessung.AlignHits = GetAlignHits()
                ' The return value is not stored here, so whatever this call produces lands on
                ' shared state rather than in a local variable.
                GetLageBestHits()
                ' jetzt die surfHits nach dem Vektor richten
                VWLochmessung.SurfHits.VerifyPlaneHitsDirection()
#End Region
                Dim TmpCMD As PCDLRN.Command = CSVFeature.Cmds.CurrentCommand
                ' The result is set to True only after every call above has returned without
                ' throwing.
                IsDone = True
            Catch ex As Exception
                System.Windows.MessageBox.Show(ex.Message, MethodeName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try
            Return IsDone
        End Function

        ''' <summary>
        ''' A new ClsFeatureMoves built from the current CSVFeature replaces any earlier Moves. The
        ''' result is False only if that constructor throws.
        ''' </summary>
        Public Overrides Function BerechneMoves() As Boolean
            ' Assigning to the function name sets the return value early, so a thrown exception
            ' leaves it at False.
            BerechneMoves = False
            Dim MethodeName As String = String.Format(System.Globalization.CultureInfo.CurrentCulture, "{0} - {1}", "ClsMP", "BerechneMoves")
            Try
                Moves = New ClsFeatureMoves(CSVFeature)
                BerechneMoves = True
            Catch ex As Exception
                System.Windows.MessageBox.Show(ex.Message, MethodeName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try
        End Function

        ''' <summary>
        ''' Writes five hit groups in a fixed order. If one write throws, the later groups are
        ''' skipped, the earlier ones remain written, and the result is False.
        ''' </summary>
        Function SchreibeFeature() As Boolean
            SchreibeFeature = False
            Dim MethodeName As String = String.Format(System.Globalization.CultureInfo.CurrentCulture, "{0} - {1}", "ClsMP", "SchreibeFeature")
            Try
                VWLochmessung.VapHits.SchreibeHitsAlsVektorpunkt(Cmd)
                VWLochmessung.IstEbene1Hits.SchreibeMeasPlane("IstEbene1")
                VWLochmessung.LagebestHits.SchreibeMeasCircke("Suchlauf1")
                VWLochmessung.FeatureHitsAtMeasureDepth.SchreibeMeasCircke("Element")
                VWLochmessung.AlignHits.SchreibeLineAlignmentOrientation("AusrichtGerade")
                SchreibeFeature = True
            Catch ex As Exception
                System.Windows.MessageBox.Show(ex.Message, MethodeName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try
        End Function

        ''' <summary>
        ''' Mirrors SchreibeFeature using the Flipped hit sets, with each name suffixed by Flipped.
        ''' Here the alignment hits are written as vector points with Cmd rather than as a line
        ''' alignment.
        ''' </summary>
        Function SchreibeFeatureFlipped() As Boolean
            SchreibeFeatureFlipped = False
            Dim MethodeName As String = String.Format(System.Globalization.CultureInfo.CurrentCulture, "{0} - {1}", "ClsMP", "SchreibeFeatureFlipped")
            Try
                VWLochmessung.VapHitsFlipped.SchreibeHitsAlsVektorpunkt(Cmd)
                VWLochmessung.IstEbene1HitsFlipped.SchreibeMeasPlane("IstEbene1Flipped")
                VWLochmessung.LagebestHitsFlipped.SchreibeMeasCircke("Suchlauf1Flipped")
                VWLochmessung.FeatureHitsAtMeasureDepthFlipped.SchreibeMeasCircke("ElementFlipped")
                VWLochmessung.AlignHitsFlipped.SchreibeHitsAlsVektorpunkt(Cmd)
                SchreibeFeatureFlipped = True
            Catch ex As Exception
                System.Windows.MessageBox.Show(ex.Message, MethodeName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try
        End Function
#End Region

#Region "Overrides / überschriebene Methoden/Properties"
        ''' <summary>
        ''' Combines the base ID with the feature's CAD centre, so list and debugger entries can be
        ''' told apart.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return $"ID = {Me.ID} - {Me.CSVFeature.MathAttibutesMTA.FeatureCenterCAD}"
        End Function
#End Region
    End Class

    ''' <summary>
    ''' Same behaviour as ClsDG: nothing is calculated in the constructor, and BerechneMesspunkte
    ''' must be called explicitly before moves or output.
    ''' </summary>
    Public Class ClsDH
        Inherits ClsMP
        Public Sub New(_CSVFeature As ClsCSVFeature, ByRef _VWLochMessung As ClsVWLochMessung)
            MyBase.New(_CSVFeature, _VWLochMessung)
            Dim MethodeName As String = String.Format(System.Globalization.CultureInfo.CurrentCulture, "{0} - {1}", "ClsMP", "Sub New()")
        End Sub

#Region "Methoden"
        ''' <summary>
        ''' Same logic as ClsDG.BerechneMesspunkte: it parses W and L, classifies the slot, lays out
        ''' the boundary sets and builds the hit sets, returning False on any exception.
        ''' </summary>
        Public Overrides Function BerechneMesspunkte() As Boolean
            Dim IsDone As Boolean = False
            Dim MethodeName As String = String.Format(System.Globalization.CultureInfo.CurrentCulture, "{0} - {1}", "ClsMP", "BerechneMesspunkte")
            Try
                If Not String.IsNullOrEmpty(CSVFeature.Var1) Then
                    W = CType(CSVFeature.Var1, Double)
                End If
                If Not String.IsNullOrEmpty(CSVFeature.Var2) Then
                    L = CType(CSVFeature.Var2, Double)
                End If
                CSVFeature.IsLangesLangloch = False
                Dim dL As Double = L - W
                If dL > W Then
                    CSVFeature.IsLangesLangloch = True
                Else
                    If dL >= 7 AndAlso W < 10 Then
                        CSVFeature.IsLangesLangloch = True
                    Else
                        If dL >= 12 AndAlso W >= 10 Then
                            CSVFeature.IsLangesLangloch = True
                        End If
                    End If
                End If
#Region "Berechne Messpunkte VWLochmessung"
                Dim AlAngles As Double()
                AlAngles = {0, -90, -180, -270} ' 4 Hauptlage erkennung
                VWLochmessung.SurfHitsBP = Me.GetFourSurfaceBoundaryPointsForRoundSlot(AlAngles)
                AlAngles = {-70, 0, 70, 110, 180, -110} ' 6 Hauptelement
                VWLochmessung.FeatHitsBP = Me.GetFeatureBoundaryPointsForRoundSlot(AlAngles)
                AlAngles = {90} ' 1 VAP
                VWLochmessung.VapBP = Me.GetVAPBoundaryPointForRoundSlot(AlAngles)
                AlAngles = {90, 180, -90, 0} ' 4 Nebenlagebestimmung
                VWLochmessung.LagebestHitsBP = Me.LayoutFourLageBestBoundaryPointsForRoundSlot(AlAngles)
                If CSVFeature.IsLangesLangloch Then ' 4 Ausrichtung
                    AlAngles = {90, 90, 0, 180} ' Lochkreisebene
                    VWLochmessung.AlignHitsBP = Me.LayoutFourOrientationAlignmentPointsForRoundSlot(AlAngles)
                End If
                VWLochmessung.VapHits = GetVAPHits(5)
                VWLochmessung.SurfHits = GetSurfaceHits()
                VWLochmessung.FeatHits = GetFeatHits()
                VWLochmessung.AlignHits = GetAlignHits()
                GetLageBestHits()
                ' jetzt die surfHits nach dem Vektor richten
                VWLochmessung.SurfHits.VerifyPlaneHitsDirection()
#End Region
                Dim TmpCMD As PCDLRN.Command = CSVFeature.Cmds.CurrentCommand
                IsDone = True
            Catch ex As Exception
                System.Windows.MessageBox.Show(ex.Message, MethodeName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try
            Return IsDone
        End Function

        ''' <summary>
        ''' Replaces Moves with a fresh ClsFeatureMoves built from CSVFeature.
        ''' </summary>
        Public Overrides Function BerechneMoves() As Boolean
            BerechneMoves = False
            Dim MethodeName As String = String.Format(System.Globalization.CultureInfo.CurrentCulture, "{0} - {1}", "ClsMP", "BerechneMoves")
            Try
                Moves = New ClsFeatureMoves(CSVFeature)
                BerechneMoves = True
            Catch ex As Exception
                System.Windows.MessageBox.Show(ex.Message, MethodeName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try
        End Function

        ''' <summary>
        ''' Writes the five hit groups in the same order as ClsDG. A failure part-way leaves the
        ''' earlier writes in place.
        ''' </summary>
        Function SchreibeFeature() As Boolean
            SchreibeFeature = False
            Dim MethodeName As String = String.Format(System.Globalization.CultureInfo.CurrentCulture, "{0} - {1}", "ClsMP", "SchreibeFeature")
            Try
                VWLochmessung.VapHits.SchreibeHitsAlsVektorpunkt(Cmd)
                VWLochmessung.IstEbene1Hits.SchreibeMeasPlane("IstEbene1")
                VWLochmessung.LagebestHits.SchreibeMeasCircke("Suchlauf1")
                VWLochmessung.FeatureHitsAtMeasureDepth.SchreibeMeasCircke("Element")
                VWLochmessung.AlignHits.SchreibeLineAlignmentOrientation("AusrichtGerade")
                SchreibeFeature = True
            Catch ex As Exception
                System.Windows.MessageBox.Show(ex.Message, MethodeName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try
        End Function

        ''' <summary>
        ''' Flipped output. Alignment hits are written as vector points, as in ClsDG.
        ''' </summary>
        Function SchreibeFeatureFlipped() As Boolean
            SchreibeFeatureFlipped = False
            Dim MethodeName As String = String.Format(System.Globalization.CultureInfo.CurrentCulture, "{0} - {1}", "ClsMP", "SchreibeFeatureFlipped")
            Try
                VWLochmessung.VapHitsFlipped.SchreibeHitsAlsVektorpunkt(Cmd)
                VWLochmessung.IstEbene1HitsFlipped.SchreibeMeasPlane("IstEbene1Flipped")
                VWLochmessung.LagebestHitsFlipped.SchreibeMeasCircke("Suchlauf1Flipped")
                VWLochmessung.FeatureHitsAtMeasureDepthFlipped.SchreibeMeasCircke("ElementFlipped")
                VWLochmessung.AlignHitsFlipped.SchreibeHitsAlsVektorpunkt(Cmd)
                SchreibeFeatureFlipped = True
            Catch ex As Exception
                System.Windows.MessageBox.Show(ex.Message, MethodeName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try
        End Function
#End Region

#Region "Overrides / überschriebene Methoden/Properties"
        Public Overrides Function ToString() As String
            Return $"ID = {Me.ID} - {Me.CSVFeature.MathAttibutesMTA.FeatureCenterCAD}"
        End Function
#End Region
    End Class

    ''' <summary>
    ''' Unlike ClsDG and ClsDH, this class lays out and calculates its points while being
    ''' constructed. The two IsDone flags record how far that got.
    ''' </summary>
    Public Class ClsDK
        Inherits ClsMP
        ''' <summary>
        ''' Used only for the message box title in LayoutMesspunkte.
        ''' </summary>
        Private Const ConstClassName As String = "ClsDK"

        ''' <summary>
        ''' Construction stops at the first step that returns False. A failed layout therefore skips
        ''' the calculation, and IsDoneBerechneMesspunkte keeps its previous value.
        ''' </summary>
        Public Sub New(_CSVFeature As ClsCSVFeature, ByRef _VWLochMessung As ClsVWLochMessung)
            MyBase.New(_CSVFeature, _VWLochMessung)
            Dim MethodeName As String = String.Format(System.Globalization.CultureInfo.CurrentCulture, "{0} - {1}", "ClsMP", "Sub New()")
            Try
                ' The layout must come first, because BerechneMesspunkte relies on
                ' IsDoneLayoutMesspunkte to decide whether the layout has to be repeated.
                Me.IsDoneLayoutMesspunkte = Me.LayoutMesspunkte()
                If Not Me.IsDoneLayoutMesspunkte Then Return
                Me.IsDoneBerechneMesspunkte = Me.BerechneMesspunkte()
                If Not Me.IsDoneBerechneMesspunkte Then Return
            Catch ex As Exception
                System.Windows.MessageBox.Show(ex.Message, MethodeName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try
        End Sub

#Region "Methoden"
        ''' <summary>
        ''' Runs the same W/L parsing and long-slot test as ClsDG. Its surface layout uses six
        ''' points at the same angles as the feature points instead of four. It also creates the
        ''' layout feature and alignment surface hits before the hit sets are gathered.
        ''' </summary>
        Function LayoutMesspunkte() As Boolean
            LayoutMesspunkte = False
            Dim MethodeName As String = String.Format("{0} - {1}", ConstClassName, "LayoutMesspunkte")

            Try
                ' Empty values keep the current W or L. Non-numeric text throws, and the Catch
                ' below turns that into False.
                If Not String.IsNullOrEmpty(Me.CSVFeature.Var1) Then
                    Me.W = CType(Me.CSVFeature.Var1, Double)
                End If
                If Not String.IsNullOrEmpty(Me.CSVFeature.Var2) Then
                    Me.L = CType(Me.CSVFeature.Var2, Double)
                End If
                Me.CSVFeature.IsLangesLangloch = False
                ' Example: W=10, L=21 gives dL=11 > 10, so the slot is long by the first test
                ' alone.
                Dim dL As Double = Me.L - Me.W
                If dL > Me.W Then
                    Me.CSVFeature.IsLangesLangloch = True
                Else
                    If dL >= 7 AndAlso Me.W < 10 Then
                        Me.CSVFeature.IsLangesLangloch = True
                    Else
                        If dL >= 12 AndAlso Me.W >= 10 Then
                            Me.CSVFeature.IsLangesLangloch = True
                        End If
                    End If
                End If
#Region "Berechne Messpunkte VWLochmessung"
                Dim AlAngles As Double()
                ' Surface and feature points use identical angle lists, so their points lie at
                ' matching angular positions.
                AlAngles = {-70, 0, 70, 110, 180, -110} ' 6 Hauptlage erkennung
                Me.VWLochmessung.SurfHitsBP = Me.GetSixSurfaceBoundaryPointsForRoundSlot(AlAngles)
                AlAngles = {-70, 0, 70, 110, 180, -110} ' 6 Hauptelement
                Me.VWLochmessung.FeatHitsBP = Me.GetFeatureBoundaryPointsForRoundSlot(AlAngles)
                AlAngles = {90} ' 1 VAP
                Me.VWLochmessung.VapBP = Me.GetVAPBoundaryPointForRoundSlot(AlAngles)
                AlAngles = {90, 180, -90, 0} ' 4 Nebenlagebestimmung
                Me.VWLochmessung.LagebestHitsBP = Me.LayoutFourLageBestBoundaryPointsForRoundSlot(AlAngles)
                If Me.CSVFeature.IsLangesLangloch Then ' 4 Ausrichtung
                    AlAngles = {90, 90, 0, 180} ' Lochkreisebene
                    Me.VWLochmessung.AlignHitsBP = Me.LayoutFourOrientationAlignmentPointsForRoundSlot(AlAngles)
                End If
#End Region
                ' Created after all boundary point sets are assigned and before the hit sets are
                ' built, because the constructor receives the measurement object that already
                ' holds those sets.
                Me.VWLochmessung.LayoutFeature = New ClsMessungLayoutFeature(Me.VWLochmessung)
                Me.VWLochmessung.VapHits = Me.GetVAPHits(5)
                Me.VWLochmessung.SurfHits = Me.GetSurfaceHits()
                Me.VWLochmessung.FeatHits = Me.GetFeatHits()
                Me.VWLochmessung.AlignHits = Me.GetAlignHits()
                ' Runs after GetAlignHits and before GetLageBestHits. Neither call's return value
                ' is kept, so its output goes to shared state.
                Me.GetAlignmentSurfaceHits()
                GetLageBestHits()
                LayoutMesspunkte = True
            Catch ex As Exception
                System.Windows.MessageBox.Show(ex.Message, MethodeName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try
        End Function

        ''' <summary>
        ''' Called from the constructor once the layout has succeeded. Calling it again later
        ''' repeats the layout only if it has not yet succeeded, then recalculates the edge points.
        ''' </summary>
        Public Overrides Function BerechneMesspunkte() As Boolean
            BerechneMesspunkte = False
            Dim MethodeName As String = String.Format(System.Globalization.CultureInfo.CurrentCulture, "{0} - {1}", "ClsMP", "BerechneMesspunkte")
            Try
                ' Inside the constructor the flag is already True at this point, so the layout is
                ' not run twice.
                If Not Me.IsDoneLayoutMesspunkte Then Me.IsDoneLayoutMesspunkte = Me.LayoutMesspunkte()

                ' The return value of the edge point calculation becomes this method's result; the
                ' flag retry above does not decide it.
                BerechneMesspunkte = Me.BerechneMesspunkteFürEdgePoints()
            Catch ex As Exception
                System.Windows.MessageBox.Show(ex.Message, MethodeName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try
        End Function

        Public Overrides Function BerechneMoves() As Boolean
            BerechneMoves = False
            Dim MethodeName As String = String.Format(System.Globalization.CultureInfo.CurrentCulture, "{0} - {1}", "ClsMP", "BerechneMoves")
            Try
                ' Replaces Moves with a new instance for the current CSVFeature.
                Me.Moves = New ClsFeatureMoves(Me.CSVFeature)
                BerechneMoves = True
            Catch ex As Exception
                System.Windows.MessageBox.Show(ex.Message, MethodeName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try
        End Function

        ''' <summary>
        ''' Same write order and failure behaviour as the other two classes: the earlier groups stay
        ''' written when a later one throws.
        ''' </summary>
        Function SchreibeFeature() As Boolean
            SchreibeFeature = False
            Dim MethodeName As String = String.Format(System.Globalization.CultureInfo.CurrentCulture, "{0} - {1}", "ClsMP", "SchreibeFeature")
            Try
                Me.VWLochmessung.VapHits.SchreibeHitsAlsVektorpunkt(Me.Cmd)
                Me.VWLochmessung.IstEbene1Hits.SchreibeMeasPlane("IstEbene1")
                Me.VWLochmessung.LagebestHits.SchreibeMeasCircke("Suchlauf1")
                Me.VWLochmessung.FeatureHitsAtMeasureDepth.SchreibeMeasCircke("Element")
                Me.VWLochmessung.AlignHits.SchreibeLineAlignmentOrientation("AusrichtGerade")
                SchreibeFeature = True
            Catch ex As Exception
                System.Windows.MessageBox.Show(ex.Message, MethodeName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try
        End Function

        ''' <summary>
        ''' Flipped output for this class. Names carry the Flipped suffix, and the alignment hits
        ''' are written as vector points with Cmd.
        ''' </summary>
        Function SchreibeFeatureFlipped() As Boolean
            SchreibeFeatureFlipped = False
            Dim MethodeName As String = String.Format(System.Globalization.CultureInfo.CurrentCulture, "{0} - {1}", "ClsMP", "SchreibeFeatureFlipped")
            Try
                Me.VWLochmessung.VapHitsFlipped.SchreibeHitsAlsVektorpunkt(Me.Cmd)
                Me.VWLochmessung.IstEbene1HitsFlipped.SchreibeMeasPlane("IstEbene1Flipped")
                Me.VWLochmessung.LagebestHitsFlipped.SchreibeMeasCircke("Suchlauf1Flipped")
                Me.VWLochmessung.FeatureHitsAtMeasureDepthFlipped.SchreibeMeasCircke("ElementFlipped")
                Me.VWLochmessung.AlignHitsFlipped.SchreibeHitsAlsVektorpunkt(Me.Cmd)
                SchreibeFeatureFlipped = True
            Catch ex As Exception
                System.Windows.MessageBox.Show(ex.Message, MethodeName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try
        End Function
#End Region

#Region "Overrides / überschriebene Methoden/Properties"
        ''' <summary>
        ''' Same format as the other classes: the base ID followed by the CAD feature centre.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return $"ID = {Me.ID} - {Me.CSVFeature.MathAttibutesMTA.FeatureCenterCAD}"
        End Function
#End Region
    End Class
End Namespace
