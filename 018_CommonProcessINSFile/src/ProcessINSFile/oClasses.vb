Imports Common.PCDWrapper
Imports Common.Math.SOLLETIX

Namespace ProcessINSFile
    ''' <summary>
    ''' Position and vector of a VW feature (theoretical, actual or target).
    ''' </summary>
    <Serializable>
    Public Class oPoint
        Public Sub New()
        End Sub

        Public Sub New(_X As Double, _Y As Double, _Z As Double, _I As Double, _J As Double, _K As Double)
            X = _X : Y = _Y : Z = _Z
            I = _I : J = _J : K = _K
        End Sub

        Public Property X As Double
        Public Property Y As Double
        Public Property Z As Double
        Public Property I As Double
        Public Property J As Double
        Public Property K As Double

        Public ReadOnly Property Point As Point
            Get
                Return New Point(X, Y, Z)
            End Get
        End Property

        Public ReadOnly Property Vector As Vektor3
            Get
                Return New Vektor3(I, J, K)
            End Get
        End Property

        Public Shared Widening Operator CType(p As oPoint) As oXYZ
            Return If(p Is Nothing, Nothing, New oXYZ With {.X = p.X, .Y = p.Y, .Z = p.Z})
        End Operator
    End Class

    ''' <summary>
    ''' A vector of a VW feature.
    ''' </summary>
    <Serializable>
    Public Class oIJK
        Public Sub New()
        End Sub

        Public Sub New(_I As Double, _J As Double, _K As Double)
            I = _I : J = _J : K = _K
        End Sub

        ''' <summary>
        ''' A vector read from the routine comes in the X, Y, Z of its point data.
        ''' </summary>
        Public Sub New(PointData As Common.PCDWrapper.ClsPCDPointDataWrapper)
            Me.New(PointData.X, PointData.Y, PointData.Z)
        End Sub

        Public Property I As Double
        Public Property J As Double
        Public Property K As Double

        Public Shared Widening Operator CType(v As oIJK) As Vektor3
            Return If(v Is Nothing, Nothing, New Vektor3(v.I, v.J, v.K))
        End Operator
    End Class

    <Serializable>
    Public Class oXYZ
        Public Property X As Double
        Public Property Y As Double
        Public Property Z As Double
    End Class

    ''' <summary>
    ''' Upper and lower tolerance of one dimension axis.
    ''' </summary>
    <Serializable>
    Public Class oTol
        Public Property UpTol As Double
        Public Property LoTol As Double
    End Class

    ''' <summary>
    ''' Relative measurement: the feature(s) a VW feature is measured relative to.
    ''' </summary>
    <Serializable>
    Public Class oRMEAS
        Public Enum RMEAS_TYPE
            RMEAS_SINGLE
            RMEAS_MULTI
        End Enum

        Public Property Type As RMEAS_TYPE
        Public Property ID As String
        Public Property IDX As String
        Public Property IDY As String
        Public Property IDZ As String
        ''' <summary>
        ''' The ID written to the plan file.
        ''' </summary>
        Public Property IDExport As String
    End Class

    ''' <summary>
    ''' A field of a routine command that refers to a VW feature.
    ''' </summary>
    <Serializable>
    Public Class oRefID
        Public Property UID As ClsUID
        Public Property CmdID As String
        Public Property FieldType As PCDLRN.ENUM_FIELD_TYPES
        Public Property Index As Integer
    End Class

    ''' <summary>
    ''' Run-out point at one end of a contour point edge.
    ''' </summary>
    <Serializable>
    Public Class oRunoutPoint
        Public Property Name As String
        Public Property IsValid As Boolean
        Public Property IsReadFromAutomationReturnsZero As Boolean
        Public Property IsRunoutpointFromAutomationIncorrect As Boolean
        Public Property Point As New Point
        Public Property EdgeVector As Vektor3
        Public Property SurfaceVector As Vektor3
        Public Property PlaneVector As Vektor3
    End Class

    ''' <summary>
    ''' Characteristic class K2005 (IC, SC, CC) of a Lanromex K-field.
    ''' </summary>
    <Serializable>
    Public Class oK2005
        Public Property Value As ENUM_K2005
    End Class

    ''' <summary>
    ''' Characteristic class K2006 (CTQ).
    ''' </summary>
    <Serializable>
    Public Class oK2006
        Public Property Value As ENUM_K2006
    End Class

    ''' <summary>
    ''' Characteristic class K2434 (BC).
    ''' </summary>
    <Serializable>
    Public Class oK2434
        Public Property Value As ENUM_K2434
    End Class

    ''' <summary>
    ''' Defaults of the TELRILIN strategies written to the plan file.
    ''' </summary>
    Public Class oAllDefaults_TELRILIN
        Public Property IsT1WrittenToTheCSVFile As Boolean
        Public Property AA As New AA
        Public Property DG As New oDGDefaults
        Public Property GA As New DG
    End Class

    Public Class AA
        Public Property TELRILIN_OFFSET_PROBING_PT_AA As String
    End Class

    ''' <summary>
    ''' The TELRILIN strategy of a contour point (BA, BH), a hole (CB) or a standard part (LC)
    ''' for the feature it is written for.
    ''' </summary>
    Public Class BA
        Public Sub New(_Feature As VWContourPoint)
            Feature = _Feature
        End Sub

        Public Property Feature As VWContourPoint

        ''' <summary>
        ''' The distances of the strategy, as the contour point's command keeps them (read into its
        ''' design points).
        ''' </summary>
        Public ReadOnly Property TELRILIN_DIST_FORM_PT1 As Double
            Get
                Return Feature.DP1.TELRILIN_DIST_FORM_PT1
            End Get
        End Property

        Public ReadOnly Property TELRILIN_DIST_FORM_PT2 As Double
            Get
                Return Feature.DP1.TELRILIN_DIST_FORM_PT2
            End Get
        End Property

        Public ReadOnly Property TELRILIN_DIST_PRE_PROBING_PT1 As Double
            Get
                Return Feature.DP1.TELRILIN_DIST_PRE_PROBING_PT1
            End Get
        End Property

        Public ReadOnly Property TELRILIN_DIST_PRE_PROBING_PT2 As Double
            Get
                Return Feature.DP1.TELRILIN_DIST_PRE_PROBING_PT2
            End Get
        End Property

        Public ReadOnly Property TELRILIN_DIST_FORM_PT_BK As Double
            Get
                Return Feature.DP1.TELRILIN_DIST_FORM_PT_BK
            End Get
        End Property

        Public ReadOnly Property TELRILIN_DIST_PRE_PROBING_PT_BK As Double
            Get
                Return Feature.DP1.TELRILIN_DIST_PRE_PROBING_PT_BK
            End Get
        End Property

        Public ReadOnly Property TELRILIN_OFFSET_PROBING_PT As Double
            Get
                Return Feature.DP1.TELRILIN_OFFSET_PROBING_PT
            End Get
        End Property
    End Class

    Public Class BH
        Inherits BA

        Public Sub New(_Feature As VWContourPoint)
            MyBase.New(_Feature)
        End Sub
    End Class

    Public Class BF
        Inherits BA

        Public Sub New(_Feature As VWContourPoint)
            MyBase.New(_Feature)
        End Sub
    End Class

    Public Class BK
        Inherits BA

        Public Sub New(_Feature As VWContourPoint)
            MyBase.New(_Feature)
        End Sub
    End Class

    Public Class CB
        Public Sub New(_Feature As VW_CB)
            Feature = _Feature
        End Sub

        Public Property Feature As VW_CB
    End Class

    Public Class LC
        Public Sub New(_Feature As ClsVWStandardPart)
            Feature = _Feature
        End Sub

        Public Property Feature As ClsVWStandardPart
    End Class

    ''' <summary>
    ''' Probing offset and plane distance of a TELRILIN hole strategy.
    ''' </summary>
    Public Class DG
        Public Property TELRILIN_OFFSET_PROBING_PT As String
        Public Property TELRILIN_DIST_PLANE_PT As String
    End Class

    Public Class oDGDefaults
        Inherits DG
    End Class

    ''' <summary>
    ''' Attributes of a Norralor plan feature.
    ''' </summary>
    <Serializable>
    Public Class oNORRALORAttributes
        Public Enum ENUM_FORMELEMENTTYP
            NONE
            ELEMENTSITZ_S1H
            ELEMENTSTIFT
            TIEFLOCHBOHRUNG_S1H
        End Enum

        Public Enum ENUM_EWI_FEATURE_NAME
            NONE
            MESSBARETIEFLOCHBOHRUNG = 5
        End Enum

        Public Property Formelementtyp As ENUM_FORMELEMENTTYP
        Public Property EwiFeatureName As ENUM_EWI_FEATURE_NAME
    End Class

    Public Class oToolkitFeatures
    End Class
End Namespace
