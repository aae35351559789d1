' Builds the contents of a docking child window: the constructor adds one test document and one
' settings pane, each kept in a public mutable collection and exposed through a read-only wrapper
' that is created on first read. ActiveDocument raises ActiveDocumentChanged only when a different
' instance is assigned, so listeners see each real switch once.
Imports ExportToIXVIVANIpp.Presentation.BaseTypes
Imports System.Collections.ObjectModel
Imports System.Windows
Imports ExportToIXVIVANIpp.Presentation.ViewModel
Imports Common.WpfCustomControlLib

Public Class AvalonChildViewModel

  Inherits BaseViewModel

  ''' <summary>
  ''' Any exception during setup is shown in a message box rather than thrown, so a partly filled
  ''' instance can still be returned.
  ''' </summary>
  Sub New(_MainViewModel As MainViewModel)

    Try

      WindowTitle = "AvalonChildWindow"

      _files.Add(New ViewModel_Test)

      SettingsView = New ViewModel_Settings
      ' The same settings instance is held by SettingsView and by the anchorable list, so changes
      ' through either reference reach one object.
      _Anchorables.Add(SettingsView)

    Catch ex As Exception
      CustomMessageBox.Show(ex.Message, "AvalonChildViewModel - Sub New()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
    End Try

  End Sub

  Property MessageFromParent As String

  Property SettingsView As ViewModel_Settings

  Property Theme As ENUM_AVALONTHEME

  Public _files As New ObservableCollection(Of Object)

  Private _readonyFiles As ReadOnlyObservableCollection(Of Object)

  Public ReadOnly Property Files As ReadOnlyObservableCollection(Of Object)
    Get
      ' The wrapper is made once and reused, and it reflects later additions to _files because it
      ' wraps that list.
      If _readonyFiles Is Nothing Then _readonyFiles = New ReadOnlyObservableCollection(Of Object)(_files)
      Return _readonyFiles
    End Get
  End Property

  Public _Anchorables As New ObservableCollection(Of Object)

  Private _ReadonyAnchorables As ReadOnlyObservableCollection(Of Object)

  Public ReadOnly Property Anchorables As ReadOnlyObservableCollection(Of Object)
    Get
      If _ReadonyAnchorables Is Nothing Then _ReadonyAnchorables = New ReadOnlyObservableCollection(Of Object)(_Anchorables)
      Return _ReadonyAnchorables
    End Get
  End Property

  Private _activeDocument As Object = Nothing
  Public Property ActiveDocument As Object
    Get
      Return _activeDocument
    End Get
    Set(ByVal value As Object)
      ' This compares references, so assigning the same object again raises no event.
      If _activeDocument IsNot value Then
        _activeDocument = value
        RaiseEvent ActiveDocumentChanged(Me, EventArgs.Empty)
      End If
    End Set
  End Property

  Public Event ActiveDocumentChanged As EventHandler

End Class
