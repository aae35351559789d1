Namespace Global.Common.ProcessIPDFile.ProcessIPDFile
    ''' <summary>
    ''' The defaults of an IPD file for the commands that a plan writes.
    ''' </summary>
    Public Class IPDDefaults
        Public Property DefAutoPlane As New PCDCommonPropertysForAllAutoFeatutes
    End Class

    ''' <summary>
    ''' Field values that every auto feature of a kind gets when it is written.
    ''' </summary>
    Public Class PCDCommonPropertysForAllAutoFeatutes
        Public Property Fields As New Dictionary(Of PCDLRN.ENUM_FIELD_TYPES, String)

        ''' <summary>
        ''' Puts each default into its field of the command.
        ''' </summary>
        Public Function Write_Defaults(Cmd As PCDLRN.Command) As Boolean
            For Each f In Fields
                Cmd.PutText(f.Value, f.Key, 0)
            Next
            Return True
        End Function
    End Class
End Namespace
