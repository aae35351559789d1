' Stand-in for the client library of the inspection-plan DMS server: the EMS plan that location
' dimensions are collected in, held in memory.

Namespace CommonDataStorage
    Public Class EMSIPlan
        Public Property IPCommands As New List(Of Object)
    End Class

    ''' <summary>One axis of a dimension with its upper and lower tolerance.</summary>
    Public Class EMSIPlanDimensionAxis
        Public Sub New(Axis As String, MaxTol As String, MinTol As String)
            Me.Axis = Axis
            Me.MaxTol = MaxTol
            Me.MinTol = MinTol
        End Sub

        Public Property Axis As String
        Public Property MaxTol As String
        Public Property MinTol As String
    End Class

    ''' <summary>A location dimension of a feature and its axes (unused slots are Nothing).</summary>
    Public Class EMSIPlanDimensionLOCATION
        Public Sub New(ID As String, FeatureName As String, ParamArray Axes As EMSIPlanDimensionAxis())
            Me.ID = ID
            Me.FeatureName = FeatureName
            Me.Axes = Axes
        End Sub

        Public Property ID As String
        Public Property FeatureName As String
        Public Property Axes As EMSIPlanDimensionAxis()
    End Class
End Namespace
