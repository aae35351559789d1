Imports System
Imports System.Collections.Concurrent
Imports System.Collections.Generic
Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports Common.BasisKlassen
Imports Common.Math
Imports Common.PCDWrapper
Imports Common.SerializableCommentClasses
Imports Common.WpfCustomControlLib
Imports PCDLRN
Imports System.Windows
Imports System.Windows.Controls
Imports System.Diagnostics

Partial Public Class IXVIVANIppExport

    ''' <summary>
    ''' Asynchroner Export von Messwerten in das IPP-Datenmodell. Lädt bei Bedarf die
    ''' PP-Programme, baut das Features-Dictionary auf, weist Iterativausrichtungen zu und
    ''' liest alle gemessenen Werte ein, bevor die Features verarbeitet werden.
    ''' </summary>
    ''' <param name="progress">IProgress-Objekt zur Rückmeldung des Fortschritts an die UI.</param>
    ''' <param name="ct">CancellationToken zum Abbrechen des Vorgangs.</param>
    ''' <param name="_wMRs">Optionale vorgeladene Messprogrammliste; wenn Nothing, wird sie geladen.</param>
    ''' <returns>Liste der aufgetretenen Fehler beim Export.</returns>
    Public Async Function ExportToIXVIVANIppAsync(progress As IProgress(Of ClsStatusBarInfo),
                                              ct As CancellationToken,
                                              Optional _wMRs As ClsPPsWrapper = Nothing) As Task(Of List(Of ENUM_ERROR))
        Dim ExportToIXVIVANIppErrorList As New List(Of ENUM_ERROR)
        Dim SConstFunctionName As String = String.Format("{0} - {1}", ConstClassName, NameOf(ExportToIXVIVANIppAsync))
        Dim SMessageboxText As String = String.Empty
        Dim PCD_Wrapper_PointData As ClsPCDPointDataWrapper = Nothing

        Try

            ' The diagnostics are reset so the summary covers only this run.
            PerformanceDiagnostics.AllDiagnostics = New ConcurrentBag(Of PerformanceDiagnostics)() ' reset für die neue Messung
            wMRs = _wMRs

            ' ── Mess-PointData-Objekt innerhalb von ExportToIXVIVANIppAsync anlegen ──────
            Dim PointData As New PointData
            ' This PointData is used by ProcessFeatureList. ReadMeasuredFeaturesAsync creates and
            ' releases its own.
            PCD_Wrapper_PointData = New ClsPCDPointDataWrapper(PointData)

            ' Die cmds müssen zu Anfang übergeben werden
            Dim cmds As PCDLRN.Commands = PP.Commands

            ' Header-Validierung nur beim Silent-Export
            If IsSilentExport Then

                Dim ListOfERROR As New List(Of ENUM_ERROR)
                ' Only the caller's silent flag triggers this check; the dialog setting does not.
                ' On failure the check's list is returned and nothing is exported.
                If Process_IXVIVANIppHeader(cmds, ListOfERROR) = False Then
                    Return ListOfERROR
                End If

            End If

            ' HINWEIS: Hier wird der Kommentar mit der eingebetteten Inspektionsdatei gesucht.
            ' Ist er nicht vorhanden, wird die CSV-Datei aus dem Kommentar erzeugt bzw. aus dem
            ' Roaming-Profil eingelesen.
            Dim wCmdComment As ClsCommandWrapper = Nothing
            wCmdComment = GetImbeddedInspectionFileCommentCommand()
            ' This is sampled before the plan is loaded, and the difference after loading is only
            ' traced.
            Dim cLockObjectCountBefore As Integer = PP.Application.LockObjectCount

            ' +---------------------------------------------------------------------------------------------+
            If (wCmdComment IsNot Nothing) Then
                ' Eingebetteter IPP-DMS Kommentar vorhanden:
                ' Die im InspectionFile-Kommentar eingebettete Datei wird eingelesen.

                Dim listOfInspectionFiles = SerializableCommentClasses.IPP_DMS.ClsInspectionFiles.XmlDeserializeFromString(wCmdComment.WComment.Comment)
                ' Only the first embedded file is used. An empty list leaves InspectionFile as
                ' Nothing.
                Dim InspectionFile As SerializableCommentClasses.IPP_DMS.ClsInspectionFile = listOfInspectionFiles.InspectionFileList.FirstOrDefault()

                ImportCSVFileFromComment = New ClsImportIXVIVANIppCSVFileFromComment(InspectionFile, Nothing, Nothing)

            Else
                ' kein Inspection Kommentar in PP vorhanden:
                ' nur den Header holen und überprüfen, ob das File vorhanden ist.
                ' Wenn das File vorhanden ist, dessen Ticks holen und vergleichen.
                ImportCSVFileFromComment = New ClsImportIXVIVANIppCSVFileFromComment(PP, ClsImportIXVIVANIppCSVFileFromComment.ENUM_READ_WHAT.CSV_FILE_INFO, Nothing)

                Dim CSVFileInfoErrorCode As List(Of ENUM_ERROR) = ImportCSVFileFromComment.ErrorList
                ' SingleOrDefault gives UNKNOW when the error is absent.
                Dim tmpFirstError As ENUM_ERROR = CSVFileInfoErrorCode.Where(Function(x) x = ENUM_ERROR.HEADER_COMMENT_NOT_FOUND).SingleOrDefault()
                If tmpFirstError = ENUM_ERROR.HEADER_COMMENT_NOT_FOUND Then
                    ExportToIXVIVANIppErrorList.Add(ENUM_ERROR.HEADER_COMMENT_NOT_FOUND)
                    Return ExportToIXVIVANIppErrorList
                End If

                ' Prüfe, ob im Info-Kommentar Eigenschaften fehlen
                If ImportCSVFileFromComment.IsPropertyMissingOnInfoComment Then
                    Throw New Exception("Missing properties on comment info")
                Else
                    ' Lade Dictionary mit Export Daten aus der CSV Datei. Diese Datei liegt im Roaming-Profil

                    Dim isCSVFileFromRoamingProfilReusable As Boolean = False
                    If String.IsNullOrEmpty(ImportCSVFileFromComment.FullFileName) Then
                        Throw New Exception("CSV filename in comment is empty")
                    End If

                    Dim tmpFI = New FileInfo(ImportCSVFileFromComment.FullFileName)
                    Dim RoamingFileName = String.Concat(DIApplicationDirectory.FullName, "\", tmpFI.Name)
                    Trace.WriteLine("ExportToIXVIVANIppAsync() - RoamingFile : " & RoamingFileName)
                    Dim tmpFItoRoaming = New FileInfo(RoamingFileName)

                    ' Bei Neuerzeugung der tmpFItoRoaming die Ticks beider gleichsetzen
                    If tmpFI.Exists = True Then
                        ' The source is copied only when its write time still matches the ticks
                        ' recorded in the comment and no cached copy exists yet. An existing copy
                        ' is therefore never overwritten here.
                        If tmpFI.LastWriteTimeUtc.Ticks = ImportCSVFileFromComment.Ticks _
                            AndAlso tmpFItoRoaming.Exists = False Then
                            tmpFI.CopyTo(tmpFItoRoaming.FullName)
                        End If
                    End If

                    If tmpFItoRoaming.Exists = True Then
                        ' The cached copy is reused only if its write time, its own recorded ticks
                        ' and its line count all match the comment. Any mismatch reloads the full
                        ' plan from the program and rewrites the copy.
                        If tmpFItoRoaming.LastWriteTimeUtc.ToUniversalTime.Ticks = ImportCSVFileFromComment.Ticks Then
                            Dim ImportCSVFileFromRoamingFile = New ClsImportIXVIVANIppCSVFileFromComment(RoamingFileName, ClsImportIXVIVANIppCSVFileFromComment.ENUM_READ_WHAT.CSV_FILE_INFO, Nothing)
                            If ImportCSVFileFromRoamingFile.Ticks = ImportCSVFileFromComment.Ticks AndAlso
                               ImportCSVFileFromRoamingFile.LineCount = ImportCSVFileFromComment.LineCount Then
                                isCSVFileFromRoamingProfilReusable = True
                            End If
                        End If
                    End If

                    If isCSVFileFromRoamingProfilReusable = False Then
                        ' CSV aus dem Kommentar einlesen und Roamingdatei erzeugen (kompletter Datensatz)
                        ImportCSVFileFromComment = New ClsImportIXVIVANIppCSVFileFromComment(PP, ClsImportIXVIVANIppCSVFileFromComment.ENUM_READ_WHAT.ALL, Nothing)
                        ImportCSVFileFromComment.CreateCSVFileFromComment(RoamingFileName)
                        Trace.WriteLine("ExportToIXVIVANIppAsync() -  CSV Datei aus Kommentar einlesen und Roamingdatei erstellen")
                    Else
                        ' Roamingdatei kann verwendet werden
                        ImportCSVFileFromComment = New ClsImportIXVIVANIppCSVFileFromComment(RoamingFileName, ClsImportIXVIVANIppCSVFileFromComment.ENUM_READ_WHAT.ALL, Nothing)
                        Trace.WriteLine("ExportToIXVIVANIppAsync() - CSV Datei aus Roamingdatei einlesen")
                    End If
                End If
            End If
            ' +---------------------------------------------------------------------------------------------+

            ' Prüfung LockObjectCount 
            Dim LockObjectCountAfter As Integer = PP.Application.LockObjectCount
            Dim LockObjectCountDeltaAfterCSVloading As Integer = LockObjectCountAfter - cLockObjectCountBefore
            Trace.WriteLine("ExportToIXVIVANIppAsync() - LockObjectCount Delta : " & LockObjectCountDeltaAfterCSVloading.ToString)

            ' Zeilen exportieren
            Dim LastLine As New ClsCommandWrapper(cmds.CurrentCommand)
            Dim ScdsHead = ImportCSVFileFromComment.HeaderFieldsLine
            ' The header line goes first, so it precedes every feature line in the queue.
            CSVLinesForExport.Enqueue(ScdsHead)

            ' Die Messprogrammliste wird nur geladen, wenn sie nicht bereits übergeben wurde
            If wMRs Is Nothing Then ' Bei Aufrufen per Commandline ist sie schon gesetzt

                ' Startet einen asynchronen Aufruf 
                wMRs = Await ClsPPsWrapper.CreateAsync(True, PCD.PartPrograms, progress, ct)

            End If

            ' Prüfe auf Abbruch
            ct.ThrowIfCancellationRequested()

            ' CreateAsync may yield Nothing on cancellation or initialisation failure. The export
            ' then ends with the errors gathered so far.
            If wMRs Is Nothing Then
                Trace.WriteLine($"{SConstFunctionName} - wMRs ist Nothing (Abbruch oder Init-Fehler) - Export wird abgebrochen.")
                Return ExportToIXVIVANIppErrorList
            End If

            ' DictionaryWithFeaturesOfInterest erstellen
            CreateTheDictionaryWithFeaturesOfInterest(progress, ct)

            ' The order of the steps below is required. The alignment step reads the per-program
            ' dictionaries just built, and ReadMeasuredFeaturesAsync merges them only after
            ' alignments are attached.
            ct.ThrowIfCancellationRequested()

            ' Zuweisung der Ausrichtung zu den Features, deren Messung innerhalb einer 
            ' Iterativen Ausrichtung erfolgte
            AssignAlignmentToFeaturesMeasuredInsideAnIterativeAlignment(progress, ct)

            ct.ThrowIfCancellationRequested()

            ' ▶▶▶ Hauptverarbeitung: Alle gemessenen Werte einlesen
            Dim sw As New Stopwatch() : sw.Start()

            ' This runs synchronously despite Await, because the awaited task is already completed
            ' when it returns.
            Await ReadMeasuredFeaturesAsync(progress, ct)

            sw.Stop()

            ct.ThrowIfCancellationRequested()

            ' ▶▶▶ Hauptverarbeitung: Features verarbeiten und CSV-Zeilen erzeugen
            Dim swProcess As New Stopwatch() : swProcess.Start()

            ProcessFeatureList(progress, PointData, ct)

            swProcess.Stop()

            Trace.WriteLine("=== PHASE TIMES ===")
            Trace.WriteLine($"ReadMeasuredFeaturesAsync : {sw.Elapsed:mm\:ss} (mm:ss)")
            Trace.WriteLine($"ProcessFeatureList        : {swProcess.Elapsed:mm\:ss} (mm:ss)")
            ' This is the sum of the two phases only; loading the programs and the plan is not
            ' included.
            Trace.WriteLine($"Total                     : {TimeSpan.FromMilliseconds(sw.Elapsed.TotalMilliseconds + swProcess.Elapsed.TotalMilliseconds):mm\:ss} (mm:ss)")
            Trace.WriteLine("===================")

            ' PointData-Wrapper explizit freigeben solange das ComObject noch lebt
            If PCD_Wrapper_PointData IsNot Nothing Then
                PCD_Wrapper_PointData.FinalReleasePointDataComObject()
            End If

            ' On success, the errors collected in the plan import are returned.
            ' ExportToIXVIVANIppErrorList serves only early exits and exceptions.
            Return ImportCSVFileFromComment.ErrorList

        Catch ocex As OperationCanceledException
            Trace.WriteLine($"{SConstFunctionName} - Cancelled: {ocex.Message}")
            Throw

        Catch ex As Exception
            ' Any failure other than cancellation is reported as EXCEPTION_FOUND and shown, not
            ' rethrown.
            ExportToIXVIVANIppErrorList.Add(ENUM_ERROR.EXCEPTION_FOUND)
            ShowMessageOnUIThread(ex.Message, SConstFunctionName, MessageBoxImage.Warning)
            Return ExportToIXVIVANIppErrorList

        Finally
            If PCD_Wrapper_PointData IsNot Nothing Then
                PCD_Wrapper_PointData.FinalReleasePointDataComObject()
            End If
        End Try

    End Function

End Class
