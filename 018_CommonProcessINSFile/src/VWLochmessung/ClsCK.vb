' Lays out and computes the probe points for a CK hole feature on the shared VWLochmessung object,
' and unlike ClsCA and ClsCB it starts this work in its own constructor. LayoutMesspunkte places
' every boundary-point set at four 90-degree positions, without a diameter threshold, and builds a
' ClsMessungLayoutFeature before deriving the hits. BerechneMesspunkte then hands over to
' BerechneMesspunkteFürEdgePoints. The two IsDone flags record how far the constructor got, and
' BerechneMesspunkte reruns the layout when its flag is not set. BerechneMoves and the Schreibe
' methods are not called by the constructor.
Imports System.Windows
Imports Common.Math.SOLLETIX

Namespace VWLochmessung
Public Class ClsCK
    Inherits ClsMP

#Region "Constants"

    ''' <summary>
    ''' Used as the prefix of every message box title in this class.
    ''' </summary>
    Private Const ConstClassName As String = NameOf(ClsCK)

#End Region ' Constants

#Region "Constructors"

    ''' <summary>
    ''' Runs layout and calculation at once, so a new instance already holds its points; errors are
    ''' shown in a message box instead of thrown, so callers must check the IsDone flags.
    ''' </summary>
    Public Sub New(_CSVFeature As ProcessINSFile.ClsCSVFeature,
                       ByRef _VWLochMessung As ClsVWLochMessung)
        MyBase.New(_CSVFeature, _VWLochMessung)

        Dim strMethodeName As String = $"{ConstClassName} - Sub New()"
        Try

            ' Soll seine MEsspnkte erstmal layouten und die Hauptrichtung der MW bestimmen
            Me.IsDoneLayoutMesspunkte = Me.LayoutMesspunkte()

            ' A failed layout skips the calculation and leaves IsDoneBerechneMesspunkte unchanged.
            If Not Me.IsDoneLayoutMesspunkte Then Exit Sub


            ' Soll die Hauptebene des Features berechnen
            Me.IsDoneBerechneMesspunkte = Me.BerechneMesspunkte()

            If Not Me.IsDoneBerechneMesspunkte Then Exit Sub

        Catch ex As Exception
            MessageBox.Show(ex.Message, strMethodeName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
    End Sub

#End Region ' Constructors

#Region "Methods"

    ''' <summary>
    ''' Layot die Messpunkte ohne irgendwelche Bewegungen, Es werden keine Moves berechnet!
    ''' </summary>
    ''' <returns></returns>
    Public Function LayoutMesspunkte() As Boolean
        Dim blnResult As Boolean = False
        Dim strMethodeName As String = $"{ConstClassName} - {NameOf(LayoutMesspunkte)}"
        Try
            ' An empty Var1 keeps D unchanged; non-numeric text throws in CDbl and makes the
            ' method return False.
            If Not String.IsNullOrEmpty(CSVFeature.Var1) Then
                D = CDbl(CSVFeature.Var1)
            End If

            ' Start 2D Schnitt 
            ' 0 = Oben, 90:Links, 180:Unten, 270:rechts
            Dim SurfaceBPAngles() As Double = {0, -90, -180, -270}
            Me.VWLochmessung.SurfHitsBP = GetSurfaceBoundaryPointsForCircle(SurfaceBPAngles)
            Dim FeatureBPAngles() As Double = {0, -90, -180, -270}
            Me.VWLochmessung.FeatHitsBP = GetFeatureBoundaryPointsForCircle(FeatureBPAngles)
            Dim VapBPAngles(0) As Double
            ' One point at angle 0, without the name argument that ClsCA and ClsCB pass.
            Me.VWLochmessung.VapBP = GetSurfaceBoundaryPointsForCircle(VapBPAngles)
            Dim LagebestBPAngles() As Double = {0, -90, -180, -270}
            ' Lagebest points always use four 90-degree positions here, whatever the diameter, and
            ' IsDurchmesserGGZehn is not touched.
            Me.VWLochmessung.LagebestHitsBP = GetFeatureBoundaryPointsForCircle(LagebestBPAngles)
            ' Appends clones to FeatHitsCALC without clearing it first.
            For Each MP As VectorPoint In Me.VWLochmessung.FeatHitsBP
                Me.VWLochmessung.FeatHitsCALC.Add(DirectCast(MP.Clone(), VectorPoint))
            Next
            ' Built after FeatHitsCALC is filled and before the hit sets are derived, from the
            ' same shared object.
            Me.VWLochmessung.LayoutFeature = New ClsMessungLayoutFeature(Me.VWLochmessung)

            ' The hits are derived after the layout feature exists; the result of GetLageBestHits
            ' is not assigned here.
            Me.VWLochmessung.VapHits = Me.GetVAPHits(5)
            Me.VWLochmessung.SurfHits = Me.GetSurfaceHits()
            Me.VWLochmessung.FeatHits = Me.GetFeatHits()
            Me.GetLageBestHits()

            ' No plane direction check and no DEBUG output follow, unlike the CA and CB versions.
            blnResult = True

        Catch ex As Exception
            MessageBox.Show(ex.Message, strMethodeName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try

        Return blnResult

    End Function

    ''' <summary>
    ''' Berechnet die Feature- und SurfaceMesspunkte, legt sie in der VWLochmessung ab
    ''' </summary>
    ''' <returns></returns>
    Public Overrides Function BerechneMesspunkte() As Boolean
        Dim blnResult As Boolean = False
        Dim strMethodeName As String = $"{ConstClassName} - {NameOf(BerechneMesspunkte)}"
        Try

            ' When the constructor calls this, the flag is already True, so the layout is not
            ' repeated; a direct call after a failed layout tries it again.
            If Not Me.IsDoneLayoutMesspunkte Then
                Me.IsDoneLayoutMesspunkte = Me.LayoutMesspunkte()
            End If

            ' The return value comes only from the edge-point step; the result of the retry above
            ' is stored in the flag but not checked here.
            blnResult = Me.BerechneMesspunkteFürEdgePoints()


        Catch ex As Exception
            MessageBox.Show(ex.Message, strMethodeName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
        Return blnResult
    End Function

    ''' <summary>
    ''' Berechnet die Moves für die Messungen
    ''' </summary>
    ''' <returns></returns>
    Public Overrides Function BerechneMoves() As Boolean
        Dim blnResult As Boolean = False
        Dim strMethodeName As String = $"{ConstClassName} - {NameOf(BerechneMoves)}"
        Try
            ' Returns False only if ClsFeatureMoves throws; otherwise Moves is replaced.
            Moves = New ClsFeatureMoves(CSVFeature)
            blnResult = True
        Catch ex As Exception
            MessageBox.Show(ex.Message, strMethodeName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
        Return blnResult
    End Function

    ''' <summary>
    ''' Schreibt die Berechnete Vorhaltemessung, Ebene1, Suchlaufkreis und die Feature am Messtiefe ins SDL-File
    ''' </summary>
    ''' <returns></returns>
    Function SchreibeCAFeature() As Boolean
        Dim blnResult As Boolean = False
        Dim strMethodeName As String = $"{ConstClassName} - {NameOf(SchreibeCAFeature)}"
        Try

            ' Cmd is not declared locally, so the Cmd visible to the class is used; the plane and
            ' circles are written by name.
            Me.VWLochmessung.VapHits.SchreibeHitsAlsVektorpunkt(Cmd)
            Me.VWLochmessung.IstEbene1Hits.SchreibeMeasPlane("IstEbene1")
            Me.VWLochmessung.LagebestHits.SchreibeMeasCircke("Suchlauf1")
            Me.VWLochmessung.FeatureHitsAtMeasureDepth.SchreibeMeasCircke("Element")
            blnResult = True
        Catch ex As Exception
            MessageBox.Show(ex.Message, strMethodeName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
        Return blnResult
    End Function
    ''' <summary>
    ''' Schreibt die Berechnete FLipped Vorhaltemessung, Ebene1, Suchlaufkreis und die Feature am Messtiefe ins SDL-File
    ''' </summary>
    ''' <returns></returns>
    Function SchreibeCAFeatureFlipped() As Boolean
        Dim blnResult As Boolean = False
        Dim strMethodeName As String = $"{ConstClassName} - {NameOf(SchreibeCAFeatureFlipped)}"
        Try
            ' Writes the Flipped sets under names with the suffix Flipped.
            Me.VWLochmessung.VapHitsFlipped.SchreibeHitsAlsVektorpunkt(Cmd)
            Me.VWLochmessung.IstEbene1HitsFlipped.SchreibeMeasPlane("IstEbene1Flipped")
            Me.VWLochmessung.LagebestHitsFlipped.SchreibeMeasCircke("Suchlauf1Flipped")
            Me.VWLochmessung.FeatureHitsAtMeasureDepthFlipped.SchreibeMeasCircke("ElementFlipped")
            blnResult = True
        Catch ex As Exception
            MessageBox.Show(ex.Message, strMethodeName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
        Return blnResult
    End Function

    Public Overrides Function ToString() As String
        ' Shows the ID and the CAD feature centre of this feature.
        Return $"ID = {ID} - {CSVFeature.MathAttibutesMTA.FeatureCenterCAD}"
    End Function

#End Region ' Methods

End Class
End Namespace
