' Holds a PCDLRN.Comment together with a PCDLRN.Command. Both fields are excluded from
' serialization, so after deserialization both properties are Nothing until they are set again.
Imports Common.CommonEnumerations

Namespace ProcessINSFile
    <Serializable()> Public Class ChangeManager_CommentCommand
        <NonSerialized()> _
        Protected _Comment As PCDLRN.Comment

        <NonSerialized()> _
        Protected _Command As PCDLRN.Command

        Public Property Comment() As PCDLRN.Comment
            Get
                Return _Comment
            End Get
            Set(ByVal value As PCDLRN.Comment)
                _Comment = value
            End Set
        End Property

        Public Property Command() As PCDLRN.Command
            Get
                Return _Command
            End Get
            Set(ByVal value As PCDLRN.Command)
                _Command = value
            End Set
        End Property
    End Class

End Namespace
