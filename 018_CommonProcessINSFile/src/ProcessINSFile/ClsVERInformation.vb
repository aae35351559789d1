' Parses one version row from a CSV into typed version information. The constructor reads the
' columns by position: 1 is the interface version, 2 the extension version, 3 the generating
' system and 4 that system's version. A column that is missing or empty is skipped. The extension
' version is split into a nested Version object, which sets three read-only layer flags telling
' callers how layer values are coded. The generating-system version is parsed into a Version only
' when the system is "MTA". Parse failures are shown in a warning box, and the properties set
' before the failure keep their values.
Imports Common.ProcessINSFile.ProcessINSFile
Imports System.Diagnostics.CodeAnalysis
Imports System.Windows

Namespace ProcessINSFile

  <Serializable()>
  Public Class ClsVERInformation

#Region "Private Constants"

    'Class and function names:
    Private Const ConstClassName As String = "ClsVERInformation"

#End Region

#Region "Properties"

    ''' <summary>
    ''' Stores the caller's array reference. The constructor only reads from it.
    ''' </summary>
    Private ReadOnly sCSVRow() As String

    Private _IsLayerBitCoded As Boolean
    Public ReadOnly Property IsLayerBitCoded As Boolean
      Get
        Return _IsLayerBitCoded
      End Get
    End Property

    Private _IsLayerContainBit8 As Boolean
    Public ReadOnly Property IsLayerContainBit8 As Boolean
      Get
        Return _IsLayerContainBit8
      End Get
    End Property

    Private _IsLayerContainBit9To22 As Boolean
    Public ReadOnly Property IsLayerContainBit9To22 As Boolean
      Get
        Return _IsLayerContainBit9To22
      End Get
    End Property

#End Region

#Region "Constructors"

    Public Sub New(_sCSVRow As String())

      Dim sEBEFunctionName As String = String.Format("{0} - {1}", ConstClassName, "Sub New()")
      Try

        sCSVRow = _sCSVRow

        ' Column 0 is never read. Each column is checked against Length before use, so a short row
        ' leaves the matching properties Nothing.
        If sCSVRow.Length >= 2 Then

          If Not String.IsNullOrEmpty(sCSVRow(1)) Then
            VersionOfInterface = sCSVRow(1)
          End If
        End If

        If sCSVRow.Length >= 3 Then

          If Not String.IsNullOrEmpty(sCSVRow(2)) Then
            VersionOfValviviaExtensions = sCSVRow(2)
            VersionVALVIVIAExtensions = New ClsVERInformation.Version(VersionOfValviviaExtensions)

            ' The flags are reset before the major-version checks, so any major other than 1 or 2,
            ' such as 3, ends with all three False.
            _IsLayerBitCoded = False
            _IsLayerContainBit8 = False
            _IsLayerContainBit9To22 = False

            ' Worked cases: "1.5" sets no flags. "1.7" sets bit coding only. "1.8" sets bit coding
            ' and bit 8. "2.0" sets bit coding and bit 8. "2.3" or higher also sets bits 9 to 22.
            If VersionVALVIVIAExtensions.Major = 1 Then

              If VersionVALVIVIAExtensions.Minor >= 6 Then
                Me._IsLayerBitCoded = True
              End If

              If VersionVALVIVIAExtensions.Minor >= 8 Then
                Me._IsLayerContainBit8 = True
              End If

            ElseIf VersionVALVIVIAExtensions.Major = 2 Then

              Me._IsLayerBitCoded = True
              Me._IsLayerContainBit8 = True

              If VersionVALVIVIAExtensions.Minor >= 3 Then
                Me._IsLayerContainBit9To22 = True
              End If

            End If

          End If
        End If

        '####################################################################################
        '#Get GeneratingSystem and VersionGeneratingSystem.
        '####################################################################################

        If sCSVRow.Length >= 4 Then
          If Not String.IsNullOrEmpty(sCSVRow(3)) Then
            GeneratingSystem = sCSVRow(3)
          End If
        End If

        If sCSVRow.Length >= 5 Then
          If Not String.IsNullOrEmpty(sCSVRow(4)) Then
            VersionOfGeneratingSystem = sCSVRow(4)

            ' The comparison is case-sensitive. For any other system VersionMTA stays Nothing, so
            ' callers must test it before reading Major or Minor.
            If GeneratingSystem = "MTA" Then
              VersionMTA = New ClsVERInformation.Version(VersionOfGeneratingSystem)
            End If
          End If
        End If


      Catch ex As Exception

        ' On an exception, the constructor stops at the failing step and this message is shown.
        ' Fields assigned earlier keep their values, and later columns are not read.
        MessageBox.Show(ex.Message, sEBEFunctionName,
                        MessageBoxButton.OK, MessageBoxImage.Warning)

      End Try

    End Sub
#End Region

#Region "Properties"

    Private _VersionOfInterface As String
    Public Property VersionOfInterface() As String
      Get
        Return _VersionOfInterface
      End Get
      Set(ByVal Value As String)
        _VersionOfInterface = Value
      End Set
    End Property

    Private _VersionVALVIVIAExtensions As ClsVERInformation.Version
    Public Property VersionVALVIVIAExtensions() As ClsVERInformation.Version
      Get
        Return _VersionVALVIVIAExtensions
      End Get
      Set(ByVal Value As ClsVERInformation.Version)
        _VersionVALVIVIAExtensions = Value
      End Set
    End Property

    Private _VersionMTA As ClsVERInformation.Version
    Public Property VersionMTA() As ClsVERInformation.Version
      Get
        Return _VersionMTA
      End Get
      Set(ByVal Value As ClsVERInformation.Version)
        _VersionMTA = Value
      End Set
    End Property

    Private _GeneratingSystem As String
    Public Property GeneratingSystem() As String
      Get
        Return _GeneratingSystem
      End Get
      Set(ByVal Value As String)
        _GeneratingSystem = Value
      End Set
    End Property

    Private _VersionOfGeneratingSystem As String
    Public Property VersionOfGeneratingSystem() As String
      Get
        Return _VersionOfGeneratingSystem
      End Get
      Set(ByVal Value As String)
        _VersionOfGeneratingSystem = Value
      End Set
    End Property

    ''' <summary>
    ''' A public wrapper over the backing field declared just below it. The constructor fills it
    ''' from column 2.
    ''' </summary>
    Public Property VersionOfValviviaExtensions As String
      Get
        Return _VersionOfValviviaExtensions
      End Get
      Set(value As String)
        _VersionOfValviviaExtensions = value
      End Set
    End Property

    Private _VersionOfValviviaExtensions As String

    ''' <summary>
    ''' Splits a dotted version string into up to four integer parts. Parts that are not given stay
    ''' 0.
    ''' </summary>
    <Serializable()>
    Public Class Version

      Public Sub New(sVersion As String)

        ' Each text part is converted to Integer on assignment, so "2.3" gives Major 2, Minor 3,
        ' Build 0, Revision 0. A non-numeric part throws, and parts after the fourth are ignored.
        Dim arrVersion As String() = sVersion.Split("."c)

        If arrVersion.Length >= 1 Then
          Me.Major = arrVersion(0)
        End If

        If arrVersion.Length >= 2 Then
          Me.Minor = arrVersion(1)
        End If

        If arrVersion.Length >= 3 Then
          Me.Build = arrVersion(2)
        End If

        If arrVersion.Length >= 4 Then
          Me.Revision = arrVersion(3)
        End If

      End Sub


      Private _Major As Integer
      Public Property Major() As Integer
        Get
          Return _Major
        End Get
        Set(ByVal Value As Integer)
          _Major = Value
        End Set
      End Property

      Private _Minor As Integer
      Public Property Minor() As Integer
        Get
          Return _Minor
        End Get
        Set(ByVal Value As Integer)
          _Minor = Value
        End Set
      End Property

      Private _Build As Integer
      Public Property Build() As Integer
        Get
          Return _Build
        End Get
        Set(ByVal Value As Integer)
          _Build = Value
        End Set
      End Property

      Private _Revision As Integer
      Public Property Revision() As Integer
        Get
          Return _Revision
        End Get
        Set(ByVal Value As Integer)
          _Revision = Value
        End Set
      End Property

    End Class

#End Region

  End Class

End Namespace
