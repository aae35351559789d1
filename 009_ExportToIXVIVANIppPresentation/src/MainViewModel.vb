' Drives the export window: it works with the PCD application exposed by VM_PCDConnect, reads and
' writes the header block of the active measurement routine, and turns the routine's results into
' a CSV file. The constructor opens a timestamped trace log, parses the command line and creates
' the IXVIVANIppExport instance that the commands and helpers read from and write to. Commands are
' built lazily and talk to the views mostly through WeakReferenceMessenger messages.
' ExportToIXVIVANIppMethod runs the export on a background task, reports progress through
' OnExportProgress, writes the collected lines and closes the application after command-line runs.
Imports ExportToIXVIVANIpp.Presentation.ViewModel
Imports ExportToIXVIVANIpp.Presentation.ViewModel.MeasuredFeatures

Imports System.IO
Imports Common.PCDWrapper
Imports PCDLRN
Imports Common.Helper
Imports Common.Helper.nRelayCommand
Imports System.ComponentModel
Imports Common.EllaVel
Imports System.Globalization
Imports System.Threading
Imports Common.WpfCustomControlLib
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Data
Imports System.Windows.Input
Imports System.Collections.ObjectModel
Imports Common.PCDConnect
Imports Common.Presentation.StatusBarViewModel
Imports Common.Presentation
Imports Common.BasisKlassen
Imports CommunityToolkit.Mvvm.Messaging
Imports ExportToIXVIVANIpp.Presentation.Messages

''' <summary>
''' Besides being the main view model, it is a docking pane through Interface_AvalonPane. The
''' constructor adds it to Files as the first document, and a finished interactive export adds the
''' measured-features presenter next to it.
''' </summary>
Public Class MainViewModel
    Inherits ViewModelBase
    Implements Interface_AvalonPane


#Region "Constant"
    ''' <summary>
    ''' Prefix of the captions in this class's error boxes, so a message shows which class and
    ''' member raised it.
    ''' </summary>
    Private Const ConstClassName As String = NameOf(MainViewModel)

#End Region

    ''' <summary>
    ''' Bound to the window's Closing event: the value left in e.Cancel decides whether the window
    ''' actually closes. IsCloseApplicationSilent works as a one-shot flag. SwitchLanguage and the
    ''' end of a command-line export set it, and this handler clears it and closes without asking.
    ''' </summary>
    Protected _Command_Closing As RelayCommand(Of CancelEventArgs)
    Public ReadOnly Property Command_Closing As RelayCommand(Of CancelEventArgs)
        Get
            If _Command_Closing Is Nothing Then
                _Command_Closing = New RelayCommand(Of CancelEventArgs)(Sub(e)
                                                                            Dim _Caption As String = $"{ConstClassName} - {NameOf(Command_Closing)}"
                                                                            Try
                                                                                Dim result As MessageBoxResult
                                                                                If IsCloseApplicationSilent Then
                                                                                    IsCloseApplicationSilent = False
                                                                                    result = MessageBoxResult.Yes
                                                                                Else

                                                                                    ' The prompt is scaled with GetCurrentAppScale so it
                                                                                    ' matches the size of the scaled main window.
                                                                                    result = CustomMessageBox.Show(Localize.Message.CloseApplication, Localize.Caption.CloseApplication, MessageBoxButton.YesNo, CustomMessageBox.IconQuestion, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, GetCurrentAppScale())

                                                                                End If
                                                                                If (result = MessageBoxResult.Yes) Then
                                                                                    ' Two rounds of collect and wait: objects finalized
                                                                                    ' in the first round can release further objects
                                                                                    ' that only the second round collects. This happens
                                                                                    ' before the close is allowed.
                                                                                    GC.Collect()
                                                                                    GC.WaitForPendingFinalizers()
                                                                                    GC.Collect()
                                                                                    GC.WaitForPendingFinalizers()
                                                                                    e.Cancel = False
                                                                                Else
                                                                                    ' Answering No keeps the window open.
                                                                                    e.Cancel = True
                                                                                End If
                                                                            Catch ex As Exception
                                                                                CustomMessageBox.Show(ex.Message, _Caption, MessageBoxButton.OK, MessageBoxImage.Warning)
                                                                            End Try

                                                                        End Sub, Function() True)
            End If
            Return _Command_Closing
        End Get
    End Property

    Protected _Command_SizeChanged As RelayCommand(Of SizeChangedEventArgs)
    Public ReadOnly Property Command_SizeChanged As RelayCommand(Of SizeChangedEventArgs)
        Get
            If _Command_SizeChanged Is Nothing Then
                ' Nothing is computed here. The handler of SetMainWindowMinWidthMessage receives
                ' this view model and the raw size event args and decides what to do with them.
                _Command_SizeChanged = New RelayCommand(Of SizeChangedEventArgs)(Sub(e)
                                                                                     Dim _Caption As String = $"{ConstClassName} - {NameOf(Command_SizeChanged)}"
                                                                                     Try
                                                                                         Dim msg = New SetMainWindowMinWidthMessage(Me, e)
                                                                                         WeakReferenceMessenger.Default.Send(msg)
                                                                                     Catch ex As Exception
                                                                                         CustomMessageBox.Show(ex.Message, _Caption, MessageBoxButton.OK, MessageBoxImage.Warning)
                                                                                     End Try
                                                                                 End Sub, Function() True)
            End If
            Return _Command_SizeChanged
        End Get
    End Property

    Protected _Command_Loaded As RelayCommand
    Public ReadOnly Property Command_Loaded As RelayCommand
        Get
            If _Command_Loaded Is Nothing Then
                ' Runs once the view has loaded. It asks for the connect view and the window's min
                ' width, then reads the header so that IXVIVANIppHeaderModel is filled before any
                ' export. For a command-line run it starts the export right away.
                _Command_Loaded = New RelayCommand(Sub()
                                                       Dim _Caption As String = $"{ConstClassName} - {NameOf(Command_Loaded)}"
                                                       Try
                                                           'open PCDConnectView
                                                           Dim _PCDConnectViewMessage As PCDConnectViewMessage = New PCDConnectViewMessage(VM_MainWindow.VM_PCDConnect)
                                                           WeakReferenceMessenger.Default.Send(_PCDConnectViewMessage)
                                                           Dim msg = New GetMainWindowMinWidthMessage(Me)
                                                           WeakReferenceMessenger.Default.Send(msg)
                                                           ReadHeaderFromMeasurementRoutine()

                                                           ' The constructor clears IsSilentExport when no
                                                           ' output file came from the command line. This block
                                                           ' therefore runs only for a start such as
                                                           ' '-ExportToCSV out.csv -Silent'.
                                                           If IsSilentExport AndAlso IsOutputFileFromCommandline Then
                                                               Trace.WriteLine($"IsSilentExport AndAlso IsOutputFileFromCommandline")
                                                               ' Marks the run as a command-line export.
                                                               ' ExportToIXVIVANIppMethod then does not overwrite
                                                               ' the header values with the values of the
                                                               ' (unedited) header model.
                                                               ExportToIXVIVANIpp.IsExportFromCommandLine = True
                                                               If ExportToIXVIVANIpp.IsExportToIXVIVANIppPossible AndAlso IsOutputFileFromCommandline Then
                                                                   ' Inside this block IsSilentExport is already True,
                                                                   ' so the progress window opens before the export
                                                                   ' starts.
                                                                   If IsSilentExport = True Then
                                                                       OpenShowProgressWindow()
                                                                   End If
                                                                   ' ExportToIXVIVANIppMethod is an Async Sub, so this
                                                                   ' call returns at its first Await. The rest of the
                                                                   ' export, including closing the application,
                                                                   ' continues after the background task completes.
                                                                   Call ExportToIXVIVANIppMethod()
                                                               End If
                                                           End If
                                                       Catch ex As Exception
                                                           ' Errors here go through the messenger rather than
                                                           ' CustomMessageBox, so the registered view decides
                                                           ' how to show them.
                                                           Dim _Message As SentMessagboxMessage = New SentMessagboxMessage(ex.Message, _Caption, MessageBoxButton.OK, MessageBoxImage.Warning)
                                                           WeakReferenceMessenger.Default.Send(_Message)
                                                       End Try
                                                   End Sub, Function() True)
            End If
            Return _Command_Loaded
        End Get
    End Property

    Protected _Command_CloseApplication As RelayCommand
    Public ReadOnly Property Command_CloseApplication As RelayCommand
        Get
            If _Command_CloseApplication Is Nothing Then
                ' Sends the same "Exit" message as Command_CloseDocument. Unlike that command it
                ' is always executable and does not depend on CanClose.
                _Command_CloseApplication = New RelayCommand(Sub()
                                                                 Dim _Caption As String = $"{ConstClassName} - {NameOf(Command_CloseApplication)}"
                                                                 Try
                                                                     'pl nicht übersetzen

                                                                     Dim _Message As CloseApplicationMessage = New CloseApplicationMessage("Exit")
                                                                     WeakReferenceMessenger.Default.Send(_Message)

                                                                 Catch ex As Exception
                                                                     CustomMessageBox.Show(ex.Message, _Caption, MessageBoxButton.OK, MessageBoxImage.Warning)
                                                                 End Try
                                                             End Sub, Function() True)
            End If
            Return _Command_CloseApplication
        End Get
    End Property

    Protected _Command_WriteExternalCommand As RelayCommand
    Public ReadOnly Property Command_WriteExternalCommand As RelayCommand
        Get
            If _Command_WriteExternalCommand Is Nothing Then
                _Command_WriteExternalCommand = New RelayCommand(Sub()
                                                                     Dim _Caption As String = $"{ConstClassName} - {NameOf(Command_WriteExternalCommand)}"
                                                                     Try
                                                                         Dim IsAdd As MessageBoxResult
                                                                         ' Cancel returns before anything is inserted into
                                                                         ' the routine.
                                                                         IsAdd = CustomMessageBox.Show(Localize.Message.DoYouWantToAnAddExternalCommand, WindowTitle, MessageBoxButton.OKCancel, MessageBoxImage.Question)
                                                                         If (IsAdd = MessageBoxResult.Cancel) Then
                                                                             Exit Sub
                                                                         End If

                                                                         ' c is overwritten right away. Setting the insertion
                                                                         ' point after the last command makes the group land
                                                                         ' at the end of the routine.
                                                                         Dim c As Command = Cmds.LastCommand
                                                                         Cmds.InsertionPointAfter(Cmds.LastCommand)
                                                                         ' Group start and ENDGROUP are added as a pair
                                                                         ' first. The variable assignments and the launch
                                                                         ' command are inserted between them afterwards.
                                                                         c = Cmds.Add(752, True) 'BMWIPP_EXTERNALCOMMAND_GROUP=GROUP
                                                                         Dim BMWIPP_EXTERNALCOMMAND_GROUP_Wrapper As ClsCommandWrapper = New ClsCommandWrapper(c, Nothing)

                                                                         c = Cmds.Add(753, True)   'ENDGROUP
                                                                         Dim ENDGROUPWrapper As ClsCommandWrapper = New ClsCommandWrapper(c, Nothing)
                                                                         ' Cmds.Item in the CanExecute below looks up this
                                                                         ' ID. Once the group exists the command disables
                                                                         ' itself, so a second group is not added to the same
                                                                         ' routine.
                                                                         BMWIPP_EXTERNALCOMMAND_GROUP_Wrapper.ID = "BMWIPP_EXTERNALCOMMAND_GROUP"
                                                                         ENDGROUPWrapper.ReDraw()
                                                                         ' The cursor is placed behind the group start, and
                                                                         ' the next insertion point is the current command.
                                                                         ' The following commands therefore go inside the
                                                                         ' group instead of after ENDGROUP.
                                                                         BMWIPP_EXTERNALCOMMAND_GROUP_Wrapper.Uid.FindCommandAndPositionCursorBehindIt()
                                                                         Cmds.InsertionPointAfter(Cmds.CurrentCommand)


                                                                         ' Chr(&H22) is the double quote. The strings built
                                                                         ' below are expressions in the routine's own syntax:
                                                                         ' literal parts are wrapped in quotes and joined to
                                                                         ' routine variables with +.
                                                                         Dim sQuot As String = Chr(&H22)
                                                                         ' Folder and name are taken now from
                                                                         ' FIOutputFileIXVIVANIpp and written into the
                                                                         ' routine as text. The inserted commands keep
                                                                         ' pointing to the current output folder even if the
                                                                         ' user later chooses another file.
                                                                         Dim sTmp As String = $"{sQuot}{ExportToIXVIVANIpp.FIOutputFileIXVIVANIpp.Directory}{sQuot}"
                                                                         Dim sDestFolder As String = $"{sTmp} + §BACKSLASH"

                                                                         Dim p As Process = Process.GetCurrentProcess()
                                                                         Dim sFileNameWithoutExt As String = Path.GetFileNameWithoutExtension(ExportToIXVIVANIpp.FIOutputFileIXVIVANIpp.Name)
                                                                         ' DATE and TIME are not filled in here. The routine
                                                                         ' evaluates SYSTEMDATE and SYSTEMTIME with the
                                                                         ' formats yyMMdd and HHmmss, so the time stamp
                                                                         ' belongs to the moment the routine runs.
                                                                         Dim sDateTimeFil As String = $"SYSTEMDATE({sQuot}yyMMdd{sQuot})"
                                                                         Dim sTimeFil As String = $"SYSTEMTIME({sQuot}HHmmss{sQuot})"
                                                                         ' The launch target is the path of the running
                                                                         ' executable. The routine therefore calls the same
                                                                         ' program that inserted these commands.
                                                                         Dim sPath As String = $"{sQuot}{Process.GetCurrentProcess().MainModule.FileName}{sQuot}"
                                                                         ' Same argument names the constructor looks for:
                                                                         ' '-ExportToCSV' followed by the file name, then
                                                                         ' '-Silent'. FULLFILENAME carries its own quotes, so
                                                                         ' a path with spaces stays one argument.
                                                                         Dim sCmd As String = $"EXECUTABLE + §SPACER + {sQuot}-ExportToCSV{sQuot} + §SPACER + FULLFILENAME + §SPACER + {sQuot}-Silent{sQuot}"
                                                                         Dim _FileName As String = $"{sQuot}{ExportToIXVIVANIpp.FIOutputFileIXVIVANIpp.Name}{sQuot}"
                                                                         ' Example: for an output file named Result.csv the
                                                                         ' routine evaluates "Result" + _ + DATE + _ + TIME +
                                                                         ' ".csv". This gives Result_yyMMdd_HHmmss.csv, which
                                                                         ' is placed in DESTFOLDER.
                                                                         Dim sFileName As String = $"{sQuot}{sFileNameWithoutExt}{sQuot} + §UNDERSCORE + DATE + §UNDERSCORE + TIME + {sQuot}.csv{sQuot}"

                                                                         ' Names of the routine variables. They are kept as
                                                                         ' constants so each assignment and every expression
                                                                         ' that uses it spell the variable the same way.
                                                                         Const QUOT As String = "§QUOT"
                                                                         Const CHARSPACER As String = "§SPACER"
                                                                         Const TIME As String = "TIME"
                                                                         Const [DATE] As String = "DATE"
                                                                         Const COMMAND As String = "COMMAND"
                                                                         Const EXECUTABLE As String = "EXECUTABLE"
                                                                         Const FULLFILENAME As String = "FULLFILENAME"

                                                                         ' Each command added here is used as an assignment
                                                                         ' through its FlowControlCommand and followed by
                                                                         ' InsertionPointAfter, which keeps the assignments
                                                                         ' in this order. Later ones read earlier ones
                                                                         ' (FULLFILENAME uses DESTFOLDER and FILENAME,
                                                                         ' COMMAND uses EXECUTABLE and FULLFILENAME).
                                                                         ' Reordering them would read variables before they
                                                                         ' are set.
                                                                         c = Cmds.Add(195, True)
                                                                         Dim f As FlowControlCmd = c.FlowControlCommand
                                                                         f.SetLeftSideOfAssignment(QUOT)
                                                                         ' The VB literal yields the routine string "\"", an
                                                                         ' escaped quote, which FULLFILENAME uses to wrap the
                                                                         ' path.
                                                                         f.SetRightSideOfAssignment("""\""""")
                                                                         Cmds.InsertionPointAfter(c)

                                                                         c = Cmds.Add(195, True)
                                                                         f = c.FlowControlCommand
                                                                         f.SetLeftSideOfAssignment(CHARSPACER)
                                                                         ' §SPACER holds a single space and separates the
                                                                         ' program and its arguments in COMMAND.
                                                                         f.SetRightSideOfAssignment(""" """)
                                                                         Cmds.InsertionPointAfter(c)

                                                                         c = Cmds.Add(195, True)
                                                                         f = c.FlowControlCommand
                                                                         f.SetLeftSideOfAssignment("§BACKSLASH")
                                                                         ' The routine literal "\\" is an escaped backslash.
                                                                         ' DESTFOLDER appends it, so DESTFOLDER + FILENAME
                                                                         ' joins folder and file name with a separator.
                                                                         f.SetRightSideOfAssignment("""\\""")
                                                                         Cmds.InsertionPointAfter(c)

                                                                         c = Cmds.Add(195, True)
                                                                         f = c.FlowControlCommand
                                                                         f.SetLeftSideOfAssignment("§UNDERSCORE")
                                                                         ' §UNDERSCORE separates the base name, DATE and TIME
                                                                         ' in FILENAME.
                                                                         f.SetRightSideOfAssignment("""_""")
                                                                         Cmds.InsertionPointAfter(c)

                                                                         c = Cmds.Add(195, True)
                                                                         f = c.FlowControlCommand
                                                                         f.SetLeftSideOfAssignment([DATE])
                                                                         f.SetRightSideOfAssignment(sDateTimeFil)
                                                                         Cmds.InsertionPointAfter(c)

                                                                         c = Cmds.Add(195, True)
                                                                         f = c.FlowControlCommand
                                                                         f.SetLeftSideOfAssignment(TIME)
                                                                         f.SetRightSideOfAssignment(sTimeFil)
                                                                         Cmds.InsertionPointAfter(c)

                                                                         c = Cmds.Add(195, True)
                                                                         f = c.FlowControlCommand
                                                                         f.SetLeftSideOfAssignment(EXECUTABLE)
                                                                         f.SetRightSideOfAssignment(sPath)
                                                                         Cmds.InsertionPointAfter(c)

                                                                         c = Cmds.Add(195, True)
                                                                         f = c.FlowControlCommand
                                                                         f.SetLeftSideOfAssignment("DESTFOLDER")
                                                                         ' sDestFolder is the quoted output folder followed
                                                                         ' by + §BACKSLASH, so the folder expression ends in
                                                                         ' a path separator.
                                                                         f.SetRightSideOfAssignment(sDestFolder)
                                                                         Cmds.InsertionPointAfter(c)

                                                                         c = Cmds.Add(195, True)
                                                                         f = c.FlowControlCommand
                                                                         f.SetLeftSideOfAssignment("FILENAME")
                                                                         f.SetRightSideOfAssignment(sFileName)
                                                                         Cmds.InsertionPointAfter(c)

                                                                         c = Cmds.Add(195, True)
                                                                         f = c.FlowControlCommand
                                                                         f.SetLeftSideOfAssignment(FULLFILENAME)
                                                                         ' QUOT is the variable name §QUOT, not a quote
                                                                         ' character. The routine therefore gets §QUOT +
                                                                         ' DESTFOLDER + FILENAME + §QUOT.
                                                                         f.SetRightSideOfAssignment(QUOT & " + DESTFOLDER + FILENAME + " & QUOT)
                                                                         Cmds.InsertionPointAfter(c)

                                                                         c = Cmds.Add(195, True)
                                                                         f = c.FlowControlCommand
                                                                         f.SetLeftSideOfAssignment(COMMAND)
                                                                         ' COMMAND holds the complete command line:
                                                                         ' executable, '-ExportToCSV', the quoted full file
                                                                         ' name and '-Silent', separated by §SPACER.
                                                                         f.SetRightSideOfAssignment(sCmd)
                                                                         Cmds.InsertionPointAfter(c)

                                                                         ' Fields 1 and 2 of the last command are toggled to
                                                                         ' COMMAND and EXTERNAL_COMMAND_LAUNCH, and its
                                                                         ' expression is set to the routine variable COMMAND.
                                                                         ' It therefore runs the command line assembled
                                                                         ' above.
                                                                         c = Cmds.Add(175, True)
                                                                         Dim eca As ClsCommandWrapper = New ClsCommandWrapper(c, Nothing)
                                                                         eca.SetToggleString(1, ENUM_FIELD_TYPES.COMMAND, 0)
                                                                         eca.SetToggleString(2, ENUM_FIELD_TYPES.EXTERNAL_COMMAND_LAUNCH, 0)
                                                                         eca.SetExpression(COMMAND, ENUM_FIELD_TYPES.DMIS_PATH, 0)

                                                                         ' Leaves the insertion point after the launch
                                                                         ' command for whatever is inserted next.
                                                                         Cmds.InsertionPointAfter(c)

                                                                     Catch ex As Exception
                                                                         CustomMessageBox.Show(ex.Message, $"{_Caption}", MessageBoxButton.OK, MessageBoxImage.Warning)
                                                                     End Try
                                                                 End Sub, Function()
                                                                              ' The output file must already exist, because the
                                                                              ' inserted command hard-codes its folder and name.
                                                                              ' Evaluating that CanExecute also rebuilds
                                                                              ' FIOutputFileIXVIVANIpp from OutputFileFullName.
                                                                              If Not CSVFileOpenFolderCommand.CanExecute(Nothing) Then Return False
                                                                              ' Without routine commands the command stays
                                                                              ' disabled.
                                                                              If Not Cmds Is Nothing Then
                                                                                  If Cmds.Item("BMWIPP_EXTERNALCOMMAND_GROUP") Is Nothing Then
                                                                                      Return True
                                                                                  Else
                                                                                      Return False 'nothing to do because the command group already exists
                                                                                  End If
                                                                              Else
                                                                                  Return False
                                                                              End If
                                                                          End Function)

            End If
            Return _Command_WriteExternalCommand
        End Get

    End Property

    Private _SaveAsDialogCommand As RelayCommand
    ''' <summary>
    ''' Always enabled. It only changes the output file when the dialog is confirmed, see
    ''' SelectOutputFile.
    ''' </summary>
    Public ReadOnly Property SaveAsDialogCommand As RelayCommand
        Get
            If _SaveAsDialogCommand Is Nothing Then
                _SaveAsDialogCommand = New RelayCommand(Sub(p)
                                                            Call SelectOutputFile()
                                                        End Sub, Function(p) True)
            End If
            Return _SaveAsDialogCommand
        End Get

    End Property

    Private _ExportToIXVIVANIppCommand As RelayCommand
    Public ReadOnly Property ExportToIXVIVANIppCommand As RelayCommand
        Get
            If _ExportToIXVIVANIppCommand Is Nothing Then
                _ExportToIXVIVANIppCommand = New RelayCommand(Sub(p)
                                                              Trace.WriteLine($"ExportToIXVIVANIppCommand")
                                                              ExportToIXVIVANIppMethod() '--> wird im UI ausgeführt
                                                          End Sub, Function(p)
                                                                       ' Enabled only when the header model validates and
                                                                       ' ImbeddedInspectionFileNotPresent is False. A click
                                                                       ' while an export is running cancels that export
                                                                       ' instead of starting a second one.
                                                                       If IXVIVANIppHeaderModel.IsOk = True AndAlso ImbeddedInspectionFileNotPresent = False Then
                                                                           Return True
                                                                       Else
                                                                           Return False
                                                                       End If
                                                                   End Function)
            End If
            Return _ExportToIXVIVANIppCommand
        End Get

    End Property

    Private _Command_WriteIXVIVANIppHeader As RelayCommand
    Public ReadOnly Property Command_WriteIXVIVANIppHeader As RelayCommand
        Get
            If _Command_WriteIXVIVANIppHeader Is Nothing Then
                ' Writes the header through the Cmds field captured at construction.
                ' WriteHeaderToMeasurementRoutine does the same with the Commands of the routine
                ' that is active when it runs.
                _Command_WriteIXVIVANIppHeader = New RelayCommand(Sub(p)
                                                                  Trace.WriteLine($"Command_WriteIXVIVANIppHeader")
                                                                  Try
                                                                  Dim _ENUM_ERROR_List As List(Of IXVIVANIppExport.ENUM_ERROR) = New List(Of IXVIVANIppExport.ENUM_ERROR)
                                                                  ' True with an empty error list reloads the header,
                                                                  ' so the model shows what was written. True with
                                                                  ' errors only shows a warning. False becomes an
                                                                  ' exception that the Catch reports.
                                                                  If ExportToIXVIVANIpp.WriteIXVIVANIppHeader(Cmds, _ENUM_ERROR_List) Then
                                                                      'read the Header from the Measurement routine
                                                                      If _ENUM_ERROR_List.Count = 0 Then
                                                                          ReadHeaderFromMeasurementRoutine() 'hier auch Validation ausführen
                                                                      Else
                                                                          Dim _Message As SentMessagboxMessage = New SentMessagboxMessage(Localize.Tooltip.HeaderInformationNotFound, WindowTitle, MessageBoxButton.OK, MessageBoxImage.Warning)
                                                                          WeakReferenceMessenger.Default.Send(_Message)
                                                                      End If
                                                                  Else
                                                                      Throw New Exception("Exception found when writing the header information")
                                                                  End If
                                                                  Catch ex As Exception
                                                                      Dim _ErrorMessage As SentMessagboxMessage = New SentMessagboxMessage(ex.Message, $"{ConstClassName} - {NameOf(Command_WriteIXVIVANIppHeader)}", MessageBoxButton.OK, MessageBoxImage.Warning)
                                                                      WeakReferenceMessenger.Default.Send(_ErrorMessage)
                                                                  End Try
                                                              End Sub, Function(p)
                                                                           ' Always returns True, but it also keeps state in
                                                                           ' sync. Each time WPF re-queries it and no
                                                                           ' BMWIPP_HEADER command exists (for example after
                                                                           ' the user deleted the header), the header flag and
                                                                           ' InspectionCategory are cleared.
                                                                           If Not Cmds Is Nothing Then

                                                                               If Cmds.Item("BMWIPP_HEADER") Is Nothing Then

                                                                                   IsHeaderLabelPresent = False
                                                                                   ExportToIXVIVANIpp.InspectionCategory = Nothing

                                                                               End If

                                                                           End If
                                                                           Return True
                                                                       End Function)

            End If
            Return _Command_WriteIXVIVANIppHeader
        End Get
    End Property

    Private _Command_AddIXVIVANIpp As RelayCommand
    Public ReadOnly Property Command_AddIXVIVANIpp As RelayCommand
        Get
            If _Command_AddIXVIVANIpp Is Nothing Then
                ' ExportToIXVIVANIpp receives the new header only through the read that follows
                ' the write.
                _Command_AddIXVIVANIpp = New RelayCommand(Sub(p)
                                                          Trace.WriteLine($"Command_AddIXVIVANIpp")
                                                          ' Writes the header with a fresh IXVIVANIppExport
                                                          ' instance rather than ExportToIXVIVANIpp, and
                                                          ' discards its error list.
                                                          Dim _IXVIVANIppExport As IXVIVANIppExport = New IXVIVANIppExport()
                                                          Call _IXVIVANIppExport.WriteIXVIVANIppHeader(Cmds, New List(Of IXVIVANIppExport.ENUM_ERROR))
                                                          'read the Header from the Measurement routine
                                                          ReadHeaderFromMeasurementRoutine() 'hier auch Validation ausführen
                                                          ' Set after the read, so the label counts as present
                                                          ' even if that read has just reported it missing.
                                                          IsHeaderLabelPresent = True
                                                      End Sub, Function(p)

                                                                   ' Same state sync as in
                                                                   ' Command_WriteIXVIVANIppHeader.
                                                                   If Cmds.Item("BMWIPP_HEADER") Is Nothing Then

                                                                       IsHeaderLabelPresent = False
                                                                       ExportToIXVIVANIpp.InspectionCategory = Nothing

                                                                   End If
                                                                   Return True
                                                               End Function)
            End If
            Return _Command_AddIXVIVANIpp
        End Get
    End Property

    Private _CSVFileOpenFolderCommand As RelayCommand
    Public ReadOnly Property CSVFileOpenFolderCommand As RelayCommand
        Get
            If _CSVFileOpenFolderCommand Is Nothing Then
                _CSVFileOpenFolderCommand = New RelayCommand(Sub(p)
                                                                 OpenFolder(Me.ExportToIXVIVANIpp.FIOutputFileIXVIVANIpp.FullName)
                                                             End Sub, Function(p)
                                                                          If (String.IsNullOrEmpty(ExportToIXVIVANIpp.OutputFileName)) Then
                                                                              Return False
                                                                          End If
                                                                          ' Every evaluation replaces FIOutputFileIXVIVANIpp
                                                                          ' with a new FileInfo built from OutputFileFullName.
                                                                          ' The execute part and the tooltips then work with
                                                                          ' the current name and a fresh Exists. An empty
                                                                          ' OutputFileName disables the command before that
                                                                          ' replacement happens.
                                                                          ExportToIXVIVANIpp.FIOutputFileIXVIVANIpp = New FileInfo(ExportToIXVIVANIpp.OutputFileFullName)
                                                                          If ExportToIXVIVANIpp.FIOutputFileIXVIVANIpp.Exists Then
                                                                              Return True
                                                                          Else
                                                                              Return False
                                                                          End If
                                                                      End Function)

            End If
            Return _CSVFileOpenFolderCommand
        End Get
    End Property

    Private _CSVFileOpenFileCommand As RelayCommand
    Public ReadOnly Property CSVFileOpenFileCommand As RelayCommand
        Get
            If _CSVFileOpenFileCommand Is Nothing Then
                _CSVFileOpenFileCommand = New RelayCommand(Sub(p)
                                                               ' Opens the CSV with the application associated with
                                                               ' its type. CanExecute rebuilds the FileInfo the
                                                               ' same way as in the folder command.
                                                               OpenFile(ExportToIXVIVANIpp.FIOutputFileIXVIVANIpp.FullName)
                                                           End Sub, Function(p)
                                                                        If (String.IsNullOrEmpty(ExportToIXVIVANIpp.OutputFileName)) Then
                                                                            Return False
                                                                        End If
                                                                        ExportToIXVIVANIpp.FIOutputFileIXVIVANIpp = New FileInfo(ExportToIXVIVANIpp.OutputFileFullName)
                                                                        If ExportToIXVIVANIpp.FIOutputFileIXVIVANIpp.Exists Then
                                                                            Return True
                                                                        Else
                                                                            Return False
                                                                        End If
                                                                    End Function)

            End If
            Return _CSVFileOpenFileCommand
        End Get
    End Property

    Private _SelectGermanLanguageCommand As RelayCommand
    ''' <summary>
    ''' The language commands differ only in the culture name they pass to SwitchLanguage: de-DE,
    ''' en-US, cs-CZ, pt-BR, es-ES or it-IT.
    ''' </summary>
    Public ReadOnly Property SelectGermanLanguageCommand As RelayCommand
        Get
            If _SelectGermanLanguageCommand Is Nothing Then
                _SelectGermanLanguageCommand = New RelayCommand(Sub(p)
                                                                    Call SwitchLanguage("de-DE")
                                                                End Sub, Function(p) True)
            End If
            Return _SelectGermanLanguageCommand
        End Get
    End Property
    Private _SelectEnglishLanguageCommand As RelayCommand
    Public ReadOnly Property SelectEnglishLanguageCommand As RelayCommand
        Get
            If _SelectEnglishLanguageCommand Is Nothing Then
                _SelectEnglishLanguageCommand = New RelayCommand(Sub(p)
                                                                     Call SwitchLanguage("en-US")
                                                                 End Sub, Function(p) True)
            End If
            Return _SelectEnglishLanguageCommand
        End Get
    End Property
    Private _SelectCzechLanguageCommand As RelayCommand
    Public ReadOnly Property SelectCzechLanguageCommand As RelayCommand
        Get
            If _SelectCzechLanguageCommand Is Nothing Then
                _SelectCzechLanguageCommand = New RelayCommand(Sub(p)
                                                                   Call SwitchLanguage("cs-CZ")
                                                               End Sub, Function(p) True)
            End If
            Return _SelectCzechLanguageCommand
        End Get
    End Property
    Private _SelectPortugueseLanguageCommand As RelayCommand
    Public ReadOnly Property SelectPortugueseLanguageCommand As RelayCommand
        Get
            If _SelectPortugueseLanguageCommand Is Nothing Then
                _SelectPortugueseLanguageCommand = New RelayCommand(Sub(p)
                                                                        Call SwitchLanguage("pt-BR")
                                                                    End Sub, Function(p) True)
            End If
            Return _SelectPortugueseLanguageCommand
        End Get
    End Property
    Private _SelectSpanishLanguageCommand As RelayCommand
    Public ReadOnly Property SelectSpanishLanguageCommand As RelayCommand
        Get
            If _SelectSpanishLanguageCommand Is Nothing Then
                _SelectSpanishLanguageCommand = New RelayCommand(Sub(p)
                                                                     Call SwitchLanguage("es-ES")
                                                                 End Sub, Function(p) True)
            End If
            Return _SelectSpanishLanguageCommand
        End Get
    End Property
    Private _SelectItalianLanguageCommand As RelayCommand
    Public ReadOnly Property SelectItalianLanguageCommand As RelayCommand
        Get
            If _SelectItalianLanguageCommand Is Nothing Then
                _SelectItalianLanguageCommand = New RelayCommand(Sub(p)
                                                                     Call SwitchLanguage("it-IT")
                                                                 End Sub, Function(p) True)
            End If
            Return _SelectItalianLanguageCommand
        End Get
    End Property

    Private _SelectThemeAreo As RelayCommand
    Public ReadOnly Property SelectThemeAreo As RelayCommand
        Get
            If _SelectThemeAreo Is Nothing Then
                ' The theme commands only set VM_MainWindow.VM_Settings.Theme through SwitchTheme.
                ' No other state changes here.
                _SelectThemeAreo = New RelayCommand(Sub(p)
                                                        Call SwitchTheme(ENUM_AVALONTHEME.AERO)
                                                    End Sub, Function(p) True)
            End If
            Return _SelectThemeAreo
        End Get
    End Property
    Private _SelectThemeMetro As RelayCommand
    Public ReadOnly Property SelectThemeMetro As RelayCommand
        Get
            If _SelectThemeMetro Is Nothing Then
                _SelectThemeMetro = New RelayCommand(Sub(p)
                                                         Call SwitchTheme(ENUM_AVALONTHEME.METRO)
                                                     End Sub, Function(p) True)
            End If
            Return _SelectThemeMetro
        End Get
    End Property
    Private _SelectThemeVS2010 As RelayCommand
    Public ReadOnly Property SelectThemeVS2010 As RelayCommand
        Get
            If _SelectThemeVS2010 Is Nothing Then
                _SelectThemeVS2010 = New RelayCommand(Sub(p)
                                                          Call SwitchTheme(ENUM_AVALONTHEME.VS2010)
                                                      End Sub, Function(p) True)
            End If
            Return _SelectThemeVS2010
        End Get
    End Property

    Private _OpenChildCommand As RelayCommand
    Public ReadOnly Property OpenChildCommand As RelayCommand
        Get
            If _OpenChildCommand Is Nothing Then
                ' The message carries only a tag string. The view registered for
                ' OpenChildWindowMessage opens the window.
                _OpenChildCommand = New RelayCommand(Sub(p)
                                                         Dim _OpenChildWindowMessage As OpenChildWindowMessage = New OpenChildWindowMessage("OpenChild")
                                                         WeakReferenceMessenger.Default.Send(_OpenChildWindowMessage)
                                                     End Sub, Function(p) True)
            End If
            Return _OpenChildCommand
        End Get
    End Property

    Private _OpenAvalonChildCommand As RelayCommand
    Public ReadOnly Property OpenAvalonChildCommand As RelayCommand
        Get
            If _OpenAvalonChildCommand Is Nothing Then
                _OpenAvalonChildCommand = New RelayCommand(Sub(p)
                                                               ' Passes SettingsView, so the child window works on
                                                               ' the same settings view model as the main window.
                                                               Dim _OpenAvalonChildWindowMessage As OpenAvalonChildWindowMessage = New OpenAvalonChildWindowMessage(SettingsView)
                                                               WeakReferenceMessenger.Default.Send(_OpenAvalonChildWindowMessage)

                                                           End Sub, Function(p) True)
            End If
            Return _OpenAvalonChildCommand
        End Get
    End Property

    Private _OpenProgressWindowCommand As RelayCommand
    Public ReadOnly Property OpenProgressWindowCommand As RelayCommand
        Get
            If _OpenProgressWindowCommand Is Nothing Then
                _OpenProgressWindowCommand = New RelayCommand(Sub(p)
                                                                  Call OpenShowProgressWindow()
                                                              End Sub, Function(p) True)
            End If
            Return _OpenProgressWindowCommand
        End Get
    End Property

    Private _SwitchCursorCommand As RelayCommand
    Public ReadOnly Property SwitchCursorCommand As RelayCommand
        Get
            If _SwitchCursorCommand Is Nothing Then
                _SwitchCursorCommand = New RelayCommand(Sub(p)
                                                            ' Resets the cursor to the arrow, for example when a
                                                            ' Wait cursor was left behind.
                                                            Call SwitchCursor(System.Windows.Input.Cursors.Arrow)
                                                        End Sub, Function(p) True)
            End If
            Return _SwitchCursorCommand
        End Get
    End Property

    Private _LogfileOpenFileCommand As RelayCommand
    Public ReadOnly Property LogfileOpenFileCommand As RelayCommand
        Get
            If _LogfileOpenFileCommand Is Nothing Then
                _LogfileOpenFileCommand = New RelayCommand(Sub(p)
                                                               ' Enabled only after CreateLogfile has set a path
                                                               ' and the file exists. OpenFile flushes Trace first,
                                                               ' so the opened log holds everything written up to
                                                               ' now.
                                                               OpenFile(_currentLogFilePath)
                                                           End Sub, Function() Not String.IsNullOrEmpty(_currentLogFilePath) AndAlso File.Exists(_currentLogFilePath))
            End If
            Return _LogfileOpenFileCommand
        End Get
    End Property
    Private _LogfileOpenFolderCommand As RelayCommand
    Public ReadOnly Property LogfileOpenFolderCommand As RelayCommand
        Get
            If _LogfileOpenFolderCommand Is Nothing Then
                _LogfileOpenFolderCommand = New RelayCommand(Sub(p)
                                                                 ' OpenFolder receives the log file path and opens
                                                                 ' the directory that contains it.
                                                                 OpenFolder(_currentLogFilePath)
                                                             End Sub, Function() Not String.IsNullOrEmpty(_currentLogFilePath) AndAlso File.Exists(_currentLogFilePath))
            End If
            Return _LogfileOpenFolderCommand
        End Get
    End Property

    Private _ReadHeaderFromMeasurementRoutineCommand As RelayCommand
    Public ReadOnly Property ReadHeaderFromMeasurementRoutineCommand As RelayCommand
        Get
            If _ReadHeaderFromMeasurementRoutineCommand Is Nothing Then
                _ReadHeaderFromMeasurementRoutineCommand = New RelayCommand(Sub(p)
                                                                                ReadHeaderFromMeasurementRoutine()
                                                                            End Sub, Function(p) True)
            End If
            Return _ReadHeaderFromMeasurementRoutineCommand
        End Get
    End Property

    Private _WriteHeaderCommand As RelayCommand
    Public ReadOnly Property WriteHeaderCommand As RelayCommand
        Get
            If _WriteHeaderCommand Is Nothing Then
                _WriteHeaderCommand = New RelayCommand(Sub(p)
                                                           ' Always enabled. It writes the header through
                                                           ' WriteHeaderToMeasurementRoutine, which then
                                                           ' reloads it.
                                                           WriteHeaderToMeasurementRoutine()
                                                       End Sub, Function(p) True)
            End If
            Return _WriteHeaderCommand
        End Get
    End Property

    Private _Command_CloseDocument As RelayCommand
    Public ReadOnly Property Command_CloseDocument As RelayCommand
        Get
            If _Command_CloseDocument Is Nothing Then
                ' Unlike Command_CloseApplication, this command depends on CanClose. The
                ' constructor sets CanClose to False, so the command stays disabled until CanClose
                ' is set to True again.
                _Command_CloseDocument = New RelayCommand(Sub(p)
                                                              Dim _CloseApplicationMessage As CloseApplicationMessage = New CloseApplicationMessage("Exit")
                                                              WeakReferenceMessenger.Default.Send(_CloseApplicationMessage)
                                                          End Sub, Function() CanClose)

            End If
            Return _Command_CloseDocument
        End Get
    End Property

#Region "Subs and functions"

    ''' <summary>
    ''' Reads the application-wide resource AppScaleTransform and returns its X factor. It returns
    ''' 1.0 (unscaled) when no Application is running, the resource is missing, or the resource is
    ''' not a ScaleTransform.
    ''' </summary>
    Private Shared Function GetCurrentAppScale() As Double
        Dim _ScaleTransform As System.Windows.Media.ScaleTransform = TryCast(System.Windows.Application.Current?.TryFindResource("AppScaleTransform"), System.Windows.Media.ScaleTransform)
        If _ScaleTransform Is Nothing Then Return 1.0
        Return _ScaleTransform.ScaleX
    End Function

    ''' <summary>
    ''' Callback reporting the export progress via IProgress(Of T).
    ''' Pushes progress info into the status bar view-model.
    ''' </summary>
    Private Sub OnExportProgress(info As ClsStatusBarInfo)
        ' ExportToIXVIVANIppMethod wraps this method in System.Progress, which posts each report
        ' to the synchronization context captured at creation. When the export starts on the UI
        ' thread, this code therefore runs there and may set status bar properties directly.
        Try
            Dim value As Integer = info.Value
            Dim iProgressDivisor As Integer = 1

            Dim _ProgressBarViewModel As ClsProgressBarPresenter = VM_MainWindow.VM_StatusBar.ProgressBar
            Dim _ViewModel_TextBox_Hauptaktivität As ViewModel_TextBox = VM_MainWindow.VM_StatusBar.Hauptaktivität
            Dim _ViewModel_TextBox_Progress As ViewModel_TextBox = VM_MainWindow.VM_StatusBar.Progress

            _ProgressBarViewModel.Maximum = info.PGBMaximum
            _ProgressBarViewModel.Value = value.ToString(CultureInfo.InvariantCulture)
            _ProgressBarViewModel.IsIndeterminate = info.IsIndeterminate
            VM_MainWindow.VM_StatusBar.UpdateProgressBarTwo(info.ProgressbarTwo)

            If _ProgressBarViewModel.IsIndeterminate Then
                ' Busy mode — show message, hide progress count
                _ViewModel_TextBox_Hauptaktivität.Text = info.Message
                _ViewModel_TextBox_Progress.Text = String.Empty
            Else
                ' Determinate — show count and throttle UI updates
                If _ProgressBarViewModel.Maximum > 200 Then
                    ' Large maxima limit text updates to about 100 steps. Maximum 500 gives
                    ' divisor 5, so values 0, 5, 10 and so on update the text. Maximum 350 gives
                    ' 3.5, which CInt rounds to 4. Maximum 250 gives 2.5, which CInt rounds to
                    ' even, so 2. A maximum of 200 or less keeps divisor 1.
                    iProgressDivisor = CInt(_ProgressBarViewModel.Maximum / 100)
                End If

                ' Value, maximum and the indeterminate flag were already set for this report. Only
                ' the bar's visibility and the two text boxes are throttled.
                If value Mod iProgressDivisor = 0 Then
                    _ProgressBarViewModel.Visibility = Visibility.Visible
                    _ViewModel_TextBox_Hauptaktivität.Text = info.Message
                    ' Example: value 40 with maximum 500 shows "40 <Von> 500", with the localized
                    ' word between the count and the maximum.
                    _ViewModel_TextBox_Progress.Text = value & " " & Localize.Activity.Von & " " & _ProgressBarViewModel.Maximum
                End If
            End If
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, $"{ConstClassName} - OnExportProgress", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Loads Generic.xaml from the control library by its component URI and keeps the check-mark
    ''' bitmap for the success box after an export. If the key is missing, ImageSource_GrünerHaken
    ''' stays Nothing.
    ''' </summary>
    Private Sub InitializeImages()
        Dim _Caption As String = $"{ConstClassName} - {NameOf(InitializeImages)}"
        Try
            ' Lade die Ressourcen aus Generic.xaml
            Dim _resourceDict As New ResourceDictionary With {
                .Source = New Uri("/Common.WpfCustomControlLib;component/Themes/Generic.xaml", UriKind.RelativeOrAbsolute)
            }
            ' Setze die Bilder
            If _resourceDict.Contains("BitmapImage_Mark") Then
                ImageSource_GrünerHaken = TryCast(_resourceDict("BitmapImage_Mark"), ImageSource)
            End If
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, _Caption, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

    End Sub

    ''' <summary>
    ''' Called right after InitializeImages in the constructor, before any Trace output. The
    ''' constructor's traces, including the command-line arguments, therefore end up in this log.
    ''' </summary>
    Private Sub CreateLogfile()
        Dim _Caption As String = $"{ConstClassName} - {NameOf(CreateLogfile)}"
        Try
            ' Old logs are removed before the new one is created. The new log's name starts with
            ' today's stamp, so the cleanup would keep it anyway.
            DeleteFilesOlderThanToday()

            If Not IXVIVANIppExport.DIExportToIXVIVANIpp.Exists Then
                IXVIVANIppExport.DIExportToIXVIVANIpp.Create()
            End If

            Dim LogfilePath As String = IXVIVANIppExport.LogFile
            Dim sTimestamp As String = Date.Now.ToString("yyMMdd_HHmmss")
            ' Example: a LogFile path ending in Export.log becomes Export_yyMMdd_HHmmss.log in the
            ' same folder. Base name, underscore and the six date digits are exactly what
            ' DeleteFilesOlderThanToday parses.
            Dim FilePath As String = Path.Combine(Path.GetDirectoryName(LogfilePath), Path.GetFileNameWithoutExtension(LogfilePath) & "_" & sTimestamp & Path.GetExtension(LogfilePath))
            ' Stored for the two log commands, which enable themselves only when this file exists.
            _currentLogFilePath = FilePath

            Dim fi As FileInfo
            fi = New FileInfo(FilePath)

            Dim fs_Logfile As FileStream
            Dim textWriterTraceListener_Logfile As TextWriterTraceListener
            ' A failure while opening the log stream is ignored and the application starts without
            ' a log. The log commands then stay disabled if the file was not created.
            Try
                ' FileMode.Create truncates an existing file of the same name, which would only
                ' exist after two starts within the same second.
                fs_Logfile = New FileStream(FilePath, FileMode.Create)
                textWriterTraceListener_Logfile = New TextWriterTraceListener(fs_Logfile)
                Trace.Listeners.Add(textWriterTraceListener_Logfile)
                ' With AutoFlush each Trace write reaches the file immediately. The log is
                ' complete even when the process ends through Environment.Exit.
                Trace.AutoFlush = True
            Catch ex As Exception

            End Try
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, _Caption, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Removes logs of earlier days and keeps any log whose name carries today's yyMMdd stamp. It
    ''' does nothing when the log folder does not exist yet.
    ''' </summary>
    Private Sub DeleteFilesOlderThanToday()
        Dim _Caption As String = $"{ConstClassName} - {NameOf(DeleteFilesOlderThanToday)}"
        Try
            Dim LogfilePath As String = IXVIVANIppExport.LogFile
            Dim diLogFile As DirectoryInfo = New DirectoryInfo(Path.GetDirectoryName(LogfilePath))

            If Not diLogFile.Exists Then Return

            Dim sBaseName As String = Path.GetFileNameWithoutExtension(LogfilePath)
            Dim sExt As String = Path.GetExtension(LogfilePath)
            ' Example: base name Export and extension .log give the pattern Export_*.log. The
            ' prefix length is 6 + 1 = 7, so Substring(7, 6) takes the six date digits.
            Dim sPattern As String = sBaseName & "_*" & sExt
            Dim sTodayStamp As String = Date.Now.ToString("yyMMdd")

            For Each fi As FileInfo In diLogFile.GetFiles(sPattern)
                Dim sFileNameWithoutExt As String = Path.GetFileNameWithoutExtension(fi.Name)
                ' sFileNameWithoutExt: "LOG_260215_143022"
                ' Extract the date: after baseName + "_" prefix
                Dim iPrefixLen As Integer = sBaseName.Length + 1 ' +1 for the "_" separator
                If sFileNameWithoutExt.Length < iPrefixLen + 6 Then Continue For ' Not enough chars for yyMMdd
                Dim sFileDatePart As String = sFileNameWithoutExt.Substring(iPrefixLen, 6)

                ' Keep files from today, delete everything else
                If String.Equals(sFileDatePart, sTodayStamp) Then Continue For
                Try
                    fi.Delete()
                Catch
                    ' File may be locked by another process (e.g. active Trace listener)
                End Try
            Next

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, _Caption, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the silent-close flag before SwitchLanguageMessage is sent. If the handler closes the
    ''' window to apply the language, Command_Closing closes it without the confirmation prompt.
    ''' </summary>
    Private Sub SwitchLanguage(sCultureInfo As String)
        Try
            IsCloseApplicationSilent = True
            ' Stored in SettingsView before the message is sent, so SelectedCultureInfo already
            ' returns the new culture while the message is handled.
            SettingsView.SelectedCulture = sCultureInfo
            Dim _Message As SwitchLanguageMessage = New SwitchLanguageMessage(sCultureInfo)
            WeakReferenceMessenger.Default.Send(_Message)
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, $"{ConstClassName} - Sub SwitchLanguage()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

    Private Sub OpenShowProgressWindow()
        Dim CachedCaption As String = $"{ConstClassName} - {NameOf(OpenShowProgressWindow)}"
        Try
            Dim _Message As OpenShowProgressWindowMessage = New OpenShowProgressWindowMessage(Me)
            WeakReferenceMessenger.Default.Send(_Message)
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, CachedCaption, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

    Private Sub HideMainWindow()
        Dim CachedCaption As String = $"{ConstClassName} - {NameOf(HideMainWindow)}"
        Try
            Dim _Message As HideMainWindowMessage = New HideMainWindowMessage(Me)
            WeakReferenceMessenger.Default.Send(_Message)
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, CachedCaption, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Public, unlike the other window helpers. ExportToIXVIVANIppMethod calls it once the
    ''' background export has returned.
    ''' </summary>
    Public Sub CloseProgressWindow()
        Dim CachedCaption As String = $"{ConstClassName} - {NameOf(CloseProgressWindow)}"
        Try
            Dim _Message As CloseProgressWindowMessage = New CloseProgressWindowMessage(Me)
            WeakReferenceMessenger.Default.Send(_Message)
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, CachedCaption, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' The return value only tells whether sending succeeded (OK) or threw (Cancel). It does not
    ''' tell which button the user pressed in the box the handler shows.
    ''' </summary>
    Private Function SendMessage(_Message As String, _Caption As String, _MessageBoxButton As MessageBoxButton, _MessageBoxImage As MessageBoxImage) As MessageBoxResult
        SendMessage = MessageBoxResult.Cancel
        Try
            'send message
            Dim avmsg As SentMessagboxMessage = New SentMessagboxMessage(_Message, _Caption, _MessageBoxButton, _MessageBoxImage)
            WeakReferenceMessenger.Default.Send(avmsg)
            SendMessage = MessageBoxResult.OK

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, $"{ConstClassName} - Sub SendMessage()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Function

    Private Sub SwitchCursor(_Cursor As System.Windows.Input.Cursor)
        Try
            Dim _SwitchCursor As Messages.SwitchCursor = New Messages.SwitchCursor(_Cursor)
            WeakReferenceMessenger.Default.Send(_SwitchCursor)
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, $"{ConstClassName} - Sub SwitchCursor()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Flushes Trace first, so opening the current log shows its latest lines. With UseShellExecute
    ''' the shell starts the application associated with the file. A missing file does nothing.
    ''' </summary>
    Private Sub OpenFile(_Filename As String)
        Try
            Trace.Flush()
            Dim fi As FileInfo
            fi = New FileInfo(_Filename)
            If fi Is Nothing Then Return
            Dim _ProcessStartInfo As ProcessStartInfo = New ProcessStartInfo()
            If (fi.Exists) Then
                _ProcessStartInfo.ErrorDialog = True
                _ProcessStartInfo.FileName = fi.FullName
                _ProcessStartInfo.UseShellExecute = True
                Dim proc As Process = Process.Start(_ProcessStartInfo)
            End If
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, $"{ConstClassName} - Sub OpenFile()", MessageBoxButton.OK, MessageBoxImage.Warning)

        End Try
    End Sub

    ''' <summary>
    ''' Takes a file path and opens its parent directory in the shell. Only the directory has to
    ''' exist, not the file.
    ''' </summary>
    Private Sub OpenFolder(_Filename As String)
        Try
            Dim fi As FileInfo
            fi = New FileInfo(_Filename)
            If fi Is Nothing Then Return
            Dim _ProcessStartInfo As ProcessStartInfo = New ProcessStartInfo()
            If (fi.Directory.Exists) Then
                _ProcessStartInfo.ErrorDialog = True
                _ProcessStartInfo.FileName = fi.DirectoryName
                'If you don't set UseShellExecute to true, Windows Forms throws a System.InvalidOperationException: "The process object is not associated with a process."
                _ProcessStartInfo.UseShellExecute = True
                Dim proc As Process = Process.Start(_ProcessStartInfo)
            End If
        Catch ex As Exception

            CustomMessageBox.Show(ex.Message, $"{ConstClassName} - Sub OpenFolder()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the header assignments of the active routine into ExportToIXVIVANIpp and then copies
    ''' them into IXVIVANIppHeaderModel for the UI.
    ''' </summary>
    Private Sub ReadHeaderFromMeasurementRoutine()
        Dim PCD As PCDLRN.Application = Nothing
        Dim bPCDVisibilityState As Boolean
        Dim _Cmds As Commands
        Dim _ENUM_ERROR_List As List(Of IXVIVANIppExport.ENUM_ERROR)
        Try
            ' The routine is taken from the live PCD connection on each call, not from the Cmds
            ' field, so it reads whichever routine is active now.
            PCD = VM_MainWindow.VM_PCDConnect.PCD
            _Cmds = PCD.ActivePartProgram.Commands
            _ENUM_ERROR_List = New List(Of IXVIVANIppExport.ENUM_ERROR)
            bPCDVisibilityState = VM_MainWindow.VM_PCDConnect.IsPCDVisible
            ' The PCD window is hidden while the commands are scanned. The Finally restores the
            ' earlier visibility through IsPCDVisible.
            If bPCDVisibilityState Then PCD.Visible = False

            ' Errors are evaluated only when processing returns False. Among the collected codes,
            ' only HEADER_INSPECTIONCATEGORY_MISSING clears the label flag and shows a message.
            ' Other codes are ignored here.
            If Not ExportToIXVIVANIpp.Process_IXVIVANIppHeader(_Cmds, _ENUM_ERROR_List) Then
                If _ENUM_ERROR_List.Count > 0 Then
                    For Each i As IXVIVANIppExport.ENUM_ERROR In _ENUM_ERROR_List
                        If (i = IXVIVANIppExport.ENUM_ERROR.HEADER_INSPECTIONCATEGORY_MISSING) Then
                            IsHeaderLabelPresent = False
                            Dim _Message As SentMessagboxMessage = New SentMessagboxMessage(Localize.Tooltip.HeaderInformationNotFound, Localize.Caption.ErrorInMeasurementRoutine, MessageBoxButton.OK, MessageBoxImage.Error)
                            WeakReferenceMessenger.Default.Send(_Message)
                        End If
                    Next
                End If
            End If
            ' Runs whether or not processing succeeded, so the model mirrors ExportToIXVIVANIpp,
            ' including values it has cleared.
            IXVIVANIppHeaderModel.Update(ExportToIXVIVANIpp)
            If ExportToIXVIVANIpp.IsHeaderLabelPresent Then
                IXVIVANIppHeaderModel.HeaderPresent = Localize.Header.Kopfdaten
            Else
                IXVIVANIppHeaderModel.HeaderPresent = Localize.Tooltip.HeaderInformationNotFound
            End If
        Catch ex As Exception
            Dim _Message As SentMessagboxMessage = New SentMessagboxMessage(ex.Message, $"{ConstClassName} - ReadHeaderFromMeasurementRoutine()", MessageBoxButton.OK, MessageBoxImage.Warning)
            WeakReferenceMessenger.Default.Send(_Message)
        Finally
            If Not VM_MainWindow.VM_PCDConnect Is Nothing Then
                VM_MainWindow.VM_PCDConnect.IsPCDVisible = bPCDVisibilityState
            End If
            Trace.WriteLine("ReadHeaderFromMeasurementRoutine - Finally")
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as Command_WriteIXVIVANIppHeader, but it uses the Commands of the routine that is
    ''' currently active instead of the Cmds captured at start.
    ''' </summary>
    Private Sub WriteHeaderToMeasurementRoutine()
        Try
            Dim _Cmds As Commands = VM_MainWindow.VM_PCDConnect.PCD.ActivePartProgram.Commands
            Dim _ENUM_ERROR_List As List(Of IXVIVANIppExport.ENUM_ERROR) = New List(Of IXVIVANIppExport.ENUM_ERROR)
            If ExportToIXVIVANIpp.WriteIXVIVANIppHeader(_Cmds, _ENUM_ERROR_List) Then
                'read the Header from the Measurement routine
                If _ENUM_ERROR_List.Count = 0 Then
                    ReadHeaderFromMeasurementRoutine() 'hier auch Validation ausführen
                Else
                    Dim _Message As SentMessagboxMessage = New SentMessagboxMessage(Localize.Tooltip.HeaderInformationNotFound, WindowTitle, MessageBoxButton.OK, MessageBoxImage.Warning)
                    WeakReferenceMessenger.Default.Send(_Message)
                End If

            Else
                Throw New Exception("Exception found when writing the header information")
            End If
        Catch ex As Exception
            Dim _Message As SentMessagboxMessage = New SentMessagboxMessage(ex.Message, $"{ConstClassName} - WriteHeaderToMeasurementRoutine()", MessageBoxButton.OK, MessageBoxImage.Warning)
            WeakReferenceMessenger.Default.Send(_Message)
        End Try
    End Sub

    Private Sub SwitchTheme(_Theme As ENUM_AVALONTHEME)
        Try
            VM_MainWindow.VM_Settings.Theme = _Theme

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, $"{ConstClassName} - Sub SwitchTheme()", MessageBoxButton.OK, MessageBoxImage.Warning)

        End Try
    End Sub

    ''' <summary>
    ''' The starting folder and name follow the current output path. An existing file is
    ''' preselected. If only its folder exists, that folder with OutputFileName is used. Otherwise
    ''' the dialog starts in My Documents with the default name from the settings.
    ''' </summary>
    Private Sub SelectOutputFile()
        Dim _Caption = $"{ConstClassName} - {NameOf(SelectOutputFile)}"
        Try

            Dim saveFileDialog As Microsoft.Win32.SaveFileDialog = New Microsoft.Win32.SaveFileDialog() With {
                .Title = Localize.Title.IXVIVANIppDatei
            }
            If IO.File.Exists(ExportToIXVIVANIpp.OutputFileFullName) Then
                Dim fi As FileInfo = New FileInfo(ExportToIXVIVANIpp.OutputFileFullName)
                saveFileDialog.InitialDirectory = fi.DirectoryName
                saveFileDialog.FileName = fi.Name
            Else
                Dim fi As FileInfo = New FileInfo(ExportToIXVIVANIpp.OutputFileFullName)
                If fi.Directory.Exists Then
                    saveFileDialog.InitialDirectory = fi.DirectoryName
                    saveFileDialog.FileName = ExportToIXVIVANIpp.OutputFileName
                Else
                    saveFileDialog.InitialDirectory = My.Computer.FileSystem.SpecialDirectories.MyDocuments
                    saveFileDialog.FileName = Me.ExportToIXVIVANIpp.Settings.DefaultIXVIVANIppExportFileName
                End If

            End If

            saveFileDialog.AddExtension = True
            saveFileDialog.CheckPathExists = True
            saveFileDialog.DefaultExt = "*.CSV"
            saveFileDialog.Filter = $"{Localize.Title.SelectIXVIVANIppDatei} (*.csv)|*.csv"
            ' ShowDialog returns False or Nothing when cancelled. Only True changes anything, so a
            ' cancelled dialog keeps the previous output file.
            Dim _DialogResult As Boolean? = saveFileDialog.ShowDialog()
            If _DialogResult = True Then
                ' The chosen path is saved to the settings right away and also becomes the new
                ' FIOutputFileIXVIVANIpp.
                ExportToIXVIVANIpp.Settings.LastSelectedIXVIVANIppExportFile = saveFileDialog.FileName
                ExportToIXVIVANIpp.Settings.Save()
                ExportToIXVIVANIpp.FIOutputFileIXVIVANIpp = New FileInfo(saveFileDialog.FileName)
                Trace.WriteLine($"{_Caption} ExportToIXVIVANIpp.FIOutputFileIXVIVANIpp = {ExportToIXVIVANIpp.FIOutputFileIXVIVANIpp}")
            End If
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, $"{_Caption}", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

#End Region

#Region "Property"
    ''' <summary>
    ''' One-shot flag that Command_Closing reads and clears. While it is True, the next close skips
    ''' the confirmation prompt.
    ''' </summary>
    Protected Property IsCloseApplicationSilent() As Boolean

    Public Property FSLogfile As FileStream

    ''' <summary>
    ''' Absolute path of the currently active log file (the one opened on application start).
    ''' </summary>
    Private _currentLogFilePath As String = String.Empty

    Public Property TextWriterTraceListenerLogfile As TextWriterTraceListener

    ''' <summary>
    ''' While True, ExportToIXVIVANIppCommand is disabled.
    ''' </summary>
    Public Property ImbeddedInspectionFileNotPresent As Boolean

#Region "Unified Document System"

    ''' <summary>
    ''' Set while the measured features document is removed from and added back to the file collection.
    ''' </summary>
    Private _suppressFilesCollectionReset As Boolean

    ''' <summary>
    ''' Backing field for WindowState.
    ''' </summary>
    Private _windowState As WindowState = Nothing


    ''' <summary>
    ''' Backing field for ActiveDocument.
    ''' </summary>
    Private _activeDocument As Object = Nothing

    ''' <summary>
    ''' Raised when ActiveDocument changes.
    ''' </summary>
    Public Event ActiveDocumentChanged As EventHandler
#End Region

#End Region

#Region "IDifferentPersons"

    ''' <summary>
    ''' Raises PropertyChanged only on a real change. The backing field starts at the enum's default
    ''' value, Normal.
    ''' </summary>
    Public Property WindowState As WindowState
        Get
            Return _windowState
        End Get
        Set
            If _windowState <> value Then
                _windowState = value
                OnPropertyChanged(NameOf(WindowState))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the active document and raises ActiveDocumentChanged when it changes.
    ''' </summary>
    Public Property ActiveDocument As Object
        Get
            Return _activeDocument
        End Get
        Set
            ' This is a reference comparison. Assigning the same instance again neither notifies
            ' nor raises ActiveDocumentChanged.
            If (_activeDocument IsNot value) Then
                _activeDocument = value
                OnPropertyChanged(NameOf(ActiveDocument))
                RaiseEvent ActiveDocumentChanged(Me, EventArgs.Empty)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Both tooltips are built from FIOutputFileIXVIVANIpp at the moment they are read. The
    ''' CanExecute methods of the CSV commands keep that FileInfo current.
    ''' </summary>
    Public ReadOnly Property LocalizedOpenFileToolTip As Object
        Get
            Return $"{Localize.MenuItem.OpenFile} - '{ExportToIXVIVANIpp.FIOutputFileIXVIVANIpp.FullName}'"
        End Get
    End Property

    Public ReadOnly Property LocalizedOpenFolderToolTip As Object
        Get
            Return $"{Localize.MenuItem.OpenFolder} - '{ExportToIXVIVANIpp.FIOutputFileIXVIVANIpp.Directory.FullName}'"
        End Get
    End Property
    ''' <summary>
    ''' Returns the current UI culture when SettingsView is Nothing or its culture name cannot be
    ''' turned into a CultureInfo; the exception is swallowed.
    ''' </summary>
    Public ReadOnly Property SelectedCultureInfo As CultureInfo
        Get
            Try
                If Not SettingsView Is Nothing Then
                    Return New System.Globalization.CultureInfo(SettingsView.SelectedCulture)
                End If
            Catch
            End Try
            Return CultureInfo.CurrentUICulture
        End Get
    End Property

    ''' <summary>
    ''' Read-only auto property. The constructor fills it through _WindowTitle from the resource
    ''' Title_MainWindow.
    ''' </summary>
    Public ReadOnly Property WindowTitle As String

    Public Property Localize As Localize

    Public Property IsSilentExport As Boolean

    ''' <summary>
    ''' Pass-through to ExportToIXVIVANIpp, so it throws until the constructor has created that
    ''' instance.
    ''' </summary>
    Public Property IsSilentExportFromDialog As Boolean
        Get
            Return ExportToIXVIVANIpp.IsSilentExportFromDialog
        End Get
        Set(value As Boolean)
            ExportToIXVIVANIpp.IsSilentExportFromDialog = value
        End Set
    End Property

    Public Property VM_MainWindow As ViewModel_MainWindow

    Public Property Progress As Integer

    Public Property IsInDebugMode As Boolean

    Public ReadOnly Property PersonsView As ListCollectionView

    ''' <summary>
    ''' There is no backing field: the value is the current item of PersonsView. Setting it moves
    ''' the view's current position. A value that is not in the view leaves no current item, and the
    ''' getter then returns Nothing.
    ''' </summary>
    Public Property PersonModel As Models.PersonModel
        Get
            Return TryCast(PersonsView.CurrentItem, Models.PersonModel)
        End Get
        Set(ByVal value As Models.PersonModel)
            PersonsView.MoveCurrentTo(value)
            OnPropertyChanged(NameOf(Me.PersonModel))
        End Set
    End Property
#End Region

#Region "ReadOnlyCollections"
    ''' <summary>
    ''' Mutable list behind Files. The constructor adds this view model, and an interactive export
    ''' adds the measured-features presenter. Files wraps the list lazily in a read-only view that
    ''' follows its changes.
    ''' </summary>
    Public _files As ObservableCollection(Of Object) = New ObservableCollection(Of Object)
    Private _readonyFiles As ReadOnlyObservableCollection(Of Object) = Nothing
    Public ReadOnly Property Files As ReadOnlyObservableCollection(Of Object)
        Get
            If (_readonyFiles Is Nothing) Then
                _readonyFiles = New ReadOnlyObservableCollection(Of Object)(_files)
            End If
            Return _readonyFiles
        End Get
    End Property
    ''' <summary>
    ''' Same pattern for tool panes: _Anchorables is the mutable list and Anchorables the lazily
    ''' created read-only view.
    ''' </summary>
    Public _Anchorables As ObservableCollection(Of Object) = New ObservableCollection(Of Object)
    Private _ReadonyAnchorables As ReadOnlyObservableCollection(Of Object) = Nothing
    Public ReadOnly Property Anchorables As ReadOnlyObservableCollection(Of Object)
        Get
            If (_ReadonyAnchorables Is Nothing) Then
                _ReadonyAnchorables = New ReadOnlyObservableCollection(Of Object)(_Anchorables)
            End If
            Return _ReadonyAnchorables
        End Get
    End Property

    Public Property SettingsView As ViewModel_Settings

    Public Property CaptionForeground As Brush

    ''' <summary>
    ''' Set by the constructor when '-ExportToCSV' is followed by a non-empty argument. It also
    ''' makes the export close the application when it finishes.
    ''' </summary>
    Public Property IsOutputFileFromCommandline As Boolean

    Public Property IsHeaderLabelPresent As Boolean
        Get
            Return ExportToIXVIVANIpp.IsHeaderLabelPresent
        End Get
        Set(value As Boolean)
            ' Forwards to ExportToIXVIVANIpp. Change notification is only raised when the value
            ' is set through this property.
            ExportToIXVIVANIpp.IsHeaderLabelPresent = value
            OnPropertyChanged(NameOf(IsHeaderLabelPresent))
        End Set
    End Property
    Public Property IXVIVANIppHeaderModel As Models.IXVIVANIppHeaderModel
    ''' <summary>
    ''' Export state shared by the commands and helpers. The constructor creates it with the
    ''' command-line file path, which is empty for interactive starts.
    ''' </summary>
    Public Property ExportToIXVIVANIpp As IXVIVANIppExport

    Private _VM_MeasuredFeatures As ClsMeasuredFeaturesPresenter
    ''' <summary>
    ''' Always raises PropertyChanged, even when the same presenter is assigned again.
    ''' </summary>
    Public Property VM_MeasuredFeatures As ClsMeasuredFeaturesPresenter
        Get
            Return _VM_MeasuredFeatures
        End Get
        Set(value As ClsMeasuredFeaturesPresenter)
            _VM_MeasuredFeatures = value
            OnPropertyChanged(NameOf(VM_MeasuredFeatures))
        End Set
    End Property

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Commands of the routine that was active at construction. Readonly, so the commands that use
    ''' it keep working on that routine.
    ''' </summary>
    Private ReadOnly Cmds As Commands
    ''' <summary>
    ''' _exportProgress and _exportCts are created anew for each export. The token source is also
    ''' handed to the status bar view model, which can then cancel the export.
    ''' </summary>
    Private _exportProgress As IProgress(Of ClsStatusBarInfo)
    Private _exportCts As CancellationTokenSource
    ''' <summary>
    ''' Re-entrancy flag for ExportToIXVIVANIppMethod. It is reset in that method's Finally.
    ''' </summary>
    Private _isExporting As Boolean = False

    ''' <summary>
    ''' Check-mark image for the success box, loaded by InitializeImages.
    ''' </summary>
    Private ImageSource_GrünerHaken As ImageSource = Nothing


    ''' <summary>
    ''' Any failure here, including a missing PCD or active routine, ends in the Catch. It shows the
    ''' message and exits the process with code -1.
    ''' </summary>
    Public Sub New()
        Try
            InitializeImages()
            CreateLogfile()

            VM_MainWindow = New ViewModel_MainWindow

            ' Checked right after VM_MainWindow is created. An invalid software key ends the
            ' process with code -1 without any message.
            If Common.PCDConnect.PCDConnect.CONNECT_STATUS = STATUS.SOFTWARE_KEY_NOT_VALID Then
                Environment.Exit(-1)
            End If
            VM_MainWindow.VM_PCDConnect.IsPCDConnectFromSwitch = True
            Localize = New Localize()
            _WindowTitle = My.Resources.Resources.ResourceManager.GetString("Title_MainWindow")
            SettingsView = VM_MainWindow.VM_Settings

            VM_MeasuredFeatures = New ClsMeasuredFeaturesPresenter()

            If (VM_MainWindow.VM_PCDConnect.PCD Is Nothing) Then
                Trace.WriteLine("PCD is nothing.")
                Throw New Exception("PCD is nothing.")
            End If

            If (VM_MainWindow.VM_PCDConnect.PCD.ActivePartProgram Is Nothing) Then
                Trace.WriteLine("Measurement routine is nothing.")
                Throw New Exception("Measurement routine is nothing.")
            End If

            IsSilentExport = False
            Dim FilePath = String.Empty
            ' Example: 'app.exe -ExportToCSV out.csv -Silent' sets FilePath to out.csv and sets
            ' IsOutputFileFromCommandline and IsSilentExport. Arguments are trimmed and compared
            ' case-insensitively. Argument 0 is the executable path and matches neither switch.
            Dim CommandLineArgs() As String = Environment.GetCommandLineArgs()
            Trace.WriteLine("Environment.CommandLine: " & Environment.CommandLine)
            Trace.WriteLine("Environment.CurrentDirectory: " & Environment.CurrentDirectory)
            Trace.WriteLine("Environment.Version: " & Environment.Version.ToString)
            For i As Integer = 0 To CommandLineArgs.Length - 1
                Trace.WriteLine("CommandLineArgs(" & CStr(i) & ") = " & CommandLineArgs(i))
                Dim sArg As String = CommandLineArgs(i).Trim.ToLower
                If (sArg = "-ExportToCSV".ToLower) Then
                    ' The file name is the argument that follows the switch. '-ExportToCSV' as the
                    ' last argument is ignored.
                    If i + 1 < CommandLineArgs.Count Then
                        FilePath = CommandLineArgs(i + 1)
                        If Not String.IsNullOrEmpty(FilePath) Then
                            IsOutputFileFromCommandline = True
                            Trace.WriteLine("IsExportToCSV: " & IsOutputFileFromCommandline.ToString)
                            Trace.WriteLine("Filename     : " & FilePath)
                        End If
                    End If
                ElseIf sArg = "-Silent".ToLower Then
                    IsSilentExport = True
                    Trace.WriteLine("IsSilentExport: " & IsSilentExport.ToString)
                End If
            Next
            ' '-Silent' on its own has no effect: without an output file the run stays
            ' interactive.
            If Not IsOutputFileFromCommandline Then
                IsSilentExport = False
            End If

            ' Extra arguments without a usable '-ExportToCSV' are only logged.
            If Not IsOutputFileFromCommandline And CommandLineArgs.Count > 1 Then
                Trace.WriteLine("CommandLineArgs exception")
            End If

            Dim PCD As PCDLRN.Application = VM_MainWindow.VM_PCDConnect.PCD
            Cmds = PCD.ActivePartProgram.Commands
            Dim _ENUM_ERROR_List As List(Of IXVIVANIppExport.ENUM_ERROR) = New List(Of IXVIVANIppExport.ENUM_ERROR)

            ' FilePath is empty for an interactive start. IsSilentExport is passed on so the
            ' export instance knows about a silent run.
            ExportToIXVIVANIpp = New IXVIVANIppExport(FilePath, PCD, IsSilentExport, Nothing)
            IXVIVANIppHeaderModel = New Models.IXVIVANIppHeaderModel(ExportToIXVIVANIpp)
            ' Keeps the main document from being closed as a pane: Command_CloseDocument stays
            ' disabled.
            CanClose = False
            Title = VM_MainWindow.VM_PCDConnect.PCD.ActivePartProgram._Name
            Dim _ImageSourceConverter As ImageSourceConverter = New ImageSourceConverter()
            Dim _IconUri As Uri = New Uri("pack://application:,,,/ExportToIXVIVANIpp.Presentation;component/Images/AppIcon.ico")
            ' The icon is set only when the pack URI resolves to an image. Otherwise IconSource
            ' stays Nothing.
            If Common.Helper.Validation.PacketUri.CanCreateImageFrom(_IconUri) Then
                IconSource = TryCast(_ImageSourceConverter.ConvertFromInvariantString(_IconUri.OriginalString), ImageSource)
            End If
            ' Registers this view model as the first document in Files.
            _files.Add(Me)
        Catch ex As Exception

            CustomMessageBox.Show(ex.Message, $"{ConstClassName} - Sub New()", MessageBoxButton.OK, MessageBoxImage.Warning)
            Environment.Exit(-1)
        End Try
    End Sub


    Private _restoreMinWidth As Double = Double.NaN
    ''' <summary>
    ''' NaN means no width has been captured yet. Only the first call stores a width, and later
    ''' calls cannot overwrite it.
    ''' </summary>
    Public Sub CaptureInitialMinWidth(minWidth As Double)
        If Double.IsNaN(_restoreMinWidth) Then _restoreMinWidth = minWidth
    End Sub
    ''' <summary>
    ''' Undoes what a finished interactive export does to the window: it leaves the maximized state,
    ''' removes the measured-features document and restores the captured min width if one was
    ''' stored.
    ''' </summary>
    Public Sub OnMeasuredFeaturesDocumentClosed()
        ' Restore the window state (Normal) and remove the
        ' measured-features document from the collection.
        WindowState = WindowState.Normal

        If VM_MeasuredFeatures IsNot Nothing Then
            _files.Remove(VM_MeasuredFeatures)
        End If

        If VM_MainWindow IsNot Nothing AndAlso Not Double.IsNaN(_restoreMinWidth) Then
            VM_MainWindow.MinWidth = _restoreMinWidth
        End If
    End Sub

#End Region

#Region "IViewModel"

    Public Property ContentId As String Implements Interface_AvalonPane.ContentId

    Public Property IconSource As ImageSource Implements Interface_AvalonPane.IconSource

#End Region

#Region "IAvalonPane"

    ''' <summary>
    ''' The pane properties store the value and notify on each set, even when the value is
    ''' unchanged.
    ''' </summary>
    Public Property IsSelected As Boolean Implements Interface_AvalonPane.IsSelected
        Get
            Return _IsSelected
        End Get
        Set(value As Boolean)
            _IsSelected = value
            OnPropertyChanged(NameOf(IsSelected))
        End Set
    End Property
    <Browsable(False)>
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _IsSelected As Boolean

    Public Property IsActive As Boolean Implements Interface_AvalonPane.IsActive
        Get
            Return _IsActive
        End Get
        Set(value As Boolean)
            _IsActive = value
            OnPropertyChanged(NameOf(IsActive))

        End Set
    End Property
    <Browsable(False)>
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _IsActive As Boolean


    Public Property Title As String Implements Interface_AvalonPane.Title
        Get
            Return _Title
        End Get
        Set(value As String)
            _Title = value
            OnPropertyChanged(NameOf(Title))
        End Set
    End Property
    <Browsable(False)>
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _Title As String = "Prüfplan"

    Public Property CanClose As Boolean Implements Interface_AvalonPane.CanClose
        Get
            Return _CanClose
        End Get
        Set(value As Boolean)
            _CanClose = value
            OnPropertyChanged(NameOf(CanClose))
        End Set
    End Property
    <Browsable(False)>
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _CanClose As Boolean = True


    Public Property IsVisible As Boolean Implements Interface_AvalonPane.IsVisible
        Get
            Return _IsVisible
        End Get
        Set(value As Boolean)
            _IsVisible = value
            OnPropertyChanged(NameOf(IsVisible))
        End Set
    End Property
    <Browsable(False)>
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _IsVisible As Boolean = False

#End Region

#Region "ExportToIXVIVANIpp"

#Region "ExportToIXVIVANIppMethod"

    ''' <summary>
    ''' Runs the whole export. It prepares shared state, runs ExportToIXVIVANIppAsync on a
    ''' thread-pool task, shows the measured-features document and checks the returned error codes.
    ''' The CSV is written only when no blocking code is present. As an Async Sub it returns to its
    ''' caller at the Await and handles its own exceptions.
    ''' </summary>
    Private Async Sub ExportToIXVIVANIppMethod()
        ' Re-Entrancy-Guard: Nur eine Ausführung gleichzeitig
        ' Wenn bereits ein Export läuft → Cancel statt Doppelstart
        If _isExporting Then
            _exportCts?.Cancel()
            Exit Sub
        End If

        ' Streams für den finally-Block vorab deklarieren
        Dim fs As FileStream = Nothing
        Dim sw As StreamWriter = Nothing

        Try
            _isExporting = True
            ' ResultOfExportToIPP is accessed through the type, so it is shared. It is reset here
            ' and later replaced by the result of the task.
            IXVIVANIppExport.ResultOfExportToIPP = New List(Of IXVIVANIppExport.ENUM_ERROR)

            ' Shared Collections vor dem Export leeren (wichtig bei wiederholtem Export)
            ExportToIXVIVANIpp.CommandNotPresentInPPList = New System.Collections.Concurrent.ConcurrentBag(Of String)
            ExportToIXVIVANIpp.CSVLinesForExport = New System.Collections.Concurrent.ConcurrentQueue(Of String)

            ' Multithreading is switched on for every run started here.
            ExportToIXVIVANIpp.IsMultiThreadingEnabled = True
            Dim value = CInt(Environment.ProcessorCount * 0.75)
            ' Example: 4 processors give 3 threads. 6 give 4.5, which CInt rounds to even, so 4.
            ' 16 give 12, capped at 8. 1 or 2 processors give 1 or 2, which the minimum raises to
            ' 2.
            ExportToIXVIVANIpp.NumberOfThreads = Math.Max(2, Math.Min(value, 8))

            Dim _OutputFileIXVIVANIppNotExists As Boolean = False

            If Not ExportToIXVIVANIpp.FIOutputFileIXVIVANIpp Is Nothing Then
                ' A missing output folder opens the save dialog. If the user cancels it, the
                ' previous path is kept and the export continues with it.
                If Not ExportToIXVIVANIpp.FIOutputFileIXVIVANIpp.Directory.Exists Then
                    _OutputFileIXVIVANIppNotExists = True
                    CustomMessageBox.Show($"Directory not found: {vbCrLf}{vbCrLf}{ExportToIXVIVANIpp.FIOutputFileIXVIVANIpp.Directory.FullName}", $"{ConstClassName} - ExportToIXVIVANIppMethod", MessageBoxButton.OK, MessageBoxImage.Information)
                End If
            End If

            If _OutputFileIXVIVANIppNotExists Then Call SelectOutputFile()

            ' The old file is deleted before exporting. If blocking errors later prevent the
            ' write, no old CSV remains at that path.
            If ExportToIXVIVANIpp.FIOutputFileIXVIVANIpp.Exists Then ExportToIXVIVANIpp.FIOutputFileIXVIVANIpp.Delete()

            ' ========================================
            ' PCD-Connect deaktivieren (wie bei Messdateien)
            ' ========================================
            VM_MainWindow.VM_PCDConnect.IsFirstPCDConnectAfterStart = False
            If VM_MainWindow.VM_PCDConnect.IsPCDVisible Then
                VM_MainWindow.VM_PCDConnect.IsPCDVisible = False
            End If

            ' ========================================
            ' Status-Bar initialisieren
            ' ========================================
            VM_MainWindow.VM_StatusBar.Progress.Visibility = Visibility.Visible

            ' CancellationTokenSource anlegen und in StatusBarViewModel registrieren
            _exportCts = New CancellationTokenSource()
            ' Created here, so OnExportProgress reports are posted back to the context this method
            ' runs on.
            _exportProgress = New System.Progress(Of ClsStatusBarInfo)(AddressOf Me.OnExportProgress)
            VM_MainWindow.VM_StatusBar.CancellationTokenSource = _exportCts

            ' ========================================
            ' Cursor setzen
            ' ========================================
            SwitchCursor(Cursors.Wait)

            ExportToIXVIVANIpp.PP = VM_MainWindow.VM_PCDConnect.PCD.ActivePartProgram
            ' For interactive runs, the values edited in IXVIVANIppHeaderModel replace those read
            ' from the routine.
            If Not ExportToIXVIVANIpp.IsExportFromCommandLine Then
                ExportToIXVIVANIpp.Partnumber = IXVIVANIppHeaderModel.Partnumber
                ExportToIXVIVANIpp.InspectionCategory = IXVIVANIppHeaderModel.InspectionCategory
                ExportToIXVIVANIpp.ComponentVariant = IXVIVANIppHeaderModel.ComponentVariant
                ExportToIXVIVANIpp.InspectionGroup = IXVIVANIppHeaderModel.InspectionGroup
                ExportToIXVIVANIpp.ProductionState = IXVIVANIppHeaderModel.ProductionState
                ExportToIXVIVANIpp.InspectionOrder = IXVIVANIppHeaderModel.InspectionOrder
                ExportToIXVIVANIpp.ProductionDevice = IXVIVANIppHeaderModel.ProductionDevice
            End If
            ' Task.Run moves the async export onto the thread pool so the window stays responsive.
            ' The Await then resumes on the original context, where the following code updates
            ' view models. Cancellation arrives as OperationCanceledException and is only traced.
            Trace.WriteLine($"ExportToIXVIVANIppMethod - ExportToIXVIVANIppAsync start")

            ' Prüfplan-Zeiten-Timer stoppen, damit kein Editieren im Prüfplan möglich ist
            If VM_MainWindow.VM_PCDConnect.DispatcherTimer_PCD IsNot Nothing Then VM_MainWindow.VM_PCDConnect.DispatcherTimer_PCD.IsEnabled = False
            If VM_MainWindow.VM_PCDConnect.DispatcherTimer_PP IsNot Nothing Then VM_MainWindow.VM_PCDConnect.DispatcherTimer_PP.IsEnabled = False

            ' ========================================
            ' Export ausführen (immer im Background-Thread)
            ' ========================================
            IXVIVANIppExport.ResultOfExportToIPP = Await System.Threading.Tasks.Task.Run(Async Function() Await ExportToIXVIVANIpp.ExportToIXVIVANIppAsync(_exportProgress, _exportCts.Token, Nothing))

            ' ========================================
            ' Progress-Informationen aufbereiten
            ' ========================================
            ' Load measured feature partprogram snapshot
            Try
                ' The measured-features document is shown only for interactive runs. A failure
                ' while loading it is traced and does not stop the CSV from being written.
                If Not ExportToIXVIVANIpp.IsExportFromCommandLine Then
                    If ExportToIXVIVANIpp?.ImportCSVFileFromComment?.FeatureList IsNot Nothing Then
                        If Me.VM_MeasuredFeatures Is Nothing Then
                            Me.VM_MeasuredFeatures = New ClsMeasuredFeaturesPresenter()
                        End If

                        ' Remove followed by Add puts the presenter into _files exactly once, at
                        ' the end, whether or not it was there before. The suppress flag is True
                        ' only during this pair.
                        _suppressFilesCollectionReset = True
                        _files.Remove(VM_MeasuredFeatures)
                        _files.Add(VM_MeasuredFeatures)
                        _suppressFilesCollectionReset = False

                        Me.VM_MeasuredFeatures.LoadFeatures(ExportToIXVIVANIpp.ImportCSVFileFromComment.FeatureList, ExportToIXVIVANIpp.ImportCSVFileFromComment.HeaderFieldsTrimmedList)
                        ' Activating the document and maximizing the window give the loaded
                        ' features the full window. OnMeasuredFeaturesDocumentClosed reverses
                        ' both.
                        ActiveDocument = Me.VM_MeasuredFeatures
                        WindowState = WindowState.Maximized
                    End If
                End If
            Catch loadEx As Exception
                Trace.WriteLine($"ExportToIXVIVANIppMethod - LoadFeatures failed: {loadEx.Message}")
            End Try

            ' ========================================
            ' Abschluss - Popup schließen & Status-Bar aufräumen
            ' ========================================
            CloseProgressWindow()

            Dim _ProgressBar As ClsProgressBarPresenter = VM_MainWindow.VM_StatusBar.ProgressBar
            Dim _HauptaktivitaetTextBox As ViewModel_TextBox = VM_MainWindow.VM_StatusBar.Hauptaktivität
            Dim _ProgressTextBox As ViewModel_TextBox = VM_MainWindow.VM_StatusBar.Progress

            ' Status bar shows the finished text. Bar and count are hidden before the result boxes
            ' appear.
            _HauptaktivitaetTextBox.Text = Localize.Activity.Fertig
            _ProgressTextBox.Text = String.Empty
            _ProgressBar.Visibility = Visibility.Collapsed
            _ProgressTextBox.Visibility = Visibility.Hidden

            ' PCD-Connect Visibility wiederherstellen (wie bei Messdateien)
            VM_MainWindow.VM_PCDConnect.IsPCDVisible = True

            ' Only the header comment, exception and missing-header codes block the write.
            ' Unsupported feature types and missing commands are reported, but the CSV is still
            ' written. The old-label code is ignored.
            Dim _IsExportPossible As Boolean = True

            For Each E As IXVIVANIppExport.ENUM_ERROR In IXVIVANIppExport.ResultOfExportToIPP
                Select Case E
                    ' Each code in the list shows its own box. A result with both
                    ' HEADER_PARTNUMBER_MISSING and HEADER_INSPECTIONCATEGORY_MISSING shows the
                    ' header box twice. These error boxes also appear in silent runs.
                    Case IXVIVANIppExport.ENUM_ERROR.HEADER_COMMENT_NOT_FOUND
                        CustomMessageBox.Show($"The Header comment is missing.{vbCrLf}{vbCrLf}{Localize.Message.ExportToIXVIVANIppNotPossible}.", $"IXVIVANIpp Export - Header Comment not found", MessageBoxButton.OK, MessageBoxImage.Error)
                        _IsExportPossible = False
                    Case IXVIVANIppExport.ENUM_ERROR.EXCEPTION_FOUND
                        CustomMessageBox.Show($"An exception was thrown.{vbCrLf}{vbCrLf}The export to IXVIVANIpp is not possible.", $"IXVIVANIpp Export - Exception", MessageBoxButton.OK, MessageBoxImage.Error)
                        _IsExportPossible = False
                    Case IXVIVANIppExport.ENUM_ERROR.UNSUPPORTED_FEATURETYPES_FOUND
                        If ExportToIXVIVANIpp.UnsupportedFeatureTypes.Count > 0 Then
                            ' Joins the names into a list such as "A, B, C" for the message.
                            Dim s_UnsupportedFeatureTypes = String.Join(","c, ExportToIXVIVANIpp.UnsupportedFeatureTypes).Replace(",", ", ")
                            If Not ExportToIXVIVANIpp.IsSilentExport Then
                                CustomMessageBox.Show($"{Localize.Message.TheseFeatureTypesAreNotSupported}:{vbCrLf}{vbCrLf}{s_UnsupportedFeatureTypes}", $"IXVIVANIpp Export - {Localize.Caption.UnsupportedFeatureTypes}", MessageBoxButton.OK, MessageBoxImage.Information)
                            End If
                        End If
                    Case IXVIVANIppExport.ENUM_ERROR.HEADER_BMWIPPHEADERLABEL_MISSING,
                         IXVIVANIppExport.ENUM_ERROR.HEADER_PARTNUMBER_MISSING,
                         IXVIVANIppExport.ENUM_ERROR.HEADER_INSPECTIONCATEGORY_MISSING

                        CustomMessageBox.Show($"Header information is missing in this measurement routine.{vbCrLf}{vbCrLf}These 3 PC-DMIS commands are mandatory for the export to IXVIVANIpp:{vbCrLf}{vbCrLf}BMWIPP_HEADER=LABEL/{vbCrLf}ASSIGN/BMWIPP_PARTNUMBER='Number'{vbCrLf}ASSIGN/BMWIPP_INSPECTIONCATEGORY='Category'", $"IXVIVANIpp Export - Header information is missing", MessageBoxButton.OK, MessageBoxImage.Error)
                        _IsExportPossible = False

                    Case IXVIVANIppExport.ENUM_ERROR.COMMAND_NOT_FOUND
                        If ExportToIXVIVANIpp.CommandNotPresentInPPList.Count > 0 Then
                            Dim s_UnsupportedFeatureTypes = String.Join(","c, ExportToIXVIVANIpp.CommandNotPresentInPPList).Replace(",", ", ")
                            ' The missing-commands note is suppressed through
                            ' IsSilentFromCommandOrDialog, while the unsupported-types note above
                            ' checks only IsSilentExport.
                            If Not ExportToIXVIVANIpp.IsSilentFromCommandOrDialog Then
                                CustomMessageBox.Show($"{Localize.Message.TheseFeatureTypesAreNotPresentInMeasurementRoutine}:{vbCrLf}{vbCrLf}{s_UnsupportedFeatureTypes}", $"IXVIVANIpp Export - {Localize.Caption.MissingFeatures}", MessageBoxButton.OK, MessageBoxImage.Information)
                            End If
                        End If
                    Case IXVIVANIppExport.ENUM_ERROR.OLD_BMWIPP_LABEL_DefinitionLabel_NOT_FOUND 'Kein Eintrag und auch kein Fehler-Dialog
                        'keine Aktion erforderlich
                End Select
            Next

            If _IsExportPossible Then
                Trace.WriteLine($"IsExportPossible - {_IsExportPossible}")

                ' ========================================
                ' CSV-Datei ausgeben
                ' ========================================
                fs = New FileStream(ExportToIXVIVANIpp.FIOutputFileIXVIVANIpp.FullName, FileMode.Create, FileAccess.Write)
                ' Lines are written in the order the ConcurrentQueue yields them, which is the
                ' order they were enqueued. FileMode.Create replaces any file that has appeared in
                ' the meantime.
                sw = New StreamWriter(fs)

                For Each CSVLine In ExportToIXVIVANIpp.CSVLinesForExport
                    sw.WriteLine(CSVLine)
                Next
                ' Closing the writer also closes its stream. Both are set to Nothing so the
                ' Finally does not close them again.
                sw.Close() : sw = Nothing
                fs.Close() : fs = Nothing

                If Not ExportToIXVIVANIpp.IsSilentFromCommandOrDialog Then
                    ' Uses the check-mark image and a fixed scale of 1.0, unlike the close prompt,
                    ' which uses GetCurrentAppScale.
                    CustomMessageBox.Show($"{Localize.Message.TheMeasuredFeatureWereSuccessfullyExportedTo}:{vbCrLf}{vbCrLf}{ExportToIXVIVANIpp.FIOutputFileIXVIVANIpp.FullName}", $"IXVIVANIpp Export", MessageBoxButton.OK, ImageSource_GrünerHaken, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, 1.0)
                End If
                ' A new FileInfo, because FileInfo caches its state. Exists and the tooltips then
                ' describe the file that was just written.
                ExportToIXVIVANIpp.FIOutputFileIXVIVANIpp = New FileInfo(ExportToIXVIVANIpp.FIOutputFileIXVIVANIpp.FullName)
            End If

            ' Exit Sub inside Try still runs the Finally, so the cleanup and the silent close also
            ' happen after success.
            Exit Sub
        Catch ex As OperationCanceledException
            Trace.WriteLine($"ExportToIXVIVANIppMethod - Cancelled: {ex.Message}")
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, $"{ConstClassName} - ExportToIXVIVANIppMethod", MessageBoxButton.OK, MessageBoxImage.Warning)
        Finally
            ' Cleared on success, cancellation and error alike, so a later request can start a new
            ' export.
            _isExporting = False

            ' Streams sicher schließen, falls vorhanden
            If sw IsNot Nothing Then
                sw.Close()
                sw = Nothing
            End If
            If fs IsNot Nothing Then
                fs.Close()
                fs = Nothing
            End If

            ' ========================================
            ' Aufräumen - Status-Bar zurücksetzen
            ' ========================================
            If VM_MainWindow.VM_PCDConnect.PCD IsNot Nothing Then
                ' PCD visibility is restored only while a PCD connection exists.
                VM_MainWindow.VM_PCDConnect.IsPCDVisible = True
            End If
            VM_MainWindow.VM_StatusBar.Progress.Text = String.Empty
            VM_MainWindow.VM_StatusBar.ProgressBar.Visibility = Visibility.Collapsed
            SwitchCursor(Cursors.Arrow)

            ' Prüfplan-Zeiten-Timer wieder aktivieren
            If VM_MainWindow.VM_PCDConnect.DispatcherTimer_PCD IsNot Nothing Then VM_MainWindow.VM_PCDConnect.DispatcherTimer_PCD.IsEnabled = True
            If VM_MainWindow.VM_PCDConnect.DispatcherTimer_PP IsNot Nothing Then VM_MainWindow.VM_PCDConnect.DispatcherTimer_PP.IsEnabled = True

            ' CancellationTokenSource abmelden
            VM_MainWindow.VM_StatusBar.CancellationTokenSource = Nothing

            ' Wenn der Aufruf silent war, muss das Programm geschlossen werden
            If (ExportToIXVIVANIpp.IsSilentExport OrElse (Me.IsOutputFileFromCommandline)) Then
                ' Silent and command-line runs end the application after the export, also after a
                ' cancellation or an error. Because IsCloseApplicationSilent is set,
                ' Command_Closing closes without asking.
                IsCloseApplicationSilent = True
                Dim _CloseApplicationMessage As CloseApplicationMessage = New CloseApplicationMessage("Exit")
                WeakReferenceMessenger.Default.Send(_CloseApplicationMessage)
            End If
        End Try
    End Sub
#End Region

#End Region

End Class
