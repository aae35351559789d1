' Loads, exposes and saves a Settings object as XML in a per-user application-data folder named
' after the executing assembly. On first run the constructor creates that folder and writes a
' default Settings.xml; otherwise it deserializes the existing file. It then applies the stored
' theme and culture. The culture and theme setters write straight into the Settings object and
' reserialize the file every time. The PCD-visibility and interval setters do the same but only
' while the file exists. The class also implements Interface_AvalonAnchorable so it can be shown
' as a docking pane with a pack-URI icon.
Imports System.ComponentModel
Imports System.IO
Imports System.Threading
Imports System.Windows
Imports Common.WpfCustomControlLib
Imports Common.Helper.Validation.PacketUri

Namespace ViewModel
Public Class ViewModel_Settings
    Inherits ViewModelBase
    Implements Interface_AvalonAnchorable

    ''' <summary>
    ''' Shared, so each new instance's constructor overwrites this value for every user of the
    ''' class.
    ''' </summary>
    Public Shared Property DIApplicationDirectory As DirectoryInfo
    Public Shared Property FILogfile As FileInfo
    ''' <summary>
    ''' Per instance and set in the constructor. Every persisting setter dereferences it, so those
    ''' setters must not run before construction has assigned it.
    ''' </summary>
    Public Property FISettings As FileInfo
    Private Const ConstClassName As String = "ViewModel_Settings"

#Region "ToolWindowBindings"
    <Browsable(False)>
    Protected _IsLogfilePresent As Boolean
    ''' <summary>
    ''' The constructor sets the backing field to True once Settings.xml exists after loading,
    ''' without raising PropertyChanged.
    ''' </summary>
    Public Property IsLogfilePresent() As Boolean
        Get
            Return _IsLogfilePresent
        End Get
        Set(ByVal value As Boolean)
            _IsLogfilePresent = value
            OnPropertyChanged("IsLogfilePresent")
        End Set
    End Property

    <Browsable(False)>
    Protected _Settings As Settings
    ''' <summary>
    ''' Read-only to callers. The constructor first creates a default instance and replaces it when
    ''' an existing file is deserialized.
    ''' </summary>
    Public ReadOnly Property Settings As Settings
        Get
            Return _Settings
        End Get
    End Property

    Protected _SelectedCulture As String = "en-US"
    ''' <summary>
    ''' Saves immediately but does not switch the thread culture. The culture is applied only in the
    ''' constructor.
    ''' </summary>
    Public Property SelectedCulture() As String
        Get
            Return _SelectedCulture
        End Get
        Set(ByVal value As String)
            _SelectedCulture = value
            _Settings.SelectedCulture = value
            _Settings.XMLSerialize(FISettings.FullName)

            OnPropertyChanged("SelectedCulture")
        End Set
    End Property

    <Browsable(False)>
    Protected _Theme As ENUM_AVALONTHEME = ENUM_AVALONTHEME.AERO
    Public Property Theme() As ENUM_AVALONTHEME
        Get
            Return _Theme
        End Get
        Set(ByVal value As ENUM_AVALONTHEME)
            ' Because the constructor assigns Theme through this setter, loading the settings also
            ' rewrites Settings.xml once.
            _Theme = value
            ' The resource is updated only when the AppAvalonTheme key can already be found. This
            ' setter never creates the key.
            If (Application.Current.TryFindResource("AppAvalonTheme") IsNot Nothing) Then
                Application.Current.Resources("AppAvalonTheme") = value
            End If

            _Settings.Theme = value
            _Settings.XMLSerialize(FISettings.FullName)
            OnPropertyChanged("Theme")
        End Set
    End Property

    Protected _IsExportToIXVIVANIpp As Boolean = False
    Public Property IsExportToIXVIVANIpp() As Boolean
        Get
            Return _IsExportToIXVIVANIpp
        End Get
        Set(ByVal value As Boolean)
            _IsExportToIXVIVANIpp = value
            OnPropertyChanged("IsExportToIXVIVANIpp")
        End Set
    End Property

    Protected _IsSilentExport As Boolean = False
    Public Property IsSilentExport() As Boolean
        Get
            Return _IsSilentExport
        End Get
        Set(ByVal value As Boolean)
            _IsSilentExport = value
            OnPropertyChanged("IsSilentExport")
        End Set
    End Property

    ''' <summary>
    ''' Has no backing field of its own and reads straight from _Settings. The value is saved only
    ''' while Settings.xml exists.
    ''' </summary>
    Public Property IsPCDVisible() As Boolean
        Get
            Return _Settings.IsPCDVisible
        End Get
        Set(ByVal value As Boolean)
            _Settings.IsPCDVisible = value
            If FISettings.Exists Then
                _Settings.XMLSerialize(FISettings.FullName)
            End If

            OnPropertyChanged("IsPCDVisible")
        End Set
    End Property

    <Browsable(False)>
    Public Property IntervalTimer_PCD() As Integer
        Get
            Return _Settings.IntervalTimer_PCD
        End Get
        Set(ByVal value As Integer)
            _Settings.IntervalTimer_PCD = value
            If FISettings.Exists Then
                _Settings.XMLSerialize(FISettings.FullName)
            End If

            OnPropertyChanged("IntervalTimer_PCD")
        End Set
    End Property
    <Browsable(False)>
    Public Property IntervalTimer_PP() As Integer
        Get
            Return _Settings.IntervalTimer_PP
        End Get
        Set(ByVal value As Integer)
            _Settings.IntervalTimer_PP = value
            If FISettings.Exists Then
                _Settings.XMLSerialize(FISettings.FullName)
            End If

            OnPropertyChanged("IntervalTimer_PP")
        End Set
    End Property

#End Region

#Region "Interface Interface_AvalonAnchorable"
    ''' <summary>
    ''' The interface properties below store plain fields and raise no PropertyChanged, except
    ''' IconSource.
    ''' </summary>
    Private _CanHide As Boolean

    Public Property CanHide As Boolean Implements Interface_AvalonAnchorable.CanHide
        Get
            Return _CanHide
        End Get
        Set(value As Boolean)
            _CanHide = value
        End Set
    End Property

    Private _AutoHideMinWidth As Double

    Public Property AutoHideMinWidth As Double Implements Interface_AvalonAnchorable.AutoHideMinWidth
        Get
            Return _AutoHideMinWidth
        End Get
        Set(value As Double)
            _AutoHideMinWidth = value
        End Set
    End Property

    Private _AutoHideMinHeight As Double

    Public Property AutoHideMinHeight As Double Implements Interface_AvalonAnchorable.AutoHideMinHeight
        Get
            Return _AutoHideMinHeight
        End Get
        Set(value As Double)
            _AutoHideMinHeight = value
        End Set
    End Property

    Private _Title As String

    Public Property Title As String Implements Interface_AvalonAnchorable.Title
        Get
            Return _Title
        End Get
        Set(value As String)
            _Title = value
        End Set
    End Property

    Protected _IconSource As System.Windows.Media.ImageSource
    <Browsable(False)>
    Public Property IconSource() As System.Windows.Media.ImageSource Implements Interface_AvalonAnchorable.IconSource
        Get
            Return _IconSource
        End Get
        Set(ByVal Value As System.Windows.Media.ImageSource)
            _IconSource = Value
            OnPropertyChanged("IconSource")
        End Set
    End Property

    Private _ContentId As String

    Public Property ContentId As String Implements Interface_AvalonAnchorable.ContentId
        Get
            Return _ContentId
        End Get
        Set(value As String)
            _ContentId = value
        End Set
    End Property

    Private _IsSelected As Boolean

    Public Property IsSelected As Boolean Implements Interface_AvalonAnchorable.IsSelected
        Get
            Return _IsSelected
        End Get
        Set(value As Boolean)
            _IsSelected = value
        End Set
    End Property

    Private _IsActive As Boolean

    Public Property IsActive As Boolean Implements Interface_AvalonAnchorable.IsActive
        Get
            Return _IsActive
        End Get
        Set(value As Boolean)
            _IsActive = value
        End Set
    End Property

    Private _CanClose As Boolean

    Public Property CanClose As Boolean Implements Interface_AvalonAnchorable.CanClose
        Get
            Return _CanClose
        End Get
        Set(value As Boolean)
            _CanClose = value
        End Set
    End Property

    Private _IsVisible As Boolean

    Public Property IsVisible As Boolean Implements Interface_AvalonAnchorable.IsVisible
        Get
            Return _IsVisible
        End Get
        Set(value As Boolean)
            _IsVisible = value
        End Set
    End Property

#End Region

#Region "Const"
    ' ImageSourceConverter needed for Setter "IconSource"
    Private Shared ISC As New System.Windows.Media.ImageSourceConverter
#End Region

    ''' <summary>
    ''' The steps must run in this order. _Settings and FISettings are needed before the Theme
    ''' setter dereferences and serializes them, and the culture is read from the loaded settings.
    ''' Any exception shows a warning box and stops the remaining steps, which leaves the default
    ''' culture in place.
    ''' </summary>
    Public Sub New()
        Dim ConstMethodName As String = $"{ConstClassName} - Sub New()"
        Try
            Me.Title = "My Avalon Child Pane"
            ' The assembly name becomes the last folder level, so each assembly gets its own
            ' settings directory.
            Dim TmpStr As String = Reflection.Assembly.GetExecutingAssembly.GetName.Name

            Dim ImageUri As New Uri("pack://application:,,,/ExportToIXVIVANIpp.Presentation;component/Images/add.png")
            ' If CanCreateImageFrom returns False, IconSource stays Nothing and the pane has no
            ' icon.
            If CanCreateImageFrom(ImageUri) Then
                IconSource = TryCast(ISC.ConvertFromInvariantString(ImageUri.OriginalString), System.Windows.Media.ImageSource)
            End If

            Me.CanClose = False

            ' Created before the file check so that a first run has default values to write.
            _Settings = New Settings
            DIApplicationDirectory = New DirectoryInfo(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\Contoso\" & TmpStr)
            FISettings = New FileInfo(DIApplicationDirectory.FullName & "\Settings.xml")
            ' On first run the folder is created if needed and the defaults are written. Refresh
            ' is required because FileInfo caches Exists; without it the check just below would
            ' still see False.
            If FISettings.Exists = False Then
                If Not FISettings.Directory.Exists Then
                    FISettings.Directory.Create()
                End If
                _Settings.XMLSerialize(FISettings.FullName)
                FISettings.Refresh()
            Else
                ' Replaces the default object with the deserialized one, so every property getter
                ' reads the stored values.
                _Settings = Settings.XmlDeserialize(FISettings.FullName)
            End If

            If FISettings.Exists Then
                _IsLogfilePresent = True
            End If

            ' AvalonDock
            Theme = CType(_Settings.Theme, ENUM_AVALONTHEME)

            ' Assigns the backing field directly so the setter does not reserialize. An unknown
            ' culture name makes the CultureInfo constructor throw, which lands in the catch
            ' below.
            _SelectedCulture = _Settings.SelectedCulture
            Dim TmpCulture As New Globalization.CultureInfo(_SelectedCulture)
            ' Only the thread running this constructor is switched. For example, "de-DE" sets both
            ' formatting and resource lookup on that thread.
            Thread.CurrentThread.CurrentCulture = TmpCulture
            Thread.CurrentThread.CurrentUICulture = TmpCulture
            Trace.WriteLine($"{ConstMethodName} Thread.CurrentThread.CurrentUICulture = {TmpCulture}")

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, $"{ConstMethodName}", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub
End Class

End Namespace
