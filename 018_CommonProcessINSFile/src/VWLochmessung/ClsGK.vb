' Each class here derives from ClsMP and builds the probing layout for one hole feature read from
' a CSV INS-file. It fills the shared ClsVWLochMessung object with boundary point sets, hit sets
' and helper copies that the writing methods later send to the PCDLRN measurement program. The
' angle arrays set how many boundary points are taken and where they sit around the circle. ClsGK
' lays out its points in its constructor, running LayoutMesspunkte and then BerechneMesspunkte.
' ClsHA and ClsHB do nothing in their constructors, so the caller must call BerechneMesspunkte
' before any of the Schreibe methods. Most methods catch their own exceptions, show the message in
' a warning box and return False.
Imports System.Globalization
Imports System.Runtime.InteropServices
Imports System.Windows
Imports Common.CommonEnumerations
Imports Common.Math.SOLLETIX
Imports Common.ProcessINSFile.ProcessINSFile
Imports PCDLRN
Imports Common.Resources

Namespace VWLochmessung
    ''' <summary>
    ''' Layout with six circle points spaced 60 degrees apart and four search points; unlike ClsHA
    ''' and ClsHB, all of it is computed in the constructor.
    ''' </summary>
    Public Class ClsGK : Inherits ClsMP
        ''' <summary>
        ''' Used as the prefix of the message box captions in the constructor, LayoutMesspunkte and
        ''' SchreibeGKFeature, for example "ClsGK - LayoutMesspunkte".
        ''' </summary>
        Private Const ConstClassName As String = "ClsGK"

        ''' <summary>
        ''' Constructor of <see cref="ClsGK"/>
        ''' </summary>
        ''' <param name="_CSVFeature">The Feature from CSV INS-file</param>
        Public Sub New(_CSVFeature As ClsCSVFeature, ByRef _VWLochMessung As ClsVWLochMessung)
            ' VB.NET requires MyBase.New as the first statement, so the base-class state is set up
            ' before the layout below reads CSVFeature and VWLochmessung.
            MyBase.New(_CSVFeature, _VWLochMessung)

            Dim strProcName As String = String.Format(CultureInfo.CurrentCulture, "{0} - {1}", ConstClassName, "Sub New()")
            Try
                ' The flag is kept because BerechneMesspunkte checks it and repeats the layout
                ' when it is False; a failed layout here skips the edge-point calculation
                ' entirely.
                IsDoneLayoutMesspunkte = LayoutMesspunkte()
                If IsDoneLayoutMesspunkte = False Then
                    Exit Sub
                End If

                ' The layout has already succeeded at this point, so BerechneMesspunkte goes
                ' straight on to BerechneMesspunkteFürEdgePoints without repeating it.
                IsDoneBerechneMesspunkte = BerechneMesspunkte()
                If IsDoneBerechneMesspunkte = False Then
                End If
            Catch ex As Exception
                ' Both called functions catch their own exceptions and report failure through
                ' False, so this handler is a second layer for anything raised outside them.
                MessageBox.Show(ex.Message, strProcName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

#Region "Spalette GK"
        ''' <summary>
        ''' Berechnet die Lage der Messpunkte innerhalb des Feature-Koordinatensystems. VAP und IstEbene sind Ebenen, der Rest sind normalerweise "Kreise",
        ''' FeatHitsCALC ist praktisch eine Kopie aller Feature-Hits mit Richtung zum Kreismittelpunkt hin.
        ''' </summary>
        ''' <returns>True wenn ok, sonst False</returns>
        Function LayoutMesspunkte() As Boolean
            ' Stays False unless every step below completes; an exception at any step skips the
            ' later ones and the function returns False.
            Dim ret As Boolean = False

            Dim Proc As String = String.Format("{0} - {1}", ConstClassName, "LayoutMesspunkte")
            Try
                'Voreinstellungen
                'if D Null, use D! (don not use D from ClsMath,  its calculated from order!)
                If String.IsNullOrEmpty(CSVFeature.Var1) = False Then
                    ' CDbl converts with the current culture, so under a German culture "12,5"
                    ' becomes 12.5. Text that is not a number throws and ends the layout with
                    ' False. An empty Var1 leaves D at its previous value.
                    D = CDbl(CSVFeature.Var1)
                End If
                If String.IsNullOrEmpty(CSVFeature.Var2) = False Then
                    ' The outer diameter follows the same rules as D: it is set only when Var2 has
                    ' text, and it is converted with the current culture.
                    DAussen = CDbl(CSVFeature.Var2)
                End If

                Dim arrDegree As Double()
                'VWLochmessung.VapHitsBP
                arrDegree = New Double() {30, -30, -90, -150, -210, -270}
                VWLochmessung.SurfHitsBP = Me.GetSurfaceBoundaryPointsForCircle(arrDegree, Nothing)

                'VWLochmessung.BohrungHitsBP
                arrDegree = New Double() {30, -30, -90, -150, -210, -270}
                ' Uses the same six angles as the surface points, so each feature point lines up
                ' radially with a surface point.
                VWLochmessung.FeatHitsBP = Me.GetFeatureBoundaryPointsForCircle(arrDegree)

                ' A single angle produces one boundary point, stored as VapBP under the name
                ' "VapBP".
                arrDegree = New Double() {30}
                VWLochmessung.VapBP = Me.GetSurfaceBoundaryPointsForCircle(arrDegree, "VapBP")

                'VWLochmessung.LageBestHitsBP
                arrDegree = New Double() {30, -60, -150, -240}
                VWLochmessung.LagebestHitsBP = GetFeatureBoundaryPointsForHexagon(arrDegree)

                'FeatHitsCALC
                For Each item In VWLochmessung.FeatHitsBP
                    VWLochmessung.FeatHitsCALC.Add(item.Clone)
                Next

                ' Built from VWLochmessung after the boundary point sets and FeatHitsCALC have
                ' been filled.
                VWLochmessung.LayoutFeature = New ClsMessungLayoutFeature(VWLochmessung)

                ' Five is passed as a fixed value, whereas ClsHA and ClsHB pass MeasureSpacer + 2;
                ' with a MeasureSpacer of 3 both give 5.
                VWLochmessung.VapHits = Me.GetVAPHits(5)
                VWLochmessung.SurfHits = Me.GetSurfaceHits()
                VWLochmessung.FeatHits = Me.GetFeatHits()
                ' Called for its effect only; unlike the three calls above, its return value is
                ' not assigned here.
                GetLageBestHits()

                ret = True
            Catch ex As Exception
                MessageBox.Show(ex.Message, Proc, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return ret
        End Function

        Public Overrides Function BerechneMesspunkte() As Boolean
            Dim ret As Boolean = False
            ' The caption names "ClsMP" rather than ConstClassName.
            Dim Proc As String = String.Format(CultureInfo.CurrentCulture, "{0} - {1}", "ClsMP", "BerechneMesspunkte")
            Try

                'if LayoutMesspunkte() was not calculated
                If IsDoneLayoutMesspunkte = False Then
                    IsDoneLayoutMesspunkte = LayoutMesspunkte()
                End If
                ret = BerechneMesspunkteFürEdgePoints()
            Catch ex As Exception
                MessageBox.Show(ex.Message, Proc, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return ret
        End Function

        ''' <summary>
        ''' Replaces Moves with a new object built from CSVFeature on each call; returns True
        ''' whenever that constructor does not throw.
        ''' </summary>
        Public Overrides Function BerechneMoves() As Boolean
            Dim ret As Boolean = False
            Dim strProcName As String = String.Format(CultureInfo.CurrentCulture, "{0} - {1}", "ClsMP", "BerechneMoves")
            Try
                Moves = New ClsFeatureMoves(CSVFeature)
                ret = True
            Catch ex As Exception
                MessageBox.Show(ex.Message, strProcName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return ret
        End Function

        'Nach Einschreiben in BOB, Einschreiben in VAP
        Function SchreibeGKFeature() As Boolean
            Dim ret As Boolean = False

            Dim Proc As String = String.Format(CultureInfo.CurrentCulture, "{0} - {1}", ConstClassName, "SchreibeGKFeature")
            Try
                ' The command is passed only to the vector-point write; the plane and circle
                ' writes take just the element name.
                Dim cmd As Command = CSVFeature.Cmds.CurrentCommand

                VWLochmessung.VapHits.SchreibeHitsAlsVektorpunkt(cmd)
                VWLochmessung.IstEbene1Hits.SchreibeMeasPlane("IstEbene1")
                VWLochmessung.LagebestHits.SchreibeMeasCircke("Suchlauf1")
                VWLochmessung.FeatureHitsAtMeasureDepth.SchreibeMeasCircke("Element")
                ret = True
            Catch ex As Exception
                MessageBox.Show(ex.Message, Proc, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return ret
        End Function

        ''' <summary>
        ''' Mirrors SchreibeGKFeature using the Flipped hit sets, and each element name gets the
        ''' suffix "Flipped" so it stays distinct from the unflipped elements.
        ''' </summary>
        Function SchreibeGKFeatureFlipped() As Boolean
            Dim ret As Boolean = False

            Dim Proc As String = String.Format(CultureInfo.CurrentCulture, "{0} - {1}", "ClsMP", "SchreibeGKFeatureFlipped")
            Try
                Dim cmd As Command = CSVFeature.Cmds.CurrentCommand
                VWLochmessung.VapHitsFlipped.SchreibeHitsAlsVektorpunkt(cmd)
                VWLochmessung.IstEbene1HitsFlipped.SchreibeMeasPlane("IstEbene1Flipped")
                VWLochmessung.LagebestHitsFlipped.SchreibeMeasCircke("Suchlauf1Flipped")
                VWLochmessung.FeatureHitsAtMeasureDepthFlipped.SchreibeMeasCircke("ElementFlipped")
                ret = True
            Catch ex As Exception
                MessageBox.Show(ex.Message, Proc, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return ret
        End Function

        ''' <summary>
        ''' Produces text such as "ID = 7 - " followed by the CAD feature centre as formatted by its
        ''' own ToString.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return String.Format("ID = {0} - {1}", Me.ID, CSVFeature.MathAttibutesMTA.FeatureCenterCAD)
        End Function
#End Region ' Spalette GK
    End Class

#Region "Spalette HA"
    ''' <summary>
    ''' Three surface points and four feature points; the number of search points depends on the
    ''' diameter. All point calculation happens in BerechneMesspunkte.
    ''' </summary>
    Public Class ClsHA : Inherits ClsMP

        ''' <summary>
        ''' Only the base constructor runs here, so no points exist until BerechneMesspunkte is
        ''' called.
        ''' </summary>
        Public Sub New(_CSVFeature As ClsCSVFeature, ByRef _VWLochMessung As ClsVWLochMessung)
            MyBase.New(_CSVFeature, _VWLochMessung)
            Dim strProcName As String = String.Format(CultureInfo.CurrentCulture, "{0} - {1}", "ClsMP", "Sub New()")
        End Sub

        ''' <summary>
        ''' Combines layout and calculation in one call and does not use the IsDone flags that ClsGK
        ''' relies on.
        ''' </summary>
        Public Overrides Function BerechneMesspunkte() As Boolean
            'Aller Funktionen ClsMesspunkt(...)

            Dim ret As Boolean = False
            Dim Proc As String = String.Format(CultureInfo.CurrentCulture, "{0} - {1}", "ClsMP", "BerechneMesspunkte")
            Try
                'einige Werte aus Feature
                'if D Null, use D! (don not use D from ClsMath,  its calculated from order!)
                If String.IsNullOrEmpty(CSVFeature.Var1) = False Then
                    ' Only D is taken from the feature; Var2 and DAussen are not read in this
                    ' class.
                    D = CDbl(CSVFeature.Var1)
                End If

                Dim arrDegree As Double()

                'VWLochmessung.VapHitsBP
                arrDegree = New Double() {0, -120, -240}
                VWLochmessung.SurfHitsBP = Me.GetSurfaceBoundaryPointsForCircle(arrDegree, Nothing)
                'VWLochmessung.BohrungHitsBP
                arrDegree = New Double() {0, -90, -180, -270}
                VWLochmessung.FeatHitsBP = Me.GetFeatureBoundaryPointsForCircle(arrDegree)
                arrDegree = New Double() {0}
                VWLochmessung.VapBP = Me.GetSurfaceBoundaryPointsForCircle(arrDegree, "VapBP")

                'VWLochmessung.LageBestHitsBP
                Dim GGLageBestHitsZehn As Double = 10.0
                If D >= GGLageBestHitsZehn Then
                    CSVFeature.IsDurchmesserGGZehn = True
                    arrDegree = New Double() {0, -120, -240}

                    VWLochmessung.LagebestHitsBP = Me.GetFeatureBoundaryPointsForCircle(arrDegree)
                Else
                    arrDegree = New Double() {0, -90, -180, -270}
                    VWLochmessung.LagebestHitsBP = Me.GetFeatureBoundaryPointsForCircle(arrDegree)
                End If

                'FeatHitsCALC
                For Each item In VWLochmessung.FeatHitsBP
                    VWLochmessung.FeatHitsCALC.Add(item.Clone)
                Next

                ' With a MeasureSpacer of 3 the argument is 5, the value ClsGK passes as a fixed
                ' number.
                VWLochmessung.VapHits = Me.GetVAPHits(CSVFeature.MeasureSpacer + 2)

                VWLochmessung.SurfHits = Me.GetSurfaceHits()
                VWLochmessung.FeatHits = Me.GetFeatHits()
                GetLageBestHits()

                ' Runs after GetSurfaceHits has filled SurfHits, since it works on that object.
                VWLochmessung.SurfHits.VerifyPlaneHitsDirection()

                ''nur zum Debuggen
                Dim WriteMPs As Boolean = False
                Dim cmd As Command = CSVFeature.Cmds.CurrentCommand
                If WriteMPs Then
                    VWLochmessung.VapHits.SchreibeHitsAlsVektorpunkt(cmd)
                    VWLochmessung.IstEbene1Hits.SchreibeHitsAlsVektorpunkt(cmd)
                    VWLochmessung.FeatureHitsAtMeasureDepth.SchreibeHitsAlsVektorpunkt(cmd)
                    Me.VWLochmessung.SurfPlaneAtMeasureDepthLageErkennung.InsMessprogrammSchreiben(cmd, "VWLochmessung.SurfPlaneAtMeasureDepthLageErkennung")
                    Me.VWLochmessung.LagebestHits.SchreibeHitsAlsVektorpunkt(cmd)
                End If

                If WriteMPs Then
                    Me.VWLochmessung.SurfPlaneFlipped.InsMessprogrammSchreiben(cmd, "SurfPlaneFlipped")
                    Me.VWLochmessung.SurfPlaneAtMeasureDepthFlipped.InsMessprogrammSchreiben(cmd, "SurfPlaneAtMeasureDepthFlipped")
                    Me.VWLochmessung.SurfPlaneAtMeasureDepthLageErkennungFlipped.InsMessprogrammSchreiben(cmd, "SurfPlaneAtMeasureDepthLageErkennungFlipped")
                    VWLochmessung.VapHitsFlipped.SchreibeHitsAlsVektorpunkt(cmd)
                    VWLochmessung.IstEbene1HitsFlipped.SchreibeHitsAlsVektorpunkt(cmd)
                    VWLochmessung.FeatureHitsAtMeasureDepthFlipped.SchreibeHitsAlsVektorpunkt(cmd)
                    VWLochmessung.LagebestHitsFlipped.SchreibeHitsAlsVektorpunkt(cmd)
                End If

                Dim WriteMPsCAFeature As Boolean = False
                If WriteMPsCAFeature Then
                    SchreibeCAFeature()
                End If
                Dim WriteFlippedMPsCAFeature As Boolean = False
                If WriteFlippedMPsCAFeature Then
                    SchreibeCAFeatureFlipped()
                End If
                ' The optional write blocks above do not affect the result; True means the points
                ' were calculated without an exception.
                ret = True
            Catch ex As Exception
                MessageBox.Show(ex.Message, Proc, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return ret
        End Function
        ''' <summary>
        ''' Same as in ClsGK: Moves is rebuilt from CSVFeature on each call.
        ''' </summary>
        Public Overrides Function BerechneMoves() As Boolean
            Dim ret As Boolean = False
            Dim Proc As String = String.Format(CultureInfo.CurrentCulture, "{0} - {1}", "ClsMP", "BerechneMoves")
            Try
                Moves = New ClsFeatureMoves(CSVFeature)
                ret = True
            Catch ex As Exception
                MessageBox.Show(ex.Message, Proc, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return ret
        End Function

        ''' <summary>
        ''' Writes the same four sets, in the same order and under the same names, as
        ''' SchreibeGKFeature, so the elements look the same whichever class wrote them.
        ''' </summary>
        Function SchreibeCAFeature() As Boolean
            Dim ret As Boolean = False
            Dim Proc As String = String.Format(CultureInfo.CurrentCulture, "{0} - {1}", "ClsMP", "SchreibeCAFeature")
            Try
                Dim tmpCmd As Command = CSVFeature.Cmds.CurrentCommand

                Me.VWLochmessung.VapHits.SchreibeHitsAlsVektorpunkt(tmpCmd)
                Me.VWLochmessung.IstEbene1Hits.SchreibeMeasPlane("IstEbene1")
                Me.VWLochmessung.LagebestHits.SchreibeMeasCircke("Suchlauf1")
                Me.VWLochmessung.FeatureHitsAtMeasureDepth.SchreibeMeasCircke("Element")

                ret = True
            Catch ex As Exception
                MessageBox.Show(ex.Message, Proc, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return ret
        End Function

        ''' <summary>
        ''' Flipped counterpart of SchreibeCAFeature; it reads the *Flipped sets and appends
        ''' "Flipped" to each element name.
        ''' </summary>
        Function SchreibeCAFeatureFlipped() As Boolean
            Dim ret As Boolean = False

            Dim Proc As String = String.Format(CultureInfo.CurrentCulture, "{0} - {1}", "ClsMP", "SchreibeCAFeatureFlipped")
            Try
                Dim cmd As Command = CSVFeature.Cmds.CurrentCommand

                Me.VWLochmessung.VapHitsFlipped.SchreibeHitsAlsVektorpunkt(cmd)
                Me.VWLochmessung.IstEbene1HitsFlipped.SchreibeMeasPlane("IstEbene1Flipped")
                Me.VWLochmessung.LagebestHitsFlipped.SchreibeMeasCircke("Suchlauf1Flipped")
                Me.VWLochmessung.FeatureHitsAtMeasureDepthFlipped.SchreibeMeasCircke("ElementFlipped")

                ret = True
            Catch ex As Exception
                MessageBox.Show(ex.Message, Proc, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return ret
        End Function

        ''' <summary>
        ''' Same format as ClsGK.ToString: the ID followed by the CAD feature centre.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return String.Format("ID = {0} - {1}", Me.ID, Me.CSVFeature.MathAttibutesMTA.FeatureCenterCAD)
        End Function
    End Class

#End Region ' Spalette HA

#Region "Spalette HB"
    ''' <summary>
    ''' Identical point pattern to ClsHA, except that its BerechneMesspunkte does not copy
    ''' FeatHitsBP into FeatHitsCALC.
    ''' </summary>
    Public Class ClsHB : Inherits ClsMP


        Public Sub New(_CSVFeature As ClsCSVFeature, ByRef _VWLochMessung As ClsVWLochMessung)
            MyBase.New(_CSVFeature, _VWLochMessung)
            Dim strProcName As String = String.Format(CultureInfo.CurrentCulture, "{0} - {1}", "ClsMP", "Sub New()")
        End Sub

        ''' <summary>
        ''' Same sequence as in ClsHA minus the FeatHitsCALC copy, so FeatHitsCALC keeps whatever it
        ''' held before this call.
        ''' </summary>
        Public Overrides Function BerechneMesspunkte() As Boolean
            'Aller Funktionen ClsMesspunkt(...)

            Dim ret As Boolean = False
            Dim Proc As String = String.Format(CultureInfo.CurrentCulture, "{0} - {1}", "ClsMP", "BerechneMesspunkte")
            Try
                'einige Werte aus Feature
                'if D Null, use D! (don not use D from ClsMath,  its calculated from order!)
                If String.IsNullOrEmpty(CSVFeature.Var1) = False Then
                    D = CDbl(CSVFeature.Var1)
                End If

                Dim arrDegree As Double()

                'VWLochmessung.VapHitsBP
                arrDegree = New Double() {0, -120, -240}
                VWLochmessung.SurfHitsBP = Me.GetSurfaceBoundaryPointsForCircle(arrDegree, Nothing)
                'VWLochmessung.BohrungHitsBP
                arrDegree = New Double() {0, -90, -180, -270}
                VWLochmessung.FeatHitsBP = Me.GetFeatureBoundaryPointsForCircle(arrDegree)
                arrDegree = New Double() {0}
                VWLochmessung.VapBP = Me.GetSurfaceBoundaryPointsForCircle(arrDegree, "VapBP")

                'VWLochmessung.LageBestHitsBP
                Dim GGLageBestHitsZehn As Double = 10.0
                ' The threshold works as in ClsHA: diameters of 10 or more get three search points
                ' and the flag, smaller ones get four.
                If D >= GGLageBestHitsZehn Then
                    CSVFeature.IsDurchmesserGGZehn = True
                    arrDegree = New Double() {0, -120, -240}

                    VWLochmessung.LagebestHitsBP = Me.GetFeatureBoundaryPointsForCircle(arrDegree)
                Else
                    arrDegree = New Double() {0, -90, -180, -270}
                    VWLochmessung.LagebestHitsBP = Me.GetFeatureBoundaryPointsForCircle(arrDegree)
                End If

                ' MeasureSpacer + 2 is used here as in ClsHA; a MeasureSpacer of 0 gives 2.
                VWLochmessung.VapHits = Me.GetVAPHits(CSVFeature.MeasureSpacer + 2)

                VWLochmessung.SurfHits = Me.GetSurfaceHits()
                VWLochmessung.FeatHits = Me.GetFeatHits()
                GetLageBestHits()

                ' Checks the direction of the surface hits only after they have been created by
                ' GetSurfaceHits.
                VWLochmessung.SurfHits.VerifyPlaneHitsDirection()

                ''nur zum Debuggen
                Dim WriteMPs As Boolean = False
                Dim cmd As Command = CSVFeature.Cmds.CurrentCommand
                If WriteMPs Then
                    VWLochmessung.VapHits.SchreibeHitsAlsVektorpunkt(cmd)
                    VWLochmessung.IstEbene1Hits.SchreibeHitsAlsVektorpunkt(cmd)
                    VWLochmessung.FeatureHitsAtMeasureDepth.SchreibeHitsAlsVektorpunkt(cmd)
                    Me.VWLochmessung.SurfPlaneAtMeasureDepthLageErkennung.InsMessprogrammSchreiben(cmd, "VWLochmessung.SurfPlaneAtMeasureDepthLageErkennung")
                    Me.VWLochmessung.LagebestHits.SchreibeHitsAlsVektorpunkt(cmd)
                End If

                If WriteMPs Then
                    Me.VWLochmessung.SurfPlaneFlipped.InsMessprogrammSchreiben(cmd, "SurfPlaneFlipped")
                    Me.VWLochmessung.SurfPlaneAtMeasureDepthFlipped.InsMessprogrammSchreiben(cmd, "SurfPlaneAtMeasureDepthFlipped")
                    Me.VWLochmessung.SurfPlaneAtMeasureDepthLageErkennungFlipped.InsMessprogrammSchreiben(cmd, "SurfPlaneAtMeasureDepthLageErkennungFlipped")
                    VWLochmessung.VapHitsFlipped.SchreibeHitsAlsVektorpunkt(cmd)
                    VWLochmessung.IstEbene1HitsFlipped.SchreibeHitsAlsVektorpunkt(cmd)
                    VWLochmessung.FeatureHitsAtMeasureDepthFlipped.SchreibeHitsAlsVektorpunkt(cmd)
                    VWLochmessung.LagebestHitsFlipped.SchreibeHitsAlsVektorpunkt(cmd)
                End If

                Dim WriteMPsCAFeature As Boolean = False
                If WriteMPsCAFeature Then
                    SchreibeCAFeature()
                End If
                Dim WriteFlippedMPsCAFeature As Boolean = False
                If WriteFlippedMPsCAFeature Then
                    SchreibeCAFeatureFlipped()
                End If
                ret = True
            Catch ex As Exception
                MessageBox.Show(ex.Message, Proc, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return ret
        End Function

        Public Overrides Function BerechneMoves() As Boolean
            Dim ret As Boolean = False
            Dim Proc As String = String.Format(CultureInfo.CurrentCulture, "{0} - {1}", "ClsMP", "BerechneMoves")
            Try
                ' Rebuilds Moves from CSVFeature; fails only when the ClsFeatureMoves constructor
                ' throws.
                Moves = New ClsFeatureMoves(CSVFeature)
                ret = True
            Catch ex As Exception
                MessageBox.Show(ex.Message, Proc, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return ret
        End Function

        ''' <summary>
        ''' Writes the VAP vector points at the current command, then the plane and the two circles,
        ''' under the same names as ClsHA and ClsGK use.
        ''' </summary>
        Function SchreibeCAFeature() As Boolean
            Dim ret As Boolean = False
            Dim Proc As String = String.Format(CultureInfo.CurrentCulture, "{0} - {1}", "ClsMP", "SchreibeCAFeature")
            Try
                Dim cmd As Command = CSVFeature.Cmds.CurrentCommand

                Me.VWLochmessung.VapHits.SchreibeHitsAlsVektorpunkt(cmd)
                Me.VWLochmessung.IstEbene1Hits.SchreibeMeasPlane("IstEbene1")
                Me.VWLochmessung.LagebestHits.SchreibeMeasCircke("Suchlauf1")
                Me.VWLochmessung.FeatureHitsAtMeasureDepth.SchreibeMeasCircke("Element")

                ret = True
            Catch ex As Exception
                MessageBox.Show(ex.Message, Proc, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return ret
        End Function

        ''' <summary>
        ''' Writes the Flipped sets under names ending in "Flipped", in the same order as
        ''' SchreibeCAFeature.
        ''' </summary>
        Function SchreibeCAFeatureFlipped() As Boolean
            Dim ret As Boolean = False

            Dim Proc As String = String.Format(CultureInfo.CurrentCulture, "{0} - {1}", "ClsMP", "SchreibeCAFeatureFlipped")
            Try
                Dim cmd As Command = CSVFeature.Cmds.CurrentCommand

                Me.VWLochmessung.VapHitsFlipped.SchreibeHitsAlsVektorpunkt(cmd)
                Me.VWLochmessung.IstEbene1HitsFlipped.SchreibeMeasPlane("IstEbene1Flipped")
                Me.VWLochmessung.LagebestHitsFlipped.SchreibeMeasCircke("Suchlauf1Flipped")
                Me.VWLochmessung.FeatureHitsAtMeasureDepthFlipped.SchreibeMeasCircke("ElementFlipped")

                ret = True
            Catch ex As Exception
                MessageBox.Show(ex.Message, Proc, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return ret
        End Function

        ''' <summary>
        ''' Returns the ID and the CAD feature centre in the same format as the other two classes.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return String.Format("ID = {0} - {1}", Me.ID, Me.CSVFeature.MathAttibutesMTA.FeatureCenterCAD)
        End Function

    End Class
#End Region ' Spalette HB
End Namespace
