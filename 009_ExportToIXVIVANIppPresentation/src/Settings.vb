' Holds user preferences with defaults (culture en-US, theme 1, both intervals 3) and saves or
' loads them as XML through XmlSerializer. Loading returns a new default instance when the file
' name is empty or the file does not exist. Load errors are shown in a message box rather than
' thrown.
Imports System.Xml.Serialization
Imports System.IO
Imports System.Windows
Imports Common.WpfCustomControlLib

<Serializable()>
Public Class Settings

  Public Property SelectedCulture As String = "en-US"

  <ComponentModel.Browsable(False)>
  Protected _Theme As Int32 = 1

  Public Property Theme As Int32
    Get
      Return _Theme
    End Get
    Set(value As Int32)
      _Theme = value
    End Set
  End Property

  Public Property IsPCDVisible As Boolean

  Public Property IntervalTimer_PCD As Int32 = 3

  Public Property IntervalTimer_PP As Int32 = 3

  ''' <summary>
  ''' Schreibt das Objekt in eine XML Datei
  ''' </summary>
  ''' <param name="Dateiname">Dateiname</param>
  Public Sub XMLSerialize(Dateiname As String)

    Dim aXmlSerializer As XmlSerializer = New XmlSerializer(GetType(Settings))
    ' StreamWriter creates or overwrites the file; unlike XmlDeserialize, this method lets write
    ' errors reach the caller.
    Using oStreamWriter As StreamWriter = New StreamWriter(Dateiname)

    aXmlSerializer.Serialize(oStreamWriter, Me)

    oStreamWriter.Flush()
    oStreamWriter.Close()
    End Using

  End Sub

  ''' <summary>
  ''' Erzeugt aus einer XML Datei eine Instanz
  ''' </summary>
  ''' <param name="Dateiname"></param>
  ''' <returns></returns>
  Public Shared Function XmlDeserialize(Dateiname As String) As Settings

    Dim Result As Settings = New Settings
    Dim [overrides] As XmlSerializer = Nothing
    Dim XMLFileStreamReader As StreamReader = Nothing

    Try

      If String.IsNullOrEmpty(Dateiname) Then Return Result

      Dim aType As Type = GetType(Settings)
      Dim TypeName As String = aType.FullName

      [overrides] = New XmlSerializer(aType)

      'Serialisierung
      Dim XMLFileInfo As FileInfo = New FileInfo(Dateiname)

      If XMLFileInfo.Exists Then

        XMLFileStreamReader = New StreamReader(Dateiname)

        Result = TryCast([overrides].Deserialize(XMLFileStreamReader), Settings)

      End If

    Catch ex As Exception
      ' Result is assigned only after Deserialize succeeds, so a corrupt file leaves the defaults
      ' created above, and those are returned after the message.
      CustomMessageBox.Show(ex.Message & vbCrLf & vbCrLf & Dateiname, "Settings  - XmlDeserialize()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
    Finally
      [overrides] = Nothing
      ' The reader is not in a Using block, so it is closed here; it stays Nothing when the file
      ' was absent or the name was empty.
      If XMLFileStreamReader IsNot Nothing Then XMLFileStreamReader.Close()
    End Try

    Return Result

  End Function

End Class
