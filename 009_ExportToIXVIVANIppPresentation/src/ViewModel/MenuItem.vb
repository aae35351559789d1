' Holds the localized captions for the file, options, language and log-file menu entries. Each
' caption is read once from the project resources when the object is built.
Imports System.Windows

Imports Common.WpfCustomControlLib

Namespace ViewModel

    Public Class MenuItem

        Public Property HeaderFile As String

        Public Property HeaderClose As String

        Public Property HeaderOptions As String

        Public Property HeaderLanguage As String

        Public Property HeaderGerman As String

        Public Property HeaderCzech As String

        Public Property HeaderEnglish As String

        Public Property HeaderPortuguese As String

        Public Property HeaderSpanish As String

        Public Property HeaderItalian As String

        Public Property Logfile As String

        Public Property OpenFile As String

        Public Property OpenFolder As String

        ''' <summary>
        ''' Each key is MenuItem followed by the property name; for example, HeaderGerman reads
        ''' MenuItemHeaderGerman, so a new caption needs a matching resource entry.
        ''' ResourceManager.GetString looks the key up for the current UI culture and falls back to
        ''' the neutral resources. A key missing everywhere yields Nothing, not an exception.
        ''' </summary>
        Public Sub New()
            Try

                HeaderFile = My.Resources.Resources.ResourceManager.GetString("MenuItemHeaderFile")
                HeaderClose = My.Resources.Resources.ResourceManager.GetString("MenuItemHeaderClose")
                HeaderOptions = My.Resources.Resources.ResourceManager.GetString("MenuItemHeaderOptions")
                HeaderLanguage = My.Resources.Resources.ResourceManager.GetString("MenuItemHeaderLanguage")
                HeaderGerman = My.Resources.Resources.ResourceManager.GetString("MenuItemHeaderGerman")
                HeaderCzech = My.Resources.Resources.ResourceManager.GetString("MenuItemHeaderCzech")
                HeaderEnglish = My.Resources.Resources.ResourceManager.GetString("MenuItemHeaderEnglish")
                HeaderPortuguese = My.Resources.Resources.ResourceManager.GetString("MenuItemHeaderPortuguese")
                HeaderSpanish = My.Resources.Resources.ResourceManager.GetString("MenuItemHeaderSpanish")
                HeaderItalian = My.Resources.Resources.ResourceManager.GetString("MenuItemHeaderItalian")
                Logfile = My.Resources.Resources.ResourceManager.GetString("MenuItemLogfile")
                OpenFile = My.Resources.Resources.ResourceManager.GetString("MenuItemOpenFile")
                OpenFolder = My.Resources.Resources.ResourceManager.GetString("MenuItemOpenFolder")

            Catch ex As Exception
                ' Only an exception reaches here. The warning is shown, and the captions after the
                ' failing one remain Nothing.
                CustomMessageBox.Show(ex.Message, "Class Menuitem - Sub New()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

    End Class

End Namespace
