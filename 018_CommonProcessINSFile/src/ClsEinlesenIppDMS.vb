' Loads an IppDms inspection plan, already held in CSVFeatures.IppDmsPlan, into the shared
' CSVFeatures collections, producing one ClsCSVFeature per inspection plan element. The
' constructor only captures the file info, the shared feature container, an optional cancellation
' token and an optional progress sink. All work happens in Einlesen, which needs an instance built
' with that constructor. Einlesen first indexes tolerances and QCs by their SystemID uuid. It then
' walks the IPEs, indexing geometric and group elements, reporting progress, reading each element
' into a feature and routing four operation types into the operation list. Results accumulate in
' the caller-owned CSVFeatures rather than being returned, and the Boolean only says whether the
' whole pass completed.
Imports System.Threading
Imports System.Windows
Imports Common.ProcessINSFile.ProcessINSFile

Class ClsEinlesenIppDMS
    Private Const ConstClassName As String = "ClsEinlesenIppDMS"
    ''' <summary>
    ''' File whose name and full path are stamped onto every created feature and shown in the
    ''' progress message.
    ''' </summary>
    ReadOnly FI As System.IO.FileInfo
    ''' <summary>
    ''' Shared container supplied by the caller; Einlesen reads the plan from it and appends all
    ''' results to its dictionaries and lists.
    ''' </summary>
    ReadOnly CSVFeatures As ClsCSVFeatures

    ''' <summary>
    ''' CancellationToken for cancelling the operation
    ''' </summary>
    Private ReadOnly _cancellationToken As CancellationToken

    ''' <summary>
    ''' Progress reporting
    ''' </summary>
    Private ReadOnly _progress As IProgress(Of BasisKlassen.ClsStatusBarInfo)

    ''' <summary>
    ''' Konstruktor
    ''' </summary>
    Sub New()
        'Wird benötigt für XML Deserialization
    End Sub

    ''' <summary>
    ''' Konstruktor
    ''' </summary>
    ''' <param name="_FI">Datei Info</param>
    '''<param name="_CSVFeatures">Module Parameter des CSV Dialogs</param>
    ''' <remarks></remarks>
    Sub New(_FI As System.IO.FileInfo, ByRef _CSVFeatures As ProcessINSFile.ClsCSVFeatures,
            Optional cancellationToken As CancellationToken = Nothing,
            Optional progress As IProgress(Of BasisKlassen.ClsStatusBarInfo) = Nothing)
        ' A default (Nothing) token equals CancellationToken.None, which never reports
        ' cancellation; a Nothing progress sink just suppresses reporting through the ?. call in
        ' Einlesen.
        Try
            FI = _FI
            CSVFeatures = _CSVFeatures
            _cancellationToken = cancellationToken
            _progress = progress

        Catch ex As Exception
            MessageBox.Show(ex.Message, ConstClassName & " - Sub New(1)", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub


    ''' <summary>
    ''' Returns True only when every IPE has been processed; cancellation, or any exception shown in
    ''' the message box, leaves the result False while the entries added so far remain in
    ''' CSVFeatures.
    ''' </summary>
    Function Einlesen() As Boolean
        Einlesen = False

        Dim MethodeName As String = String.Format("{0} - {1}", ConstClassName, "Einlesen")
        Try
            ' Inside this block, leading-dot members refer to the IppDms plan, whose dictionaries
            ' are filled here.
            With CSVFeatures.IppDmsPlan
                Dim IPEList As IppDMSServiceLibraryNS.IppDmsNS.IPE() = .InspectionPlan.IPE
                Dim QCList As IppDMSServiceLibraryNS.IppDmsNS.QC() = .InspectionPlan.QC
                Dim ToleranceList As IppDMSServiceLibraryNS.IppDmsNS.Tolerance() = .InspectionPlan.Tolerance
                Dim CSVSettings = CSVFeatures.CSVSettings
                Dim ProgressUpdateInterval As Integer = 1
                Dim Localize As Common.Localization.CSVConverterView.ViewModel.LocalizeCSV = CSVFeatures.Localize

                ' One status object is created and then mutated for every report, so progress
                ' receivers get the same instance each time.
                Dim ObjStatusBarInfo As Common.BasisKlassen.ClsStatusBarInfo = New Common.BasisKlassen.ClsStatusBarInfo With
                    {
                        .Message = String.Format("{0} {1}", Localize.Message.Activity_Read, FI.Name),
                        .PGBMaximum = IPEList.Length,
                        .HasAllDefined = True,
                        .IsIndeterminate = False
            }

                ' Limits reporting to about a hundred updates on large plans; the / yields a
                ' Double that VB rounds to even when converting, so 250 elements give 2.5 → 2 and
                ' 350 give 3.5 → 4, while up to 200 elements every iteration reports.
                If IPEList.Length > 200 Then
                    ProgressUpdateInterval = (IPEList.Length / 100)
                End If

                Dim ListFeatureTypes() As String = {}

                'Tolerances
                For i = 0 To (ToleranceList.Length - 1) Step 1
                    ' Tolerances and QCs are indexed by uuid before any IPE is read, so all of
                    ' them are already present while the elements are processed.
                    Dim xTolerance As IppDMSServiceLibraryNS.IppDmsNS.Tolerance = ToleranceList(i)
                    .ToleranceDict.Add(xTolerance.SystemID.uuid, xTolerance)
                Next

                For i = 0 To (QCList.Length - 1) Step 1
                    Dim xQC As IppDMSServiceLibraryNS.IppDmsNS.QC = QCList(i)
                    ' Every QC is stored in QCDict; it is also placed in QCGroupDict or
                    ' QCSingleDict when its runtime type matches, and a QC of neither subtype
                    ' lands only in QCDict.
                    Dim QC_Single As IppDMSServiceLibraryNS.IppDmsNS.QC_Single = TryCast(xQC, IppDMSServiceLibraryNS.IppDmsNS.QC_Single)
                    Dim QC_Group As IppDMSServiceLibraryNS.IppDmsNS.QC_Group = TryCast(xQC, IppDMSServiceLibraryNS.IppDmsNS.QC_Group)
                    If QC_Group IsNot Nothing Then
                        .QCGroupDict.Add(QC_Group.SystemID.uuid, QC_Group)
                    End If

                    If QC_Single IsNot Nothing Then
                        .QCSingleDict.Add(QC_Single.SystemID.uuid, QC_Single)
                    End If

                    .QCDict.Add(xQC.SystemID.uuid, xQC)
                Next

                For i = 0 To (IPEList.Length - 1) Step 1
                    ' Checked once per element; a cancelled read returns False at once and keeps
                    ' the entries already added.
                    If _cancellationToken.IsCancellationRequested Then
                        Exit Function
                    End If

                    Dim xIPE As IppDMSServiceLibraryNS.IppDmsNS.IPE = IPEList(i)

                    ' Geometric elements are stored as they are and group elements are wrapped in
                    ' an IPEGroup; other IPE subtypes go into neither dictionary but are still
                    ' read below.
                    Dim xIPEGeometric As IppDMSServiceLibraryNS.IppDmsNS.IPE_Geometric = TryCast(xIPE, IppDMSServiceLibraryNS.IppDmsNS.IPE_Geometric)
                    If xIPEGeometric IsNot Nothing Then
                        .IPEGeometricDict.Add(xIPEGeometric.SystemID.uuid, xIPEGeometric)
                    End If

                    Dim xIPEGroup As IppDMSServiceLibraryNS.IppDmsNS.IPE_Group = TryCast(xIPE, IppDMSServiceLibraryNS.IppDmsNS.IPE_Group)

                    If xIPEGroup IsNot Nothing Then
                        Dim GrIPE As IppDMSServiceLibraryNS.IppDMSwh.IPEGroup = New IppDMSServiceLibraryNS.IppDMSwh.IPEGroup(xIPEGroup)
                        .IPEGroupDict.Add(xIPEGroup.SystemID.uuid, GrIPE)
                    End If

                    Trace.WriteLine(String.Format("{0} Feature: {1} {2}", MethodeName, i + 1, xIPE.name))

                    ' Reports the zero-based index, so with interval 2 and 250 elements the values
                    ' 0, 2, …, 248 are sent and the bar never reaches PGBMaximum inside this loop.
                    If i Mod ProgressUpdateInterval = 0 Then
                        ObjStatusBarInfo.Value = i
                        _progress?.Report(ObjStatusBarInfo)
                    End If

                    Dim CSVFeature As New ClsCSVFeature(CSVFeatures) With {.ImportType = ENUM_IMPORT_FROM.IPPDMS}

                    ' Unnamed elements get a name from their upper-cased runtime type and
                    ' one-based position, e.g. the third element, of type IPE_Geometric, becomes
                    ' EMPTYNAME_IPE_GEOMETRIC_3; the name is written back into the plan object
                    ' itself.
                    If String.IsNullOrEmpty(xIPE.name) Then
                        xIPE.name = String.Format("EMPTYNAME_{0}_{1}", xIPE.GetType().Name.ToUpper, (i + 1))
                    End If

                    If CSVFeature Is Nothing Then
                        Throw New Exception("CSVFeature Is Nothing")
                    End If

                    If CSVFeature IsNot Nothing Then
                        CSVFeature.CSVFullFileName = FI.FullName
                        CSVFeature.CSVFileName = FI.Name

                        ' Elements whose read returns False are dropped and appear in no output
                        ' list.
                        If CSVFeature.Read_DataFromIppDmsPlan(xIPE, .InspectionPlan) = True Then
                            'Alle Ausgegeben Merkmale sind bereits importiert worden. Hierbei wurde Eigenschaften in den CSVFeature- Klassen belegt
                            'Für die Datenausgabe muss das Dictionary umgefüllt werden. In dem Dictionary stehen Eigenschaften :Inhalt
                            'Diese Eigenschaften werden der Reihe nach aufgelistet. In Dieser Reihenfolge werden Sie Ausgegeben
                            Select Case CSVFeature.CSVFeatureType
                                ' These four types become CSV_OPR operations registered in both
                                ' allOPRCommands and AllCSVFeaturesAndOperations; every other type
                                ' goes only into AllCSVFeaturesAndOperations, as the feature
                                ' itself.
                                Case "SYM", "ABS", "SYP", "DIST"

                                    'Für diese Merkmale wird zusätzlich auch ein Objekt der Klasse ClsPCDThePPCommand erzeugt. 
                                    'Dieses wird dann für die Erzeugung der PCDCommands benötigt. Alle PCDCommands werden im PCD Format im Folgenden Format ausgegeben.
                                    '1. PCDThePPCommand
                                    '2. CMD_Header
                                    '3. CMD_Merkmal


                                    Dim PCDCmd As New CSV_OPR With {
                                        .CSVFeature = CSVFeature,
                                        .Name = CSVFeature.CSVFeatureName,
                                        .OperationType = CSVFeature.CSVFeatureType,
                                        .CSVFileName = CSVFeature.CSVFileName,
                                        .CSVFullFileName = CSVFeature.CSVFullFileName
                                    }
                                    With CSVFeature
                                        ' Both operand names are upper-cased, and empty ones are
                                        ' skipped, so Features ends up with zero, one or two
                                        ' entries.
                                        Dim Feature1 As String = .ImportDictionary.Item("CalculationNominalElement.Operand1").ToUpper
                                        Dim Feature2 As String = .ImportDictionary.Item("CalculationNominalElement.Operand2").ToUpper

                                        If Not String.IsNullOrEmpty(Feature1) Then
                                            PCDCmd.Features.Add(Feature1)
                                        End If

                                        If Not String.IsNullOrEmpty(Feature2) Then
                                            PCDCmd.Features.Add(Feature2)
                                        End If

                                        PCDCmd.PCDFeatureTypePicture = .PCDFeatureTypePicture
                                    End With
                                    CSVFeatures.allOPRCommands.Add(PCDCmd)
                                    CSVFeatures.AllCSVFeaturesAndOperations.Add(PCDCmd)
                                Case Else
                                    CSVFeatures.AllCSVFeaturesAndOperations.Add(CSVFeature)
                            End Select
                        End If
                    End If
                Next

                Einlesen = True

            End With
        Catch ex As Exception
            MessageBox.Show(ex.Message, MethodeName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Function
End Class
