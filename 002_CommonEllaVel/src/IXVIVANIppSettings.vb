' Holds the CSV export settings and stores them as XML. Save writes the current instance to the
' settings file path exposed by IXVIVANIppExport, and the shared XmlDeserialize reads such a file
' back. Loading falls back to a new default instance when the file name is empty, the file does
' not exist or reading fails.
Imports System.IO
Imports System.Windows
Imports System.Xml.Serialization

<Serializable()>
Public Class IXVIVANIppSettings
	<NonSerialized>
	Protected _DefaultIXVIVANIppExportFileName As String = "IXVIVANIppExportFile.csv"
	Property DefaultIXVIVANIppExportFileName As String
		Get
			DefaultIXVIVANIppExportFileName = Me._DefaultIXVIVANIppExportFileName
		End Get
		Set(Wert As String)
			Me._DefaultIXVIVANIppExportFileName = Wert
		End Set
	End Property

	Property IsSilentExportFromDialog As Boolean

	''' <summary>
	''' Set once when the object is built, from the Documents folder and the default file name, so a
	''' later change to DefaultIXVIVANIppExportFileName does not update it.
	''' </summary>
	Property LastSelectedIXVIVANIppExportFile As String = My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\" & DefaultIXVIVANIppExportFileName

	Sub Save()
		Try
			Me.XMLSerialize(IXVIVANIppExport.SettingsFile)

		Catch ex As Exception
			MessageBox.Show(ex.Message, "IXVIVANIppSettings - Save()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
		End Try
	End Sub


	Sub XMLSerialize(Dateiname As String)
		Dim Ser As New XmlSerializer(GetType(IXVIVANIppSettings))
		Using stW As New StreamWriter(Dateiname)
			Ser.Serialize(stW, Me)
			stW.Flush()
			stW.Close()
		End Using
	End Sub

	Shared Function XmlDeserialize(Dateiname As String) As IXVIVANIppSettings
		Dim NeueListe As New IXVIVANIppSettings
		Dim Ser As XmlSerializer = Nothing
		Dim typ As Type
		Dim fi As FileInfo
		Dim stR As StreamReader = Nothing


		Try
			If String.IsNullOrEmpty(Dateiname) Then Return NeueListe

			typ = GetType(IXVIVANIppSettings)
			Ser = New XmlSerializer(typ)
			fi = New FileInfo(Dateiname)

			If fi.Exists Then
				stR = New StreamReader(Dateiname)
				NeueListe = TryCast(Ser.Deserialize(stR), IXVIVANIppSettings)
			End If
		Catch ex As Exception
			' After a failure NeueListe is still the default instance created above, so the caller
			' gets default settings instead of an exception.
			MessageBox.Show(ex.Message & vbNewLine & vbNewLine & Dateiname, "IXVIVANIppSettings  - XmlDeserialize()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
		Finally
			Ser = Nothing
			If stR IsNot Nothing Then stR.Close()
		End Try

		Return NeueListe
	End Function

End Class
