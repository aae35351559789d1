' Prepares and runs the measurement read of an export, in the order ExportToIXVIVANIppAsync calls
' it. CreateTheDictionaryWithFeaturesOfInterest matches each part program's commands to plan
' features by ID and stores one feature-to-command dictionary per program.
' AssignAlignmentToFeaturesMeasuredInsideAnIterativeAlignment then gives each matched command
' inside an iterative alignment block that block's alignment. ReadMeasuredFeaturesAsync merges the
' per-program dictionaries, publishes found and missing features as views, and reads each matched
' feature with one shared PointData object. All three stop quietly when wMRs is Nothing and
' rethrow cancellation, and they show other errors through ShowMessageOnUIThread.
Imports System
Imports System.Collections.Concurrent
Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports System.Diagnostics
Imports System.IO
Imports System.Linq
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports System.Threading
Imports Common.SerializableCommentClasses
Imports System.Windows.Controls
Imports System.Windows.Data
Imports Common.BasisKlassen
Imports Common.PCDWrapper
Imports Common.WpfCustomControlLib
Imports System.Threading.Tasks
Imports System.Windows
Imports System.Windows.Threading

Partial Public Class IXVIVANIppExport

#Region "Import CSV File from IPP-DMS Comment"
    ''' <summary>
    ''' Works on the per-program dictionaries from CreateTheDictionaryWithFeaturesOfInterest, so it
    ''' must run after it. Blocks in a program whose dictionary is Nothing are passed over.
    ''' </summary>
    Private Sub AssignAlignmentToFeaturesMeasuredInsideAnIterativeAlignment(
        progress As IProgress(Of ClsStatusBarInfo),
        ct As CancellationToken)
        Dim SConstFunctionname As String = String.Format("{0} - {1}", ConstClassName, NameOf(AssignAlignmentToFeaturesMeasuredInsideAnIterativeAlignment))
        Dim tmpStatusBarInfo As ClsStatusBarInfo
        Try
            If wMRs Is Nothing Then Exit Try

            tmpStatusBarInfo = New ClsStatusBarInfo With {
                .IsIndeterminate = False
            }
            With tmpStatusBarInfo.ProgressbarOne
                .IsIndeterminate = False
                .Maximum = 100
                .Visibility = Visibility.Visible
            End With

            ' --- for the progressbar
            Dim total = wMRs.Count
            Dim index = 0

            Trace.WriteLine(String.Empty)
            Trace.WriteLine("+---------------------------------------------------------------------")
            Trace.WriteLine($"[{SConstFunctionname}]")
            Trace.WriteLine("+---------------------------------------------------------------------")

            For Each _PP As ClsPPWrapper In wMRs

                ct.ThrowIfCancellationRequested()

                tmpStatusBarInfo.Message = $"{_PP.PP.Name} …"
                ReportProgress(index, total, tmpStatusBarInfo, progress)
                ' Takes the alignment commands of type 12 from the program's sorted alignment
                ' dictionary; the trace below labels them ITER_ALIGN.
                Dim listOfUIds As List(Of ClsCommandWrapper) = _PP.WrappedCommands.SortedAlignmentUidDictionary.Values _
                                      .Where(Function(uid As ClsUID)
                                                 Return CType(uid.WrappedCmd?.Cmd?.Type, Integer?) = 12
                                             End Function) _
                                      .Select(Function(uid As ClsUID) uid.WrappedCmd).ToList()

                Trace.WriteLine($"  ↳ '{_PP.PP.Name}' – {listOfUIds.Count} ITER_ALIGN")

                Dim dict = _PP.DictionaryWithFeaturesOfInterest

                For Each cmd As ClsCommandWrapper In listOfUIds

                    ct.ThrowIfCancellationRequested()

                    Trace.WriteLine($"      · {cmd.ID}")

                    ' Commands without iterative alignment data are skipped before they are
                    ' appended to ListOfIterAlignments.
                    If cmd.WAlignment Is Nothing OrElse cmd.WAlignment.WIteratAlignCommand Is Nothing Then Continue For

                    ' ── Grenzen der Iterativen Ausrichtung aus den Attributen übernehmen ──
                    If _PP.ListOfIterAlignments Is Nothing Then
                        _PP.ListOfIterAlignments = New List(Of ClsAlignmentCommandWrapper)
                    End If
                    _PP.ListOfIterAlignments.Add(cmd.WAlignment.WIteratAlignCommand)

                    Dim iterAlignAttributes = cmd.WAlignment.WIteratAlignCommand.IterAligAttributes
                    Dim startLabel As String = iterAlignAttributes.StartLabel
                    Dim parent = iterAlignAttributes.ParentAlignment

                    ' The block starts at the command whose ID equals the start label, compared
                    ' without regard to case. If there is no such command, the block is ignored.
                    Dim startCmd = _PP.WrappedCommands?.FirstOrDefault(Function(x) String.Equals(x.ID, startLabel, StringComparison.OrdinalIgnoreCase))
                    If startCmd Is Nothing OrElse dict Is Nothing Then Continue For

                    Dim startI As Integer = startCmd.I
                    ' A feature belongs to the block when its index lies strictly between the
                    ' start label and the alignment command. For example, start 40 and alignment
                    ' 55 take indexes 41 to 54, and the two bounding commands themselves are
                    ' excluded.
                    Dim endI As Integer = cmd.I

                    ' ── Dictionary-Lookup: nur Features, deren I-Index im Alignment-Bereich liegt ──
                    Dim featuresInBlock = dict.Where(Function(kvpF) kvpF.Value IsNot Nothing AndAlso
                                                          kvpF.Value.I > startI AndAlso
                                                          kvpF.Value.I < endI) _
                                               .OrderBy(Function(kvpF) kvpF.Value.I) _
                                               .ToList()

                    ' ── Ergebnis in die Attribute der Iterativen Ausrichtung übertragen ──
                    iterAlignAttributes.DictionaryFeaturesMeasuredInAlignmentLoop =
                        New ConcurrentDictionary(Of Object, ClsCommandWrapper)(featuresInBlock)

                    Trace.WriteLine($"        ITER_ALIGN-Block '{cmd.ID}':  [{startI}..{endI}]  →  {featuresInBlock.Count} IXVIVAN-Features")

                    For Each kv In featuresInBlock
                        ' The matched command's alignment is replaced by this block's. Where
                        ' blocks overlap, the block handled later in the loop wins.
                        kv.Value.WAlignment = cmd.WAlignment

                        Dim f As ClsFeature = TryCast(kv.Key, ClsFeature)
                        Trace.WriteLine($"          ↳ '{f?.ID}'  I={kv.Value.I}  Zugewiesene Ausrichtung : {cmd.WAlignment.WIteratAlignCommand.IterAligAttributes.ParentAlignment.ID}")
                    Next
                Next
                index += 1
                ' The bar advances once per program, e.g. after 2 of 5 programs it shows 40 %.
                ReportProgress(index, total, tmpStatusBarInfo, progress)
            Next

        Catch ocex As OperationCanceledException
            Trace.WriteLine($"{SConstFunctionname} - Abgebrochen.")
            Throw
        Catch ex As Exception
            ' Other errors are only shown, so the export goes on without alignment assignments for
            ' the programs not yet handled.
            ShowMessageOnUIThread(ex.Message, SConstFunctionname, MessageBoxImage.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Builds, for every loaded part program, a dictionary from plan feature to the first command
    ''' of that program whose ID equals the feature key.
    ''' </summary>
    Private Sub CreateTheDictionaryWithFeaturesOfInterest(progress As IProgress(Of ClsStatusBarInfo), ct As CancellationToken)
        Dim SConstFunctionname As String = String.Format("{0} - {1}", ConstClassName, NameOf(CreateTheDictionaryWithFeaturesOfInterest))

        Try
            If wMRs Is Nothing Then Exit Sub
            If ImportCSVFileFromComment?.FeatureList Is Nothing Then Exit Sub

            Dim sw = Stopwatch.StartNew()

            Dim totalFeatures As Integer = ImportCSVFileFromComment.FeatureList.Count
            Dim totalPP As Integer = If(wMRs?.Count, 0)
            Dim doneFeatures As Integer = 0

            Dim sumAllCmds As Long = 0
            Dim sumLookups As Long = 0
            Dim sumMatches As Long = 0

            Dim tmpStatusBarInfo As ClsStatusBarInfo = New ClsStatusBarInfo With {
                .IsIndeterminate = False
            }
            With tmpStatusBarInfo.ProgressbarOne
                .IsIndeterminate = False
                .Maximum = 100
                .Visibility = Visibility.Visible
            End With

            ' ── Lookup-Dictionary EINMAL vor der Schleife aufbauen ─────────────────────────
            Dim swSetup = Stopwatch.StartNew()
            ' The copy uses a case-insensitive comparer, so a command ID pnt_1 matches a plan key
            ' PNT_1 whatever comparer FeatureList uses.
            Dim featureLookup As New Dictionary(Of String, ClsFeature)(
                ImportCSVFileFromComment.FeatureList,
                StringComparer.OrdinalIgnoreCase)
            swSetup.Stop()

            Trace.WriteLine(String.Empty)
            Trace.WriteLine("+---------------------------------------------------------------------")
            Trace.WriteLine($"[{SConstFunctionname}]")
            Trace.WriteLine($"  PPs: {totalPP}   |   Features (CSV): {totalFeatures}")
            Trace.WriteLine($"  Lookup-Vorbereitung: {swSetup.Elapsed.TotalMilliseconds:F2} ms")
            Trace.WriteLine("+---------------------------------------------------------------------")

            For Each _PP As ClsPPWrapper In wMRs
                ct.ThrowIfCancellationRequested()

                tmpStatusBarInfo.Message = $"{_PP.PP?.Name} …"
                ReportProgress(doneFeatures, totalPP, tmpStatusBarInfo, progress)

                Dim swPP = Stopwatch.StartNew()
                Dim cmdsCount As Long = 0
                Dim lookupCount As Long = 0
                Dim matchCount As Long = 0


                ' A fresh dictionary per program is keyed by the feature object. The same feature
                ' can therefore match in several programs, and ReadMeasuredFeaturesAsync later
                ' keeps the match from the program it meets first.
                Dim dict As New ConcurrentDictionary(Of Object, ClsCommandWrapper)
                Dim totalItems As Integer = If(_PP.LCVWrappedCommands?.Count, 0)
                Dim cmdProcessed = 0
                ' The second bar updates about a hundred times per program. For example, 2350
                ' commands give an interval of 23, plus a final update at 2350; programs with
                ' fewer than 100 commands update on every command.
                Dim progressInterval = System.Math.Max(1, totalItems \ 100)
                tmpStatusBarInfo.Two_IsActive = totalItems > 0
                tmpStatusBarInfo.Two_Maximum = totalItems
                tmpStatusBarInfo.Two_Value = 0
                tmpStatusBarInfo.Two_Text = $"0 / {totalItems}"
                ReportProgress(doneFeatures, totalPP, tmpStatusBarInfo, progress)

                If _PP.LCVWrappedCommands IsNot Nothing Then
                    For Each cmd As ClsCommandWrapper In _PP.LCVWrappedCommands.OfType(Of ClsCommandWrapper)()

                        ct.ThrowIfCancellationRequested()

                        cmdsCount += 1
                        cmdProcessed += 1

                        If cmd.ID IsNot Nothing Then
                            lookupCount += 1
                            Dim f As ClsFeature = Nothing
                            If featureLookup.TryGetValue(cmd.ID, f) Then
                                ' TryAdd keeps the first command with a given ID. Later commands
                                ' with the same ID in this program are neither stored nor counted
                                ' as matches.
                                If dict.TryAdd(f, cmd) Then matchCount += 1
                            End If

                            If f IsNot Nothing AndAlso f.IsDistanceFeature() Then
                                Dim s = cmd.IsDistancDimension
                            End If

                        End If

                        If cmdProcessed Mod progressInterval = 0 OrElse cmdProcessed = totalItems Then
                            tmpStatusBarInfo.Two_Value = cmdProcessed
                            tmpStatusBarInfo.Two_Text = $"{cmdProcessed} / {totalItems}"
                            ReportProgress(doneFeatures, totalPP, tmpStatusBarInfo, progress)
                        End If

                    Next
                End If
                ' This replaces any dictionary from an earlier run, so each export starts from
                ' fresh matches.
                _PP.DictionaryWithFeaturesOfInterest = dict
                swPP.Stop()
                sumAllCmds += cmdsCount
                sumLookups += lookupCount
                sumMatches += matchCount
                Trace.WriteLine($"  ↳ '{_PP.PP?.Name}'  Cmds={cmdsCount}  Lookups={lookupCount}  Treffer={matchCount}  Dauer={swPP.Elapsed.TotalMilliseconds:F2} ms")
                ' doneFeatures counts finished programs and drives the first bar against totalPP.
                doneFeatures += 1
                ReportProgress(doneFeatures, totalPP, tmpStatusBarInfo, progress)
            Next

            ' Progressbar-Text zurücksetzen
            tmpStatusBarInfo.Two_IsActive = False
            tmpStatusBarInfo.Two_Value = 0
            tmpStatusBarInfo.Two_Text = String.Empty
            ' Max(1, …) keeps this last report from dividing by zero when no program was loaded.
            ReportProgress(doneFeatures, System.Math.Max(1, totalPP), tmpStatusBarInfo, progress)

            ' ── Berechnungs-Features ─────────────────────────────────────
            Dim calculatedFeatures = featureLookup _
                       .Where(Function(kvp) kvp.Value.IsCalculatedDimensionFeature()) _
                       .ToDictionary(Function(kvp) kvp.Key,
                                    Function(kvp) kvp.Value,
                                    StringComparer.OrdinalIgnoreCase)
            sw.Stop()
            Trace.WriteLine("+---------------------------------------------------------------------")
            Trace.WriteLine($"[{SConstFunctionname}] FERTIG")
            Trace.WriteLine($"  PPs={totalPP}  Cmds={sumAllCmds}  Lookups={sumLookups}  Treffer={sumMatches}")
            Trace.WriteLine($"  Gesamtdauer: {sw.Elapsed.TotalMilliseconds:F2} ms  ({sw.Elapsed})")
            Trace.WriteLine("+---------------------------------------------------------------------")

        Catch ocex As OperationCanceledException
            Trace.WriteLine($"{SConstFunctionname} - Abgebrochen.")
            Throw
        Catch ex As Exception
            ' Errors other than cancellation are shown and swallowed, leaving dictionaries only
            ' for the programs finished before the error.
            ShowMessageOnUIThread(ex.Message, SConstFunctionname, MessageBoxImage.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the message on the WPF dispatcher thread, and without an application or dispatcher it
    ''' only writes the trace. From another thread, Invoke blocks until the user closes the box. A
    ''' failure while showing is written to the trace instead of propagating.
    ''' </summary>
    Private Shared Sub ShowMessageOnUIThread(message As String, caption As String, icon As MessageBoxImage)
        Try
            ' Versuche UI-Thread zu bekommen (WPF)
            Dim app = System.Windows.Application.Current
            If app Is Nothing OrElse app.Dispatcher Is Nothing Then
                ' Fallback: nur trace oder log
                Trace.WriteLine($"{caption}: {message}")
                Return
            End If

            If app.Dispatcher.CheckAccess() Then
                MessageBox.Show(message, caption, MessageBoxButton.OK, icon)
            Else
                app.Dispatcher.Invoke(Sub() MessageBox.Show(message, caption, MessageBoxButton.OK, icon))
            End If
        Catch ex As Exception
            Trace.WriteLine($"ShowMessageOnUIThread failed: {ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Does all its work synchronously on the calling thread and returns an already completed task,
    ''' so the Await in ExportToIXVIVANIppAsync continues as soon as this returns.
    ''' </summary>
    Private Function ReadMeasuredFeaturesAsync(progress As IProgress(Of ClsStatusBarInfo), ct As CancellationToken) As Task
        Dim SconstFunctionname As String = String.Format("{0} - {1}", ConstClassName, NameOf(ReadMeasuredFeaturesAsync))

        Dim pointData As PCDLRN.PointData = Nothing

        Try
            ct.ThrowIfCancellationRequested()

            If wMRs Is Nothing Then Return Task.CompletedTask
            If ImportCSVFileFromComment?.FeatureList Is Nothing Then Return Task.CompletedTask

            Dim tmpStatusBarInfo = New ClsStatusBarInfo() With {
                .IsIndeterminate = False
            }
            tmpStatusBarInfo.ProgressbarOne.IsIndeterminate = False
            tmpStatusBarInfo.ProgressbarOne.Maximum = 100
            tmpStatusBarInfo.ProgressbarOne.Visibility = Visibility.Visible

            ReportProgress(0, 100, tmpStatusBarInfo, progress)

            Dim listOfFoundFeatures As New List(Of ClsCommandWrapper)
            Dim listOfFeaturesNotPresentInPP As New List(Of ClsFeature)
            ' The merge keeps the first command per feature in wMRs order. listOfFoundFeatures
            ' receives only commands whose feature was newly added, so it has no duplicates.
            Me.DictionaryWithFeaturesOfInterest = New ConcurrentDictionary(Of ClsFeature, ClsCommandWrapper)

            ' Aus jedem ClsPPWrapper die bereits vorberechneten Features sammeln
            For Each wpp In wMRs
                ct.ThrowIfCancellationRequested()
                If wpp.DictionaryWithFeaturesOfInterest Is Nothing Then Continue For
                For Each kvp In wpp.DictionaryWithFeaturesOfInterest
                    Dim f = TryCast(kvp.Key, ClsFeature)
                    If f IsNot Nothing AndAlso Me.DictionaryWithFeaturesOfInterest.TryAdd(f, kvp.Value) Then
                        listOfFoundFeatures.Add(kvp.Value)
                    End If
                Next
            Next

            Trace.WriteLine("")
            Trace.WriteLine("+---------------------------------------------------------------------")
            Trace.WriteLine($"[{SconstFunctionname}]")
            Trace.WriteLine("+---------------------------------------------------------------------")

            ' Gruppierung: Features je Messprogramm (ClsPPWrapper.FullName)
            Dim grouped = listOfFoundFeatures _
            .GroupBy(Function(cmd) If(cmd.WPP IsNot Nothing, cmd.WPP.FullName, "(kein Messprogramm)")) _
            .OrderBy(Function(g) g.Key)

            For Each grp In grouped
                Trace.WriteLine($"  ↳ Messprogramm: '{grp.Key}' – {grp.Count()} Features zugeordnet")
            Next

            ' Features aus der FeatureList ermitteln, die keinem Kommando im Messprogramm zugeordnet wurden
            For Each kvp As KeyValuePair(Of String, ClsFeature) In ImportCSVFileFromComment.FeatureList
                Dim feature As ClsFeature = kvp.Value
                ' Plan features matched in no program go to the not-present view.
                ' ProcessFeatureList still visits them later.
                If Not Me.DictionaryWithFeaturesOfInterest.ContainsKey(feature) Then
                    listOfFeaturesNotPresentInPP.Add(feature)
                End If
            Next

            Trace.WriteLine($"✓ {Me.DictionaryWithFeaturesOfInterest.Count} Features zugeordnet")
            Trace.WriteLine($"✗ {listOfFeaturesNotPresentInPP.Count} Features fehlen im Messprogramm")

            ' CommandWrapper-Liste → Anzeige
            Me.LCVFeatureOfInterestsCommands = New ListCollectionView(New ObservableCollection(Of ClsCommandWrapper)(listOfFoundFeatures))
            ' The view groups the found commands by WPP.Name, the part program each command came
            ' from.
            Me.LCVFeatureOfInterestsCommands.GroupDescriptions.Add(New PropertyGroupDescription(String.Format("{0}.{1}", "WPP", "Name")))
            Me.LCVFeatureOfInterestsNotPresentInPPCommands = New ListCollectionView(New ObservableCollection(Of ClsFeature)(listOfFeaturesNotPresentInPP))

            ' Zähler für Foreground-Fortschritt
            Dim totalFeatures As Integer = Me.DictionaryWithFeaturesOfInterest.Count
            Dim processedFeatures As Integer = 0

            ' Features als sortierte Liste materialisieren, damit Fortschritt deterministisch ist
            ' Sortiert zunächst nach PP-Name, innerhalb des PP nach IndexInPP
            Dim sortedFeatures = (From kvp In Me.DictionaryWithFeaturesOfInterest
                                  Order By If(kvp.Value.WPP IsNot Nothing, kvp.Value.WPP.Name, String.Empty),
                                           kvp.Value.IndexInPP).ToList()


            Trace.WriteLine($"[{SconstFunctionname}] Verarbeite {totalFeatures} Features sequenziell")

            ' Pointdata außerhalb der Schleife – erst freigeben wenn alle Features verarbeitet sind
            pointData = New PCDLRN.PointData

            ' --- (AlignID) aus dem gefundenen CommandWrapper auflösen ---
            Dim lastAlignmentID As String = String.Empty

            ' Alle Features sequenziell verarbeiten
            For Each kvpFeature In sortedFeatures

                ct.ThrowIfCancellationRequested()

                ' --- (AlignID) Vor Verarbeitung: aktuelle Alignment-ID auflösen und loggen ---
                Dim currentAlignmentID As String = kvpFeature.Value.AlignmentIDFromWrappedCommands

                ' The alignment ID is only traced when it changes between consecutive features; it
                ' is not passed to ProcessFeatureCommand.
                If Not String.Equals(lastAlignmentID, currentAlignmentID, StringComparison.OrdinalIgnoreCase) Then
                    Trace.WriteLine($"  ↳ AlignmentID: '{lastAlignmentID}' → '{currentAlignmentID}'  (Feature: '{kvpFeature.Key.ID}')")
                    lastAlignmentID = currentAlignmentID
                End If

                ' Failures come back as False and are ignored here, so one unreadable feature does
                ' not stop the loop.
                ProcessFeatureCommand(kvpFeature.Key, kvpFeature.Value, pointData)

                processedFeatures += 1
                ' Foreground-Fortschritt: ca. 100 Update-Schritte
                If processedFeatures Mod System.Math.Max(1, totalFeatures \ 100) = 0 Then
                    ' Reports about a hundred times, e.g. 250 features give a step of 2. When the
                    ' count is not a multiple of the step, the last few features are not reported.
                    ReportProgress(processedFeatures, totalFeatures, tmpStatusBarInfo, progress)
                End If

            Next

            Trace.WriteLine($"[{SconstFunctionname}] Alle Features verarbeitet.")
            Trace.WriteLine("")

        Catch ocex As OperationCanceledException
            Trace.WriteLine($"[{SconstFunctionname}] Abgebrochen.")
            Throw
        Catch ex As Exception
            ' Unlike the two preparation steps, this method rethrows other errors after the
            ' message. ExportToIXVIVANIppAsync's handler then adds EXCEPTION_FOUND and shows its
            ' own message as well.
            ShowMessageOnUIThread(ex.Message, SconstFunctionname, MessageBoxImage.Warning)
            Throw
        Finally
            ' pointData erst hier freigeben, nachdem alle Features verarbeitet sind
            If pointData IsNot Nothing Then
                Try
                    ' This releases only this method's own PointData; ExportToIXVIVANIppAsync
                    ' creates a separate one. Errors during release are ignored so they cannot
                    ' replace the original exception.
                    System.Runtime.InteropServices.Marshal.ReleaseComObject(pointData)
                Catch
                End Try
            End If
        End Try

        Return Task.CompletedTask

    End Function

#End Region
End Class
