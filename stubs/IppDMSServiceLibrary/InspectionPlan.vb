' Stand-in for the client library of the inspection-plan DMS server: the plan that the server
' hands out, held as plain objects that the caller fills (no server is reached).

Namespace IppDMSServiceLibraryNS.IppDmsNS
    Public Class SystemID
        Public Property uuid As String
    End Class

    Public Class Vector3D
        Public Property x As Double
        Public Property y As Double
        Public Property z As Double
    End Class

    ''' <summary>An inspection-plan element (feature) of the plan.</summary>
    Public Class IPE
        Public Property name As String
        Public Property SystemID As New SystemID
    End Class

    Public Class IPE_Group
        Inherits IPE
    End Class

    Public Class IPE_Single
        Inherits IPE
        Public Property Use_Left As Boolean
        Public Property Use_Right As Boolean
        ''' <summary>The calculation the element is made by, Nothing for a measured element.</summary>
        Public Property CalculatedElement As ClsCalculationElement
        Public Property Calculation_NominalElement As New List(Of ClsCalculationElement)
    End Class

    ''' <summary>An element with a position; MoveByMaterialThickness shifts it by the sheet.</summary>
    Public Class IPE_Geometric
        Inherits IPE_Single
        Public Property Origin As New Vector3D
        Public Property MoveByMaterialThickness As Boolean
    End Class

    Public Class IPE_Point
        Inherits IPE_Geometric
        Public Property MainAxis As Vector3D
    End Class

    ' The element types of a plan. The reader tells them apart by their type name; each carries
    ' the members of its base: points, holes, planes and lines a position and a main axis, the
    ' evaluations (distance, angle, form) the operands they are calculated from.
    Public Class IPE_SurfacePoint
        Inherits IPE_Point
    End Class

    Public Class IPE_HighestPoint
        Inherits IPE_Point
    End Class

    Public Class IPE_EdgePoint
        Inherits IPE_Point
    End Class

    Public Class IPE_CutPoint
        Inherits IPE_Point
    End Class

    Public Class IPE_SymmetricPoint
        Inherits IPE_Point
    End Class

    Public Class IPE_RoundHole
        Inherits IPE_Point
    End Class

    Public Class IPE_RectangularHole
        Inherits IPE_Point
    End Class

    Public Class IPE_OblongHole
        Inherits IPE_Point
    End Class

    Public Class IPE_Plane
        Inherits IPE_Point
    End Class

    Public Class IPE_Line
        Inherits IPE_Point
    End Class

    Public Class IPE_Generic
        Inherits IPE_Geometric
    End Class

    Public Class IPE_Distance
        Inherits IPE_Single
    End Class

    Public Class IPE_Angle
        Inherits IPE_Single
    End Class

    Public Class IPE_Form
        Inherits IPE_Single
    End Class

    ''' <summary>A calculation of an element from the geometric elements of its operands.</summary>
    Public Class ClsCalculationElement
        Public Property Operand As New List(Of CalculationOperand)

        ''' <summary>An element is calculated when it has a calculation.</summary>
        Public Shared Widening Operator CType(c As ClsCalculationElement) As Boolean
            Return c IsNot Nothing
        End Operator
    End Class

    Public Class CalculationOperand
        Public Property IPE_Geometric_ref As IPE_Geometric() = {}
    End Class

    Public Class QC
        Public Property SystemID As New SystemID
    End Class

    Public Class QC_Single
        Inherits QC
    End Class

    Public Class QC_Group
        Inherits QC
    End Class

    Public Class Tolerance
        Public Property SystemID As New SystemID
    End Class

    Public Class InspectionPlan
        Public Property IPE As IPE() = {}
        Public Property QC As QC() = {}
        Public Property Tolerance As Tolerance() = {}
    End Class
End Namespace

Namespace IppDMSServiceLibraryNS.IppDMSwh
    ''' <summary>A plan with its elements, checks and tolerances looked up by their uuid.</summary>
    Public Class IPlan
        Public Property InspectionPlan As New IppDmsNS.InspectionPlan
        Public Property ToleranceDict As New Dictionary(Of String, IppDmsNS.Tolerance)
        Public Property QCDict As New Dictionary(Of String, IppDmsNS.QC)
        Public Property QCSingleDict As New Dictionary(Of String, IppDmsNS.QC_Single)
        Public Property QCGroupDict As New Dictionary(Of String, IppDmsNS.QC_Group)
        Public Property IPEGeometricDict As New Dictionary(Of String, IppDmsNS.IPE_Geometric)
        Public Property IPEGroupDict As New Dictionary(Of String, IPEGroup)
    End Class

    Public Class IPEGroup
        Public Sub New(Group As IppDmsNS.IPE_Group)
            Me.Group = Group
        End Sub

        Public Property Group As IppDmsNS.IPE_Group
    End Class

    ''' <summary>One element of the plan as a feature, with the elements it depends on.</summary>
    Public Class IppDmsFeature
        Public Sub New(_IPE As IppDmsNS.IPE)
            IPE = _IPE
        End Sub

        Public Property IPE As IppDmsNS.IPE
        Public Property DependentIppFeatureInExecOrderDictionary As Dictionary(Of String, IppDmsNS.IPE)

        Public ReadOnly Property name As String
            Get
                Return IPE.name
            End Get
        End Property

        Public ReadOnly Property Type As Type
            Get
                Return IPE.GetType()
            End Get
        End Property

        Public ReadOnly Property SystemID As IppDmsNS.SystemID
            Get
                Return IPE.SystemID
            End Get
        End Property

        Public ReadOnly Property IPESingle As IppDmsNS.IPE_Single
            Get
                Return TryCast(IPE, IppDmsNS.IPE_Single)
            End Get
        End Property

        Public ReadOnly Property IPEGeometric As IppDmsNS.IPE_Geometric
            Get
                Return TryCast(IPE, IppDmsNS.IPE_Geometric)
            End Get
        End Property

        Public ReadOnly Property IPEPoint As IppDmsNS.IPE_Point
            Get
                Return TryCast(IPE, IppDmsNS.IPE_Point)
            End Get
        End Property

        ''' <summary>The main axis of a point element, else Nothing.</summary>
        Public Function GetNominalVector() As IppDmsNS.Vector3D
            Return IPEPoint?.MainAxis
        End Function

        ''' <summary>A feature stands for its element where an element is asked for.</summary>
        Public Shared Widening Operator CType(f As IppDmsFeature) As IppDmsNS.IPE
            Return f?.IPE
        End Operator
    End Class
End Namespace
