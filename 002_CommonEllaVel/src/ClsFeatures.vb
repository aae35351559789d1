' Holds ClsFeature items and derives spreads of their deviations. RangeX, RangeY and RangeZ add
' the absolute values of the smallest and largest Delta component returned by the private Min and
' Max helpers. RangeV and GetRangeInDirection project each measured point onto a line through its
' nominal point and add the largest deviation length found on each side of that line's direction.
' Features whose Delta is Nothing are left out, and an empty collection gives 0. Errors in the
' properties and helpers show a message box and yield 0, while GetRangeInDirection lets them reach
' the caller.
Imports System.Collections.ObjectModel
Imports System.Windows
Imports Common.Math.SOLLETIX
Imports Common.Math.SOLLETIX.Structures
Imports System.Windows.MessageBox
Public Class ClsFeatures
    Inherits Collection(Of ClsFeature)
#Region "Properties"

    ''' <summary>
    ''' Example: Delta.X values of -0.2, 0.1 and 0.5 give 0.2 + 0.5 = 0.7; with only 0.1 and 0.5 the
    ''' result is 0.1 + 0.5 = 0.6, because both absolute values are added.
    ''' </summary>
    Public ReadOnly Property RangeX() As Double
        Get
            Dim _minMaxDeltaX As Double = System.Math.Abs(MinX()) + System.Math.Abs(MaxX())
            Return _minMaxDeltaX
        End Get
    End Property

    ''' <summary>
    ''' Same rule as RangeX, applied to Delta.Y through MinY and MaxY.
    ''' </summary>
    Public ReadOnly Property RangeY() As Double
        Get
            Dim _minMaxDeltaY As Double = System.Math.Abs(MinY()) + System.Math.Abs(MaxY())
            Return _minMaxDeltaY
        End Get
    End Property
    ''' <summary>
    ''' Same rule as RangeX, applied to Delta.Z through MinZ and MaxZ.
    ''' </summary>
    Public ReadOnly Property RangeZ() As Double
        Get
            Dim _minMaxDeltaZ As Double = System.Math.Abs(MinZ()) + System.Math.Abs(MaxZ())
            Return _minMaxDeltaZ
        End Get
    End Property
    ''' <summary>
    ''' Measures each feature along its own NominalVector; if anything throws, 0 is returned, since
    ''' _minMaxDeltaV is only set after both lists are complete.
    ''' </summary>
    Public ReadOnly Property RangeV() As Double
        Get
            Dim _minMaxDeltaV As Double = 0.0
            Try
                Dim NegativeDeviationList As New List(Of Double), PositivDeviationList As New List(Of Double)

                For Each _NominalFeature In Me
                    If _NominalFeature.Delta IsNot Nothing Then
                        Dim _ProjectedPoint As Common.Math.SOLLETIX.Point = Point3.ProjectPointToLine(_NominalFeature.MeasuredPoint, New Line(_NominalFeature.NominalPoint, _NominalFeature.NominalVector))
                        ' The vector runs from the projection back to the nominal point, so its
                        ' length is the distance between them on either side; the side is decided
                        ' separately below.
                        Dim _DeltaVektor As Common.Math.SOLLETIX.Point = _NominalFeature.NominalPoint - _ProjectedPoint


                        ' The side is decided by IstGegenläufig on the deviation vector from
                        ' NominalPoint to the projected point against NominalVector.
                        If (_ProjectedPoint - _NominalFeature.NominalPoint).ToVector.IstGegenläufig(_NominalFeature.NominalVector) Then
                            NegativeDeviationList.Add(_DeltaVektor.Lenght)

                        Else
                            PositivDeviationList.Add(_DeltaVektor.Lenght)
                        End If

                    End If
                Next

                ' A side without entries stays 0, so when all deviations lie on one side the
                ' result is just that side's largest length.
                Dim MinNegativeDeviationList As Double = CDbl(0), MaxPositivDeviationList As Double = CDbl(0)
                If NegativeDeviationList.Count > 0 Then : MinNegativeDeviationList = NegativeDeviationList.ToArray.Max : End If
                If PositivDeviationList.Count > 0 Then : MaxPositivDeviationList = PositivDeviationList.ToArray.Max : End If

                ' Takes the largest length on the negative side and the largest on the positive
                ' side, e.g. negative 0.3 and 0.2 with positive 0.1 and 0.4 give 0.3 + 0.4 = 0.7.
                _minMaxDeltaV = System.Math.Abs(MinNegativeDeviationList) + System.Math.Abs(MaxPositivDeviationList)
            Catch ex As Exception
                MessageBox.Show(ex.Message, "ClsFeatures - RangeV", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return _minMaxDeltaV

        End Get
    End Property


#End Region

    ''' <summary>
    ''' Same calculation as RangeV, but every feature is measured along the single direction
    ''' _VectorOfInterest instead of its own NominalVector. Example: a length of 0.2 on the opposite
    ''' side with 0.5 and 0.1 on the same side gives 0.2 + 0.5 = 0.7.
    ''' </summary>
    Public Function GetRangeInDirection(_VectorOfInterest As Vektor3) As Double
        Dim _minMaxDeltaV As Double = 0.0


        Dim NegativeDeviationList As New List(Of Double), PositivDeviationList As New List(Of Double)

        For Each _NominalFeature In Me
            If _NominalFeature.Delta IsNot Nothing Then
                ' The line through the nominal point uses _VectorOfInterest, so one shared
                ' direction applies to all features.
                Dim _ProjectedPoint As Common.Math.SOLLETIX.Point = Point3.ProjectPointToLine(_NominalFeature.MeasuredPoint, New Line(_NominalFeature.NominalPoint, _VectorOfInterest))
                Dim _DeltaVektor As Common.Math.SOLLETIX.Point = _NominalFeature.NominalPoint - _ProjectedPoint


                ' The side test is also made against _VectorOfInterest rather than the feature's
                ' NominalVector.
                If (_ProjectedPoint - _NominalFeature.NominalPoint).ToVector.IstGegenläufig(_VectorOfInterest) Then
                    NegativeDeviationList.Add(_DeltaVektor.Lenght)

                Else
                    PositivDeviationList.Add(_DeltaVektor.Lenght)
                End If

            End If
        Next

        ' An empty side contributes 0, and an empty collection returns 0.
        Dim MinNegativeDeviationList As Double = CDbl(0), MaxPositivDeviationList As Double = CDbl(0)
        If NegativeDeviationList.Count > 0 Then : MinNegativeDeviationList = NegativeDeviationList.ToArray.Max : End If
        If PositivDeviationList.Count > 0 Then : MaxPositivDeviationList = PositivDeviationList.ToArray.Max : End If

        _minMaxDeltaV = System.Math.Abs(MinNegativeDeviationList) + System.Math.Abs(MaxPositivDeviationList)

        Return _minMaxDeltaV

    End Function

#Region "Methods"

    ''' <summary>
    ''' Smallest Delta.X among features that have a Delta, or 0 when none do or an exception occurs.
    ''' </summary>
    Private Function MinX() As Double
        Dim _minDeltaX As Double = CDbl(0)
        Try
            Dim _MinDeltaList As New List(Of Double)
            For Each _mW In Me

                If _mW.Delta IsNot Nothing Then : _MinDeltaList.Add(_mW.Delta.X) : End If

            Next
            If _MinDeltaList.Count > 0 Then
                _minDeltaX = _MinDeltaList.ToArray.Min
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "ClsFeatures - MinX()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return _minDeltaX
    End Function
    ''' <summary>
    ''' Largest Delta.X among features that have a Delta, or 0 when none do or an exception occurs.
    ''' </summary>
    Private Function MaxX() As Double
        ' ''ist absolut notwendig, da gegenläufige Deltas einen negativen Abstand im Koordianteninsystem verursachen und die Formel 'Min() + Abs(Max)' verfälscht / unsinnig ist

        Dim _MaxDeltaX As Double = 0
        Try

            Dim _MaxDeltaList As New List(Of Double)
            For Each _mW In Me

                If _mW.Delta IsNot Nothing Then : _MaxDeltaList.Add(_mW.Delta.X) : End If

            Next
            If _MaxDeltaList.Count > 0 Then
                _MaxDeltaX = _MaxDeltaList.ToArray.Max
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "ClsFeatures - MaxX()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return _MaxDeltaX
    End Function
#End Region

    '_____________________________________________

    Private Function MinY() As Double
        ' Smallest Delta.Y by the same pattern as MinX, with 0 for no Delta or an error.
        Dim _minDeltaY As Double = CDbl(0)
        Try
            Dim _MinDeltaList As New List(Of Double)
            For Each _mW In Me

                If _mW.Delta IsNot Nothing Then : _MinDeltaList.Add(_mW.Delta.Y) : End If

            Next
            If _MinDeltaList.Count > 0 Then
                _minDeltaY = _MinDeltaList.ToArray.Min
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "ClsFeatures - MinY()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return _minDeltaY
    End Function
    ''' <summary>
    ''' Largest Delta.Y by the same pattern as MaxX, with 0 for no Delta or an error.
    ''' </summary>
    Private Function MaxY() As Double
        Dim _MaxDeltaY As Double = 0
        Try

            Dim _MaxDeltaList As New List(Of Double)
            For Each _mW In Me

                If _mW.Delta IsNot Nothing Then : _MaxDeltaList.Add(_mW.Delta.Y) : End If

            Next
            If _MaxDeltaList.Count > 0 Then
                _MaxDeltaY = _MaxDeltaList.ToArray.Max
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "ClsFeatures - MaxY()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return _MaxDeltaY
    End Function
    '_____________________________________________

    Private Function MinZ() As Double
        ' Smallest Delta.Z by the same pattern as MinX, with 0 for no Delta or an error.
        Dim _minDeltaZ As Double = CDbl(0)
        Try
            Dim _MinDeltaList As New List(Of Double)
            For Each _mW In Me

                If _mW.Delta IsNot Nothing Then : _MinDeltaList.Add(_mW.Delta.Z) : End If

            Next
            If _MinDeltaList.Count > 0 Then
                _minDeltaZ = _MinDeltaList.ToArray.Min
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "ClsFeatures - MinZ()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return _minDeltaZ
    End Function
    ''' <summary>
    ''' Largest Delta.Z by the same pattern as MaxX, with 0 for no Delta or an error.
    ''' </summary>
    Private Function MaxZ() As Double
        Dim _MaxDeltaZ As Double = 0
        Try

            Dim _MaxDeltaList As New List(Of Double)
            For Each _mW In Me

                If _mW.Delta IsNot Nothing Then : _MaxDeltaList.Add(_mW.Delta.Z) : End If

            Next
            If _MaxDeltaList.Count > 0 Then
                _MaxDeltaZ = _MaxDeltaList.ToArray.Max
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "ClsFeatures - MaxZ()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return _MaxDeltaZ
    End Function
    '_____________________________________________
End Class
