Imports Common.PCDWrapper

Namespace ProcessINSFile
    ''' <summary>
    ''' OPR line of a plan: an operation (distance, symmetry, construction, TELRILIN edge ...) over
    ''' the features named in it. It stands in the plan lists beside the features and answers as
    ''' one of them; CSVFeature is the feature that carries its result.
    ''' </summary>
    <Serializable>
    Public Class CSV_OPR
        Implements ICSVFeature, ICloneable

        ''' <summary>
        ''' Leaves CSVFeature Nothing, so every member delegated to the carrying feature returns its
        ''' type's default until CSVFeature is set.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' An operation over a chain of features, carried by the first of them.
        ''' </summary>
        Public Sub New(_CSVFeature As ClsCSVFeature, _Features As CollectionOfCSVFeature)
            ' _CSVFeature must not be Nothing: its name is read on the next line.
            CSVFeature = _CSVFeature
            ' The name goes through Name into ID, so FindByID finds this operation under the
            ' carrying feature's name.
            Name = _CSVFeature.CSVFeatureName
            ' Features (names) and FeatureInExecutionOrder (objects) are filled in the same order,
            ' so index i of one matches index i of the other.
            For Each f As ClsCSVFeature In _Features
                Features.Add(f.CSVFeatureName)
                FeatureInExecutionOrder.Add(f)
            Next
            ' Counts the names added, duplicates included: three features give 3. Pairs stays
            ' empty and NumberOfPairs stays 0.
            NumberOfFeatures = Features.Count
        End Sub

        ''' <summary>
        ''' The name of the operation is its ID.
        ''' </summary>
        Public Property Name As String
            Get
                ' Name has no storage of its own: it reads and writes ID.
                Return ID
            End Get
            Set(value As String)
                ID = value
            End Set
        End Property

        Public Property OperationType As String
        Public Property CSVFeature As ClsCSVFeature
        Public Property CONSTorDISTFeature As ClsCSVFeature
        Public Property Axis As String
        Public Property NumberOfFeatures As Integer
        ''' <summary>
        ''' Set separately; nothing here keeps it equal to Pairs.Count.
        ''' </summary>
        Public Property NumberOfPairs As Integer
        Public Property Features As New List(Of String)
        Public Property Pairs As New oPairs
        ''' <summary>
        ''' Unlike Features, this holds the feature objects; Clone copies them, while Mirror
        ''' replaces them with their mirrored counterparts.
        ''' </summary>
        Public Property FeatureInExecutionOrder As New List(Of ClsCSVFeature)
        Public Property IsUnsupported As Boolean
        Public Property Missing_TELRILIN_Rolenames As New List(Of String)
        Public Property Mandatory_TELRILIN_Rolenames As New List(Of String)
        Public Property UidCollection As ClsUIDs
        Public Property IsHoleWithHitsFromCSVFiles As Boolean
        Public Property CSVFullFileName As String
        Public Property CSVInputLine As String
        Public Property LineNumberInCSVFile As Integer
        ''' <summary>
        ''' Each instance starts with its own empty CSV_SET; Mirror gives the mirrored operation the
        ''' same SET object as the source.
        ''' </summary>
        Public Property ParentCSV_SET As New CSV_SET
        Public Property IsSetMember As Boolean
        ''' <summary>
        ''' Keeps the object reference through Clone, so a clone and its source share the same
        ''' MissingReferenceFeatures instance.
        ''' </summary>
        Public Property MissingReferenceFeatures As New MissingReferenceFeatures
        Public Property WrappedCmd As ClsCommandWrapper
        Public Property RecentAddedCommandsList As System.Collections.ObjectModel.ObservableCollection(Of ClsCommandWrapper)
        Public Property PCDFeatureBitmapSourceUri As Uri
        Public Property PCDFeatureTypePicture As System.Drawing.Bitmap

        ''' <summary>
        ''' An operation is supported unless sorting its features found its type unknown.
        ''' </summary>
        Public ReadOnly Property IsFeatureSupported As Boolean
            Get
                ' An operation counts as supported until IsUnsupported is set.
                Return Not IsUnsupported
            End Get
        End Property

        ''' <summary>
        ''' An OPR line has no layer: the operation is on the layer of the feature that carries it.
        ''' </summary>
        Public ReadOnly Property Layer As String
            Get
                ' Nothing when no carrying feature is set.
                Return CSVFeature?.Layer
            End Get
        End Property

        ''' <summary>
        ''' The side of the feature that carries the operation.
        ''' </summary>
        Public ReadOnly Property IsLeftSideFeature As Boolean
            Get
                ' Without a carrying feature this and IsRightSideFeature are both False.
                Return CSVFeature IsNot Nothing AndAlso CSVFeature.IsLeftSideFeature
            End Get
        End Property

        Public ReadOnly Property IsRightSideFeature As Boolean
            Get
                Return CSVFeature IsNot Nothing AndAlso CSVFeature.IsRightSideFeature
            End Get
        End Property

#Region "ICSVFeature"
        ' Read/write members are the operation's own; what is computed or written is asked of the
        ' feature that carries the operation.
        Public Event EventTrackIsAlreadyPresent As ICSVFeature.EventTrackIsAlreadyPresentEventHandler Implements ICSVFeature.EventTrackIsAlreadyPresent
        ''' <summary>
        ''' Stores the value read and written through Name.
        ''' </summary>
        Public Property ID As String Implements ICSVFeature.ID
        Public Function Write_TGToIPFile(ByRef SW As System.IO.StreamWriter, Defaults As Class_IPExport_Defaults, Ref_ID As String) As Boolean Implements ICSVFeature.Write_TGToIPFile
            ' In If(CSVFeature Is Nothing, Nothing, …) the result takes the type of the delegated
            ' call, so Nothing becomes False here: without a carrying feature nothing is written
            ' and False is returned.
            Return If(CSVFeature Is Nothing, Nothing, CSVFeature.Write_TGToIPFile(SW, Defaults, Ref_ID))
        End Function
        Public Function Write_TGToDMISFile(ByRef SW As System.IO.StreamWriter, ByVal _1 As String) As Boolean Implements ICSVFeature.Write_TGToDMISFile
            ' Returns False and writes nothing when there is no carrying feature.
            Return If(CSVFeature Is Nothing, Nothing, CSVFeature.Write_TGToDMISFile(SW, _1))
        End Function
        Public Function Write_TXTToIPFile(ByRef SW As System.IO.StreamWriter, Defaults As Class_IPExport_Defaults) As Boolean Implements ICSVFeature.Write_TXTToIPFile
            Return If(CSVFeature Is Nothing, Nothing, CSVFeature.Write_TXTToIPFile(SW, Defaults))
        End Function
        Public Function ConvertToFormattedString(sValue As String, sDecimals As String) As String Implements ICSVFeature.ConvertToFormattedString
            ' A String result, so without a carrying feature the caller gets Nothing rather than a
            ' formatted value.
            Return If(CSVFeature Is Nothing, Nothing, CSVFeature.ConvertToFormattedString(sValue, sDecimals))
        End Function
        ''' <summary>
        ''' Stored on the operation itself, not read from the carrying feature.
        ''' </summary>
        Public Property IXVIVANAttributes As ClsIXVIVANAttributes Implements ICSVFeature.IXVIVANAttributes
        Public Property TELRILINAttributes As ClsTELRILINAttributes Implements ICSVFeature.TELRILINAttributes
        Public Property NorralorAttributes As oNORRALORAttributes Implements ICSVFeature.NorralorAttributes
        Public Property I2 As String Implements ICSVFeature.I2
        Public Property J2 As String Implements ICSVFeature.J2
        Public Property K2 As String Implements ICSVFeature.K2
        Public Property IUnflipped As String Implements ICSVFeature.IUnflipped
        Public Property JUnflipped As String Implements ICSVFeature.JUnflipped
        Public Property KUnflipped As String Implements ICSVFeature.KUnflipped
        Public Property I1Unflipped As String Implements ICSVFeature.I1Unflipped
        Public Property J1Unflipped As String Implements ICSVFeature.J1Unflipped
        Public Property K1Unflipped As String Implements ICSVFeature.K1Unflipped
        Public Property I2Unflipped As String Implements ICSVFeature.I2Unflipped
        Public Property J2Unflipped As String Implements ICSVFeature.J2Unflipped
        Public Property K2Unflipped As String Implements ICSVFeature.K2Unflipped
        Public ReadOnly Property VectorUnflipped As Common.Math.SOLLETIX.Structures.Vektor3 Implements ICSVFeature.VectorUnflipped
            Get
                ' Without a carrying feature this gives the default Vektor3.
                Return If(CSVFeature Is Nothing, Nothing, CSVFeature.VectorUnflipped)
            End Get
        End Property
        Public Property MeasuringTask As String Implements ICSVFeature.MeasuringTask
        Public Property DirectionOfCheck As String Implements ICSVFeature.DirectionOfCheck
        Public Property IsSymmetriepunktFeature As Boolean Implements ICSVFeature.IsSymmetriepunktFeature
        Public Property SymmetriepunktIndex As Integer Implements ICSVFeature.SymmetriepunktIndex
        Public Property IsWrittenAlready As Boolean Implements ICSVFeature.IsWrittenAlready
        Public Property IsFeatureWrittenAsPCDAutoFeature As Boolean Implements ICSVFeature.IsFeatureWrittenAsPCDAutoFeature
        Public Property IsSymmetrical As Boolean Implements ICSVFeature.IsSymmetrical
        Public Property IsReferencedByZZ As Boolean Implements ICSVFeature.IsReferencedByZZ
        Public Property ReferencedZZCSVFeatures As List(Of ICSVFeature) Implements ICSVFeature.ReferencedZZCSVFeatures
        Public Property IsFlipped As Boolean Implements ICSVFeature.IsFlipped
        Public Property MeasureDepth As Double Implements ICSVFeature.MeasureDepth
        Public Property MeasureDepth_LageErkennung As Double Implements ICSVFeature.MeasureDepth_LageErkennung
        Public Property MeasureSpacer As Double Implements ICSVFeature.MeasureSpacer
        Public Property IsPresentButNotInActivePP As Boolean Implements ICSVFeature.IsPresentButNotInActivePP
        Public Property IsAlreadyPresentInPP As Boolean Implements ICSVFeature.IsAlreadyPresentInPP
        Public Property IsAlreadyPresentPartially As Boolean Implements ICSVFeature.IsAlreadyPresentPartially
        Public Property IsIncompletelyDefined As Boolean Implements ICSVFeature.IsIncompletelyDefined
        Public Property IsNormteilMissing As Boolean Implements ICSVFeature.IsNormteilMissing
        Public ReadOnly Property IsMeasureableFromMSTParameters As Boolean Implements ICSVFeature.IsMeasureableFromMSTParameters
            Get
                ' False without a carrying feature.
                Return If(CSVFeature Is Nothing, Nothing, CSVFeature.IsMeasureableFromMSTParameters)
            End Get
        End Property
        Public Property IsDeletionCandidate As Boolean Implements ICSVFeature.IsDeletionCandidate
        Public Property IsVectorPointAlreadyPresentInPP As Boolean Implements ICSVFeature.IsVectorPointAlreadyPresentInPP
        Public Property IsPOVectorPointInsideAlignmentLoop As Boolean Implements ICSVFeature.IsPOVectorPointInsideAlignmentLoop
        Public Property IsNebenRPS As Boolean Implements ICSVFeature.IsNebenRPS
        Public Property IsRPS As Boolean Implements ICSVFeature.IsRPS
        Public Property IsMarkedForMirrorButExistsAlreadyInCSVList As Boolean Implements ICSVFeature.IsMarkedForMirrorButExistsAlreadyInCSVList
        Public Property IsMarkedToReplaceWithATKFeature As Boolean Implements ICSVFeature.IsMarkedToReplaceWithATKFeature
        Public Property IsMeasuredAsLaserFeature As Boolean Implements ICSVFeature.IsMeasuredAsLaserFeature
        Public Property IsFoundInPPButNotPresentInCSVList As Boolean Implements ICSVFeature.IsFoundInPPButNotPresentInCSVList
        Public Property IsPresentInCSVMoreThanOnce As Boolean Implements ICSVFeature.IsPresentInCSVMoreThanOnce
        Public ReadOnly Property IsVWHoleAsMEASFeatureThatReferencesAPlane As Boolean Implements ICSVFeature.IsVWHoleAsMEASFeatureThatReferencesAPlane
            Get
                Return If(CSVFeature Is Nothing, Nothing, CSVFeature.IsVWHoleAsMEASFeatureThatReferencesAPlane)
            End Get
        End Property
        Public ReadOnly Property IsHole As Boolean Implements ICSVFeature.IsHole
            Get
                ' False without a carrying feature, so an operation with no carrier never counts
                ' as a hole.
                Return If(CSVFeature Is Nothing, Nothing, CSVFeature.IsHole)
            End Get
        End Property
        Public ReadOnly Property PCDLevelAxis As PCDLRN.ENUM_AXIS_TYPE Implements ICSVFeature.PCDLevelAxis
            Get
                ' Without a carrying feature Nothing becomes the enum member with value 0.
                Return If(CSVFeature Is Nothing, Nothing, CSVFeature.PCDLevelAxis)
            End Get
        End Property
        Public Property TargetPoint As Common.Math.SOLLETIX.Point Implements ICSVFeature.TargetPoint
        Public Property ReportVectorSoll As Common.Math.SOLLETIX.Structures.Vektor3 Implements ICSVFeature.ReportVectorSoll
        Public Property UnflippedSurfaceVector As Common.Math.SOLLETIX.Structures.Vektor3 Implements ICSVFeature.UnflippedSurfaceVector
        Public Property TransOffset_List As List(Of PCDLRN.Command) Implements ICSVFeature.TransOffset_List
        Public ReadOnly Property ThicknessOffset As String Implements ICSVFeature.ThicknessOffset
            Get
                Return If(CSVFeature Is Nothing, Nothing, CSVFeature.ThicknessOffset)
            End Get
        End Property
        Public Property ThicknessOffsetWritten As Double Implements ICSVFeature.ThicknessOffsetWritten
        Public Property PCDDimensionID As String Implements ICSVFeature.PCDDimensionID
        Public Property RecallAlignmentCommand As PCDLRN.Command Implements ICSVFeature.RecallAlignmentCommand
        Public Property RecallAlignmentID As String Implements ICSVFeature.RecallAlignmentID
        Public Property RPSAlignmentFeature As o321AlignmentFeature Implements ICSVFeature.RPSAlignmentFeature
        Public ReadOnly Property RetractMove(_cmd As PCDLRN.Command) As Common.Math.SOLLETIX.Point Implements ICSVFeature.RetractMove
            Get
                ' Nothing when there is no carrying feature; otherwise the carrying feature
                ' computes the move for the given command.
                Return If(CSVFeature Is Nothing, Nothing, CSVFeature.RetractMove(_cmd))
            End Get
        End Property
        Public Property IsWrittenAs As ClsWriteMode Implements ICSVFeature.IsWrittenAs
        Public Property WritePOPointCase As ClsCSVFeature.ENUM_WRITEPOPOINTCASE Implements ICSVFeature.WritePOPointCase
        Public Property IDOfOPRForPOPunktInAlignment As String Implements ICSVFeature.IDOfOPRForPOPunktInAlignment
        Public Property ImportDictionary As Dictionary(Of String, String) Implements ICSVFeature.ImportDictionary
        Public Property ImportType As ENUM_IMPORT_FROM Implements ICSVFeature.ImportType
        Public Function GetCommandRange(_Cmds As PCDLRN.Commands) As PCDWrapper.ClsCommandWrapper() Implements ICSVFeature.GetCommandRange
            ' Nothing (an empty array reference) when there is no carrying feature.
            Return If(CSVFeature Is Nothing, Nothing, CSVFeature.GetCommandRange(_Cmds))
        End Function
        Public Function GetMaximumPrehitAndRetract(Cmd As PCDLRN.Command) As Double Implements ICSVFeature.GetMaximumPrehitAndRetract
            ' Without a carrying feature, this and GetCurrentTheoProbeRad return 0.
            Return If(CSVFeature Is Nothing, Nothing, CSVFeature.GetMaximumPrehitAndRetract(Cmd))
        End Function
        Public Function GetCurrentTheoProbeRad(Cmd As PCDLRN.Command) As Double Implements ICSVFeature.GetCurrentTheoProbeRad
            Return If(CSVFeature Is Nothing, Nothing, CSVFeature.GetCurrentTheoProbeRad(Cmd))
        End Function
        Public ReadOnly Property IsMeasuredFeature As Boolean Implements ICSVFeature.IsMeasuredFeature
            Get
                ' False without a carrying feature.
                Return If(CSVFeature Is Nothing, Nothing, CSVFeature.IsMeasuredFeature)
            End Get
        End Property
        Public Property ArmAssignment As PCDLRN.ENUM_ARMASSIGNMENT Implements ICSVFeature.ArmAssignment
        Public Property LineNumberInPP As Integer Implements ICSVFeature.LineNumberInPP
        Public Property IsMarkedForWriteIt As Boolean Implements ICSVFeature.IsMarkedForWriteIt
        Public Property IsMarkedForFlipVector As Boolean Implements ICSVFeature.IsMarkedForFlipVector
        Public Property AutoMoveDistance As Double Implements ICSVFeature.AutoMoveDistance
        Public Property IsChangeOn_DimensionID As Boolean Implements ICSVFeature.IsChangeOn_DimensionID
        Public Property CSVFileName As String Implements ICSVFeature.CSVFileName
        Public Property TXT As CSV_TXT Implements ICSVFeature.TXT
        Public Property IsEinstellpunkt As Boolean Implements ICSVFeature.IsEinstellpunkt
        Public ReadOnly Property VWMP As String Implements ICSVFeature.VWMP
            Get
                ' Nothing without a carrying feature.
                Return If(CSVFeature Is Nothing, Nothing, CSVFeature.VWMP)
            End Get
        End Property
        Public Property AlnAxis As Common.Math.MELBERENAlnAxis Implements ICSVFeature.AlnAxis
        Public Property WrappedPOPunkt As Common.PCDWrapper.ClsCommandWrapper Implements ICSVFeature.WrappedPOPunkt
#End Region

        ''' <summary>
        ''' A copy of the operation with its own lists and pairs; the features in execution order are
        ''' copies, in source order.
        ''' </summary>
        Public Function Clone() As Object Implements ICloneable.Clone
            ' MemberwiseClone copies every field by reference, including the event's delegate
            ' list, so handlers attached to the source are also attached to the clone. The lines
            ' below replace only the lists and pairs; CSVFeature, CONSTorDISTFeature,
            ' ParentCSV_SET and the other object properties stay shared.
            Dim c As CSV_OPR = CType(MemberwiseClone(), CSV_OPR)
            c.Features = New List(Of String)(Features)
            c.Pairs = New oPairs
            ' The oPair objects are new, but each CSVFeature they hold is the same object as in
            ' the source pair.
            c.Pairs.AddRange(Pairs.Select(Function(p) New oPair With {.RoleName = p.RoleName, .FeatureName = p.FeatureName, .CSVFeature = p.CSVFeature}))
            ' Each feature is cloned and a Nothing entry stays Nothing, so the list keeps its
            ' length and order; Features keeps the names, which still match.
            c.FeatureInExecutionOrder = FeatureInExecutionOrder.Select(Function(f) If(f Is Nothing, Nothing, DirectCast(f.Clone(), ClsCSVFeature))).ToList()
            ' Both role-name lists are copied, so adding a missing role on the clone does not
            ' change the source.
            c.Missing_TELRILIN_Rolenames = New List(Of String)(Missing_TELRILIN_Rolenames)
            c.Mandatory_TELRILIN_Rolenames = New List(Of String)(Mandatory_TELRILIN_Rolenames)
            Return c
        End Function

        ''' <summary>
        ''' The point of this role is measured again for this operation: the pair gets a copy of it
        ''' named after the point and the operation, and the copy joins the plan.
        ''' </summary>
        Public Sub CreateClone_ByRoleName(sRoleName As String, CSVFeatures As ClsCSVFeatures)
            ' No matching pair, or a pair without a feature, leaves everything unchanged.
            Dim pair As oPair = Pairs.FindPairByRoleName(sRoleName)
            If pair Is Nothing OrElse pair.CSVFeature Is Nothing Then Return
            Dim copy As ClsCSVFeature = CType(pair.CSVFeature.Clone(), ClsCSVFeature)
            ' For role feature "P1" in operation "D1" the copy is named "P1_D1"; calling this a
            ' second time for the same role copies "P1_D1" into "P1_D1_D1".
            copy.CSVFeatureName = pair.CSVFeature.CSVFeatureName & "_" & Name
            ' Only the pair is pointed at the copy; Features and FeatureInExecutionOrder still
            ' name and hold the original feature.
            pair.CSVFeature = copy
            pair.FeatureName = copy.CSVFeatureName
            ' The copy goes into the plan's feature collection, so it is written like any other
            ' feature.
            CSVFeatures.Add(copy)
        End Sub

        ''' <summary>
        ''' The feature that carries the operation.
        ''' </summary>
        Public Function GetCSVFeature() As ClsCSVFeature Implements ICSVFeature.GetCSVFeature
            Return CSVFeature
        End Function

        ''' <summary>
        ''' The feature an alignment refers to: the constructed or distance feature if there is one,
        ''' else the carrying feature.
        ''' </summary>
        Public Function GetCSVFeatureForAlignment() As ClsCSVFeature
            ' If with two arguments returns CONSTorDISTFeature unless it is Nothing, and otherwise
            ' the carrying feature, which may also be Nothing.
            Return If(CONSTorDISTFeature, CSVFeature)
        End Function

        ''' <summary>
        ''' The feature of the pair with this role name, Nothing if there is none.
        ''' </summary>
        Public Function FindCSVFeature_ByRoleName(sRoleName As String) As ClsCSVFeature
            ' The ?. operator gives Nothing when no pair has this role name.
            Return Pairs.FindPairByRoleName(sRoleName)?.CSVFeature
        End Function

        ''' <summary>
        ''' Distances, symmetries and sums need two operands.
        ''' </summary>
        Public ReadOnly Property RequiresTwoOperands As Boolean
            Get
                ' String Select Case compares as Option Compare sets it, case-sensitively under
                ' the default Binary, so "sym" gives False; an OperationType of Nothing matches no
                ' case.
                Select Case OperationType
                    Case "SYM", "ABS", "SYP", "DIST"
                        Return True
                End Select
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Calculated elements (constructions and distances) measure nothing themselves.
        ''' </summary>
        Public ReadOnly Property IsBerechnungsElement As Boolean
            Get
                ' Depends only on whether CONSTorDISTFeature is set, not on OperationType.
                Return CONSTorDISTFeature IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' Takes the picture of the carrying feature.
        ''' </summary>
        Public Sub AssociateImageFromOPRType()
            ' Shares the carrying feature's Bitmap object rather than copying it; without a
            ' carrying feature the current picture stays.
            If CSVFeature IsNot Nothing Then PCDFeatureTypePicture = CSVFeature.PCDFeatureTypePicture
        End Sub

        Public Shared Overloads Function FindByID(sID As String, OPRs As IEnumerable(Of CSV_OPR)) As CSV_OPR
            ' String.Equals is ordinal and case-sensitive; the first operation with this name
            ' wins, and Nothing is returned when none matches.
            Return OPRs.FirstOrDefault(Function(o) String.Equals(o.Name, sID))
        End Function

        ''' <summary>
        ''' The mirrored counterpart of this operation: its name and the names of its features and
        ''' pairs get the other side, and its features are taken from the mirrored features.
        ''' </summary>
        Public Overloads Function Mirror(MirroredCSVFeatures As List(Of ClsCSVFeature), AllOPRs As List(Of CSV_OPR), Parent As ClsCSVFeatures) As CSV_OPR
            ' Only the members listed here are carried over; flags such as IsUnsupported and the
            ' attribute objects start at their defaults on the mirrored operation. The input line
            ' keeps its content, marked with "MIRRORED: " and with its name field turned to the
            ' other side.
            Dim mirrored As New CSV_OPR With {
                .Name = ClsCSVFeature.Get_MirroredFeatureID(Name),
                .OperationType = OperationType,
                .Axis = Axis,
                .NumberOfFeatures = NumberOfFeatures,
                .NumberOfPairs = NumberOfPairs,
                .CSVFileName = CSVFileName,
                .CSVFullFileName = CSVFullFileName,
                .CSVInputLine = "MIRRORED: " & CSV_TXT.Mirror_InputLine(CSVInputLine),
                .ParentCSV_SET = ParentCSV_SET
            }
            ' Names are mirrored as text, whether or not a mirrored feature of that name exists.
            For Each f In Features
                mirrored.Features.Add(ClsCSVFeature.Get_MirroredFeatureID(f))
            Next
            For Each p In Pairs
                ' Uses the mirrored feature when one is found in MirroredCSVFeatures, otherwise
                ' keeps the source feature, while FeatureName is mirrored either way.
                Dim m As ClsCSVFeature = If(p.CSVFeature Is Nothing, Nothing, ClsCSVFeature.FindByID(ClsCSVFeature.Get_MirroredFeatureID(p.CSVFeature.CSVFeatureName), MirroredCSVFeatures))
                mirrored.Pairs.Add(New oPair With {.RoleName = p.RoleName, .FeatureName = ClsCSVFeature.Get_MirroredFeatureID(p.FeatureName), .CSVFeature = If(m, p.CSVFeature)})
            Next
            For Each f In FeatureInExecutionOrder
                ' Same fallback as for pairs: a feature with no mirrored counterpart stays in the
                ' list unchanged, so the list keeps its length.
                Dim m As ClsCSVFeature = ClsCSVFeature.FindByID(ClsCSVFeature.Get_MirroredFeatureID(f.CSVFeatureName), MirroredCSVFeatures)
                mirrored.FeatureInExecutionOrder.Add(If(m, f))
            Next
            ' The carrying feature falls back to the source's when it has no mirrored counterpart.
            If CSVFeature IsNot Nothing Then mirrored.CSVFeature = If(ClsCSVFeature.FindByID(ClsCSVFeature.Get_MirroredFeatureID(CSVFeature.CSVFeatureName), MirroredCSVFeatures), CSVFeature)
            ' Unlike the carrying feature this has no fallback: if the mirrored feature is not
            ' found it is Nothing, and the mirrored operation is then no longer a calculated
            ' element.
            If CONSTorDISTFeature IsNot Nothing Then mirrored.CONSTorDISTFeature = ClsCSVFeature.FindByID(ClsCSVFeature.Get_MirroredFeatureID(CONSTorDISTFeature.CSVFeatureName), MirroredCSVFeatures)
            Return mirrored
        End Function
    End Class

    ''' <summary>
    ''' Role name and feature name of a TELRILIN operation.
    ''' </summary>
    <Serializable>
    Public Class oPair
        Public Property RoleName As String
        Public Property FeatureName As String
        Public Property CSVFeature As ClsCSVFeature
    End Class

    <Serializable>
    Public Class oPairs
        Inherits List(Of oPair)

        ''' <summary>
        ''' First pair whose role name matches exactly (ordinal, case-sensitive), Nothing when none
        ''' matches.
        ''' </summary>
        Public Function FindPairByRoleName(sRoleName As String) As oPair
            Return Me.FirstOrDefault(Function(p) String.Equals(p.RoleName, sRoleName))
        End Function
    End Class

    ''' <summary>
    ''' TOL line: one tolerance of a tolerance group (TOL,name,type,lower,upper,,,outputflag).
    ''' </summary>
    <Serializable>
    Public Class CSV_TOL
        Implements ICloneable

        ''' <summary>
        ''' Leaves OutputFlag at "0" and the other fields at Nothing.
        ''' </summary>
        Public Sub New()
        End Sub

        Public Sub New(sInputLine As String, CSVSettings As oCSVSettings)
            CSVInputLine = sInputLine
            ' Fields are cut at every comma and trimmed. "TOL,T1,10,-0.5,0.5,,,1" gives Name "T1",
            ' Type "10", Lower "-0.5", Upper "0.5" and OutputFlag "1". The lower limit comes
            ' before the upper.
            Dim f As String() = sInputLine.Split(","c)
            If f.Length > 1 Then Name = f(1).Trim()
            If f.Length > 2 Then Type = f(2).Trim()
            If f.Length > 3 Then Lower = f(3).Trim()
            If f.Length > 4 Then Upper = f(4).Trim()
            ' A missing or blank eighth field keeps the default output flag "0".
            If f.Length > 7 AndAlso f(7).Trim() <> "" Then OutputFlag = f(7).Trim()
        End Sub

        Public Property CSVInputLine As String
        Public Property IndexOfLineInCSVFile As Integer
        Public Property Name As String
        ''' <summary>
        ''' Type code: 10, 11, 12 = X, Y, Z; 2 = position; 4 = diameter or length; 13 = length.
        ''' </summary>
        Public Property Type As String
        Public Property Upper As String
        Public Property Lower As String
        Public Property Nominal As String
        Public Property AxisLetter As String
        Public Property PossibleAxisLetters As String()
        ''' <summary>
        ''' Kept when the line's output-flag field is missing or blank.
        ''' </summary>
        Public Property OutputFlag As String = "0"
        Public Property IsUpperFromDefaultTolerance As Boolean
        Public Property IsLowerFromDefaultTolerance As Boolean
        Public Property LanromexKFields As ClsKFieldsPerAxis
        Public Property LanromexLevelAttribute As String
        Public Property IsPresentInPP As Boolean

        Public Function Clone() As Object Implements ICloneable.Clone
            ' Shallow copy: PossibleAxisLetters and LanromexKFields stay shared with the source.
            Return MemberwiseClone()
        End Function
    End Class

    ''' <summary>
    ''' TG line: a tolerance group, the names of its TOL lines and the tolerances found for them.
    ''' </summary>
    <Serializable>
    Public Class CSV_TG
        Public Property CSVInputLine As String
        Public Property IndexOfLineInCSVFile As Integer
        Public Property Name As String
        Public Property NumberOfItems As Integer
        ''' <summary>
        ''' The TOL names as listed on the TG line; the parsed tolerances go into TolItems.
        ''' </summary>
        Public Property Items As New List(Of String)
        Public Property TolItems As New CSV_TOLs
        Public Property IsMirroredAlready As Boolean

        ''' <summary>
        ''' Mirroring across Y = 0 turns the Y band over: the new upper is the negated lower and the
        ''' new lower the negated upper; a Y nominal is negated.
        ''' </summary>
        Public Function Mirror() As Boolean
            For Each tol In TolItems
                ' A tolerance counts as Y if its axis letter is "Y" or its type code is "11".
                If String.Equals(tol.AxisLetter, "Y") OrElse String.Equals(tol.Type, "11") Then
                    Dim up As String = tol.Upper
                    ' With Lower "-0.5" and Upper "1.0", Upper becomes "0.500" and Lower "-1.000",
                    ' so the band stays ordered.
                    tol.Upper = Negate(tol.Lower)
                    tol.Lower = Negate(up)
                    tol.Nominal = Negate(tol.Nominal)
                End If
            Next
            ' Setting the flag does not stop a second call, and a second call turns the Y bands
            ' back again.
            IsMirroredAlready = True
            Return True
        End Function

        Private Shared Function Negate(s As String) As String
            ' Nothing or "" is returned unchanged, so a missing limit stays missing.
            If String.IsNullOrEmpty(s) Then Return s
            Dim d As Double = -ClsCSVFeatures.ToDouble(s)
            ' Invariant culture and three decimals: more digits are rounded and the decimal
            ' separator is always a point.
            Return d.ToString("F3", Globalization.CultureInfo.InvariantCulture)
        End Function
    End Class

    ''' <summary>
    ''' Which dimensions of a feature's tolerance group are written.
    ''' </summary>
    <Serializable>
    Public Class TG_OutputFlags
        ''' <summary>
        ''' All flags start False; a dimension is written as an E-rule dimension only when its flag
        ''' is set.
        ''' </summary>
        Public Property Is_TolItem_1_ERuleDimension As Boolean
        Public Property Is_TolItem_2_ERuleDimension As Boolean
        Public Property Is_TolItem_3_ERuleDimension As Boolean
        Public Property Is_TolItem_4_ERuleDimension As Boolean
        Public Property Is_TolItem_5_ERuleDimension As Boolean
        Public Property Is_TolItem_6_ERuleDimension As Boolean
        Public Property IsXAddedMandatory As Boolean
        Public Property IsYAddedMandatory As Boolean
        Public Property IsZAddedMandatory As Boolean
    End Class

    ''' <summary>
    ''' TXT line and the comment lines that follow it.
    ''' </summary>
    <Serializable>
    Public Class CSV_TXT
        Public Property CSVInputLine As String
        Public Property IndexOfLineInCSVFile As Integer
        Public Property Name As String
        Public Property NumberOfItems As Integer
        Public Property Items As New List(Of String)
        ''' <summary>
        ''' Items and AllItems are both updated by Mirror; Mirror_Comments touches only Items.
        ''' </summary>
        Public Property AllItems As New List(Of String)
        Public Property IsMirroredAlready As Boolean

        ''' <summary>
        ''' The input line with the name in its second field turned to the other side.
        ''' </summary>
        Public Shared Function Mirror_InputLine(sInputLine As String) As String
            ' Nothing and "" are returned as given.
            If String.IsNullOrEmpty(sInputLine) Then Return sInputLine
            Dim f As String() = sInputLine.Split(","c)
            ' Only the second field is changed: in "TXT,A,2" only "A" is mirrored, and a line
            ' without a comma comes back unchanged.
            If f.Length > 1 Then f(1) = ClsCSVFeature.Get_MirroredFeatureID(f(1))
            Return String.Join(",", f)
        End Function

        ''' <summary>
        ''' Replaces the feature's name by the mirrored name in every comment line.
        ''' </summary>
        Public Sub Mirror(sFeatureName As String, sMirroredFeatureName As String)
            ' With an empty feature name nothing is replaced, but the line is still marked as
            ' mirrored.
            If Not String.IsNullOrEmpty(sFeatureName) Then
                For i = 0 To Items.Count - 1
                    ' Replace is ordinal and replaces every occurrence, including inside longer
                    ' words that contain the name.
                    Items(i) = Items(i).Replace(sFeatureName, sMirroredFeatureName)
                Next
                For i = 0 To AllItems.Count - 1
                    AllItems(i) = AllItems(i).Replace(sFeatureName, sMirroredFeatureName)
                Next
            End If
            IsMirroredAlready = True
        End Sub

        ''' <summary>
        ''' Turns the feature name of each "MP name" comment line to the other side.
        ''' </summary>
        Public Sub Mirror_Comments()
            ' Mirror also sets this flag, so after Mirror this method changes nothing.
            If IsMirroredAlready Then Return
            For i = 0 To Items.Count - 1
                ' The prefix check is case-sensitive. The line is rebuilt from the trimmed name,
                ' so "MP  A " becomes "MP " plus the mirrored "A".
                If Items(i).StartsWith("MP ") Then Items(i) = "MP " & ClsCSVFeature.Get_MirroredFeatureID(Items(i).Substring(3).Trim())
            Next
            IsMirroredAlready = True
        End Sub
    End Class

    ''' <summary>
    ''' SET line: the features and operations that follow it up to the next SET.
    ''' </summary>
    <Serializable>
    Public Class CSV_SET
        Public Property CSVInputLine As String
        Public Property ID As String
        Public Property NumberOfFeatures As Integer
        Public Property CurrentFeatureNumber As Integer
        Public Property AllFeaturesInOneLine As String
        Public Property Features As New List(Of ClsCSVFeature)
        ''' <summary>
        ''' Holds features and operations together as ICSVFeature, in the order they follow the SET
        ''' line.
        ''' </summary>
        Public Property OperationsOrFeatures As New List(Of ICSVFeature)
    End Class

    ''' <summary>
    ''' RSY line: a reference system and its reference points.
    ''' </summary>
    <Serializable>
    Public Class CSV_RSY
        Public Property CSVInputLine As String
        Public Property Name As String
        Public Property NumberOfFeatures As Integer
        ''' <summary>
        ''' The RPT lines of this reference system.
        ''' </summary>
        Public Property ReferenceFeatures As New List(Of CSV_RPT)
    End Class

    ''' <summary>
    ''' RPT line: a reference point of a reference system.
    ''' </summary>
    <Serializable>
    Public Class CSV_RPT
        Public Property CSVInputLine As String
        Public Property NameOfReferencepoint As String
        Public Property X As String
        Public Property Y As String
        Public Property Z As String
        Public Property RPTFeatureType As String
        Public Property FeatureName As String
    End Class

    ''' <summary>
    ''' RFT line: a reference feature of an alignment and its parameters.
    ''' </summary>
    <Serializable>
    Public Class CSV_RFT
        Public Property CSVInputLine As String
        Public Property ReferenceFeature As String
        Public Property Parameters As New List(Of String)
    End Class

    ''' <summary>
    ''' ALG line: an alignment and the RFT lines it is built from.
    ''' </summary>
    <Serializable>
    Public Class CSV_ALG
        Public Property CSVInputLine As String
        Public Property ReferenceSystenName As String
        Public Property Type As String
        Public Property NumberOfReferenceFeatures As Integer
        Public Property NumberOfIterations As String
        Public Property TerminatingConditions As String
        Public Property Parameters As New List(Of String)
        ''' <summary>
        ''' Not created by default, unlike Parameters: it is Nothing until a list is assigned.
        ''' </summary>
        Public Property RFTFeatureCommandList As List(Of CSV_RFT)
    End Class

    ''' <summary>
    ''' MST line: a measuring strategy and its parameters (role name and value).
    ''' </summary>
    <Serializable>
    Public Class oCSV_MST
        Public Enum ENUM_ROLE
            TELRILIN_MEASURE_REF
        End Enum

        Public Sub New()
            ' Gives the parameter list a reference back to its strategy.
            ParamPairs = New oParamPairs(Me)
        End Sub

        Public Property CSVInputLine As String
        Public Property IndexOfLineInCSVFile As Integer
        Public Property MSTName As String
        Public Property NumberOfParameters As Integer
        Public Property StrategyName As String
        Public Property StrategyNameInCSVFile As String
        Public Property ParamPairs As oParamPairs
        Public Property CSVFeature As ClsCSVFeature
        Public Property IsMirroredAlready As Boolean

        Public Function FindParamPairByRolename(sRoleName As String) As oParamPair
            Return ParamPairs.Find_ByParamPairName(sRoleName)
        End Function

        Public Function FindParamPairByRolename(eRole As ENUM_ROLE) As oParamPair
            ' The role's enum name is the parameter name, so this looks for
            ' "TELRILIN_MEASURE_REF".
            Return FindParamPairByRolename(eRole.ToString())
        End Function

        ''' <summary>
        ''' The value of the parameter with this role name, Nothing if there is none.
        ''' </summary>
        Public Function FindParamValueByRolename(sRoleName As String) As String
            ' Nothing when no parameter has this role name.
            Return FindParamPairByRolename(sRoleName)?.ParamValue
        End Function

        ''' <summary>
        ''' The strategy then belongs to the mirrored feature; its measure reference is turned by
        ''' the plan's mirroring of the operation.
        ''' </summary>
        Public Sub Mirror(MirroredCSVFeature As ClsCSVFeature, sMirroredFeatureName As String)
            ' Only the owning feature changes: the parameter values stay as they are and
            ' IsMirroredAlready stays unset.
            CSVFeature = MirroredCSVFeature
        End Sub
    End Class

    <Serializable>
    Public Class oParamPair
        Public Sub New()
        End Sub

        Public Sub New(_ParamName As String, _ParamValue As String)
            ParamName = _ParamName
            ParamValue = _ParamValue
        End Sub

        Public Property ParamName As String
        Public Property ParamValue As String
        ''' <summary>
        ''' Not set by either constructor; it stays Nothing until assigned.
        ''' </summary>
        Public Property ParamValueUnflipped As String

        Public ReadOnly Property dParamValue As Double
            Get
                Return ClsCSVFeatures.ToDouble(ParamValue)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The parameters of one measuring strategy.
    ''' </summary>
    <Serializable>
    Public Class oParamPairs
        Inherits List(Of oParamPair)

        Public Sub New(_MST As oCSV_MST)
            MST = _MST
        End Sub

        ''' <summary>
        ''' The strategy this list belongs to, set by oCSV_MST's constructor.
        ''' </summary>
        Public Property MST As oCSV_MST

        Public Function Find_ByParamPairName(sName As String) As oParamPair
            ' First parameter whose name matches exactly (ordinal, case-sensitive), Nothing when
            ' none matches.
            Return Me.FirstOrDefault(Function(p) String.Equals(p.ParamName, sName))
        End Function
    End Class
End Namespace
