' Two small settings classes, each a set of string properties that can be saved to and loaded from
' an XML file with XmlSerializer. Class_FUMHeader_Defaults holds header texts with placeholder
' defaults, and Class_IPExport_Defaults holds one ID that starts empty. XmlSerializer creates the
' object through its parameterless constructor, so the field initializers run first and any
' element missing from the file keeps its default. Saving reports errors in a message box, while
' loading swallows every error and returns Nothing.
Imports System.Windows
Public Class Class_FUMHeader_Defaults

    ''' <summary>
    ''' Placeholder values used by a new instance until a setter or deserialization replaces them.
    ''' </summary>
    Protected _Teilenummer As String = "Part Number"
    Protected _Teilename As String = "Part ID"
    Protected _Ersteller As String = "User name"
    Protected _Datum As String = "Date"
    Protected _FuMaKat As String = "Funktionsmasskatalog"

    Property Teilenummer As String
        Get
            Return _Teilenummer
        End Get
        Set(value As String)
            _Teilenummer = value
        End Set
    End Property

    Property Teilename As String
        Get
            Return _Teilename
        End Get
        Set(value As String)
            _Teilename = value
        End Set
    End Property

    Property Ersteller As String
        Get
            Return _Ersteller
        End Get
        Set(value As String)
            _Ersteller = value
        End Set
    End Property

    Property Datum As String
        Get
            Return _Datum
        End Get
        Set(value As String)
            _Datum = value
        End Set
    End Property

    Property FuMaKat As String
        Get
            Return _FuMaKat
        End Get
        Set(value As String)
            _FuMaKat = value
        End Set
    End Property

    Public Sub XMLSerialize(Dateiname As String)
        Dim Datei As IO.StreamWriter = Nothing

        Try

            Dim FS As New System.Xml.Serialization.XmlSerializer(GetType(Class_FUMHeader_Defaults))
            ' The StreamWriter overwrites an existing file rather than appending to it.
            Datei = New IO.StreamWriter(Dateiname)
            FS.Serialize(Datei, Me)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Class_FUMHeader_Defaults - XMLSerialize()", MessageBoxButton.OK, MessageBoxImage.Warning)
        Finally
            If Not (Datei Is Nothing) Then
                Datei.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Returns Nothing when the file is missing, unreadable or not valid XML for this type, because
    ''' the empty Catch hides the exception. Callers must handle Nothing.
    ''' </summary>
    Public Shared Function XmlDeserialize(Dateiname As String) As Class_FUMHeader_Defaults
        Dim oRet As Class_FUMHeader_Defaults = Nothing

        Dim Datei As IO.StreamReader = Nothing

        Try

            Dim FS As New System.Xml.Serialization.XmlSerializer(GetType(Class_FUMHeader_Defaults))
            Datei = New IO.StreamReader(Dateiname)
            oRet = FS.Deserialize(Datei)

            ' The GoTo leaves the Try, and the Finally block still closes the reader.
            GoTo LPhraseEnd
        Catch ex As Exception

        Finally
            If Not (Datei Is Nothing) Then
                Datei.Close()
            End If
        End Try
LPhraseEnd:
        Return oRet
    End Function
End Class

Public Class Class_IPExport_Defaults

    ''' <summary>
    ''' Starts as an empty string, which is also the value when a loaded file has no element for it.
    ''' </summary>
    Protected _LocationDimensionID As String = ""

    Property LocationDimensionID As String
        Get
            Return _LocationDimensionID
        End Get
        Set(value As String)
            _LocationDimensionID = value
        End Set
    End Property

    Public Sub XMLSerialize(Dateiname As String)
        Dim Datei As IO.StreamWriter = Nothing

        Try

            Dim FS As New System.Xml.Serialization.XmlSerializer(GetType(Class_IPExport_Defaults))
            Datei = New IO.StreamWriter(Dateiname)
            FS.Serialize(Datei, Me)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Class_IPExport_Defaults - XMLSerialize()", MessageBoxButton.OK, MessageBoxImage.Warning)
        Finally
            If Not (Datei Is Nothing) Then
                Datei.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Same behaviour as the header loader: any failure, including a missing file, gives Nothing
    ''' with no message.
    ''' </summary>
    Public Shared Function XmlDeserialize(Dateiname As String) As Class_IPExport_Defaults
        Dim oRet As Class_IPExport_Defaults = Nothing

        Dim Datei As IO.StreamReader = Nothing

        Try

            Dim FS As New System.Xml.Serialization.XmlSerializer(GetType(Class_IPExport_Defaults))
            Datei = New IO.StreamReader(Dateiname)
            oRet = FS.Deserialize(Datei)

            GoTo LPhraseEnd
        Catch ex As Exception

        Finally
            If Not (Datei Is Nothing) Then
                Datei.Close()
            End If
        End Try
LPhraseEnd:
        Return oRet
    End Function
End Class
