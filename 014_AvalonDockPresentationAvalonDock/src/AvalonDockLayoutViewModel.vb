' Exposes commands that save, load, reset and wipe the docking layout of an AvalonDock workspace,
' and switches layouts between named contexts. The view model never touches the DockingManager
' directly; it talks to the view through WeakReferenceMessenger. A GetXmlLayoutStringMessage
' fetches the serialized layout XML, a LayoutLoadMessage applies XML, and a LayoutResetMessage
' asks for a reset. Layout files live in the parent's DirAppData folder, named from a fixed base
' name plus an optional context key. Most commands gate on and toggle the parent's IsBusy flag, so
' one command running disables the others that check it. The fresh-install command hands the files
' to delete to an external starter process and then shuts the application down.
Imports System.IO
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Threading
Imports System.Threading.Tasks
Imports CommunityToolkit.Mvvm.ComponentModel
Imports CommunityToolkit.Mvvm.Messaging
Imports AvalonDock
Imports AvalonDock.Presentation.Interfaces
Imports AvalonDock.Presentation.Messages
Imports AvalonDock.Presentation.RelayCommand
Imports ICSharpCode.AvalonEdit.Utils
Imports System.ComponentModel

Public Class AvalonDockLayoutViewModel

    ''' <summary>
    ''' Prefix for the "Class - Member" headers used in trace lines and message box captions.
    ''' </summary>
    Private Const ConstClassName As String = "AvalonDockLayoutViewModel"

    ''' <summary>
    ''' Every layout file name and every deletion pattern in this class is derived from this value's
    ''' base name and extension.
    ''' </summary>
    Public ReadOnly Property ConstLayoutFileName As String = "AvalonDockLayout.config"

    ''' <summary>
    ''' Yields the default file name when there is no context key, otherwise inserts "_key" before
    ''' the extension. With key "Env1" the result is "AvalonDockLayout_Env1.config".
    ''' </summary>
    Public ReadOnly Property EffectiveLayoutFileName As String
        Get
            Dim sKey As String = Nothing
            ' A missing parent yields Nothing through the null-conditional operator. Any exception
            ' from the parent's getter is also treated as "no key", so this property never throws.
            Try
                sKey = mParent?.LayoutContextKey
            Catch
                sKey = Nothing
            End Try
            If String.IsNullOrWhiteSpace(sKey) Then
                Return ConstLayoutFileName
            End If
            ' Split the constant so the key can be inserted between name and extension. This must
            ' stay in step with the naming in SwitchLayoutContext, which builds the same pattern
            ' by hand.
            Dim sBase As String = Path.GetFileNameWithoutExtension(ConstLayoutFileName)
            Dim sExt As String = Path.GetExtension(ConstLayoutFileName)
            Return String.Format("{0}_{1}{2}", sBase, sKey, sExt)
        End Get
    End Property


    ''' <summary>
    ''' In-memory layout XML captured by Command_SaveWorkspaceLayoutToString and replayed by
    ''' Command_LoadWorkspaceLayoutFromString. It is Nothing until the first capture.
    ''' </summary>
    Dim current_layout As String


    ''' <summary>
    ''' Supplies DirAppData, LayoutContextKey and the shared IsBusy flag. It stays Nothing when the
    ''' protected parameterless constructor is used, and most members below dereference it without a
    ''' check.
    ''' </summary>
    Private ReadOnly mParent As ILayoutViewModelParent = Nothing

    ''' <summary>
    ''' Filled by CanCommand_OpenLayoutFile and read by the Command_OpenLayoutFile action. The
    ''' action therefore relies on the can-execute check having run first.
    ''' </summary>
    Private FILayoutFile As FileInfo = Nothing

    Sub New(parent As ILayoutViewModelParent)
        Me.mParent = parent
    End Sub

    ' Parameterloser Konstruktor, da der eigentliche Konstruktor
    ' einen ILayoutViewModelParent erwartet.
    Protected Sub New()
        ' intentionally empty
    End Sub

    Private _Command_ResetLayout As System.Windows.Input.ICommand = Nothing
    ''' <summary>
    ''' Lazily created on first access, so every later binding gets the same command instance.
    ''' </summary>
    Public ReadOnly Property Command_ResetLayout As System.Windows.Input.ICommand
        Get
            If Me._Command_ResetLayout Is Nothing Then

                Me._Command_ResetLayout = New RelayCommand(Of Object)(
                    Sub(p)

                        Dim sMessageHeader As String =
                            String.Format("{0} - {1}",
                                      ConstClassName,
                                      NameOf(Command_ResetLayout))

                        Try
                            ' Raising IsBusy makes every busy-gated can-execute check return False
                            ' for the duration.
                            mParent.IsBusy = True

                            ' Files sofort loeschen (damit kein Dock-Event mehr einen
                            ' savePanelLocation N*/N* schreiben kann)
                            DeleteLayoutFilesNow(sMessageHeader)

                            ' A null DirAppData is coalesced to an empty string, so the path falls
                            ' back to the bare file name instead of making Path.Combine throw.
                            Dim sLayoutFile As String = System.IO.Path.Combine(If(mParent.DirAppData, String.Empty), EffectiveLayoutFileName)
                            ' The recipient gets the path of the effective layout file; the
                            ' message is delivered synchronously before Send returns.
                            WeakReferenceMessenger.Default.Send(New LayoutResetMessage(sLayoutFile))

                        Catch ex As Exception
                            System.Windows.MessageBox.Show(ex.Message, sMessageHeader, MessageBoxButton.OK, MessageBoxImage.Warning)

                        Finally
                            ' Runs on success, on failure and after the warning box, so the busy
                            ' state never sticks.
                            mParent.IsBusy = False
                        End Try

                    End Sub,
                    Function(p) As Boolean
                        Return CanCommand_ResetLayout
                    End Function)

            End If
            Return Me._Command_ResetLayout
        End Get
    End Property

    ''' <summary>
    ''' The only condition is that the parent is not busy.
    ''' </summary>
    Private ReadOnly Property CanCommand_ResetLayout As Boolean
        Get
            If mParent.IsBusy Then
                Return False
            Else
                Return True
            End If
        End Get
    End Property

    Private _Command_SimulateFreshInstall As System.Windows.Input.ICommand = Nothing
    ''' <summary>
    ''' Asks for confirmation, collects the layout, expander and property grid files, then restarts
    ''' through the external starter, which deletes them. Settings are left untouched.
    ''' </summary>
    Public ReadOnly Property Command_SimulateFreshInstall As System.Windows.Input.ICommand
        Get
            If Me._Command_SimulateFreshInstall Is Nothing Then
                Me._Command_SimulateFreshInstall = New RelayCommand(Of Object)(
                    Sub(p)

                        Dim sMessageHeader As String =
                            String.Format("{0} - {1}",
                                      ConstClassName,
                                      NameOf(Command_SimulateFreshInstall))

                        Try
                            mParent.IsBusy = True

                            Dim r = System.Windows.MessageBox.Show(
                                "Alle Layout- und PropertyGrid-Kategoriedateien werden geloescht und die Anwendung wird neu gestartet." &
                                Environment.NewLine & "(My.Settings bleiben erhalten.)" & Environment.NewLine & Environment.NewLine & "Fortfahren?",
                                sMessageHeader,
                                MessageBoxButton.OKCancel,
                                MessageBoxImage.Question)
                            ' Cancelling returns from inside the Try, so the Finally still clears
                            ' IsBusy.
                            If r <> MessageBoxResult.OK Then
                                Return
                            End If

                            ' Pfadliste VOR dem Loeschen erfassen (spaeter dem Starter
                            ' per Parameter -delete uebergeben; der Starter liest die
                            ' Liste selbst aus *bevor* er die Anwendung neu startet).
                            Dim lFilesForStarter As List(Of String) = CollectFilesToDelete(sMessageHeader)

                            ' Kein Vorab-Loeschen -
                            ' der externe Starter loescht die Dateien ohne Rennen selbst.
                            RestartApplicationViaStarter(sMessageHeader, lFilesForStarter)

                        Catch ex As Exception
                            System.Windows.MessageBox.Show(ex.Message, sMessageHeader, MessageBoxButton.OK, MessageBoxImage.Warning)

                        Finally
                            ' Also runs after Shutdown has been requested, since Shutdown does not
                            ' end this method.
                            mParent.IsBusy = False
                        End Try

                    End Sub,
                    Function(p) As Boolean
                        Return CanCommand_SimulateFreshInstall
                    End Function)

            End If
            Return Me._Command_SimulateFreshInstall
        End Get
    End Property

    ''' <summary>
    ''' Same busy-only gate as the other commands.
    ''' </summary>
    Private ReadOnly Property CanCommand_SimulateFreshInstall As Boolean
        Get
            If mParent.IsBusy Then
                Return False
            Else
                Return True
            End If
        End Get
    End Property

    ''' <summary>
    ''' Loescht alle Layoutdateien <b>sofort</b>, bevor irgendein
    ''' Neustart-Prozess anlaeuft oder eine Dock-Operation feuern kann.
    ''' </summary>
    Private Sub DeleteLayoutFilesNow(sMessageHeader As String)
        ' No folder configured or no folder on disk means there is nothing to delete; this is not
        ' an error.
        If String.IsNullOrEmpty(mParent.DirAppData) OrElse Not System.IO.Directory.Exists(mParent.DirAppData) Then
            Return
        End If

        ' Layout- und Layout_<env>-Dateien  -> AvalonDockLayout*.config
        Dim sBase As String = Path.GetFileNameWithoutExtension(ConstLayoutFileName)   ' z. B. "AvalonDockLayout"
        Dim sExt As String = Path.GetExtension(ConstLayoutFileName)                  ' z. B. ".config"
        ' Produces "AvalonDockLayout*.config", which matches both the default file and every
        ' per-context file "AvalonDockLayout_<key>.config".
        Dim sLayoutPattern As String = String.Format("{0}*{1}", sBase, sExt)
        For Each sFile As String In System.IO.Directory.GetFiles(mParent.DirAppData, sLayoutPattern)
            ' A file that cannot be deleted, for example because it is locked, is traced and
            ' skipped, so the remaining files are still processed.
            Try
                Trace.WriteLine(String.Format("[#2500] {0} - delete layout '{1}'", sMessageHeader, sFile))
                System.IO.File.Delete(sFile)
            Catch ex As Exception
                Trace.WriteLine(String.Format("[#2500] {0} - delete failed for '{1}': {2}", sMessageHeader, sFile, ex.Message))
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Ermittelt alle Dateien, die beim Simulate-Fresh-Install geloescht werden
    ''' sollen. Die Liste wird dem externen Starter per Parameter
    ''' <c>-delete({pfad1,pfad2,...})</c> uebergeben.
    ''' </summary>
    Private Function CollectFilesToDelete(sMessageHeader As String) As List(Of String)
        ' Only enumerates; nothing is deleted here, so the files still exist when the starter
        ' receives the list.
        Dim lFiles As New List(Of String)

        ' The DirAppData patterns are skipped silently when the folder is absent, but the property
        ' grid folder below is still scanned.
        If Not String.IsNullOrEmpty(mParent.DirAppData) AndAlso System.IO.Directory.Exists(mParent.DirAppData) Then
            Dim sBase As String = Path.GetFileNameWithoutExtension(ConstLayoutFileName)
            Dim sExt As String = Path.GetExtension(ConstLayoutFileName)

            ' The layout files of all contexts plus the "ExpanderStore_*.xml" files stored in the
            ' same folder.
            Dim lPatterns As New List(Of String) From {
                String.Format("{0}*{1}", sBase, sExt),
                "ExpanderStore_*.xml"
            }

            For Each sPattern As String In lPatterns
                For Each file As String In System.IO.Directory.GetFiles(mParent.DirAppData, sPattern)
                    Trace.WriteLine(String.Format("[#2500] {0} - schedule delete '{1}'", sMessageHeader, file))
                    lFiles.Add(file)
                Next
            Next
        End If

        ' SimplePropertyGrid-Persistenzdateien: %LOCALAPPDATA%\Common.WpfCustomControlLib\SimplePropertyGrid\*.txt
        Try
            ' The property grid folder sits under the user's local application data, independent
            ' of DirAppData.
            Dim sPropertyGridDir As String =
                System.IO.Path.Combine(
                    System.Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData),
                    "Common.WpfCustomControlLib",
                    "SimplePropertyGrid")
            If System.IO.Directory.Exists(sPropertyGridDir) Then
                For Each file As String In System.IO.Directory.GetFiles(sPropertyGridDir, "*.txt")
                    Trace.WriteLine(String.Format("[#2500] {0} - schedule delete '{1}'", sMessageHeader, file))
                    lFiles.Add(file)
                Next
            Else
                Trace.WriteLine(String.Format("[#2500] {0} - SimplePropertyGrid persistence dir not found: '{1}'", sMessageHeader, sPropertyGridDir))
            End If
        Catch ex As Exception
            Trace.WriteLine(String.Format("[#2500] {0} - SimplePropertyGrid persistence enumeration failed: {1}", sMessageHeader, ex.Message))
        End Try

        ' The list may be empty. The starter then receives no -delete argument at all.
        Return lFiles
    End Function

    ''' <summary>
    ''' Startet die Anwendung ueber das Tool <c>Common.ApplicationRestartWPF.exe</c>
    ''' neu und beendet den aktuellen Prozess.
    ''' </summary>
    Private Sub RestartApplicationViaStarter(sMessageHeader As String, filesToDelete As List(Of String))
        ' Every failure below ends in a trace line and a warning box; nothing propagates to the
        ' calling command.
        Try
            ' AssemblyLocation ermitteln.
            Dim asm As System.Reflection.Assembly = System.Windows.Application.ResourceAssembly
            If asm Is Nothing OrElse String.IsNullOrEmpty(asm.Location) Then
                Trace.WriteLine(String.Format("[#2500] {0} - ResourceAssembly/Location nicht verfuegbar -> Neustart NICHT moeglich", sMessageHeader))
                System.Windows.MessageBox.Show("Neustart nicht moeglich: Anwendungspfad konnte nicht ermittelt werden.", sMessageHeader, MessageBoxButton.OK, MessageBoxImage.Warning)
                Return
            End If
            Dim fi As New FileInfo(asm.Location)
            ' Swaps the assembly's extension for ".exe" in the same folder, so a location of
            ' "App.dll" maps to "App.exe" beside it.
            Dim sExePath As String = System.IO.Path.Combine(fi.DirectoryName, System.IO.Path.GetFileNameWithoutExtension(fi.Name) & ".exe")

            ' If no such executable exists, the path of the running process's main module is tried
            ' instead. Errors from that lookup are ignored and the final existence check decides.
            If Not System.IO.File.Exists(sExePath) Then
                ' Fallback: aktuellen Prozesspfad verwenden
                Try
                    Dim pm As ProcessModule = Process.GetCurrentProcess().MainModule
                    If pm IsNot Nothing AndAlso System.IO.File.Exists(pm.FileName) Then
                        sExePath = pm.FileName
                    End If
                Catch
                End Try
            End If

            Trace.WriteLine(String.Format("[#2500] {0} sExePath: {1}", sMessageHeader, sExePath))

            ' Checked again because the fallback may also have failed to find a file.
            If Not System.IO.File.Exists(sExePath) Then
                System.Windows.MessageBox.Show(
                    String.Format("Neustart nicht moeglich: ausfuehrbare Datei nicht gefunden ({0}).", sExePath),
                    sMessageHeader, MessageBoxButton.OK, MessageBoxImage.Warning)
                Return
            End If

            ' The starter must sit in the same folder as the application assembly.
            Dim sAppStarter As String = fi.DirectoryName & System.IO.Path.DirectorySeparatorChar & "Common.ApplicationRestartWPF.exe"

            Trace.WriteLine(String.Format("[#2500] {0} sAppStarter: {1}", sMessageHeader, sAppStarter))

            If New FileInfo(sAppStarter).Exists = False Then
                Trace.WriteLine(String.Format("[#2500] {0} - Starter nicht gefunden: {1}", sMessageHeader, sAppStarter))
                System.Windows.MessageBox.Show(String.Format("Neustart nicht moeglich: '{0}' nicht gefunden.", sAppStarter), sMessageHeader, MessageBoxButton.OK, MessageBoxImage.Warning)
                Return
            End If

            ' --- Argumente fuer Common.ApplicationRestartWPF.exe ---
            '   args[0] = Pfad zur Anwendung (filePath)
            '   args[1] = Wartezeit in ms vor dem Start (waitMs, optional)
            '   args[2...] = optional: -delete({pfad1,pfad2,...})
            '                Kommaliste absoluter Dateipfade, die der Starter
            '                *vor* dem Start der Anwendung loescht.
            Dim args As List(Of String) = New List(Of String) From {sExePath, "3000"}

            ' Logs each scheduled path and whether it exists now, for diagnosing what the starter
            ' is asked to delete.
            Trace.WriteLine(String.Format("[#2500] {0} filesToDelete count: {1}", sMessageHeader, If(filesToDelete Is Nothing, 0, filesToDelete.Count)))
            If filesToDelete IsNot Nothing Then
                For Each sPath As String In filesToDelete
                    Trace.WriteLine(String.Format("[#2500] {0}   -> {1} (Exists={2})", sMessageHeader, sPath, System.IO.File.Exists(sPath)))
                Next
            End If

            ' The braces are doubled in the format string to emit literal braces. Files "a.config"
            ' and "b.xml" become "-delete({a.config,b.xml})".
            If filesToDelete IsNot Nothing AndAlso filesToDelete.Count > 0 Then
                Dim sList As String = String.Join(",", filesToDelete)
                args.Add(String.Format("-delete({{{0}}})", sList))
            End If

            ' Jedes Argument, das Leerzeichen enthaelt, in Anfuehrungszeichen
            ' einschliessen, sonst zerlegt ProcessStartInfo.Arguments es
            ' in mehrere argv-Eintraege des Starters.
            Dim lQuoted As New List(Of String)
            ' Arguments are joined with spaces into one command line, so any argument containing a
            ' space is wrapped in quotes. A path such as "My App\App.exe" is passed as "\"My
            ' App\App.exe\"", followed by 3000.
            For Each sArg As String In args
                If sArg.Contains(" "c) Then
                    lQuoted.Add(String.Format("""{0}""", sArg))
                Else
                    lQuoted.Add(sArg)
                End If
            Next

            ' Kein Vorab-Loeschen - der externe Starter uebernimmt das selbst.
            Dim p As New Process
            ' Shell execution is used and the starter's window is requested hidden; its working
            ' directory is the application folder.
            Dim startInfo As New ProcessStartInfo With {
                .FileName = sAppStarter,
                .Arguments = String.Join(" ", lQuoted),
                .WorkingDirectory = fi.DirectoryName,
                .UseShellExecute = True,
                .WindowStyle = ProcessWindowStyle.Hidden
            }
            Trace.WriteLine(String.Format("[#2500] {0} startInfo.Arguments: {1}", sMessageHeader, startInfo.Arguments))
            p.StartInfo = startInfo
            ' Once the starter has launched, the current application is asked to shut down. The
            ' starter waits the given milliseconds before relaunching and deleting.
            p.Start()

            ' Aktuelle Anwendung beenden.
            System.Windows.Application.Current?.Shutdown()

        Catch ex As Exception
            ' The full exception goes to the trace; the user sees only its message.
            Trace.WriteLine(String.Format("[#2500] {0} - Restart fehlgeschlagen: {1}", sMessageHeader, ex))
            System.Windows.MessageBox.Show(String.Format("Neustart fehlgeschlagen: {0}", ex.Message), sMessageHeader, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub


    '================================================================================================

    Private _Command_SaveAsWorkspaceLayoutToFile As System.Windows.Input.ICommand = Nothing
    ''' <summary>
    ''' Prompts for a target file, fetches the current layout XML from the view through the
    ''' messenger, and writes it there.
    ''' </summary>
    Public ReadOnly Property Command_SaveAsWorkspaceLayoutToFile As System.Windows.Input.ICommand
        Get
            If Me._Command_SaveAsWorkspaceLayoutToFile Is Nothing Then
                Me._Command_SaveAsWorkspaceLayoutToFile = New RelayCommand(Of Object)(
                    Sub(p)

                        Dim sMessageHeader As String =
                            String.Format("{0} - {1}",
                                         ConstClassName,
                                         NameOf(Command_SaveAsWorkspaceLayoutToFile))

                        Try
                            mParent.IsBusy = True

                            Dim fd As New Microsoft.Win32.SaveFileDialog
                            ' The DirectoryInfo constructor throws for a null or empty DirAppData.
                            ' The Catch below turns that into a warning box.
                            Dim di As New System.IO.DirectoryInfo(mParent.DirAppData)
                            If (Not (di Is Nothing) AndAlso di.Exists) Then
                                fd.InitialDirectory = di.FullName
                            End If
                            fd.Title = "Save Layout"
                            fd.AddExtension = True
                            fd.CheckPathExists = True
                            fd.DefaultExt = "*.config"
                            fd.Filter = "Layout files|*.config|All Files|*.*"
                            ' ShowDialog returns a nullable Boolean, so only an explicit True
                            ' counts as confirmation; Cancel gives False or Nothing.
                            Dim bResult = fd.ShowDialog

                            If (bResult = True) Then

                                Dim xmlLayoutString As String = String.Empty
                                ' The message starts out empty. Because Send is synchronous,
                                ' LayoutXmlString is read after all registered recipients have
                                ' handled it.
                                Dim msg As New GetXmlLayoutStringMessage(xmlLayoutString)
                                WeakReferenceMessenger.Default.Send(msg)

                                ' If no layout text came back as Nothing, nothing is written; an
                                ' empty string is written as an empty file.
                                SaveDockingManagerLayout(msg.LayoutXmlString, fd.FileName)

                                If Debugger.IsAttached Then Debugger.Break()

                            End If ' fd.ShowDialog

                            fd = Nothing

                        Catch ex As Exception
                            System.Windows.MessageBox.Show(ex.Message, sMessageHeader, MessageBoxButton.OK, MessageBoxImage.Warning)

                        Finally
                            ' IsBusy is cleared whether or not the dialog was confirmed.
                            mParent.IsBusy = False
                        End Try

                    End Sub,
                    Function(p) As Boolean
                        Return Can_SaveAsWorkspaceLayoutToFile
                    End Function)

            End If
            Return Me._Command_SaveAsWorkspaceLayoutToFile
        End Get
    End Property

    Private ReadOnly Property Can_SaveAsWorkspaceLayoutToFile As Boolean
        Get
            If mParent.IsBusy Then
                Return False
            Else
                Return True
            End If
        End Get
    End Property

    Private _Command_OpenWorkspaceLayoutFromFile As System.Windows.Input.ICommand = Nothing
    ''' <summary>
    ''' Unlike the save commands there is no Finally. IsBusy is cleared explicitly on cancel and on
    ''' error, while after a successful choice LoadDockingManagerLayout owns the flag.
    ''' </summary>
    Public ReadOnly Property Command_OpenWorkspaceLayoutFromFile As System.Windows.Input.ICommand
        Get
            If Me._Command_OpenWorkspaceLayoutFromFile Is Nothing Then
                Me._Command_OpenWorkspaceLayoutFromFile = New RelayCommand(Of Object)(
                    Sub(p)

                        Dim sMessageHeader As String =
                            String.Format("{0} - {1}",
                                          ConstClassName,
                                          NameOf(Command_OpenWorkspaceLayoutFromFile))

                        Try
                            mParent.IsBusy = True

                            Dim fd As New Microsoft.Win32.OpenFileDialog
                            Dim di As New System.IO.DirectoryInfo(mParent.DirAppData)
                            If (Not (di Is Nothing) AndAlso di.Exists) Then
                                fd.InitialDirectory = di.FullName
                            End If

                            fd.CheckFileExists = True
                            fd.CheckPathExists = True
                            fd.DefaultExt = "*.config"
                            fd.Filter = "Layout files|*.config|All Files|*.*"
                            fd.Title = "Load Layout file"
                            fd.FilterIndex = 1
                            fd.DereferenceLinks = True
                            ' The dialog does not restore the process's current directory
                            ' afterwards.
                            fd.RestoreDirectory = False ' reset last used folder
                            fd.ShowReadOnly = False
                            fd.ValidateNames = True
                            Dim bResult = fd.ShowDialog

                            If (bResult = True) Then

                                ' IsBusy stays True here. LoadDockingManagerLayout clears it in
                                ' its continuation once the file has been read.
                                Me.LoadDockingManagerLayout(fd.FileName)

                            Else
                                ' Cancel path: nothing is loaded, so the flag is released at once.
                                mParent.IsBusy = False
                            End If ' fd.ShowDialog

                            fd = Nothing

                        Catch ex As Exception
                            ' The flag must be released here because there is no Finally block.
                            mParent.IsBusy = False
                            System.Windows.MessageBox.Show(ex.Message, sMessageHeader, MessageBoxButton.OK, MessageBoxImage.Warning)
                        End Try

                    End Sub,
                    Function(p) As Boolean
                        Return CanCommand_OpenWorkspaceLayoutFromFile
                    End Function)

            End If
            Return Me._Command_OpenWorkspaceLayoutFromFile
        End Get
    End Property

    Private ReadOnly Property CanCommand_OpenWorkspaceLayoutFromFile As Boolean
        Get
            If mParent.IsBusy Then
                Return False
            Else
                Return True
            End If
        End Get
    End Property

    Private _Command_SaveWorkspaceLayoutToString As System.Windows.Input.ICommand = Nothing
    ''' <summary>
    ''' Captures the current layout into current_layout only; nothing is written to disk.
    ''' </summary>
    Public ReadOnly Property Command_SaveWorkspaceLayoutToString As System.Windows.Input.ICommand
        Get
            If Me._Command_SaveWorkspaceLayoutToString Is Nothing Then
                Me._Command_SaveWorkspaceLayoutToString = New RelayCommand(Of Object)(
                     Sub(p)

                         Try
                             mParent.IsBusy = True

                             ' Save current Docking Layout to String
                             Dim xmlLayoutString As String = String.Empty
                             Dim msg As New GetXmlLayoutStringMessage(xmlLayoutString)
                             ' Send is synchronous, so the XML is available in the message as soon
                             ' as it returns.
                             WeakReferenceMessenger.Default.Send(msg)

                             ' A later capture overwrites the earlier one; only one snapshot is
                             ' kept.
                             current_layout = msg.LayoutXmlString
                         Catch ex As Exception

                             ' Rethrown to the command's caller after the Finally clears IsBusy;
                             ' no message box is shown for this command.
                             Throw

                         Finally
                             mParent.IsBusy = False
                         End Try

                     End Sub,
                     Function(p) As Boolean
                         Return CanCommand_SaveWorkspaceLayoutToString
                     End Function)

            End If
            Return Me._Command_SaveWorkspaceLayoutToString
        End Get
    End Property

    Private ReadOnly Property CanCommand_SaveWorkspaceLayoutToString As Boolean
        Get
            If mParent.IsBusy Then
                Return False
            Else
                Return True
            End If
        End Get
    End Property

    Private _Command_LoadWorkspaceLayoutFromString As RelayCommand(Of Object) = Nothing
    ''' <summary>
    ''' Replays the snapshot taken by Command_SaveWorkspaceLayoutToString.
    ''' </summary>
    Public ReadOnly Property Command_LoadWorkspaceLayoutFromString As RelayCommand(Of Object)
        Get
            If Me._Command_LoadWorkspaceLayoutFromString Is Nothing Then
                Me._Command_LoadWorkspaceLayoutFromString = New RelayCommand(Of Object)(
                     Sub(p)

                         Try
                             mParent.IsBusy = True

                             ' The empty file name marks the XML as coming from memory rather than
                             ' from a file.
                             Dim msgLoad As New LayoutLoadMessage(current_layout, String.Empty)

                             WeakReferenceMessenger.Default.Send(msgLoad)

                             If Debugger.IsAttached Then Debugger.Break()
                         Catch ex As Exception

                             Throw

                         Finally
                             ' The message has been handled synchronously by now, so clearing the
                             ' flag here follows the load.
                             mParent.IsBusy = False
                         End Try

                     End Sub,
                     Function(p) As Boolean
                         Return CanCommand_LoadWorkspaceLayoutFromString
                     End Function)

            End If
            Return Me._Command_LoadWorkspaceLayoutFromString
        End Get
    End Property

    ''' <summary>
    ''' Disabled until a snapshot exists. An empty capture counts as no snapshot, as does Nothing.
    ''' </summary>
    Private ReadOnly Property CanCommand_LoadWorkspaceLayoutFromString As Boolean
        Get
            If String.IsNullOrEmpty(current_layout) Then
                Return False
            ElseIf mParent.IsBusy Then
                Return False
            Else
                Return True
            End If
        End Get
    End Property

    '================================================================================================

    Private _SaveLayoutCommand As ICommand = Nothing
    ''' <summary>
    ''' The command parameter is expected to be the layout XML string. It is written to the
    ''' effective layout file for the current context, so each context keeps its own file.
    ''' </summary>
    Public ReadOnly Property SaveLayoutCommand As ICommand
        Get
            If _SaveLayoutCommand Is Nothing Then
                _SaveLayoutCommand = New RelayCommand(Of Object)(
                    Sub(_xmlLayoutString)

                        ' Any non-string parameter casts to Nothing and results in no write.
                        Dim sLayoutString As System.String = TryCast(_xmlLayoutString, String)
                        If Not Object.Equals(sLayoutString, Nothing) Then
                            Dim layoutFile = System.IO.Path.Combine(mParent.DirAppData, EffectiveLayoutFileName)
                            SaveDockingManagerLayout(sLayoutString, layoutFile)
                        End If
                    End Sub)
            End If
            Return _SaveLayoutCommand
        End Get
    End Property

    Private _LoadLayoutCommand As ICommand = Nothing
    ''' <summary>
    ''' The parameter only has to be a DockingManager; the manager itself is not used, because the
    ''' load goes through LayoutLoadMessage. This command does not set IsBusy itself;
    ''' LoadDockingManagerLayout does.
    ''' </summary>
    Public ReadOnly Property LoadLayoutCommand As ICommand
        Get
            If _LoadLayoutCommand Is Nothing Then
                _LoadLayoutCommand = New RelayCommand(Of Object)(
                    Sub(_docManager)

                        Dim sMessageHeader As String =
                            String.Format("{0} - {1}",
                                          ConstClassName,
                                          NameOf(LoadLayoutCommand))

                        Try
                            Trace.WriteLine(sMessageHeader)

                            ' Any other parameter, Nothing included, ends the command silently.
                            If (TypeOf _docManager Is DockingManager) = False Then
                                Return
                            End If

                            ' A null DirAppData makes Path.Combine throw, which the Catch reports
                            ' as a warning.
                            Dim fiLayoutFile As New FileInfo(System.IO.Path.Combine(mParent.DirAppData, EffectiveLayoutFileName))

                            ' A missing file is the normal first-run case and is only traced; the
                            ' current layout stays as it is.
                            If fiLayoutFile.Exists = False Then
                                Trace.WriteLine(String.Format("{0} The layout file - {1} - doesn't exist", sMessageHeader, fiLayoutFile.FullName))
                                Return
                            End If

                            LoadDockingManagerLayout(fiLayoutFile.FullName)

                        Catch ex As Exception
                            ' Releases the flag in case LoadDockingManagerLayout set it before
                            ' failing.
                            mParent.IsBusy = False
                            System.Windows.MessageBox.Show(ex.Message, sMessageHeader, MessageBoxButton.OK, MessageBoxImage.Warning)
                        End Try

                    End Sub)
            End If
            Return _LoadLayoutCommand
        End Get
    End Property

    Private _Command_OpenLayoutFile As System.Windows.Input.ICommand = Nothing
    ''' <summary>
    ''' Opens the layout file with the program the shell associates with its extension.
    ''' </summary>
    Public ReadOnly Property Command_OpenLayoutFile As System.Windows.Input.ICommand
        Get
            If Me._Command_OpenLayoutFile Is Nothing Then
                Me._Command_OpenLayoutFile = New RelayCommand(Of Object)(
                     Sub(_obj)

                         ' Uses the FileInfo cached by the can-execute check, which refreshes it
                         ' on every evaluation.
                         Dim si As New ProcessStartInfo With {
                             .ErrorDialog = True,
                             .FileName = FILayoutFile.FullName,
                             .UseShellExecute = True
                         }
                         ' ErrorDialog makes the shell show its own error dialog if the file
                         ' cannot be opened.
                         Process.Start(si)

                     End Sub,
                     Function(p) As Boolean
                         Return CanCommand_OpenLayoutFile
                     End Function)

            End If
            Return Me._Command_OpenLayoutFile
        End Get
    End Property

    ''' <summary>
    ''' Rebuilds FILayoutFile on every evaluation, so the path always follows the current context
    ''' key. It returns True only when the file exists.
    ''' </summary>
    Private ReadOnly Property CanCommand_OpenLayoutFile As Boolean
        Get
            If Not String.IsNullOrEmpty(EffectiveLayoutFileName) Then
                FILayoutFile = New FileInfo(System.IO.Path.Combine(mParent.DirAppData, EffectiveLayoutFileName))
                If FILayoutFile Is Nothing Then
                    Return False
                End If
                If FILayoutFile.Exists Then
                    Return True
                End If
            End If
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Cached by CanCommand_OpenLayoutFolder and read by the Command_OpenLayoutFolder action.
    ''' </summary>
    Dim DI As DirectoryInfo = Nothing
    Private _Command_OpenLayoutFolder As System.Windows.Input.ICommand = Nothing
    Public ReadOnly Property Command_OpenLayoutFolder As System.Windows.Input.ICommand
        Get
            If Me._Command_OpenLayoutFolder Is Nothing Then
                Me._Command_OpenLayoutFolder = New RelayCommand(Of Object)(
                     Sub(_obj)

                         ' The shell opens a directory path as a folder window; the path comes
                         ' from the DI field set by the can-execute check.
                         Dim si As New ProcessStartInfo With {
                             .ErrorDialog = True,
                             .FileName = DI.FullName,
                             .UseShellExecute = True
                         }
                         Process.Start(si)

                     End Sub,
                     Function(p) As Boolean
                         Return CanCommand_OpenLayoutFolder
                     End Function)

            End If
            Return Me._Command_OpenLayoutFolder
        End Get
    End Property

    ''' <summary>
    ''' Enabled only when DirAppData is set and the folder exists. Each evaluation also refreshes DI
    ''' for the action.
    ''' </summary>
    Private ReadOnly Property CanCommand_OpenLayoutFolder As Boolean
        Get
            If Not String.IsNullOrEmpty(mParent.DirAppData) Then
                DI = New DirectoryInfo(mParent.DirAppData)
                If DI Is Nothing Then
                    Return False
                End If
                If DI.Exists Then
                    Return True
                End If
            End If
            Return False
        End Get
    End Property


    ''' <summary>
    ''' Load Docking Layout from XML file (AvalonDockLayout.config)
    ''' </summary>
    ''' <param name="_layoutFileName"></param>
    Public Sub LoadDockingManagerLayout(_layoutFileName As String)

        ' Reads the file on a thread-pool task and then posts the XML to the UI dispatcher, where
        ' SendLayoutLoadMessage hands it to the view. The method returns before the layout has
        ' been applied.
        Dim sMessageHeader As String =
            String.Format("{0} - {1}",
                          ConstClassName,
                          NameOf(LoadDockingManagerLayout))
        Try
            Trace.WriteLine(sMessageHeader)

            ' Cleared only in the continuation, so the busy state lasts at least until the file
            ' has been read.
            mParent.IsBusy = True


            Dim sXmlLayoutString As String = String.Empty

            ' The Nothing passed after the delegate is the unused state object.
            Dim t = Task.Factory.StartNew(
                Function(ByVal stateObj) As System.String

                    Dim xmlFileContent As String = String.Empty
                    sMessageHeader = "ConstClassName - Task.Factory.StartNew(Function(stateObj)...)"
                    Try

                        Trace.WriteLine(sMessageHeader)

                        ' Read-only access with FileShare.Read lets other readers keep the file
                        ' open while it loads.
                        Using stream As New FileStream(_layoutFileName, FileMode.Open, FileAccess.Read, FileShare.Read)
                            ' The system default encoding serves as the fallback for AvalonEdit's
                            ' FileReader when it detects no other encoding.
                            Using reader As IO.StreamReader = ICSharpCode.AvalonEdit.Utils.FileReader.OpenStream(stream, System.Text.Encoding.[Default])
                                xmlFileContent = reader.ReadToEnd()
                            End Using
                        End Using

                    Catch ex As OperationCanceledException
                        System.Windows.MessageBox.Show(ex.Message, sMessageHeader, MessageBoxButton.OK, MessageBoxImage.Warning)

                        Throw

                    Catch ex As Exception
                        System.Windows.MessageBox.Show(ex.Message, sMessageHeader, MessageBoxButton.OK, MessageBoxImage.Warning)

                        ' Rethrowing faults the task, so the continuation's ant.Result raises an
                        ' AggregateException.
                        Throw

                    End Try

                    Return xmlFileContent

                End Function,
                Nothing
            )

            ' The continuation runs after the task completes, whether or not it faulted.
            t.ContinueWith(
                Sub(ant As Task(Of System.String))
                    sMessageHeader = "ConstClassName - .ContinueWith(Sub(ant)...)"
                    Try
                        Trace.WriteLine(sMessageHeader)
                        ' Result rethrows a read failure wrapped in an AggregateException, which
                        ' the Catch below wraps again.
                        Dim sLoadedXml As String = ant.Result
                        ' The layout is applied through the UI dispatcher at Background priority,
                        ' so it runs after higher-priority UI work already queued.
                        System.Windows.Application.Current.Dispatcher.BeginInvoke(
                            New Action(Sub()
                                           Me.SendLayoutLoadMessage(sLoadedXml, _layoutFileName)
                                       End Sub),
                            System.Windows.Threading.DispatcherPriority.Background)

                    Catch ex As AggregateException
                        Throw New System.Exception("One or more errors have occured during load layout processing.", ex)

                    Finally
                        ' Clears the flag whether or not reading succeeded, possibly before the
                        ' posted load has run.
                        mParent.IsBusy = False
                    End Try

                End Sub
            )

        Catch ex As Exception
            ' Only synchronous failures, such as starting the task, reach this point; errors
            ' inside the task or continuation do not.
            Throw

        End Try

    End Sub

    '====================================

    Private Shared Sub SaveDockingManagerLayout(xmlLayout As String, fileName As String)
        ' Only Nothing is skipped. An empty string still creates or truncates the file, and an
        ' existing file is overwritten.
        If Not Object.Equals(xmlLayout, Nothing) Then
            System.IO.File.WriteAllText(fileName, xmlLayout)
        End If
    End Sub

    ''' <summary>
    ''' Wechselt zwischen zwei Layout-Kontexten (oder in einen Standard-Zustand ohne
    ''' Kontext). Schreibt vor dem Wechsel den aktuellen Workspace-State (!) in die
    ''' Datei des alten Kontextes (sofern vorhanden) und laedt dann die Layout-Datei des neuen
    ''' Kontextes (sofern vorhanden).
    ''' </summary>
    ''' <remarks>
    ''' Es wird bewusst keine Sichtbarkeits-Policy hier festgelegt
    ''' (Sichtbarkeit wird vom Aufrufer per Property-Setter gesteuert).
    ''' </remarks>
    ''' <param name="oldContextKey">Verlassener Kontext (typischerweise: alter mParent.LayoutContextKey).</param>
    ''' <param name="newContextKey">Neuer Kontext (typischerweise: soeben gesetzter mParent.LayoutContextKey).</param>
    ''' <returns>True, wenn eine Layout-Datei des neuen Kontextes geladen wurde; False sonst.</returns>
    Public Function SwitchLayoutContext(ByVal oldContextKey As String, ByVal newContextKey As String) As Boolean
        ' Returns True as soon as the new file's load has been started; the load itself completes
        ' asynchronously through LoadDockingManagerLayout.
        Dim sMessageHeader As String = String.Format("{0} - {1}", ConstClassName, NameOf(SwitchLayoutContext))
        Try
            Trace.WriteLine(String.Format(
                                "[#2500] {0} oldKey='{1}', newKey='{2}'",
                                sMessageHeader, oldContextKey, newContextKey))

            Dim sBase As String = Path.GetFileNameWithoutExtension(ConstLayoutFileName)
            Dim sExt As String = Path.GetExtension(ConstLayoutFileName)

            ' ---- 1. Alte Datei sichern (falls ein alter Kontext existiert) -------------
            If Not String.IsNullOrWhiteSpace(oldContextKey) Then
                ' The old file name is built from oldContextKey directly rather than from
                ' EffectiveLayoutFileName, which reads the parent's current key. Old key "A" saves
                ' to "AvalonDockLayout_A.config". A blank old key saves nothing.
                Try
                    Dim xmlLayoutString As String = String.Empty
                    Dim msgGet As New GetXmlLayoutStringMessage(xmlLayoutString)
                    ' Send is synchronous; an empty or missing reply means no file is written.
                    WeakReferenceMessenger.Default.Send(msgGet)
                    If Not String.IsNullOrEmpty(msgGet.LayoutXmlString) Then
                        Dim sOldFile As String = Path.Combine(
                            mParent.DirAppData,
                            String.Format("{0}_{1}{2}", sBase, oldContextKey, sExt))
                        SaveDockingManagerLayout(msgGet.LayoutXmlString, sOldFile)
                        Trace.WriteLine(String.Format(
                                            "[#2500] {0} saved old context to '{1}'",
                                            sMessageHeader, sOldFile))
                    End If
                Catch ex As Exception
                    ' A failed save is only traced, so the switch still goes on to load the new
                    ' context.
                    Trace.WriteLine(String.Format(
                                        "[#2500] {0} save-old FAILED: {1}",
                                        sMessageHeader, ex.Message))
                End Try
            End If

            ' ---- 2. Dateiname fuer den NEUEN Kontext ermitteln ------------
            ' Aufbau des Dateinamens MUSS zu EffectiveLayoutFileName passen
            ' (leerer neuer Kontext -> Standarddatei), sonst entsteht bei Stammkontext-
            ' Wechseln ein doppeltes Suffix (z. B. "..._<leer>" -> "AvalonDockLayout_.config").
            Dim sNewFileName As String = If(String.IsNullOrWhiteSpace(newContextKey),
                                            ConstLayoutFileName,
                                            String.Format("{0}_{1}{2}", sBase, newContextKey, sExt))
            ' New key "B" gives "AvalonDockLayout_B.config"; a blank new key gives the plain
            ' "AvalonDockLayout.config". A null DirAppData throws here and the method returns
            ' False.
            Dim sNewFile As String = Path.Combine(mParent.DirAppData, sNewFileName)

            ' ---- 3. Neue Layout-Datei laden (falls vorhanden) -------------------------
            If New FileInfo(sNewFile).Exists = True Then
                Trace.WriteLine(String.Format(
                                    "[#2500] {0} loading new context from '{1}'",
                                    sMessageHeader, sNewFile))
                ' IsBusy is raised inside the load and cleared once the file has been read.
                LoadDockingManagerLayout(sNewFile)
                Return True
            Else
                Trace.WriteLine(String.Format(
                                    "[#2500] {0} new layout file does not exist: '{1}' (Workspace bleibt aktuell, Sichtbarkeit wird vom Aufrufer gesetzt)",
                                    sMessageHeader, sNewFile))
                ' The current workspace stays as it is; visibility is left to the caller.
                Return False
            End If
        Catch ex As Exception
            Trace.WriteLine(String.Format(
                                "[#2500] {0} EXCEPTION: {1}",
                                sMessageHeader, ex))
            ' Any failure, including a missing DirAppData, is traced and reported as "nothing
            ' loaded".
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Wraps the XML and its source path in a LayoutLoadMessage. LoadDockingManagerLayout calls
    ''' this on the UI dispatcher, and it is public so callers can apply XML directly.
    ''' </summary>
    Public Sub SendLayoutLoadMessage(_xmlLayoutString As String, _layoutFileName As String)

        Dim sMessageHeader As String =
            String.Format("{0} - {1}",
                          ConstClassName,
                          NameOf(SendLayoutLoadMessage))

        Try
            Trace.WriteLine(sMessageHeader)

            Dim msg As New LayoutLoadMessage(_xmlLayoutString, _layoutFileName)
            ' Delivery is synchronous, so exceptions from a recipient applying the layout surface
            ' in the Catch below.
            WeakReferenceMessenger.Default.Send(msg)

        Catch ex As Exception
            ' A recipient failure is shown to the user and not rethrown, so the caller continues.
            System.Windows.MessageBox.Show(ex.Message,
                                           sMessageHeader,
                                           MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

    End Sub


End Class
