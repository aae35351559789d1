Namespace ProcessINSFile
    Public Class oIJK
    End Class

    Public Class oTol
    End Class

    Public Class oPoint
    End Class

    Public Class oCSV_MST
    End Class

    Public Class oXYZ
    End Class

    Public Class oRefID
    End Class

    Public Class oRunoutPoint
    End Class

    Public Class oParamPair
    End Class

    Public Class oK2005
    End Class

    Public Class oK2006
    End Class

    Public Class oK2434
    End Class

    Public Class oAllDefaults_TELRILIN
    End Class

    Public Class oNORRALORAttributes
    End Class

    Public Class oToolkitFeatures
    End Class
    Public Class oRMEAS
        Public Enum RMEAS_TYPE
            RMEAS_SINGLE
            RMEAS_MULTI
        End Enum
    End Class
End Namespace
