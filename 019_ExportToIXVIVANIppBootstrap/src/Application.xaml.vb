' Starts the WPF application: it blocks a second running instance, builds the main view model and
' window, and loads the language resources for the current UI culture. It then either runs the
' export at once without a window or shows the main window. ComposeObjects must run first, because
' it fills the shared view model and window fields that the rest of OnStartup reads. If the
' embedded inspection file is missing, the code shows an error. In silent mode it then ends the
' process with exit code -1. In interactive mode it shows the error after the window appears.
Imports System.Globalization
Imports System.Reflection
Imports System.Windows
Imports System.Windows.Media

Imports CommunityToolkit.Mvvm.ComponentModel
Imports CommunityToolkit.Mvvm.Messaging

Imports Common.BasisKlassen.Messages
Imports Common.EllaVel
Imports Common.Localization
Imports Common.WpfCustomControlLib
Imports ExportToIXVIVANIpp.Presentation
Imports ExportToIXVIVANIpp.Presentation.ViewModel
Imports ExportToIXVIVANIpp.ViewDLL

Public Class Application
  Inherits System.Windows.Application

  ''' <summary>
  ''' Kept in a field so the listener stays referenced while the application runs, which keeps its
  ''' message-box handler registered.
  ''' </summary>
  Public MessageListener As ClsMessageListener
  ''' <summary>
  ''' The shared window and view model fields are filled once by ComposeObjects and are only read
  ''' afterwards.
  ''' </summary>
  Private Shared ExportToIXVIVANIppMainWindow As MainWindow
  Private Shared IXVIVANIppExportViewModel As MainViewModel

#Region "Constructor"

  Protected Overrides Sub OnStartup(e As StartupEventArgs)
    MyBase.OnStartup(e)

    Const messsageTitel As String = ConstApplication + " - " + NameOf(OnStartup)

    Try
      ' Only critical data-binding trace messages are written.
      PresentationTraceSources.DataBindingSource.Switch.Level = SourceLevels.Critical
      MessageListener = New ClsMessageListener

      ' Must come before any access to IXVIVANIppExportViewModel, which is Nothing until this call
      ' returns.
      ComposeObjects()

      ReplaceLanguageResourceDictionary(CultureInfo.CurrentUICulture)

      'Anzeigen MainWindow
      Dim sCaption As String = IXVIVANIppExportViewModel.VM_MainWindow.Title
      Dim msgBoxImage As System.Windows.MessageBoxImage
      Dim messageToShow As String = String.Empty
      ' When the view model reports the missing embedded file, the message is built from the
      ' title, the enum member name and the localized notice. The flag set here is what both
      ' branches below check.
      With IXVIVANIppExportViewModel.Localize
        If IXVIVANIppExportViewModel.ExportToIXVIVANIpp.StatusInspectionFileComment = IXVIVANIppExport.ENUM_ERROR.IMBEDDED_INSPECTIONFILE_NOT_PRESENT _
        Then
          messageToShow = $"{IXVIVANIppExportViewModel.Title}{Environment.NewLine}{Environment.NewLine}{IXVIVANIppExport.ENUM_ERROR.IMBEDDED_INSPECTIONFILE_NOT_PRESENT.ToString}{Environment.NewLine}{Environment.NewLine}{.Message.ExportToIXVIVANIppNotPossible}."
          msgBoxImage = System.Windows.MessageBoxImage.Error
          IXVIVANIppExportViewModel.ImbeddedInspectionFileNotPresent = True
        End If
      End With

      ' Both conditions are needed for the windowless path; otherwise the main window is shown.
      If IXVIVANIppExportViewModel.IsOutputFileFromCommandline _
      AndAlso IXVIVANIppExportViewModel.IsSilentExport Then
        If IXVIVANIppExportViewModel.ImbeddedInspectionFileNotPresent Then
          Call CustomMessageBox.Show(messageToShow,
                                     sCaption,
                                     MessageBoxButton.OK,
                                     msgBoxImage)
          ' A nonzero exit code lets a calling script detect that the export did not run.
          Environment.Exit(-1)
          System.Diagnostics.Debugger.Break()
        End If

        ' Runs the command the window would trigger on load, with no parameter.
        IXVIVANIppExportViewModel.Command_Loaded.Execute(Nothing)

      Else
        ' Shows the window assigned to MainWindow in ComposeObjects, so any error box appears over
        ' it.
        System.Windows.Application.Current.MainWindow.Show()
        If IXVIVANIppExportViewModel.ImbeddedInspectionFileNotPresent Then
          Call CustomMessageBox.Show(messageToShow,
                                     sCaption,
                                     MessageBoxButton.OK,
                                     msgBoxImage)
        End If
      End If

    Catch ex As Exception
      ' Any startup exception is reported as a warning and is not rethrown.
      CustomMessageBox.Show(ex.Message, messsageTitel, MessageBoxButton.OK, MessageBoxImage.Warning)
    End Try

  End Sub

  ''' <summary>
  ''' Swaps the localization dictionary. Merged dictionaries whose Source contains the base name are
  ''' removed, and then the first candidate that loads is added. For culture de-DE the order is
  ''' ResourceCSVConverter_Dyna.de-DE.xaml, then .de.xaml, then the neutral file.
  ''' </summary>
  Private Shared Sub ReplaceLanguageResourceDictionary(ByVal culture As CultureInfo)

    ' --- 1) Alle Ressourcen-Dictionaries entfernen, die auf eine Sprache matchen ---
    Dim toRemove As New List(Of ResourceDictionary)()

    For Each rd As ResourceDictionary In System.Windows.Application.Current.Resources.MergedDictionaries
      ' Dictionaries without a Source become an empty string and never match.
      Dim src As String = If(rd.Source?.ToString(), String.Empty)

      If src.Contains(StringResourceDictLanguageToRemove_WindowsApp, StringComparison.OrdinalIgnoreCase) Then
        toRemove.Add(rd)
      End If
    Next

    ' Removal happens in a second loop because changing the collection while enumerating it
    ' throws.
    For Each rd In toRemove
      System.Windows.Application.Current.Resources.MergedDictionaries.Remove(rd)
    Next

    ' --- 2) Neuen Language-Dictionary laden ---
    Dim assemblyName As String = "Common.Localization"

    Dim candidates = New String() {
        $"pack://application:,,,/{assemblyName};component/CSV Konverter/Resourcen/Localization/ResourceCSVConverter_Dyna.{culture.Name}.xaml",
        $"pack://application:,,,/{assemblyName};component/CSV Konverter/Resourcen/Localization/ResourceCSVConverter_Dyna.{culture.TwoLetterISOLanguageName}.xaml",
        $"pack://application:,,,/{assemblyName};component/CSV Konverter/Resourcen/Localization/ResourceCSVConverter_Dyna.xaml"
    }
    Dim newDict As ResourceDictionary = Nothing
    For Each srcUri In candidates
      Try
        ' Setting Source loads the XAML at once. A missing resource throws here and the next
        ' candidate is tried; Exit For stops at the first success.
        newDict = New ResourceDictionary With {.Source = New Uri(srcUri, UriKind.Absolute)}
      Catch ex As Exception
        Continue For
      End Try
      Exit For
    Next

    ' If no candidate loads, no language dictionary remains merged.
    If newDict IsNot Nothing Then
      System.Windows.Application.Current.Resources.MergedDictionaries.Add(newDict)
    End If

  End Sub

#End Region

#Region "Methods"

  Private Shared Sub ComposeObjects()

    Dim MessageTitle As String = ConstApplication + " - " + NameOf(ComposeObjects)
    Try
      ' The list includes the current process, so a length above 1 means another instance with the
      ' same name is running.
      Dim processes = System.Diagnostics.Process.GetProcessesByName(System.Diagnostics.Process.GetCurrentProcess.ProcessName)

      Dim MessageBoximage As ImageSource =
                CustomMessageBox _
                .TryCreatePackImage(New Uri("pack://application:,,,/ExportToIXVIVANIpp.Presentation;component/Images/IXVIVANIpp.png", UriKind.Absolute).AbsoluteUri)

      If processes.Length > 1 Then
        CustomMessageBox.Show(
                  Resourcen.ExportToIXVIVANIpp.Resources.ApplicationIsRunningAlready_Message,
                  Resourcen.ExportToIXVIVANIpp.Resources.ApplicationIsRunningAlready_Caption,
                  MessageBoxButton.OK,
                  MessageBoximage,
                  Nothing,
                  CustomMessageBox.LinearGradientBrushes.IXVIVANIppExport,
                  Nothing,
                  Nothing,
                  Nothing,
                  Nothing,
                  Nothing,
                  Nothing,
                  1.0)

        ' Exit code 0 marks the duplicate start as a normal end.
        Environment.Exit(0)
      End If

      IXVIVANIppExportViewModel = New MainViewModel()
      ExportToIXVIVANIppMainWindow = New MainWindow(IXVIVANIppExportViewModel)
      ' OnStartup shows the window through this MainWindow assignment.
      System.Windows.Application.Current.MainWindow = ExportToIXVIVANIppMainWindow

      Dim LocalizeCSVConverter As New Common.Localization.CSVConverterView.ViewModel.LocalizeCSV()
      ' The wrappers of the PC-DMIS library read it from the application resources.
      System.Windows.Application.Current.Resources("AppLocalize") = LocalizeCSVConverter

    Catch ex As Exception
      CustomMessageBox.Show(ex.Message, MessageTitle, MessageBoxButton.OK, MessageBoxImage.Warning)
      ' A failed construction ends the process, since OnStartup cannot continue without the view
      ' model.
      Environment.Exit(-1)
    End Try
  End Sub

#End Region

#Region "Constants"

  Private Const ConstApplication As String = NameOf(Application)
  ''' <summary>
  ''' Matched case-insensitively against each dictionary's Source.
  ''' </summary>
  Private Const StringResourceDictLanguageToRemove_WindowsApp As String = "ResourceCSVConverter_Dyna"

#End Region

End Class
