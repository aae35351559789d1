Namespace ProcessINSFile
    ''' <summary>
    ''' A VW feature of the routine or the plan (ClsVWFeature, VW_Point, VWContourPoint), as the
    ''' feature lists find and create them.
    ''' </summary>
    Public Interface IVWFeature
        Property ID As String
        Property IndexInPP As Integer
        Property Layer As String
        Property IsSymmetrical As Boolean
        Property RMeas As oRMEAS
        Property SliceCADPlaneID As String
        Property SliceCADPlaneCSVFeature As ClsCSVFeature
        Property WriteCase As ClsVWFeature.ENUM_WRITECASE
        Function Create_FromCSVFeature(CSVFeature As ClsCSVFeature) As IVWFeature
    End Interface
End Namespace
