Imports System.IO
Imports System.Xml.Serialization
Imports Common.Math
Imports Common.ProcessINSFile.ProcessINSFile

''' <summary>
''' Part 018, reading side: what the saved converter settings rest on.
''' </summary>
Public Class Part018ReadTests

    ''' <summary>
    ''' The offset points of the settings are SOLLETIX points: their coordinates have to go into
    ''' the settings file and come back out of it.
    ''' </summary>
    <Fact>
    Public Sub OffsetPointComesBackFromItsXml()
        Dim serializer As New XmlSerializer(GetType(SOLLETIX.Point))
        Dim xml As New StringWriter()
        serializer.Serialize(xml, New SOLLETIX.Point(1.5, -2.25, 300))

        Dim read = CType(serializer.Deserialize(New StringReader(xml.ToString())), SOLLETIX.Point)
        Assert.Equal({1.5, -2.25, 300.0}, {read.X, read.Y, read.Z})
        Assert.Equal(300.0, read.Point3D.Z)
    End Sub

    ''' <summary>
    ''' The settings file leaves out a value equal to its declared default, so reading the file
    ''' has to give that default back, and leave the file free for the next save.
    ''' </summary>
    <Fact>
    Public Sub SettingsAtTheirDefaultComeBackFromTheirXml()
        Dim file As String = Path.GetTempFileName()
        Try
            AudiplanProperties.XMLSerializeToFile(file, New AudiplanProperties With {.Iterationen = 5})
            Assert.Equal(5, AudiplanProperties.XMLDeserializeFromFile(file).Iterationen)
            AudiplanProperties.SerializeSoapToFile(New AudiplanProperties With {.Iterationen = 5}, file)
            Assert.Equal(5, AudiplanProperties.DeserializeSoapFromFile(file).Iterationen)
            Using New FileStream(file, FileMode.Open, FileAccess.ReadWrite, FileShare.None)
            End Using
        Finally
            IO.File.Delete(file)
        End Try
    End Sub
End Class
