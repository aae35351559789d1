Imports System.Math
Imports PCDLRN

''' <summary>
''' Same angle computation as AnglesBetweenMatricies, but without exception handling: errors from
''' the matrix calls reach the caller instead of a message box.
''' </summary>
Public Class AnglesBetweenMatricies_New
    Private m_matrix1 As DmisMatrix = New PCDLRN.DmisMatrix
    Private m_matrix2 As DmisMatrix = New PCDLRN.DmisMatrix
    ' -----------------------------------------------------------------------------
    Public ReadOnly Property AnglesForward As PointData
        Get
            Dim l_matrix As DmisMatrix = New PCDLRN.DmisMatrix
            l_matrix = m_matrix2.Inverse.Multiply(m_matrix1)
            Return GetAngles(l_matrix)
        End Get
    End Property
    ' -----------------------------------------------------------------------------
    Public ReadOnly Property AnglesReverse As PointData
        Get
            Dim l_matrix As DmisMatrix = New PCDLRN.DmisMatrix
            ' This product is the inverse of the forward one, so its angles are in general not the
            ' forward angles negated.
            l_matrix = m_matrix1.Inverse.Multiply(m_matrix2)
            Return GetAngles(l_matrix)
        End Get
    End Property
    ' -----------------------------------------------------------------------------
    Public Property Matrix1 As PCDLRN.DmisMatrix
        Get
            Return Me.m_matrix1
        End Get
        Set(ByVal value As PCDLRN.DmisMatrix)
            Me.m_matrix1 = value
        End Set
    End Property
    ' -----------------------------------------------------------------------------
    Public Property Matrix2 As PCDLRN.DmisMatrix
        Get
            Return Me.m_matrix2
        End Get
        Set(ByVal value As PCDLRN.DmisMatrix)
            Me.m_matrix2 = value
        End Set
    End Property
    ' -----------------------------------------------------------------------------
    Private Function GetAngles(ByRef i_mx As DmisMatrix) As PointData
        Dim l_phi As Double
        Dim l_tht As Double
        Dim l_psi As Double

        '# shortcuts
        Dim l_kx As Double = i_mx.PrimaryAxis.X
        Dim l_kz1 As Double = i_mx.SecondaryAxis.X

        '# fancy footwork  because I'm not sure how they defined their angles,
        '#  and don't trust the reference to gimbal lock angles in the PCD documents

        ' to return Point Data
        Dim l_angle As PointDataClass = New PointDataClass

        ' The 1e-10 threshold applies to each X component separately; values just above it still
        ' go through the general branch.
        If Abs(l_kx) < 0.0000000001 And Abs(l_kz1) < 0.0000000001 Then
            '# note: I don't think this is quite the right check, but
            '# only an exactly gimbal locked system will trigger it, and the
            '# usual limitations of double numerical accuracy apply to both
            '# alternative checks I tried.  I think this is good enough.

            '#gimbal lock
            '# set tht at +-90 (sign from the tertiary x), then all x are rotated by phi, and all z by psi,
            '# arbitrarily selecting psi = 0 (a.k.a +- 360, etc)
            l_tht = Atan2(-i_mx.TertiaryAxis.X, 0.0)
            l_psi = 0.0

            l_kx = i_mx.SecondaryAxis.Y
            l_kz1 = -i_mx.SecondaryAxis.Z

            ' Because psi is fixed at 0, phi carries the entire rotation about the locked axis.
            l_phi = Atan2(l_kz1, l_kx)
        Else
            '#tilt, 0-180
            '# lpsi
            l_psi = Atan2(l_kz1, l_kx)

            '#eulers
            ''lph
            l_kx = i_mx.SecondaryAxis.Y * Cos(l_psi) - i_mx.PrimaryAxis.Y * Sin(l_psi)
            '# lkz
            l_kz1 = i_mx.PrimaryAxis.Z * Sin(l_psi) - i_mx.SecondaryAxis.Z * Cos(l_psi)
            '# lphi
            l_phi = Atan2(l_kz1, l_kx)

            ''btht
            '# lcphi
            '# lcpsi
            l_kx = (i_mx.TertiaryAxis.Y * Sin(l_phi)) + (i_mx.TertiaryAxis.Z * Cos(l_phi))
            '# lkx
            l_kz1 = -i_mx.TertiaryAxis.X
            '# ltht
            l_tht = Atan2(l_kz1, l_kx)
        End If
        ' Atan2 limits each angle to -180..180 degrees; in the locked branch theta is exactly +-90.
        l_angle.X = l_phi * 180 / PI
        l_angle.Y = l_tht * 180 / PI
        l_angle.Z = l_psi * 180 / PI
        Return l_angle

    End Function

End Class
