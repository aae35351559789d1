' Supplies the property-grid commands of a CSV feature: one writes the hits or section planes of
' the selected value into the PCDLRN routine, one deletes the group they were written to, and one
' runs a nested relay command. Each command receives the grid's PropertyEntry as its parameter and
' branches on the runtime type of the entry's Value. Each command is built on first access and
' cached in its backing field. The write command's CanExecute calls the remove command's
' CanExecute, which can initialize the item and attach a group wrapper to it, so checking
' availability also changes item state. Cursor changes are sent as messenger messages, not set
' directly on a window.
Option Strict On
Option Explicit On

Imports System.ComponentModel
Imports PCDLRN
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Controls
Imports System.Windows.Media.Converters
Imports Common.BasisKlassen.CommandHandler
Imports Common.BasisKlassen.RelayCommand
Imports CommunityToolkit.Mvvm.Messaging
Imports Common.BasisKlassen.BasisMessages
Imports Common.ProcessINSFile.VWLochmessung

Namespace ProcessINSFile
    Partial Public Class ClsCSVFeature
        Implements System.ICloneable
        Implements System.ComponentModel.INotifyPropertyChanged
        Implements ICSVFeature



#Region "Commands"


        ''' <summary>
        ''' Writes the selected grid value into the routine. It is only offered while the remove
        ''' command reports that the value's group is not yet present.
        ''' </summary>
        Public ReadOnly Property Command_WriteVectorPointsToPCD() As RelayCommand
            Get
                ' The command is built once and then reused, so every bound control shares one
                ' instance and its CanExecute state.
                If _Command_WriteVectorPointsToPCD Is Nothing Then
                    _Command_WriteVectorPointsToPCD = New RelayCommand(Sub(obj As Object)
                                                                           ' The caption names the class and this command and
                                                                           ' titles the warning box shown on failure.
                                                                           Dim Caption As String = String.Format("{0} - {1}", ConstClassName, "Command_WriteVectorPointsToPCD")
                                                                           Try
                                                                               Dim PropertyGridEntry As WpfCustomControlLib.SimplePropertyGrid.PropertyEntry = TryCast(obj, WpfCustomControlLib.SimplePropertyGrid.PropertyEntry)
                                                                               ' A parameter that is not a PropertyEntry ends the
                                                                               ' call before the cursor changes, so no Wait cursor
                                                                               ' is left behind.
                                                                               If PropertyGridEntry Is Nothing Then Exit Sub

                                                                               ' Wait is set before the write starts, and the
                                                                               ' cursor goes back to Arrow on both the normal and
                                                                               ' the exception path below.
                                                                               SwitchCursor(Input.Cursors.Wait)

                                                                               ' selectedValue is a class field, not a local. Every
                                                                               ' Execute and CanExecute lambda in this file assigns
                                                                               ' it before reading it, so each call overwrites
                                                                               ' whatever value the previous command left there.
                                                                               selectedValue = PropertyGridEntry.Value
                                                                               ' The first matching TypeOf branch wins, so if one
                                                                               ' listed class derives from a later one, the earlier
                                                                               ' branch decides. The two section-plane types call
                                                                               ' SchreibeAlleSchnittebenenNachPCD, and the other
                                                                               ' six call WriteAllHitsToPCD. A value of any other
                                                                               ' type matches no branch and is ignored.
                                                                               If TypeOf selectedValue Is VWLochmessung.ClsMessungHoleTELRILIN Then
                                                                                   CType(selectedValue, VWLochmessung.ClsMessungHoleTELRILIN).WriteAllHitsToPCD()
                                                                               ElseIf TypeOf selectedValue Is VWLochmessung.ClsMessungPlungedHoleWithEdgePoints Then
                                                                                   CType(selectedValue, VWLochmessung.ClsMessungPlungedHoleWithEdgePoints).WriteAllHitsToPCD()
                                                                               ElseIf TypeOf selectedValue Is VWLochmessung.ClsMessungLayoutFeature Then
                                                                                   CType(selectedValue, VWLochmessung.ClsMessungLayoutFeature).WriteAllHitsToPCD()
                                                                               ElseIf TypeOf selectedValue Is VWLochmessung.ClsMessungLayoutSchnittebenen Then
                                                                                   CType(selectedValue, VWLochmessung.ClsMessungLayoutSchnittebenen).SchreibeAlleSchnittebenenNachPCD()
                                                                               ElseIf TypeOf selectedValue Is VWLochmessung.ClsVWHits Then
                                                                                   CType(selectedValue, VWLochmessung.ClsVWHits).WriteAllHitsToPCD()
                                                                               ElseIf TypeOf selectedValue Is VWLochmessung.ClsVWEdgePoints Then
                                                                                   CType(selectedValue, VWLochmessung.ClsVWEdgePoints).WriteAllHitsToPCD()
                                                                               ElseIf TypeOf selectedValue Is VWLochmessung.ClsVectorPoints Then
                                                                                   CType(selectedValue, VWLochmessung.ClsVectorPoints).WriteAllHitsToPCD()
                                                                               ElseIf TypeOf selectedValue Is VWLochmessung.ClsSchnittebenen Then
                                                                                   CType(selectedValue, VWLochmessung.ClsSchnittebenen).SchreibeAlleSchnittebenenNachPCD()
                                                                               End If


                                                                               ' This line is also reached when no branch matched,
                                                                               ' so the Wait cursor never stays on screen.
                                                                               SwitchCursor(Input.Cursors.Arrow)
                                                                           Catch ex As System.Exception
                                                                               SwitchCursor(Input.Cursors.Arrow)
                                                                               ' An exception from a writer is shown as a warning
                                                                               ' and not rethrown, so the command stays usable for
                                                                               ' another attempt.
                                                                               System.Windows.MessageBox.Show(ex.Message, Caption, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
                                                                           End Try
                                                                       End Sub,
                                                       Function(obj As Object) As Boolean
                                                           ' CanExecute repeats the entry check. It returns
                                                           ' False for anything that is not a PropertyEntry, so
                                                           ' the grid disables the button for rows that are not
                                                           ' features.
                                                           Dim PropertyGridEntry As WpfCustomControlLib.SimplePropertyGrid.PropertyEntry = TryCast(obj, WpfCustomControlLib.SimplePropertyGrid.PropertyEntry)
                                                           If PropertyGridEntry Is Nothing Then Return False


                                                           selectedValue = PropertyGridEntry.Value
                                                           ' A row with no value cannot be written.
                                                           If selectedValue Is Nothing Then
                                                               Return False
                                                           ElseIf TypeOf selectedValue Is VWLochmessung.ClsMessungHoleTELRILIN OrElse
                                                                  TypeOf selectedValue Is VWLochmessung.ClsMessungPlungedHoleWithEdgePoints OrElse
                                                                  TypeOf selectedValue Is VWLochmessung.ClsMessungLayoutFeature OrElse
                                                                  TypeOf selectedValue Is VWLochmessung.ClsMessungLayoutSchnittebenen OrElse
                                                                  TypeOf selectedValue Is VWLochmessung.ClsVWHits OrElse
                                                                  TypeOf selectedValue Is VWLochmessung.ClsVWEdgePoints OrElse
                                                                  TypeOf selectedValue Is VWLochmessung.ClsVectorPoints OrElse
                                                                  TypeOf selectedValue Is VWLochmessung.ClsSchnittebenen Then

                                                               ' This makes write and remove mutually exclusive.
                                                               ' Example: a ClsVWHits whose group already exists in
                                                               ' the routine makes remove CanExecute return True,
                                                               ' so write returns False. After the group is
                                                               ' deleted, the lookup yields Nothing, remove returns
                                                               ' False, and write returns True. Because the remove
                                                               ' check runs here, its initialization and wrapper
                                                               ' side effects also happen when only the write
                                                               ' button is queried.
                                                               If Command_RemoveVectorPointsFromPCD.CanExecute(obj) Then
                                                                   Return False
                                                               Else
                                                                   Return True
                                                               End If

                                                           Else
                                                               ' Types outside the eight supported ones never
                                                               ' enable writing.
                                                               Return False
                                                           End If


                                                       End Function)
                End If
                Return _Command_WriteVectorPointsToPCD
            End Get
        End Property

        ''' <summary>
        ''' Removes the routine group that belongs to the selected value. Its CanExecute also
        ''' prepares the item for Execute by attaching a wrapper of its group command.
        ''' </summary>
        Public ReadOnly Property Command_RemoveVectorPointsFromPCD() As RelayCommand
            Get
                If _Command_RemoveVectorPointsFromPCD Is Nothing Then
                    ' Execute is the named method further below. The lambda decides availability
                    ' and stores the group wrapper on the item, which Execute later reads back.
                    _Command_RemoveVectorPointsFromPCD = New RelayCommand(AddressOf _Me_RemoveVectorPointsFromPCD,
                                                       Function(obj As Object) As Boolean
                                                           Dim PropertyGridEntry As WpfCustomControlLib.SimplePropertyGrid.PropertyEntry = TryCast(obj, WpfCustomControlLib.SimplePropertyGrid.PropertyEntry)
                                                           If PropertyGridEntry Is Nothing Then Return False

                                                           ' The shared field is overwritten here too, so a
                                                           ' write-command check that runs this lambda leaves
                                                           ' the same value in selectedValue.
                                                           selectedValue = PropertyGridEntry.Value
                                                           If selectedValue Is Nothing Then
                                                               Return False
                                                           Else
                                                               Dim T As Type = selectedValue.GetType
                                                               ' Each branch follows one pattern. It looks up the
                                                               ' item's group command by PCDGroupName in the item's
                                                               ' cmds and returns False if the lookup yields
                                                               ' Nothing. If the item has no wrapper yet, it wraps
                                                               ' that command in WStartGroup. Then it returns True.
                                                               If TypeOf selectedValue Is VWLochmessung.ClsMessungHoleTELRILIN Then
                                                                   Dim ActualItem As VWLochmessung.ClsMessungHoleTELRILIN = CType(selectedValue, VWLochmessung.ClsMessungHoleTELRILIN)
                                                                   ' The group name is the key into the routine's
                                                                   ' commands. A missing group is what makes write
                                                                   ' available instead of remove.
                                                                   Dim ActualComand As PCDLRN.Command = ActualItem.cmds.Item(ActualItem.PCDGroupName)
                                                                   If ActualComand Is Nothing Then Return False
                                                                   ' The wrapper is created only when none is stored,
                                                                   ' so an item keeps the first wrapper it received
                                                                   ' across repeated CanExecute calls.
                                                                   If ActualItem.WStartGroup Is Nothing Then
                                                                       ActualItem.WStartGroup = New Common.PCDWrapper.ClsCommandWrapper(ActualComand, Nothing)
                                                                   End If
                                                                   Return True
                                                               ElseIf TypeOf selectedValue Is VWLochmessung.ClsMessungPlungedHoleWithEdgePoints Then
                                                                   Dim ActualItem As VWLochmessung.ClsMessungPlungedHoleWithEdgePoints = CType(selectedValue, VWLochmessung.ClsMessungPlungedHoleWithEdgePoints)
                                                                   Dim ActualComand As PCDLRN.Command = ActualItem.cmds.Item(ActualItem.PCDGroupName)
                                                                   If ActualComand Is Nothing Then Return False
                                                                   If ActualItem.WStartGroup Is Nothing Then
                                                                       ActualItem.WStartGroup = New Common.PCDWrapper.ClsCommandWrapper(ActualComand, Nothing)
                                                                   End If

                                                                   Return True
                                                               ElseIf TypeOf selectedValue Is VWLochmessung.ClsMessungLayoutFeature Then
                                                                   Dim ActualItem As VWLochmessung.ClsMessungLayoutFeature = CType(selectedValue, VWLochmessung.ClsMessungLayoutFeature)
                                                                   Dim ActualComand As PCDLRN.Command = ActualItem.cmds.Item(ActualItem.PCDGroupName)
                                                                   If ActualComand Is Nothing Then Return False
                                                                   If ActualItem.WStartGroup Is Nothing Then
                                                                       ActualItem.WStartGroup = New Common.PCDWrapper.ClsCommandWrapper(ActualComand, Nothing)
                                                                   End If

                                                                   Return True
                                                               ElseIf TypeOf selectedValue Is VWLochmessung.ClsMessungLayoutSchnittebenen Then
                                                                   Dim ActualItem As VWLochmessung.ClsMessungLayoutSchnittebenen = CType(selectedValue, VWLochmessung.ClsMessungLayoutSchnittebenen)
                                                                   Dim ActualComand As PCDLRN.Command = ActualItem.cmds.Item(ActualItem.PCDGroupName)
                                                                   If ActualComand Is Nothing Then Return False
                                                                   If ActualItem.WStartGroup Is Nothing Then
                                                                       ActualItem.WStartGroup = New Common.PCDWrapper.ClsCommandWrapper(ActualComand, Nothing)
                                                                   End If

                                                                   Return True
                                                               ElseIf TypeOf selectedValue Is VWLochmessung.ClsVWHits Then
                                                                   Dim ActualItem As VWLochmessung.ClsVWHits = CType(selectedValue, VWLochmessung.ClsVWHits)
                                                                   ' ClsVWHits, like ClsVWEdgePoints below, is
                                                                   ' initialized with this feature and the grid row's
                                                                   ' display name when its group name is empty. The
                                                                   ' lookup then uses whatever group name Initialize
                                                                   ' leaves on the item.
                                                                   If String.IsNullOrEmpty(ActualItem.PCDGroupName) Then ActualItem.Initialize(Me, PropertyGridEntry.DisplayName)
                                                                   Dim ActualComand As PCDLRN.Command = ActualItem.cmds.Item(ActualItem.PCDGroupName)
                                                                   If ActualComand Is Nothing Then Return False
                                                                   If ActualItem.WStartGroup Is Nothing Then
                                                                       ActualItem.WStartGroup = New Common.PCDWrapper.ClsCommandWrapper(ActualComand, Nothing)
                                                                   End If

                                                                   Return True
                                                               ElseIf TypeOf selectedValue Is VWLochmessung.ClsVWEdgePoints Then
                                                                   Dim ActualItem As VWLochmessung.ClsVWEdgePoints = CType(selectedValue, VWLochmessung.ClsVWEdgePoints)
                                                                   ' This is the same lazy initialization as for hits,
                                                                   ' keyed on an empty PCDGroupName.
                                                                   If String.IsNullOrEmpty(ActualItem.PCDGroupName) Then ActualItem.Initialize(Me, PropertyGridEntry.DisplayName)
                                                                   Dim ActualComand As PCDLRN.Command = ActualItem.cmds.Item(ActualItem.PCDGroupName)
                                                                   If ActualComand Is Nothing Then Return False
                                                                   If ActualItem.WStartGroup Is Nothing Then
                                                                       ActualItem.WStartGroup = New Common.PCDWrapper.ClsCommandWrapper(ActualComand, Nothing)
                                                                   End If

                                                                   Return True
                                                               ElseIf TypeOf selectedValue Is VWLochmessung.ClsVectorPoints Then
                                                                   Dim ActualItem As VWLochmessung.ClsVectorPoints = CType(selectedValue, VWLochmessung.ClsVectorPoints)
                                                                   ' ClsVectorPoints is initialized when it has no
                                                                   ' CSVFeature, not when its group name is empty. An
                                                                   ' item that already has a feature keeps its existing
                                                                   ' group name even if that name is empty.
                                                                   If ActualItem.CSVFeature Is Nothing Then ActualItem.Initialize(Me, PropertyGridEntry.DisplayName)
                                                                   Dim ActualComand As PCDLRN.Command = ActualItem.cmds.Item(ActualItem.PCDGroupName)
                                                                   If ActualComand Is Nothing Then Return False
                                                                   If ActualItem.WStartGroup Is Nothing Then
                                                                       ActualItem.WStartGroup = New Common.PCDWrapper.ClsCommandWrapper(ActualComand, Nothing)
                                                                   End If

                                                                   Return True
                                                               ElseIf TypeOf selectedValue Is VWLochmessung.ClsSchnittebenen Then
                                                                   Dim ActualItem As VWLochmessung.ClsSchnittebenen = CType(selectedValue, VWLochmessung.ClsSchnittebenen)
                                                                   ' Section planes are looked up without any prior
                                                                   ' initialization, so their PCDGroupName must already
                                                                   ' be set by the time the grid queries the command.
                                                                   Dim ActualComand As PCDLRN.Command = ActualItem.cmds.Item(ActualItem.PCDGroupName)
                                                                   If ActualComand Is Nothing Then Return False
                                                                   If ActualItem.WStartGroup Is Nothing Then
                                                                       ActualItem.WStartGroup = New Common.PCDWrapper.ClsCommandWrapper(ActualComand, Nothing)
                                                                   End If

                                                                   Return True

                                                               End If


                                                           End If

                                                           ' Reached only for a non-null value of none of the
                                                           ' eight types, so remove stays disabled for it.
                                                           Return False
                                                       End Function)
                End If
                Return _Command_RemoveVectorPointsFromPCD
            End Get
        End Property

        ''' <summary>
        ''' Removes the group of the selected item, with all that was written into it, from the
        ''' routine. CanExecute has given the item the wrapper of its group command.
        ''' </summary>
        Private Sub _Me_RemoveVectorPointsFromPCD(obj As Object)
            ' Execute relies on CanExecute having run for the same entry, because only that call
            ' stores the wrapper read below.
            Try
                Dim PropertyGridEntry As WpfCustomControlLib.SimplePropertyGrid.PropertyEntry = TryCast(obj, WpfCustomControlLib.SimplePropertyGrid.PropertyEntry)
                If PropertyGridEntry Is Nothing OrElse PropertyGridEntry.Value Is Nothing Then Exit Sub
                ' CallByName reads WStartGroup late-bound, so one line serves all eight item
                ' types. A value without that property raises a MissingMemberException, which the
                ' Catch below shows as a warning.
                Dim wStartGroup As Common.PCDWrapper.ClsCommandWrapper = TryCast(CallByName(PropertyGridEntry.Value, "WStartGroup", CallType.Get), Common.PCDWrapper.ClsCommandWrapper)
                ' The null-conditional chain silently skips the deletion when no wrapper was
                ' stored or the wrapper has no group. Deleting the group removes everything that
                ' was written into it in one step.
                wStartGroup?.Uid.Group?.Delete()
            Catch ex As System.Exception
                ' Errors are reported with the class and method name in the title and are not
                ' rethrown.
                MessageBox.Show(ex.Message, $"{ConstClassName} - {NameOf(_Me_RemoveVectorPointsFromPCD)}", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        ''' <summary>
        ''' Runs a relay command that is itself the value of a grid row, so an action can appear as
        ''' a clickable property.
        ''' </summary>
        Public ReadOnly Property Command_ExecuteRelayCommand() As RelayCommand
            Get
                If _Command_ExecuteRelayCommand Is Nothing Then
                    _Command_ExecuteRelayCommand = New RelayCommand(Sub(obj As Object)
                                                                        Dim Caption As String = String.Format("{0} - {1}", ConstClassName, "Command_ExecuteRelayCommand")
                                                                        Try
                                                                            Dim PropertyGridEntry As WpfCustomControlLib.SimplePropertyGrid.PropertyEntry = TryCast(obj, WpfCustomControlLib.SimplePropertyGrid.PropertyEntry)
                                                                            If PropertyGridEntry Is Nothing Then Exit Sub

                                                                            ' Wait is shown while the nested command runs, and
                                                                            ' it is reset on both the normal and the exception
                                                                            ' path.
                                                                            SwitchCursor(Input.Cursors.Wait)

                                                                            selectedValue = PropertyGridEntry.Value
                                                                            ' Only values of the helper RelayCommand type are
                                                                            ' run. Any other value falls through without effect.
                                                                            If TypeOf selectedValue Is Common.Helper.nRelayCommand.RelayCommand Then

                                                                                Dim ActualItem As Common.Helper.nRelayCommand.RelayCommand = TryCast(selectedValue, Common.Helper.nRelayCommand.RelayCommand)
                                                                                If ActualItem IsNot Nothing Then
                                                                                    ' The nested command is executed with Nothing as its
                                                                                    ' parameter, so it cannot see the grid entry that
                                                                                    ' triggered it.
                                                                                    ActualItem.Execute(Nothing)

                                                                                End If

                                                                            End If


                                                                            ' Reached also when the value was not a runnable
                                                                            ' command, which restores the Arrow cursor.
                                                                            SwitchCursor(Input.Cursors.Arrow)
                                                                        Catch ex As System.Exception
                                                                            SwitchCursor(Input.Cursors.Arrow)
                                                                            System.Windows.MessageBox.Show(ex.Message, Caption, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
                                                                        End Try
                                                                    End Sub,
                                                       Function(obj As Object) As Boolean
                                                           Dim PropertyGridEntry As WpfCustomControlLib.SimplePropertyGrid.PropertyEntry = TryCast(obj, WpfCustomControlLib.SimplePropertyGrid.PropertyEntry)
                                                           If PropertyGridEntry Is Nothing Then Return False


                                                           selectedValue = PropertyGridEntry.Value
                                                           If selectedValue Is Nothing Then
                                                               Return False
                                                           ElseIf TypeOf selectedValue Is Common.Helper.nRelayCommand.RelayCommand Then

                                                               Dim ActualItem As Common.Helper.nRelayCommand.RelayCommand = TryCast(selectedValue, Common.Helper.nRelayCommand.RelayCommand)
                                                               If ActualItem IsNot Nothing Then
                                                                   ' Availability mirrors the nested command's own
                                                                   ' CanExecute, called with the same Nothing parameter
                                                                   ' that Execute passes.
                                                                   Return ActualItem.CanExecute(Nothing)

                                                               End If


                                                               Return False
                                                           Else
                                                               ' Null and non-command values keep the button
                                                               ' disabled.
                                                               Return False
                                                           End If


                                                       End Function)
                End If
                Return _Command_ExecuteRelayCommand
            End Get
        End Property

#End Region


        ''' <summary>
        ''' Requests a cursor change by sending a SwitchCursor message, so this class needs no
        ''' reference to any window.
        ''' </summary>
        Private Sub SwitchCursor(ByVal _Cursor As Input.Cursor)
            Dim Caption As String = String.Format("{0} - {1}", ConstClassName, "SwitchCursor")
            Try
                Dim ActualMSG As New SwitchCursor(_Cursor)
                ' The default WeakReferenceMessenger delivers the message to the recipients
                ' registered for SwitchCursor. With none registered, the cursor does not change,
                ' and the weak references do not keep recipients alive.
                WeakReferenceMessenger.Default.Send(ActualMSG)
            Catch ex As System.Exception
                ' Failures here use the custom message box, unlike the standard MessageBox used by
                ' the commands above.
                WpfCustomControlLib.CustomMessageBox.Show(ex.Message, Caption, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try

        End Sub


        ''' <summary>
        ''' Reads the probe radius and prehit that are current at the given command and passes them
        ''' on, so the hole points are computed for the probe state at that point in the routine.
        ''' </summary>
        Public Function Berechne_AlleVWLochPunkteInCADReference(ByVal wCmd As Common.PCDWrapper.ClsCommandWrapper) As VWLochmessung.ClsVWLochMessung
            Dim ProbeKugelRadius As Double = wCmd.GetCurrentTheoProbeRad()
            Dim Prehit As Double = wCmd.GetCurrentPrehit()

            ' This delegates to the overload that takes radius and prehit directly. Callers that
            ' already know both values can call it without a command wrapper.
            Return Berechne_AlleVWLochPunkteInCADReference(ProbeKugelRadius, Prehit)
        End Function


    End Class
End Namespace
