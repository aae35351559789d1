Namespace Global.Common.SerializableCommentClasses.PCDMIS

    ''' <summary>
    ''' A PC-DMIS group as carried in a routine's comment.
    ''' </summary>
    <Serializable()>
    Public Class PCDMISGroup
    End Class

End Namespace
