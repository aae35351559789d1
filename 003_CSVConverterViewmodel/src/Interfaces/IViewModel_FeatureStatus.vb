Imports Common.PCDWrapper

Namespace Interfaces
    ''' <summary>
    ''' Status of a feature which is already in PP or will be written to PP
    ''' </summary>
    Public Interface IViewModel_FeatureStatus

        Property IsAlreadyPresentInPP As Boolean
        Property IsFeatureCouldNotBeWritten As Boolean
        Property IsVectorPointAlreadyPresentInPP As Boolean
        Property IsMarkedForWriteIt As Boolean
        Property IsAlreadyPresentPartially As Boolean

    End Interface
End Namespace
