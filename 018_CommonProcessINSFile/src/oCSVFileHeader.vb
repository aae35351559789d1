''' <summary>
''' Holds the header data of a CSV file as plain properties and persists it as XML through
''' XmlSerializer. Every string property starts as String.Empty, so a new instance, or one
''' deserialized from XML that lacks some elements, has no Nothing strings; the Boolean starts
''' False. XMLSerialize overwrites the named file with the whole object, and the shared
''' XmlDeserialize builds a new instance from such a file. Neither method catches exceptions, so
''' file or format errors reach the caller.
''' </summary>
<Serializable> Public Class oCSVFileHeader

    Property MAP As String = String.Empty
    Property MODEL As String = String.Empty
    Property USER As String = String.Empty
    Property NAME As String = String.Empty
    Property DATUM As String = String.Empty

    Property SNR As String = String.Empty
    Property DZNR As String = String.Empty
    Property Project As String = String.Empty
    Property VariantID As String = String.Empty
    Property Maturity As String = String.Empty
    Property Inspectionplan As String = String.Empty
    Property Category As String = String.Empty
    Property Version As String = String.Empty
    Property FileName As String = String.Empty


    Property LanromexAssemblyNo As String = String.Empty
    Property LanromexPartNo As String = String.Empty
    Property LanromexProgramModel As String = String.Empty
    Property LanromexPartName As String = String.Empty
    Property LanromexIsOldAssembly As Boolean

    Public Sub XMLSerialize(Dateiname As String)
        Dim writer As New System.Xml.Serialization.XmlSerializer(GetType(oCSVFileHeader))
        Using file As New System.IO.StreamWriter(Dateiname)
        writer.Serialize(file, Me)
        file.Flush()
        file.Close()
        End Using
    End Sub

    Public Overloads Shared Function XmlDeserialize(Dateiname As String) As oCSVFileHeader
        Dim serializer As New System.Xml.Serialization.XmlSerializer(GetType(oCSVFileHeader))
        Dim Kopfdaten As oCSVFileHeader
        Using reader As New System.IO.StreamReader(Dateiname)
            Kopfdaten = CType(serializer.Deserialize(reader), oCSVFileHeader)
            reader.Close()
        End Using
        Return Kopfdaten
    End Function

End Class
