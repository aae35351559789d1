Imports Common.PCDWrapper

Namespace Interfaces
    ''' <summary>
    ''' Properties of a feature. They have same meaning regardless whether file is PCD or CSV
    ''' </summary>
    Public Interface IViewModel_FeatureProperties

        Property PointX As String
        Property PointY As String
        Property PointZ As String

        Property VectorI As String
        Property VectorJ As String
        Property VectorK As String

        Property NormalI As String
        Property NormalJ As String
        Property NormalK As String

    End Interface
End Namespace
