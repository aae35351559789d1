Imports System.IO
Imports System.Xml.Serialization

Namespace Global.Common.SerializableCommentClasses.IPP_DMS

    ''' <summary>
    ''' The inspection files embedded in a part program. The list travels as XML in the comment
    ''' that follows the command labelled Const_InspectionFiles_Comment.
    ''' </summary>
    <Serializable()>
    Public Class ClsInspectionFiles

        ''' <summary>
        ''' ID of the group command that the embedded inspection-file comment follows.
        ''' </summary>
        Public Const Const_InspectionFiles_Comment As String = "INSPECTIONFILES_GROUP"

        Public Property InspectionFileList As List(Of ClsInspectionFile) = New List(Of ClsInspectionFile)

        ''' <summary>
        ''' Reads the list back from the comment text.
        ''' </summary>
        Public Shared Function XmlDeserializeFromString(ByVal sXml As String) As ClsInspectionFiles
            Dim Ser As New XmlSerializer(GetType(ClsInspectionFiles))
            Using stR As New StringReader(sXml)
                Return CType(Ser.Deserialize(stR), ClsInspectionFiles)
            End Using
        End Function

    End Class

    ''' <summary>
    ''' One embedded inspection file: its lines, header line first.
    ''' </summary>
    <Serializable()>
    Public Class ClsInspectionFile

        Public Property Content As List(Of String) = New List(Of String)

    End Class

End Namespace
