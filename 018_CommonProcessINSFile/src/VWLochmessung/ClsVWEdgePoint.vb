' Holds one edge-point measurement: a surface hit and a feature hit, each with its own ID, plus
' the moves around them. SchreibeEdgePointHitMessung writes these as PCDLRN commands behind a
' given command in a fixed order. Any part left Nothing is skipped through the null-conditional
' calls. ToString shows only the two hits and their IDs; HitOnFeature1 and the moves are not
' included.
Imports Common.Math.SOLLETIX.Extensions
Imports Common.Math.SOLLETIX

Namespace VWLochmessung
Public Class ClsVWEdgePoint
    Property HitOnFeatureID As String
    Property HitOnFeature As New Common.Math.SOLLETIX.VectorPoint
    Property HitOnFeature1 As New Common.Math.SOLLETIX.VectorPoint
    Property HitOnSurfaceID As String
    Property HitOnSurface As New Common.Math.SOLLETIX.VectorPoint

    ''' <summary>
    ''' This point is written as a move both before and after the feature hit, so the probe passes
    ''' the same position going to the feature and leaving it.
    ''' </summary>
    Property MoveBetweenSurfaceAndFeatureHit As New Common.Math.SOLLETIX.Point

    ''' <summary>
    ''' Erster Vektor (Sicherheitsabstand) für das zweite Vorgehen an den Punkt.(hitonSurface1)
    ''' </summary>
    Property MoveToMeasureSurfaceHit As ClsMove
    Property MoveToMeasureVapHit As Point

    ''' <summary>
    ''' Punkte auf der Ebene gerechnet SOLLETIX-Projektion X,Y,Z Filenames
    ''' </summary>
    Property ProjectedPointsOnPlaneID As String

    Public Overrides Function ToString() As String
        ' Example output: "Surface [S1]: X=1.000 Y=2.000 Z=3.000", a line break, then the same
        ' layout for the feature.
        Return String.Format("Surface [{0}]: {1}{4}Feature [{2}]: {3}",
                             HitOnSurfaceID,
                             FormatVectorPoint(HitOnSurface),
                             HitOnFeatureID,
                             FormatVectorPoint(HitOnFeature),
                             Environment.NewLine)
    End Function

    Private Shared Function FormatVectorPoint(vp As Common.Math.SOLLETIX.VectorPoint) As String
        ' Returns the text "Nothing" for a missing point instead of throwing.
        If vp Is Nothing OrElse vp.Point Is Nothing Then
            Return "Nothing"
        End If
        ' Uses the current culture, so the decimal separator follows machine settings; for
        ' example, 1.5 prints as "1,500" under German settings.
        Return String.Format(Globalization.CultureInfo.CurrentCulture,
                             "X={0:0.000} Y={1:0.000} Z={2:0.000}",
                             vp.Point.X,
                             vp.Point.Y,
                             vp.Point.Z)
    End Function

    ''' <summary>
    ''' Returns cmd on success, or Nothing after showing a warning box if anything throws.
    ''' </summary>
    Public Function SchreibeEdgePointHitMessung(ByRef cmd As PCDLRN.Command) As PCDLRN.Command
        Const ConstClassName As String = "clsVWEdgePoints"
        Dim MethodenName As String = String.Format(Globalization.CultureInfo.CurrentCulture, "{0} - {1}", ConstClassName, "SchreibeEdgePointHitMessung")
        Dim ret As PCDLRN.Command = cmd
        Try
            If cmd Is Nothing Then Throw New Exception("cmd Is Nothing")
            ' Moves the insertion point behind cmd so the written commands follow it.
            cmd.Parent.InsertionPointAfter(cmd)

            ' Sequence: approach move, surface hit, the same move again, between-move, feature
            ' hit, between-move.
            MoveToMeasureSurfaceHit?.WriteMove(cmd)

            HitOnSurface?.SchreibeVektorpunkt(cmd, HitOnSurfaceID)


            MoveToMeasureSurfaceHit?.WriteMove(cmd)
            MoveBetweenSurfaceAndFeatureHit?.WriteMoveCommand(cmd)
            HitOnFeature?.SchreibeVektorpunkt(cmd, HitOnFeatureID)
            MoveBetweenSurfaceAndFeatureHit?.WriteMoveCommand(cmd)
            ret = cmd
        Catch ex As Exception
            System.Windows.MessageBox.Show(ex.Message, MethodenName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            ret = Nothing
        End Try
        Return ret
    End Function

End Class
End Namespace
