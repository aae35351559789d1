' Holds debugging options (whether debug controls are shown, a command-count limit, and whether to
' open a log file) and persists them as XML. The shared GetFilename property points to
' DebugSettings.xml in the per-user application-data folder for the company and product, and
' creates that folder on first use. XmlDeserialize loads that file, returns defaults for an empty
' name or a missing file, and on a read error replaces the file with freshly serialized defaults.
' XMLSerialize writes the current values over the given file.
Imports System.Xml.Serialization
Imports Common.WpfCustomControlLib
Imports System.IO
Imports System.Windows

<Serializable> Public Class DebugSettings

    Private Shared ApplicationDataDirectoryInfo As DirectoryInfo = New DirectoryInfo(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\" & System.Windows.Forms.Application.CompanyName & "\" & System.Windows.Forms.Application.ProductName)

#Region "Properties"

    Private _ShowDebugControls As Boolean = True
    Public Property ShowDebugControls() As Boolean
        Get
            Return Me._ShowDebugControls
        End Get
        Set(ByVal value As Boolean)
            Me._ShowDebugControls = value
        End Set
    End Property

    ''' <summary>
    ''' Integer.MaxValue is the value used whenever the XML file has no element for this property.
    ''' </summary>
    Private _MaxNumberOfCommands As Integer = Integer.MaxValue
    Public Property MaxNumberOfCommands() As Integer
        Get
            Return Me._MaxNumberOfCommands
        End Get
        Set(ByVal value As Integer)
            Me._MaxNumberOfCommands = value
        End Set
    End Property

    Private _OpenLogfile As Boolean = False
    Public Property OpenLogfile() As Boolean
        Get
            Return Me._OpenLogfile
        End Get
        Set(ByVal value As Boolean)
            Me._OpenLogfile = value
        End Set
    End Property
#End Region

#Region "Methods"
    ''' <summary>
    ''' A read-only property rather than a method, but it has side effects: reading it may create
    ''' the application-data folder. On failure it shows a warning and yields Nothing.
    ''' </summary>
    Public Shared ReadOnly Property GetFilename() As String
        Get
            Dim functionReturnValue As String = Nothing
            Dim ModulName = $"{NameOf(DebugSettings)} - {NameOf(GetFilename)}"

            Try
                If Not DebugSettings.ApplicationDataDirectoryInfo.Exists Then
                    DebugSettings.ApplicationDataDirectoryInfo.Create()
                End If

                Dim SettingsFilename As String = DebugSettings.ApplicationDataDirectoryInfo.FullName & "\" &
                                             NameOf(DebugSettings) & ".xml"

                Dim CustomFile As FileInfo = New FileInfo(SettingsFilename)
                If (CustomFile.Exists) Then
                    functionReturnValue = CustomFile.FullName
                Else
                    functionReturnValue = SettingsFilename
                End If

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, ModulName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return functionReturnValue
        End Get
    End Property

    ''' <summary>
    ''' Overwrites the target file; open errors reach the caller, and the Finally block closes the
    ''' writer even if Serialize throws.
    ''' </summary>
    Public Sub XMLSerialize(ByVal Dateiname As String)

        Dim objXmlSerializer As XmlSerializer = New XmlSerializer(GetType(DebugSettings))
        Dim objStreamWriter As StreamWriter = New StreamWriter(Dateiname)

        Try
            objXmlSerializer.Serialize(objStreamWriter, Me)
            objStreamWriter.Flush()
        Finally
            objStreamWriter.Close()
        End Try

    End Sub

    Public Overloads Shared Function XmlDeserialize(ByVal Dateiname As String) As DebugSettings
        Dim FileInfoXmlFile As FileInfo = Nothing

        ' Created up front so this default instance can be returned on every path that does not
        ' load the file successfully.
        Dim objDebugSettings As DebugSettings = New DebugSettings
        Dim objXmlSerializer As XmlSerializer = Nothing
        Dim objStreamReader As StreamReader = Nothing


        Try

            If (String.IsNullOrEmpty(Dateiname)) Then Return objDebugSettings

            Dim objType As Type = GetType(DebugSettings)
            objXmlSerializer = New XmlSerializer(objType)
            FileInfoXmlFile = New FileInfo(Dateiname)
            If (FileInfoXmlFile.Exists) Then
                objStreamReader = New StreamReader(Dateiname)
                objDebugSettings = TryCast(objXmlSerializer.Deserialize(objStreamReader), DebugSettings)
            End If

        Catch ex As Exception
            Try
                ' The reader is Nothing when the failure came before the file was opened, for
                ' example in the XmlSerializer constructor.
                If Not objStreamReader Is Nothing Then objStreamReader.Close()
                FileInfoXmlFile.Delete()
                ' Writes the defaults in place of the unreadable file, so a corrupt file is
                ' repaired once rather than failing on every start.
                objDebugSettings.XMLSerialize(Dateiname)
            Catch ex2 As Exception
                CustomMessageBox.Show(ex2.Message & vbNewLine & vbNewLine & Dateiname, $"DebugSettings  - XmlDeserialize()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        Finally
            objXmlSerializer = Nothing
            If Not objStreamReader Is Nothing Then objStreamReader.Close()
        End Try

        Return objDebugSettings

    End Function

#End Region

End Class
