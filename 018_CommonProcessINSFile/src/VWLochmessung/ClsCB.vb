' Computes the planned probe points for a CB hole feature and stores them on the shared
' VWLochmessung object, using the same steps as ClsCA. It parses the diameter from Var1, places
' boundary points at fixed angles and then derives the VAP, surface, feature and Lagebest hits. It
' differs from ClsCA in its DEBUG output, which also writes SurfPlane and SurfPlaneAtMeasureDepth,
' and in SchreibeCBFeature, which starts with SurfPlane. BerechneMoves only builds a
' ClsFeatureMoves from the CSV feature, and the Schreibe methods read hit sets assigned in
' BerechneMesspunkte.
Imports System.Windows
Imports Common.Math.SOLLETIX
Imports PCDLRN

Namespace VWLochmessung
Public Class ClsCB
    Inherits ClsMP

#Region "Constructors"

    ''' <summary>
    ''' Hands the CSV feature and the shared measuring object to ClsMP; point calculation waits for
    ''' an explicit BerechneMesspunkte call.
    ''' </summary>
    Public Sub New(_CSVFeature As ProcessINSFile.ClsCSVFeature, ByRef _VWLochMessung As ClsVWLochMessung)
        MyBase.New(_CSVFeature, _VWLochMessung)

        Dim strMethodeName As String = $"{NameOf(ClsCB)} - Sub New()"
    End Sub

#End Region ' Constructors

#Region "Methods"

    ''' <summary>
    ''' Berechnet die Feature- und SurfaceMesspunkte, legt sie in der VWLochmessung ab
    ''' </summary>
    ''' <returns></returns>
    Public Overrides Function BerechneMesspunkte() As Boolean
        ' Becomes True only after the last DEBUG call returns; any exception before that leaves it
        ' False.
        Dim blnResult As Boolean = False
        Dim strMethodeName As String = $"{NameOf(ClsCB)} - {NameOf(BerechneMesspunkte)}"
        Try
            ' An empty Var1 keeps the previous D; text that CDbl cannot convert throws and ends in
            ' the Catch.
            If Not String.IsNullOrEmpty(CSVFeature.Var1) Then
                D = CDbl(CSVFeature.Var1)
            End If

            ' Start FS
            Dim SurfaceBPAngles() As Double = {0, -120, -240}

            ' Hier wird der SurfPlane.Center begstimmt
            Me.VWLochmessung.SurfHitsBP = GetSurfaceBoundaryPointsForCircle(SurfaceBPAngles)

            ' Four feature boundary points at quarter-turn steps.
            Dim FeatureBPAngles() As Double = {0, -90, -180, -270}
            Me.VWLochmessung.FeatHitsBP = GetFeatureBoundaryPointsForCircle(FeatureBPAngles)
            ' A single zero entry, so VapBP holds one point at angle 0.
            Dim VapBPAngles(0) As Double

            Me.VWLochmessung.VapBP = GetSurfaceBoundaryPointsForCircle(VapBPAngles, NameOf(Me.VWLochmessung.VapBP))

            ' The test is >=, so D = 10 already gets three Lagebest points at 0, -120 and -240 and
            ' sets IsDurchmesserGGZehn. D = 9.9 gets four points at 0, -90, -180 and -270 and
            ' leaves the flag as it was.
            If Me.D >= 10 Then
                Me.CSVFeature.IsDurchmesserGGZehn = True
                SurfaceBPAngles = {0, -120, -240}
                Me.VWLochmessung.LagebestHitsBP = GetFeatureBoundaryPointsForCircle(SurfaceBPAngles)
            Else
                Dim LagebestAngles() As Double = {0, -90, -180, -270}
                Me.VWLochmessung.LagebestHitsBP = GetFeatureBoundaryPointsForCircle(LagebestAngles)
            End If

            ' Clones are appended without clearing FeatHitsCALC, so each call adds another four
            ' entries.
            For Each MP As VectorPoint In Me.VWLochmessung.FeatHitsBP
                Me.VWLochmessung.FeatHitsCALC.Add(DirectCast(MP.Clone(), VectorPoint))
            Next
            ' Runs after every boundary-point list is in place; GetLageBestHits returns nothing
            ' that is assigned here.
            Me.VWLochmessung.VapHits = Me.GetVAPHits(5)
            Me.VWLochmessung.SurfHits = Me.GetSurfaceHits()
            Me.VWLochmessung.FeatHits = Me.GetFeatHits()
            Me.GetLageBestHits()

            ' Ach hier eigentlich überflüssig, weil bei der MELLETOR schon für die Lage berechnet worden ist und auch dieser Vechor verwendet wird. Der MW1 ist überflüssig
            Me.VWLochmessung.SurfHits.VerifyPlaneHitsDirection()

            ' Kopiere dieses Scheiß ins Messprogramm
            Dim Cmd As PCDLRN.Command = CSVFeature.Cmds.CurrentCommand

            ' DEBUG is a runtime value, not a compiler constant; all writes below are anchored at
            ' the same Cmd.
            If DEBUG Then
                ' Diese Ebene wird in den SDL dargestellt damit wir den SurfPlaneCenter hier dargestellt haben
                Me.VWLochmessung.SurfPlane.InsMessprogrammSchreiben(Cmd, NameOf(Me.VWLochmessung.SurfPlane))
                Me.VWLochmessung.SurfPlaneAtMeasureDepth.InsMessprogrammSchreiben(Cmd, NameOf(Me.VWLochmessung.SurfPlaneAtMeasureDepth))
                Me.VWLochmessung.SurfPlaneAtMeasureDepthLageErkennung.InsMessprogrammSchreiben(Cmd, NameOf(Me.VWLochmessung.SurfPlaneAtMeasureDepthLageErkennung))
                Me.VWLochmessung.VapHits.SchreibeHitsAlsVektorpunkt(Cmd)
                Me.VWLochmessung.IstEbene1Hits.SchreibeHitsAlsVektorpunkt(Cmd)
                Me.VWLochmessung.FeatureHitsAtMeasureDepth.SchreibeHitsAlsVektorpunkt(Cmd)
                Me.VWLochmessung.SurfPlaneAtMeasureDepthLageErkennung.InsMessprogrammSchreiben(Cmd, "VWLochmessung.SurfPlaneAtMeasureDepthLageErkennung")
                Me.VWLochmessung.LagebestHits.SchreibeHitsAlsVektorpunkt(Cmd)
            End If

            ' Writes the Flipped planes and hit sets at the same command, after the unflipped
            ' ones.
            If DEBUG Then
                Me.VWLochmessung.SurfPlaneFlipped.InsMessprogrammSchreiben(Cmd, NameOf(Me.VWLochmessung.SurfPlaneFlipped))
                Me.VWLochmessung.SurfPlaneAtMeasureDepthFlipped.InsMessprogrammSchreiben(Cmd, NameOf(Me.VWLochmessung.SurfPlaneAtMeasureDepthFlipped))
                Me.VWLochmessung.SurfPlaneAtMeasureDepthLageErkennungFlipped.InsMessprogrammSchreiben(Cmd, NameOf(Me.VWLochmessung.SurfPlaneAtMeasureDepthLageErkennungFlipped))
                Me.VWLochmessung.VapHitsFlipped.SchreibeHitsAlsVektorpunkt(Cmd)
                Me.VWLochmessung.IstEbene1HitsFlipped.SchreibeHitsAlsVektorpunkt(Cmd)
                Me.VWLochmessung.FeatureHitsAtMeasureDepthFlipped.SchreibeHitsAlsVektorpunkt(Cmd)
                Me.VWLochmessung.LagebestHitsFlipped.SchreibeHitsAlsVektorpunkt(Cmd)
            End If

            ' Return values are discarded: errors inside these calls show their own message box
            ' and do not change blnResult.
            If DEBUG Then Me.SchreibeCBFeature()
            If DEBUG Then Me.SchreibeCBFeatureFlipped()
            blnResult = True

        Catch ex As Exception
            ' Shows the error with the method name as its title and falls through to return False.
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
        Dim strMethodeName As String = $"{NameOf(ClsMP)} - {NameOf(BerechneMoves)}"
        Try
            ' Builds a fresh ClsFeatureMoves from the CSV feature, replacing the previous Moves.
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
    Function SchreibeCBFeature() As Boolean
        Dim blnResult As Boolean = False
        Dim strMethodeName As String = $"{NameOf(ClsCB)} - {NameOf(SchreibeCBFeature)}"
        Try
            ' Cmd is not declared in this method, so it refers to a Cmd visible to the class, not
            ' to the local variable of the same name in BerechneMesspunkte.
            Me.VWLochmessung.SurfPlane.InsMessprogrammSchreiben(Cmd, NameOf(Me.VWLochmessung.SurfPlane))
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
    Function SchreibeCBFeatureFlipped() As Boolean
        Dim blnResult As Boolean = False
        Dim strMethodeName As String = $"{NameOf(ClsCB)} - {NameOf(SchreibeCBFeatureFlipped)}"
        Try
            ' Same order as SchreibeCBFeature on the Flipped data; the plane name comes from
            ' NameOf and the other names get the suffix Flipped.
            Me.VWLochmessung.SurfPlaneFlipped.InsMessprogrammSchreiben(Cmd, NameOf(Me.VWLochmessung.SurfPlaneFlipped))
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
