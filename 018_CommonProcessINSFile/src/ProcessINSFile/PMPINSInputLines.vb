' Stores input lines as strings in an untyped inner list; Add returns the stored line, and Item
' converts the entry back with CStr.
Imports Common.ProcessThePPCommands


Namespace ProcessINSFile
<Serializable()> _
Public Class PMPINSInputLines
    Inherits System.Collections.CollectionBase


    Public Function Add(ByVal Value As String) As String
        InnerList.Add(Value)
        Return Value
    End Function


    Public Function Item(ByVal Index As Integer) As String
        Return CStr(InnerList(Index))
    End Function


End Class
End Namespace
