' Holds the values of one feature as plain properties: set ID, MP code, actual thickness, a
' thickness toggle, a symmetry string and a command wrapper. There is no logic, and nothing here
' checks or links the values.
Imports Common.PCDWrapper
Public Class ClsVWFeatureBase

    Protected _SetID As String
    Protected _MP As String
    Protected _ActlThickness As Double
    Protected _ThicknessToggle As Integer
    Protected _Symmetrical As String

    ''' <summary>
    ''' Auto-implemented, unlike the other properties, and Nothing until a caller assigns it.
    ''' </summary>
    Public Property wCommandToFindAlignment As ClsCommandWrapper

    Public Property SetID As String
        Get
            Return _SetID
        End Get
        Set(value As String)
            _SetID = value
        End Set
    End Property

    Public Property MP As String
        Get
            Return _MP
        End Get
        Set(value As String)
            _MP = value
        End Set
    End Property

    Public Property ActlThickness As Double
        Get
            Return _ActlThickness
        End Get
        Set(value As Double)
            _ActlThickness = value
        End Set
    End Property

    Public Property ThicknessToggle As Integer
        Get
            Return _ThicknessToggle
        End Get
        Set(value As Integer)
            _ThicknessToggle = value
        End Set
    End Property

    Public Property Symmetrical As String
        Get
            Return _Symmetrical
        End Get
        Set(value As String)
            _Symmetrical = value
        End Set
    End Property

End Class
