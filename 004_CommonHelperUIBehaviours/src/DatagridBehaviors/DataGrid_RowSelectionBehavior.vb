' Keeps each DataGrid row's selection in step with a Boolean property named "IsSelected" on the
' row's data item, in both directions. Setting the attached IsEnabled property to True on a
' DataGrid subscribes to its LoadingRow and UnloadingRow events. Each row that loads is wired to
' its item's PropertyChanged event and to its own Selected and Unselected events, and its
' selection is synced once from the item. The per-row PropertyChanged delegate is kept in a hidden
' attached property, so it can be unsubscribed when the row unloads. The item's property is found
' by reflection, so any type with a readable, writable IsSelected works.
Imports System.Reflection
Imports System.Windows
Imports System.Windows.Controls

Namespace DatagridBehaviors
    ''' <summary>
    ''' Only shared members plus a private constructor, so the behavior is used purely through the
    ''' attached property from XAML or code.
    ''' </summary>
    Public NotInheritable Class DataGrid_RowSelectionBehavior

        ' Public attached property to enable the behavior per-DataGrid
        Public Shared ReadOnly IsEnabledProperty As DependencyProperty =
            DependencyProperty.RegisterAttached(
            "IsEnabled",
            GetType(Boolean),
            GetType(DataGrid_RowSelectionBehavior),
            New PropertyMetadata(False, AddressOf OnIsEnabledChanged))

        ' Hidden attached property to store the row's property-change handler
        Private Shared ReadOnly RowVMHandlerProperty As DependencyProperty =
            DependencyProperty.RegisterAttached(
                "RowVMHandler",
                GetType(ComponentModel.PropertyChangedEventHandler),
                GetType(DataGrid_RowSelectionBehavior),
                New PropertyMetadata(Nothing))

        Private Sub New()
            ' no instances
        End Sub

        Public Shared Function GetIsEnabled(d As DependencyObject) As Boolean
            ' The default metadata value is False, so an element that never had the property set
            ' reads as disabled.
            Return CBool(d.GetValue(IsEnabledProperty))
        End Function

        Public Shared Sub SetIsEnabled(d As DependencyObject, value As Boolean)
            d.SetValue(IsEnabledProperty, value)
        End Sub

        Private Shared Sub OnIsEnabledChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
            Dim grid = TryCast(d, DataGrid)
            If grid Is Nothing Then Return

            ' The callback runs only when the value actually changes, so setting True twice does
            ' not subscribe the grid's events twice.
            If CBool(e.NewValue) Then
                ' Attach event handlers
                AddHandler grid.LoadingRow, AddressOf OnLoadingRow
                AddHandler grid.UnloadingRow, AddressOf OnUnloadingRow
            Else
                ' Detach event handlers
                RemoveHandler grid.LoadingRow, AddressOf OnLoadingRow
                RemoveHandler grid.UnloadingRow, AddressOf OnUnloadingRow
            End If
        End Sub

        ' Attached property accessors for the per-row handler storage
        Private Shared Function GetRowVMHandler(row As DataGridRow) As ComponentModel.PropertyChangedEventHandler
            ' Returns Nothing for a row that has never had a handler stored, which
            ' DetachRowHandlers treats as nothing to unsubscribe.
            Return DirectCast(row.GetValue(RowVMHandlerProperty), ComponentModel.PropertyChangedEventHandler)
        End Function

        Private Shared Sub SetRowVMHandler(row As DataGridRow, value As ComponentModel.PropertyChangedEventHandler)
            row.SetValue(RowVMHandlerProperty, value)
        End Sub

        Private Shared Sub OnLoadingRow(sender As Object, e As DataGridRowEventArgs)
            ' LoadingRow also fires when a row container is reused for another item under
            ' virtualization, which is why AttachRowHandlers starts by detaching.
            AttachRowHandlers(e.Row)
        End Sub

        Private Shared Sub OnUnloadingRow(sender As Object, e As DataGridRowEventArgs)
            DetachRowHandlers(e.Row)
        End Sub

        ''' <summary>
        ''' Detaching first keeps a reused row from ending up with Selected and Unselected
        ''' subscribed twice.
        ''' </summary>
        Private Shared Sub AttachRowHandlers(row As DataGridRow)
            ' Ensure any previously attached handlers are removed before adding new ones
            DetachRowHandlers(row)

            ' Attach to viewmodel property changed if it implements INotifyPropertyChanged
            Dim vm = TryCast(row.DataContext, ComponentModel.INotifyPropertyChanged)
            If vm IsNot Nothing Then
                ' The lambda captures the row so the change handler knows which row to update.
                ' Storing this exact delegate instance is what later allows RemoveHandler to find
                ' and remove it.
                Dim handler As New Global.System.ComponentModel.PropertyChangedEventHandler(
                    Sub(s, args) OnVMPropertyChanged(row, s, args))
                AddHandler vm.PropertyChanged, handler
                SetRowVMHandler(row, handler)
            End If

            ' Attach UI events to sync back to the VM
            AddHandler row.Selected, AddressOf OnRowSelected
            AddHandler row.Unselected, AddressOf OnRowUnselected

            ' Initialize row selection to match VM state
            Try
                Dim rowData = row.DataContext
                If rowData IsNot Nothing Then
                    Dim prop = rowData.GetType().GetProperty("IsSelected")
                    If prop IsNot Nothing Then
                        Dim val = prop.GetValue(rowData)
                        ' Convert.ToBoolean turns a Nothing value into False. A value that cannot
                        ' be converted throws, and the Catch below ignores it, leaving the row as
                        ' it was.
                        Dim boolVal = Convert.ToBoolean(val)
                        If row.IsSelected <> boolVal Then
                            ' Setting IsSelected here raises Selected or Unselected, but those
                            ' handlers find the item already matches and write nothing back.
                            row.IsSelected = boolVal
                        End If
                    End If
                End If
            Catch
                ' swallow exceptions during initialization sync
            End Try
        End Sub

        ''' <summary>
        ''' Each step has its own Try, so a failure while unsubscribing from the item still lets the
        ''' UI events be removed and the stored handler be cleared.
        ''' </summary>
        Private Shared Sub DetachRowHandlers(row As DataGridRow)
            ' Detach VM property-changed handler
            Try
                Dim vm = TryCast(row.DataContext, ComponentModel.INotifyPropertyChanged)
                Dim handler = GetRowVMHandler(row)
                If vm IsNot Nothing AndAlso handler IsNot Nothing Then
                    RemoveHandler vm.PropertyChanged, handler
                End If
            Catch
                ' swallow exceptions during detach
            End Try
            Try
                ' Also detach UI event handlers to avoid leaks
                RemoveHandler row.Selected, AddressOf OnRowSelected
                RemoveHandler row.Unselected, AddressOf OnRowUnselected
            Catch
            End Try

            ' Clearing the stored delegate means a second detach finds no handler and skips the
            ' item unsubscribe.
            SetRowVMHandler(row, Nothing)
        End Sub

        Private Shared Sub OnVMPropertyChanged(row As DataGridRow, sender As Object, e As ComponentModel.PropertyChangedEventArgs)
            ' Only an exact, case-sensitive "IsSelected" name triggers a sync; an empty or Nothing
            ' name, which signals that all properties changed, is ignored.
            If Not String.IsNullOrEmpty(e.PropertyName) AndAlso
               String.Equals(e.PropertyName, "IsSelected", StringComparison.Ordinal) Then
                ' Marshal the selection update to the UI thread so DataGrid selection changes occur on the UI thread
                row.Dispatcher.BeginInvoke(System.Windows.Threading.DispatcherPriority.Normal, New Action(Sub()
                                                                                             ' The item and its value are read again when the
                                                                                             ' queued call runs, not when the event fired, so the
                                                                                             ' row takes whatever value is current at that
                                                                                             ' moment.
                                                                                             Dim rowDataObj = row.DataContext
                                                                                             If rowDataObj IsNot Nothing Then
                                                                                                 Dim prop = rowDataObj.GetType().GetProperty("IsSelected")
                                                                                                 If prop IsNot Nothing Then
                                                                                                     Dim val = prop.GetValue(rowDataObj)
                                                                                                     Dim boolVal = Convert.ToBoolean(val)
                                                                                                     ' The comparison keeps an unchanged value from
                                                                                                     ' raising Selected or Unselected again.
                                                                                                     If row.IsSelected <> boolVal Then
                                                                                                         row.IsSelected = boolVal
                                                                                                     End If
                                                                                                 End If
                                                                                             End If
                                                                                         End Sub))
            End If
        End Sub

        ' Called when the user selects a row in the DataGrid; sync to the row's viewmodel
        Private Shared Sub OnRowSelected(sender As Object, e As RoutedEventArgs)
            ' Only a DataGridRow sender is handled. The item is written only when it is not
            ' already True, so the PropertyChanged it raises queues a sync that finds the row
            ' already selected and does nothing.
            Dim row = TryCast(sender, DataGridRow)
            If row Is Nothing Then Return
            Try
                Dim rowData = row.DataContext
                If rowData Is Nothing Then Return
                Dim prop = rowData.GetType().GetProperty("IsSelected")
                If prop Is Nothing Then Return
                Dim val = prop.GetValue(rowData)
                Dim boolVal = Convert.ToBoolean(val)
                If Not boolVal Then
                    prop.SetValue(rowData, True)
                End If
            Catch
                ' swallow exceptions during sync back to the VM
            End Try
        End Sub

        ''' <summary>
        ''' Mirror of OnRowSelected: writes False only when the item currently reads True, ending
        ''' the round trip the same way.
        ''' </summary>
        Private Shared Sub OnRowUnselected(sender As Object, e As RoutedEventArgs)
            Dim row = TryCast(sender, DataGridRow)
            If row Is Nothing Then Return
            Try
                Dim rowData = row.DataContext
                If rowData Is Nothing Then Return
                Dim prop = rowData.GetType().GetProperty("IsSelected")
                If prop Is Nothing Then Return
                Dim val = prop.GetValue(rowData)
                Dim boolVal = Convert.ToBoolean(val)
                If boolVal Then
                    prop.SetValue(rowData, False)
                End If
            Catch
                ' swallow exceptions during sync back to the VM
            End Try
        End Sub

    End Class
End Namespace
