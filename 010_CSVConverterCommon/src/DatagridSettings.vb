' Holds grid and scroll display options as a settings object that round-trips through an XML file.
' GetFilename builds the file path inside a per-user application-data folder named from the
' company and product, and creates that folder if it is missing. XmlDeserialize turns that file
' into an instance, or falls back to a default instance when the name is empty or the file is
' missing. When reading fails, it deletes the file and writes the defaults back with XMLSerialize.
' XMLSerialize overwrites the given file with the current property values.
Imports System.Windows.Controls
Imports Common.WpfCustomControlLib
Imports System.Xml.Serialization
Imports System.IO
Imports System.Windows

<Serializable> Public Class DatagridSettings

        ''' <summary>
        ''' Computed once when the type is first used; the folder itself is only created later, by
        ''' GetFilename.
        ''' </summary>
        Private Shared ApplicationDataDirectoryInfo As DirectoryInfo = New DirectoryInfo(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\" & System.Windows.Forms.Application.CompanyName & "\" & System.Windows.Forms.Application.ProductName)

#Region "Enums"

#End Region

#Region "Properties"

    ''' <summary>
    ''' XmlSerializer builds objects through the parameterless constructor, so these field defaults
    ''' also apply to any element missing from an older XML file.
    ''' </summary>
    Private _VirtualizingStackPanel_VirtualizationMode As VirtualizationMode = VirtualizationMode.Standard
    Public Property VirtualizingStackPanel_VirtualizationMode() As VirtualizationMode
        Get
            Return Me._VirtualizingStackPanel_VirtualizationMode
        End Get
        Set(ByVal value As VirtualizationMode)
            Me._VirtualizingStackPanel_VirtualizationMode = value
        End Set
    End Property

    Private _ScrollViewer_IsDeferredScrollingEnabled As Boolean = True
    Public Property ScrollViewer_IsDeferredScrollingEnabled() As Boolean
        Get
            Return Me._ScrollViewer_IsDeferredScrollingEnabled
        End Get
        Set(ByVal value As Boolean)
            Me._ScrollViewer_IsDeferredScrollingEnabled = value
        End Set
    End Property

    Private _ScrollViewer_CanContentScroll As Boolean = False
    Public Property ScrollViewer_CanContentScroll() As Boolean
        Get
            Return Me._ScrollViewer_CanContentScroll
        End Get
        Set(ByVal value As Boolean)
            Me._ScrollViewer_CanContentScroll = value
        End Set
    End Property

    Private _ScrollViewer_ScrollUnit As Boolean = False
    Public Property ScrollViewer_ScrollUnit() As Boolean
        Get
            Return Me._ScrollViewer_ScrollUnit
        End Get
        Set(ByVal value As Boolean)
            Me._ScrollViewer_ScrollUnit = value
        End Set
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Returns the full path of DatagridSettings.xml whether or not the file exists yet; if
    ''' creating the folder fails, it shows a warning and returns Nothing.
    ''' </summary>
    Public Shared Function GetFilename() As String
        Dim functionReturnValue As String = Nothing
        Dim ModulName = $"{NameOf(DatagridSettings)} - {NameOf(GetFilename)}"

        Try
            If Not DatagridSettings.ApplicationDataDirectoryInfo.Exists Then
                DatagridSettings.ApplicationDataDirectoryInfo.Create()
            End If

            Dim SettingsFilename As String = DatagridSettings.ApplicationDataDirectoryInfo.FullName & "\" &
                                         NameOf(DatagridSettings) & ".xml"

            Dim DebugSettingsFileinfo As FileInfo = New FileInfo(SettingsFilename)
            If (DebugSettingsFileinfo.Exists) Then
                functionReturnValue = DebugSettingsFileinfo.FullName
            Else
                functionReturnValue = SettingsFilename
            End If


        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, ModulName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return functionReturnValue
    End Function

    ''' <summary>
    ''' The writer is opened before the Try, so a bad path throws straight to the caller; the
    ''' Finally block still closes the file if serialization fails partway.
    ''' </summary>
    Public Sub XMLSerialize(ByVal Dateiname As String)

        Dim objXmlSerializer As XmlSerializer = New XmlSerializer(GetType(DatagridSettings))
        Dim objStreamWriter As StreamWriter = New StreamWriter(Dateiname)

        Try
            objXmlSerializer.Serialize(objStreamWriter, Me)
            objStreamWriter.Flush()
        Finally
            objStreamWriter.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Every path ends with a usable instance: defaults for an empty name or a missing file, the
    ''' loaded values on success, and defaults again after a failed read.
    ''' </summary>
    Public Overloads Shared Function XmlDeserialize(ByVal Dateiname As String) As DatagridSettings
        Dim FileInfoXmlFile As FileInfo = Nothing


        Dim objDatagridSettings As DatagridSettings = New DatagridSettings
        Dim objXmlSerializer As XmlSerializer = Nothing
        Dim objStreamReader As StreamReader = Nothing

        Try

            ' Returns defaults without touching the disk, so a Nothing or empty name never creates
            ' a file.
            If (String.IsNullOrEmpty(Dateiname)) Then Return objDatagridSettings

            Dim objType As Type = GetType(DatagridSettings)
            Dim TypeName As String = objType.FullName
            objXmlSerializer = New XmlSerializer(objType)
            FileInfoXmlFile = New FileInfo(Dateiname)
            If (FileInfoXmlFile.Exists) Then
                objStreamReader = New StreamReader(Dateiname)
                objDatagridSettings = TryCast(objXmlSerializer.Deserialize(objStreamReader), DatagridSettings)
            End If

        Catch ex As Exception
            ' Recovery path: the broken file is closed, deleted and replaced with a default-valued
            ' file, so the next load succeeds. objDatagridSettings still holds the defaults here,
            ' because the failed Deserialize never assigned it.
            Try
                objStreamReader.Close()
                FileInfoXmlFile.Delete()
                objDatagridSettings.XMLSerialize(Dateiname)
            Catch ex2 As Exception
                ' Reached only when recovery itself fails; the user sees the error text plus the
                ' file name, and the default instance is still returned.
                CustomMessageBox.Show(ex2.Message & vbNewLine & vbNewLine & Dateiname, $"DatagridSettings  - XmlDeserialize()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        Finally
            objXmlSerializer = Nothing
            If Not objStreamReader Is Nothing Then objStreamReader.Close()
        End Try

        Return objDatagridSettings
    End Function

#End Region

End Class
