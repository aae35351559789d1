Namespace ProcessINSFile
    Public Class MELBERENFeature
    End Class

    Public Class AvailableESF
    End Class

    Public Class ClsKFieldsPerFeature
    End Class

    Public Class TG_OutputFlags
    End Class

    Public Class MissingReferenceFeatures
    End Class

    Public Class CollectionOfCSVFeature
    End Class

    Public Class CollectionOfCSVFeatureThatExistsAlreadyInPP
    End Class

    Public Class PCDMISGroup
    End Class

    Public Class ClsInspectionFiles
    End Class

    Public Class DMISFeature
    End Class

    Public Class StatusFeatures
    End Class
    Public Class ClsWriteMode
        Public Enum ENUM_WRITTEN_AS
            EINZELSCHRITT_OPTICAL
        End Enum
    End Class
End Namespace
Namespace Global.Common.ProcessIPDFile.ProcessIPDFile
    Public Class IPDDefaults
    End Class
End Namespace
