Namespace ProcessINSFile
    Public Class CSV_OPR
    End Class

    Public Class CSV_TG
    End Class

    Public Class CSV_TOL
    End Class

    Public Class CSV_TXT
    End Class

    Public Class CSV_SET
    End Class

    Public Class CSV_RSY
    End Class

    Public Class CSV_RPT
    End Class

    Public Class CSV_RFT
    End Class

    Public Class CSV_ALG
    End Class
End Namespace
