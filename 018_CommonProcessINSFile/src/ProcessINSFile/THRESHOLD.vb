' Holds three shared numeric tolerances that any caller can read or overwrite at runtime.
Namespace ProcessINSFile
    Public Class THRESHOLD

        Public Shared Property COORD As Double = 0.001

        Public Shared Property VECTOR As Double = 0.00001

        Public Shared Property FLIPPED As Double = 0.1

    End Class
End Namespace
