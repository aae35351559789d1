Imports System.IO
Imports System.Windows
Imports Common.BasisKlassen
Imports Common.Localization.CSVConverterView.ViewModel
Imports Common.ProcessINSFile.ProcessINSFile
Public Class ClsEinlesenBMWCSV
    Private Const ConstClassName As String = "ClsEinlesenBMWCSV"

    ''' <summary>
    ''' Replaced with a new empty list at the start of each Einlesen call, so it only holds
    ''' duplicates from the most recent file.
    ''' </summary>
    Private _DuplicateFeaturesList As List(Of ICSVFeature)

    Public Property DuplicateFeaturesList As List(Of ICSVFeature)
        Get
            Return Me._DuplicateFeaturesList
        End Get
        Set(value As List(Of ICSVFeature))
            Me._DuplicateFeaturesList = value
        End Set
    End Property

    ''' <summary>
    ''' Returns True only if every line was handled. Any exception shows a message box and returns
    ''' False, but features added before the failure stay in AllCSVFeatures.
    ''' </summary>
    Public Function Einlesen(
                             ByVal FI As FileInfo,
                             ByVal al As List(Of String),
                             ByRef AllCSVFeatures As ClsCSVFeatures,
                             token As System.Threading.CancellationToken, ByVal progress As IProgress(Of ClsStatusBarInfo)) As Boolean
        Dim CSVRet As Boolean = False
        Dim proc As String = $"{ConstClassName} - Einlesen"
        Try
            Dim CSVConverterSettings = AllCSVFeatures.CSVSettings
            Dim CSV_Separator As Char = Chr(0)
            Dim step1 As Integer = 1
            Dim csvLocalization As LocalizeCSV = AllCSVFeatures.Localize
            Dim sbi As New ClsStatusBarInfo With {
                .Message = $"{csvLocalization.Message.Activity_Read} {FI.Name}",
                .PGBMaximum = al.Count,
                .HasAllDefined = True,
                .IsIndeterminate = False
            }
            ' Reports progress every step1 lines. Up to 200 lines, step1 stays 1 and every line
            ' reports. For 250 lines, 250/100 = 2.5, and CInt rounds half to even, giving 2. For
            ' 450 lines it gives 4.
            If al.Count > 200 Then
                step1 = CInt(al.Count / 100)
            End If
            Dim hs() As String = {}
            ' Keyed by feature ID. It is used only to detect repeated IDs through the exception
            ' Dictionary.Add throws.
            Dim unique = New Dictionary(Of String, ICSVFeature)
            DuplicateFeaturesList = New List(Of ICSVFeature)
            For i As Integer = 0 To al.Count - 1
                Trace.WriteLine($"Einlesen_CSVDatei - Line: {i} {al(i)}")
                Trace.Flush()
                ' The last line always reports, so the bar reaches al.Count even when the count is
                ' not a multiple of step1.
                Dim pb1 As Boolean = ((i + 1) Mod step1 = 0) OrElse (i = al.Count - 1)
                If pb1 Then
                    If progress IsNot Nothing Then progress.Report(New ClsStatusBarInfo(al.Count, True, False) With {.Message = sbi.Message, .ProgressMessage = $"{i + 1} {csvLocalization.Activity.Activity_Of} {al.Count}", .Value = (i + 1)})
                End If
                ' The separator is decided once from the header and reused for all rows. "A;B;C"
                ' splits into 3 fields and keeps ';'. "A,B" gives 1 field on ';' and 2 on ',', so
                ' ',' is chosen. A one-field header under both separators aborts the whole read.
                If i = 0 Then
                    CSV_Separator = ";"c
                    hs = al.Item(0).Split(CSV_Separator)
                    If hs.Length = 1 Then
                        CSV_Separator = ","c
                        hs = al.Item(0).Split(CSV_Separator)
                        If hs.Length = 1 Then
                            Throw New Exception("The selected CSV File doesn't match with the IXVIVAN specifications")
                        End If
                    End If

                ElseIf Not String.IsNullOrWhiteSpace(al.Item(i)) Then
                    ' Rows are split by plain character split with no quote handling, so a
                    ' separator inside a value shifts the later columns.
                    Dim hca() As String = al.Item(i).Split(CSV_Separator)
                    Dim aCSVFeature = Me.Fill_Dictionary(hs, hca, AllCSVFeatures)
                    ' Fill_Dictionary returns Nothing after its own message box. This throw turns
                    ' that into the outer failure path, which returns False.
                    If aCSVFeature Is Nothing Then Throw New Exception("CSVFeature IsNot Nothing")
                    ' The header line is stored before the row's own line, so each feature carries
                    ' both lines it was built from.
                    aCSVFeature.CSVInputLines.Add(al.Item(0))
                    aCSVFeature.CSVInputLines.Add(al.Item(i))
                    aCSVFeature.ImportType = ENUM_IMPORT_FROM.BMWIPP
                    Dim NewEntry As ICSVFeature = Nothing
                    aCSVFeature.CSVFullFileName = FI.FullName
                    aCSVFeature.CSVFileName = FI.Name
                    aCSVFeature.LineNumberInCSVFile = i
                    ' Only features for which Read_DataFromDictionary succeeds are added anywhere.
                    ' Other rows are skipped silently.
                    If aCSVFeature.Read_DataFromDictionary() Then
                        AllCSVFeatures.Add(aCSVFeature)
                        Select Case aCSVFeature.CSVFeatureType
                            ' These feature types become operations. They are added to
                            ' allOPRCommands and, in place of the raw feature, to
                            ' AllCSVFeaturesAndOperations. The raw feature is still in
                            ' AllCSVFeatures from the line above.
                            Case "SYM", "ABS", "SYP", "DIST", "SPT", "FRM"
                                Dim opr As New CSV_OPR With {
                                    .CSVFeature = aCSVFeature,
                                    .Name = aCSVFeature.CSVFeatureName,
                                    .OperationType = aCSVFeature.CSVFeatureType,
                                    .CSVFileName = aCSVFeature.CSVFileName,
                                    .CSVFullFileName = aCSVFeature.CSVFullFileName
                                }
                                If Not aCSVFeature.CSVFeatureType = "SYM" Then
                                    aCSVFeature.Read_DataFromDictionary()
                                End If
                                ' Collects the non-empty values of every column whose name starts
                                ' with the operand prefix, upper-cased. These become the
                                ' operation's referenced feature names.
                                Dim linq1 = aCSVFeature.ImportDictionary.Where(
                                    Function(x) x.Key.StartsWith("CalculationNominalElement.Operand") AndAlso (Not String.IsNullOrEmpty(x.Value))).ToDictionary(
                                    Function(t) t.Key, Function(g) g.Value.ToUpper)
                                opr.Features = linq1.Values.ToList()
                                opr.PCDFeatureTypePicture = aCSVFeature.PCDFeatureTypePicture
                                AllCSVFeatures.allOPRCommands.Add(opr)
                                AllCSVFeatures.AllCSVFeaturesAndOperations.Add(opr)
                                NewEntry = opr
                                ' An operation that needs two operands but got fewer is still added.
                                ' It is marked incomplete, and an error status is raised for it.
                                If opr.RequiresTwoOperands AndAlso opr.Features.Count < 2 Then
                                    opr.IsIncompletelyDefined = True
                                    Dim aStatusFeature As New ClsStatusFeature(aCSVFeature,
                                                                               ENUM_STATUS.STATUS_ERROR, ENUM_STATUS_TYPE.STATUS_REFERENCEFEATURE_MISSING,
                                                                               $"{aCSVFeature.CSVFeatureType} requires two reference features.",
                                                                               "")
                                    AllCSVFeatures.StatusFeatures.Add(aStatusFeature)
                                End If
                            Case Else
                                AllCSVFeatures.AllCSVFeaturesAndOperations.Add(aCSVFeature)
                                NewEntry = aCSVFeature
                        End Select
                        ' Measured features are never entered in the unique map. For the others,
                        ' Add throws on an ID already present, and the catch records that entry
                        ' once in DuplicateFeaturesList. The first entry with that ID stays in the
                        ' map and is not listed.
                        Try
                            If NewEntry.IsMeasuredFeature = False Then unique.Add(NewEntry.ID, NewEntry)
                        Catch ex As Exception
                            If DuplicateFeaturesList.IndexOf(NewEntry) = -1 Then DuplicateFeaturesList.Add(NewEntry)
                        End Try
                    End If
                End If
            Next
            CSVRet = True

        Catch ex As Exception
            MessageBox.Show(ex.Message, proc, MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try

        Return CSVRet
    End Function

    ''' <summary>
    ''' Builds a feature whose ImportDictionary maps each trimmed header name to the trimmed value
    ''' in the same column. Returns Nothing, after a message box, if anything throws.
    ''' </summary>
    Private Function Fill_Dictionary(ByVal HeaderFields() As String, ByVal FeatureFields() As String, ByVal AllCSVFeatures As ClsCSVFeatures) As ClsCSVFeature
        Dim ci As Integer = -1
        Dim hs As String

        Fill_Dictionary = Nothing
        Try
            Dim CSVFeature As New ClsCSVFeature(AllCSVFeatures)
            For Each hs In HeaderFields
                ' The column index advances before the empty-header skip, so values stay aligned
                ' with their header positions even when a header cell is empty.
                ci += 1
                If String.IsNullOrEmpty(hs) Then Continue For
                hs = hs.Trim
                ' When a header name repeats, only the first column's value is kept.
                If Not CSVFeature.ImportDictionary.ContainsKey(hs) Then
                    ' A row with fewer fields than the header throws here. That makes the method
                    ' return Nothing and fails the whole Einlesen call.
                    Dim hv As String = FeatureFields(ci).Trim
                    If String.IsNullOrWhiteSpace(hv) Then hv = String.Empty
                    CSVFeature.ImportDictionary.Add(hs, hv)

                    ' A non-empty Component.ID value marks the feature as measured, which keeps it
                    ' out of duplicate detection in Einlesen.
                    If String.Equals(hs, "Component.ID") Then
                        If Not String.IsNullOrEmpty(hv) Then CSVFeature.IsIXVIVANMeasuredFeature = True
                    End If
                End If
            Next
            Fill_Dictionary = CSVFeature
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Module IXVIVAN_CSV - Fill_Dictionary()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try

    End Function

End Class

<Serializable>
Public Class ClsMathAttributes
    Public Property CSVFeature As ClsCSVFeature
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Derives the CAD frames of a feature and writes them both to this object's fields and to the
    ''' feature itself: its I2/J2/K2, AlignmentMatrix and a fresh GemesseneElementeDictionary. On an
    ''' exception, a message box is shown and the fields set so far are kept.
    ''' </summary>
    Public Sub New(_CSVFeature As ClsCSVFeature)
        Dim proc As String = $"{NameOf(ClsMathAttributes)} - Sub New()"
        Try
            Me.CSVFeature = _CSVFeature
            ' When the second vector is missing, it is copied from the first before any vector of
            ' the feature is read below.
            If String.IsNullOrEmpty(Me.CSVFeature.I2) Then
                Me.CSVFeature.I2 = Me.CSVFeature.I
                Me.CSVFeature.J2 = Me.CSVFeature.J
                Me.CSVFeature.K2 = Me.CSVFeature.K
            End If
            Dim LocalCenterCAD As Common.Math.SOLLETIX.Point = Me.CSVFeature.Point
            Dim LocalVektorCAD As Common.Math.SOLLETIX.Vektor3 = Me.CSVFeature.Vector.Normalize()
            Dim LocalOrientVektorCAD As New Common.Math.SOLLETIX.Vektor3
            Dim LocalPlaneVektorCAD As Common.Math.SOLLETIX.Vektor3 = Me.CSVFeature.PlaneVector.Normalize()
            Dim LocalPlaneOrientVektorCAD As New Common.Math.SOLLETIX.Vektor3
            Dim CAD1 As PCDLRN.ENUM_AXIS_TYPE = Common.Math.SOLLETIX.Structures.Vektor3.GetPCDLevelAxisForVW(LocalPlaneVektorCAD, False)
            ' Without an explicit orientation, a default axis is picked that is not the plane
            ' normal's main axis. X is used for Z or Y normals, and Y is used for X normals, so
            ' the cross products below do not collapse to zero.
            If String.IsNullOrEmpty(Me.CSVFeature.I1) Then
                Select Case CAD1
                    Case PCDLRN.ENUM_AXIS_TYPE.ZPLUS, PCDLRN.ENUM_AXIS_TYPE.ZMINUS
                        LocalOrientVektorCAD = New Common.Math.SOLLETIX.Vektor3(1, 0, 0)
                    Case PCDLRN.ENUM_AXIS_TYPE.YPLUS, PCDLRN.ENUM_AXIS_TYPE.YMINUS
                        LocalOrientVektorCAD = New Common.Math.SOLLETIX.Vektor3(1, 0, 0)
                    Case PCDLRN.ENUM_AXIS_TYPE.XPLUS, PCDLRN.ENUM_AXIS_TYPE.XMINUS
                        LocalOrientVektorCAD = New Common.Math.SOLLETIX.Vektor3(0, 1, 0)
                End Select
            Else
                LocalOrientVektorCAD = Me.CSVFeature.OrientVector
            End If

            ' Moves 10 units from the center along the orientation and projects that point along
            ' the feature direction onto the plane through the center. The direction from the
            ' center to the hit point is the orientation carried into the plane.
            Dim v4 = LocalCenterCAD + (10 * LocalOrientVektorCAD)
            Dim aLine = New Common.Math.SOLLETIX.Line(v4, LocalVektorCAD)
            Dim CADP As New Common.Math.SOLLETIX.Point
            LocalPlaneOrientVektorCAD = (Common.Math.SOLLETIX.Structures.Point3.IntersectLinePlane(aLine, New Common.Math.SOLLETIX.Plane(LocalCenterCAD, LocalPlaneVektorCAD, "")) - LocalCenterCAD).ToVector.Normalize()
            Dim PlaneNormalenVorschub As New Common.Math.SOLLETIX.Vektor3
            ' Two cross products remove any part of the in-plane orientation that lies along the
            ' plane normal, leaving a unit vector exactly perpendicular to it.
            PlaneNormalenVorschub = Common.Math.SOLLETIX.Structures.Vektor3.Cross(LocalPlaneOrientVektorCAD, LocalPlaneVektorCAD).Normalize
            LocalPlaneOrientVektorCAD = Common.Math.SOLLETIX.Structures.Vektor3.Cross(LocalPlaneVektorCAD, PlaneNormalenVorschub).Normalize
            ' Same squaring for the feature. For direction (0,0,1) and orientation (1,0,1), the
            ' first cross gives (0,-1,0), and the second gives (0,0,1)×(0,-1,0) = (1,0,0).
            Dim OrientierungZeilenvorschub As Common.Math.SOLLETIX.Vektor3 = Common.Math.SOLLETIX.Structures.Vektor3.Cross(LocalOrientVektorCAD, LocalVektorCAD).Normalize
            LocalOrientVektorCAD = Common.Math.SOLLETIX.Structures.Vektor3.Cross(LocalVektorCAD, OrientierungZeilenvorschub).Normalize
            Me._PCDLevelAxis = Common.Math.SOLLETIX.Structures.Vektor3.GetPCDLevelAxis(LocalVektorCAD)
            Me._PCDRotateAxis = Common.Math.SOLLETIX.Structures.Vektor3.GetPCDRotateAxisForVW(LocalOrientVektorCAD, Me.PCDLevelAxis)
            Common.Math.SOLLETIX.Structures.Vektor3.GetPCDFeatureVectorAxisForVW(OrientierungZeilenvorschub)

            ' Reference frame at the origin with Z as level and X as rotation. Through
            ' Create_InternalDMISMatrix this gives K=(0,0,1), I=(1,0,0) and J=K×I=(0,1,0).
            Dim PCDInternalMatrixCAD As PCDLRN.DmisMatrix = Me.Create_InternalDMISMatrix(New Common.Math.SOLLETIX.Vektor3(0, 0, 1), New Common.Math.SOLLETIX.Point(0, 0, 0), New Common.Math.SOLLETIX.Vektor3(1, 0, 0), PCDLRN.ENUM_AXIS_TYPE.ZPLUS, PCDLRN.ENUM_AXIS_TYPE.XPLUS)
            ' The plane and feature frames share the level and rotate axes derived from the
            ' feature vectors above.
            Dim PCDInternalMatrixPlane As PCDLRN.DmisMatrix = Me.Create_InternalDMISMatrix(LocalPlaneVektorCAD, LocalCenterCAD, LocalPlaneOrientVektorCAD, Me.PCDLevelAxis, Me.PCDRotateAxis)
            Dim PCDInternalMatrixFeature As PCDLRN.DmisMatrix = Me.Create_InternalDMISMatrix(LocalVektorCAD, LocalCenterCAD, LocalOrientVektorCAD, Me.PCDLevelAxis, Me.PCDRotateAxis)
            Dim aPCDInternalMatrixCADWrapper = New PCDWrapper.ClsDmisMatrixWrapper(PCDInternalMatrixCAD, "CADKS")
            Dim PCDInternalMatrixPlaneWrapper = New PCDWrapper.ClsDmisMatrixWrapper(PCDInternalMatrixPlane, "PlaneKS")
            Dim aPCDInternalMatrixFeatureWrapper = New PCDWrapper.ClsDmisMatrixWrapper(PCDInternalMatrixFeature, "FeatureKS")
            Me.CSVFeature.AlignmentMatrix = New ClsAlignmentMatrix(aPCDInternalMatrixCADWrapper, aPCDInternalMatrixFeatureWrapper, PCDInternalMatrixPlaneWrapper)
            ' Replaces any existing dictionary on the feature with an empty one.
            Me.CSVFeature.GemesseneElementeDictionary = New Dictionary(Of String, PCDWrapper.ClsUID)

            Me.FeatureCenterCAD = LocalCenterCAD
            Me.FeatureVektorCAD = LocalVektorCAD
            Me.FeatureOrientVektorCAD = LocalOrientVektorCAD
            Me.PlaneVektorCAD = LocalPlaneVektorCAD
            Me.PlaneOrientVektorCAD = LocalPlaneOrientVektorCAD
        Catch ex As Exception
            MessageBox.Show(ex.Message, proc, MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try

    End Sub
    Public FeatureCenterCAD As Common.Math.SOLLETIX.Point
    Public FeatureVektorCAD As Common.Math.SOLLETIX.Vektor3
    Public FeatureOrientVektorCAD As Common.Math.SOLLETIX.Vektor3
    Public PlaneVektorCAD As Common.Math.SOLLETIX.Vektor3
    Public PlaneOrientVektorCAD As Common.Math.SOLLETIX.Vektor3
    ''' <summary>
    ''' Tri-state flag exposed through the read-only property below. It is Nothing until something
    ''' assigns it.
    ''' </summary>
    Public _IsDefiniertInDurchzugsrichtung As Boolean? = Nothing
    Private _PCDLevelAxis As PCDLRN.ENUM_AXIS_TYPE
    Private _PCDRotateAxis As PCDLRN.ENUM_AXIS_TYPE
    Public ReadOnly Property IsDefiniertInDurchzugsrichtung As Boolean?
        Get
            Return Me._IsDefiniertInDurchzugsrichtung
        End Get
    End Property
    ''' <summary>
    ''' Built anew on each read from the current center and feature vector, so later changes to
    ''' those fields are reflected.
    ''' </summary>
    Public ReadOnly Property LineInSolllochRichtungCAD As Common.Math.SOLLETIX.Line
        Get
            Return New Common.Math.SOLLETIX.Line(Me.FeatureCenterCAD, Me.FeatureVektorCAD)
        End Get
    End Property
    ''' <summary>
    ''' The plane passes through the feature center, not through a separate plane point.
    ''' </summary>
    Public ReadOnly Property SurfacePlaneCAD As Common.Math.SOLLETIX.Plane
        Get
            Return New Common.Math.SOLLETIX.Plane(Me.FeatureCenterCAD, Me.PlaneVektorCAD, "")
        End Get
    End Property
    Public ReadOnly Property PCDLevelAxis As PCDLRN.ENUM_AXIS_TYPE
        Get
            Return _PCDLevelAxis
        End Get
    End Property
    Public ReadOnly Property PCDRotateAxis As PCDLRN.ENUM_AXIS_TYPE
        Get
            Return _PCDRotateAxis
        End Get
    End Property

    ''' <summary>
    ''' Same as Create_InternalDMISMatrix, but wraps the result under a fixed label and returns
    ''' Nothing if wrapping throws.
    ''' </summary>
    Private Function Create_InternalDMISMatrixWrapper(LevelVector As Common.Math.SOLLETIX.Vektor3, Center As Common.Math.SOLLETIX.Point, RotateVector As Common.Math.SOLLETIX.Vektor3, LevelAxis As PCDLRN.ENUM_AXIS_TYPE, RotateAxis As PCDLRN.ENUM_AXIS_TYPE) As PCDWrapper.ClsDmisMatrixWrapper
        Create_InternalDMISMatrixWrapper = Nothing
        Dim proc As String = $"{NameOf(ClsMathAttributes)} - {NameOf(Create_InternalDMISMatrixWrapper)}"
        Try
            Dim aDMISMatrix = Me.Create_InternalDMISMatrix(LevelVector, Center, RotateVector, LevelAxis, RotateAxis)
            Create_InternalDMISMatrixWrapper = New PCDWrapper.ClsDmisMatrixWrapper(aDMISMatrix, "InternalDmisMatrix")
        Catch ex As Exception
            MessageBox.Show(ex.Message, proc, MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try

    End Function
    ''' <summary>
    ''' The matrix is created before the Try. An exception therefore still returns a matrix, with
    ''' whatever axes were assigned before the failure.
    ''' </summary>
    Private Function Create_InternalDMISMatrix(LevelVector As Common.Math.SOLLETIX.Vektor3, Center As Common.Math.SOLLETIX.Point, RotateVector As Common.Math.SOLLETIX.Vektor3, LevelAxis As PCDLRN.ENUM_AXIS_TYPE, RotateAxis As PCDLRN.ENUM_AXIS_TYPE) As PCDLRN.DmisMatrix
        Create_InternalDMISMatrix = CType(New PCDLRN.DmisMatrix, PCDLRN.DmisMatrix)
        Dim proc As String = $"{NameOf(ClsMathAttributes)} - {NameOf(Create_InternalDMISMatrix)}"
        Try
            Dim IAxis As PCDLRN.PointData = CType(New PCDLRN.PointData, PCDLRN.PointData)
            Dim JAxis As PCDLRN.PointData = CType(New PCDLRN.PointData, PCDLRN.PointData)
            Dim KAxis As PCDLRN.PointData = CType(New PCDLRN.PointData, PCDLRN.PointData)
            Dim NewPoint As PCDLRN.PointData = CType(New PCDLRN.PointData, PCDLRN.PointData)
            NewPoint.XYZ(Center.X, Center.Y, Center.Z)
            LevelVector = LevelVector.Normalize
            RotateVector = RotateVector.Normalize
            Dim crossVektor As New Common.Math.SOLLETIX.Vektor3
            ' A minus axis reverses its vector, so the row assigned below points along the
            ' positive axis of the frame.
            Select Case LevelAxis
                Case PCDLRN.ENUM_AXIS_TYPE.ZMINUS, PCDLRN.ENUM_AXIS_TYPE.XMINUS, PCDLRN.ENUM_AXIS_TYPE.YMINUS
                    LevelVector = LevelVector.Reverse
            End Select
            Select Case RotateAxis
                Case PCDLRN.ENUM_AXIS_TYPE.ZMINUS, PCDLRN.ENUM_AXIS_TYPE.XMINUS, PCDLRN.ENUM_AXIS_TYPE.YMINUS
                    RotateVector = RotateVector.Reverse
            End Select

            ' The level vector fills the row of its axis, and the rotate vector fills the row of
            ' its axis. The remaining row is their cross product, taken in the order that keeps
            ' I×J=K. For example, level Y with rotate Z gives I=J×K. If both arguments name the
            ' same axis family, no branch matches and the third row is left at its default.
            Select Case LevelAxis
                Case PCDLRN.ENUM_AXIS_TYPE.XPLUS, PCDLRN.ENUM_AXIS_TYPE.XMINUS
                    IAxis.IJK(LevelVector.I, LevelVector.J, LevelVector.K)
                    Select Case RotateAxis
                        Case PCDLRN.ENUM_AXIS_TYPE.YPLUS, PCDLRN.ENUM_AXIS_TYPE.YMINUS
                            JAxis.IJK(RotateVector.I, RotateVector.J, RotateVector.K)
                            crossVektor = Common.Math.SOLLETIX.Structures.Vektor3.Cross(LevelVector, RotateVector)
                            KAxis.IJK(crossVektor.I, crossVektor.J, crossVektor.K)
                        Case PCDLRN.ENUM_AXIS_TYPE.ZPLUS, PCDLRN.ENUM_AXIS_TYPE.ZMINUS
                            KAxis.IJK(RotateVector.I, RotateVector.J, RotateVector.K)
                            crossVektor = Common.Math.SOLLETIX.Structures.Vektor3.Cross(RotateVector, LevelVector)
                            JAxis.IJK(crossVektor.I, crossVektor.J, crossVektor.K)
                    End Select
                Case PCDLRN.ENUM_AXIS_TYPE.YPLUS, PCDLRN.ENUM_AXIS_TYPE.YMINUS
                    JAxis.IJK(LevelVector.I, LevelVector.J, LevelVector.K)
                    Select Case RotateAxis
                        Case PCDLRN.ENUM_AXIS_TYPE.XPLUS, PCDLRN.ENUM_AXIS_TYPE.XMINUS
                            IAxis.IJK(RotateVector.I, RotateVector.J, RotateVector.K)
                            crossVektor = Common.Math.SOLLETIX.Structures.Vektor3.Cross(RotateVector, LevelVector)
                            KAxis.IJK(crossVektor.I, crossVektor.J, crossVektor.K)
                        Case PCDLRN.ENUM_AXIS_TYPE.ZPLUS, PCDLRN.ENUM_AXIS_TYPE.ZMINUS
                            KAxis.IJK(RotateVector.I, RotateVector.J, RotateVector.K)
                            crossVektor = Common.Math.SOLLETIX.Structures.Vektor3.Cross(LevelVector, RotateVector)
                            IAxis.IJK(crossVektor.I, crossVektor.J, crossVektor.K)
                    End Select
                Case PCDLRN.ENUM_AXIS_TYPE.ZPLUS, PCDLRN.ENUM_AXIS_TYPE.ZMINUS
                    KAxis.IJK(LevelVector.I, LevelVector.J, LevelVector.K)
                    Select Case RotateAxis
                        Case PCDLRN.ENUM_AXIS_TYPE.XPLUS, PCDLRN.ENUM_AXIS_TYPE.XMINUS
                            IAxis.IJK(RotateVector.I, RotateVector.J, RotateVector.K)
                            crossVektor = Common.Math.SOLLETIX.Structures.Vektor3.Cross(LevelVector, RotateVector)
                            JAxis.IJK(crossVektor.I, crossVektor.J, crossVektor.K)
                        Case PCDLRN.ENUM_AXIS_TYPE.YPLUS, PCDLRN.ENUM_AXIS_TYPE.YMINUS
                            JAxis.IJK(RotateVector.I, RotateVector.J, RotateVector.K)
                            crossVektor = Common.Math.SOLLETIX.Structures.Vektor3.Cross(RotateVector, LevelVector)
                            IAxis.IJK(crossVektor.I, crossVektor.J, crossVektor.K)
                    End Select
            End Select

            Create_InternalDMISMatrix.PrimaryAxis = IAxis
            Create_InternalDMISMatrix.SecondaryAxis = JAxis
            Create_InternalDMISMatrix.TertiaryAxis = KAxis
            ' The frame origin is the given center. Only the vectors are normalized, and the
            ' center is used unchanged.
            Create_InternalDMISMatrix.Offset = NewPoint
        Catch ex As Exception
            MessageBox.Show(ex.Message, proc, MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try

    End Function
End Class
