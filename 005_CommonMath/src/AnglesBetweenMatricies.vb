Imports System.Math
Imports System.Windows
Imports PCDLRN

''' <summary>
''' Derives three rotation angles in degrees from the relative rotation between Matrix1 and Matrix2.
''' </summary>
Public Class AnglesBetweenMatricies
    Private m_matrix1 As DmisMatrix = New PCDLRN.DmisMatrix
    Private m_matrix2 As DmisMatrix = New PCDLRN.DmisMatrix
    ' -----------------------------------------------------------------------------
    Public ReadOnly Property AnglesForward As PointData
        Get
            Dim l_matrix As DmisMatrix = New PCDLRN.DmisMatrix
            ' Forward angles come from the inverse of Matrix2 times Matrix1; the object created
            ' above is replaced by the product.
            l_matrix = m_matrix2.Inverse.Multiply(m_matrix1)
            Return GetAngles(l_matrix)
        End Get
    End Property

    Public ReadOnly Property AnglesReverse As PointData
        Get
            ' Stays Nothing if a matrix call throws, so callers get Nothing after the warning box.
            Dim l_point As PointData = Nothing
            Try
                Dim l_matrix As DmisMatrix = New PCDLRN.DmisMatrix
                l_matrix = m_matrix1.Inverse.Multiply(m_matrix2)
                l_point = GetAngles(l_matrix)
            Catch ex As Exception
                MessageBox.Show(ex.Message, "AnglesBetweenMatricies - AnglesReverse()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return l_point
        End Get
    End Property

    Public Property Matrix1 As PCDLRN.DmisMatrix
        Get
            Return Me.m_matrix1
        End Get
        Set(ByVal value As PCDLRN.DmisMatrix)
            Me.m_matrix1 = value
        End Set
    End Property

    Public Property Matrix2 As PCDLRN.DmisMatrix
        Get
            Return Me.m_matrix2
        End Get
        Set(ByVal value As PCDLRN.DmisMatrix)
            Me.m_matrix2 = value
        End Set
    End Property

    ''' <summary>
    ''' The result holds phi in X, theta in Y and psi in Z; it is Nothing when any step throws.
    ''' </summary>
    Private Function GetAngles(ByRef i_mx As DmisMatrix) As PointData
        Dim l_angle As PointData = Nothing
        Try
            Dim l_phi As Double
            Dim l_tht As Double
            Dim l_psi As Double
            '# shortcuts
            Dim l_kx As Double = i_mx.PrimaryAxis.X
            Dim l_kz1 As Double = i_mx.SecondaryAxis.X
            '# fancy footwork  because I'm not sure how they defined their angles,
            '# and don't trust the reference to gimbal lock angles in the PCD documents
            Dim l_angles As PointData = New PCDLRN.PointData
            ' Both X components must be under 1e-10; any larger value takes the general branch.
            If Abs(l_kx) < 0.0000000001 And Abs(l_kz1) < 0.0000000001 Then
                '# note: I don't think this is quite the right check, but
                '# only an exactly gimbal locked system will trigger it, and the
                '# usual limitations of double numerical accuracy apply to both
                '# alternative checks I tried.  I think this is good enough.
                '#gimbal lock
                '# set tht at +-90 (sign opposite to tertiary X), then all x are rotated by phi, and all z by psi,
                '# arbitrarily selecting psi = 0 (a.k.a +- 360, etc)
                l_tht = PI / 2
                If i_mx.TertiaryAxis.X > 0 Then l_tht = -PI / 2
                l_psi = 0
                l_kx = i_mx.SecondaryAxis.Y
                l_kz1 = -i_mx.SecondaryAxis.Z
                ' With psi fixed at 0, the whole shared rotation about the locked axis is reported
                ' in phi.
                l_phi = Atan2(l_kz1, l_kx)
            Else
                '#tilt, 0-180
                l_psi = Atan2(l_kz1, l_kx)
                ''lph
                l_kx = i_mx.SecondaryAxis.Y * Cos(l_psi) - i_mx.PrimaryAxis.Y * Sin(l_psi)
                ''lkz
                l_kz1 = i_mx.PrimaryAxis.Z * Sin(l_psi) - i_mx.SecondaryAxis.Z * Cos(l_psi)
                ''phi
                l_phi = Atan2(l_kz1, l_kx)
                ''btht
                l_kx = (i_mx.TertiaryAxis.Y * Sin(l_phi)) + (i_mx.TertiaryAxis.Z * Cos(l_phi))
                ''lkx
                l_kz1 = -i_mx.TertiaryAxis.X
                ''tht
                l_tht = Atan2(l_kz1, l_kx)
            End If
            ' Atan2 returns radians in -pi..pi, so each angle lies in -180..180 degrees; for
            ' example Atan2(1, 0) gives 90.
            l_angles.X = l_phi * 180 / PI
            l_angles.Y = l_tht * 180 / PI
            l_angles.Z = l_psi * 180 / PI
            l_angle = l_angles
        Catch ex As Exception
            MessageBox.Show(ex.Message, "AnglesBetweenMatricies - GetAngles()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return l_angle
    End Function

End Class
