Namespace ProcessINSFile
    ''' <summary>
    ''' One feature or operation of an inspection plan, as the readers, the linking passes and the
    ''' writers see it. ClsCSVFeature and CSV_OPR implement it.
    ''' </summary>
    Public Interface ICSVFeature
        Event EventTrackIsAlreadyPresent()
        Function Write_TGToIPFile(ByRef SW As System.IO.StreamWriter, Defaults As Class_IPExport_Defaults, Ref_ID As String) As Boolean
        Function Write_TGToDMISFile(ByRef SW As System.IO.StreamWriter, ByVal _1 As String) As Boolean
        Function Write_TXTToIPFile(ByRef SW As System.IO.StreamWriter, Defaults As Class_IPExport_Defaults) As Boolean
        Function ConvertToFormattedString(sValue As String, sDecimals As String) As String
        Property IXVIVANAttributes As ClsIXVIVANAttributes
        Property TELRILINAttributes As ClsTELRILINAttributes
        Property NorralorAttributes As oNORRALORAttributes
        Property I2 As String
        Property J2 As String
        Property K2 As String
        Property IUnflipped As String
        Property JUnflipped As String
        Property KUnflipped As String
        Property I1Unflipped As String
        Property J1Unflipped As String
        Property K1Unflipped As String
        Property I2Unflipped As String
        Property J2Unflipped As String
        Property K2Unflipped As String
        ReadOnly Property VectorUnflipped As Common.Math.SOLLETIX.Structures.Vektor3
        Property MeasuringTask As String
        Property DirectionOfCheck As String
        Property IsSymmetriepunktFeature As Boolean
        Property SymmetriepunktIndex As Integer
        Property IsWrittenAlready As Boolean
        Property IsFeatureWrittenAsPCDAutoFeature As Boolean
        Property IsSymmetrical() As Boolean
        Property IsReferencedByZZ As Boolean
        Property ReferencedZZCSVFeatures As List(Of ICSVFeature)
        Property IsFlipped As Boolean
        Property MeasureDepth As Double
        Property MeasureDepth_LageErkennung As Double
        Property MeasureSpacer As Double
        Property IsPresentButNotInActivePP As Boolean
        Property IsAlreadyPresentInPP As Boolean
        Property IsAlreadyPresentPartially As Boolean
        Property IsIncompletelyDefined As Boolean
        Property IsNormteilMissing As Boolean
        ReadOnly Property IsMeasureableFromMSTParameters As Boolean
        Property IsDeletionCandidate As Boolean
        Property IsVectorPointAlreadyPresentInPP As Boolean
        Property IsPOVectorPointInsideAlignmentLoop As Boolean
        Property IsNebenRPS As Boolean
        Property IsRPS() As Boolean
        Property IsMarkedForMirrorButExistsAlreadyInCSVList() As Boolean
        Property IsMarkedToReplaceWithATKFeature() As Boolean
        Property IsMeasuredAsLaserFeature() As Boolean
        Property IsFoundInPPButNotPresentInCSVList() As Boolean
        Property IsPresentInCSVMoreThanOnce As Boolean
        ReadOnly Property IsVWHoleAsMEASFeatureThatReferencesAPlane As Boolean
        ReadOnly Property IsHole() As Boolean
        ReadOnly Property PCDLevelAxis As PCDLRN.ENUM_AXIS_TYPE
        Property TargetPoint As Common.Math.SOLLETIX.Point
        Property ReportVectorSoll As Common.Math.SOLLETIX.Structures.Vektor3
        Property UnflippedSurfaceVector As Common.Math.SOLLETIX.Structures.Vektor3
        Property TransOffset_List As List(Of PCDLRN.Command)
        ReadOnly Property ThicknessOffset As String
        Property ThicknessOffsetWritten As Double
        Property PCDDimensionID As String
        Property RecallAlignmentCommand As PCDLRN.Command
        Property RecallAlignmentID As String
        Property RPSAlignmentFeature As o321AlignmentFeature
        ''' <summary>
        ''' This is read-only and takes a command argument, so it yields a point for whichever
        ''' command is passed and holds no value that can be set.
        ''' </summary>
        ReadOnly Property RetractMove(_cmd As PCDLRN.Command) As Common.Math.SOLLETIX.Point
        ''' <summary>
        ''' ClsWriteMode writes the feature as ESF when its MST has a non-empty StrategyName, else
        ''' in single steps, and optically only when AvailableESFOptical exists and is marked
        ''' optical. A strategy name with no optical mark gives ESF_TACTILE; neither gives
        ''' EINZELSCHRITT_TACTILE.
        ''' </summary>
        Property IsWrittenAs As ClsWriteMode
        Property WritePOPointCase As ClsCSVFeature.ENUM_WRITEPOPOINTCASE
        Property IDOfOPRForPOPunktInAlignment As String
        Property ImportDictionary As Dictionary(Of String, String)
        Property ImportType As ENUM_IMPORT_FROM
        Function GetCommandRange(_Cmds As PCDLRN.Commands) As PCDWrapper.ClsCommandWrapper()
        Function GetMaximumPrehitAndRetract(Cmd As PCDLRN.Command) As Double
        Function GetCurrentTheoProbeRad(Cmd As PCDLRN.Command) As Double
        ReadOnly Property IsMeasuredFeature As Boolean
        Property ArmAssignment As PCDLRN.ENUM_ARMASSIGNMENT
        Property LineNumberInPP As Integer
        Property IsMarkedForWriteIt As Boolean
        Property IsMarkedForFlipVector As Boolean
        Property AutoMoveDistance As Double
        Property IsChangeOn_DimensionID As Boolean
        ''' <summary>
        ''' StatusFeatures.IsFeatureAlreadyInList matches a message's feature by object reference,
        ''' not by this ID. Two feature objects with the same ID therefore each get their own
        ''' message of a given status and type.
        ''' </summary>
        Property ID As String
        Property CSVFileName As String
        ''' <summary>
        ''' MyCSV_TXTPredicate finds a CSV_TXT by its Name with an ordinal, case-sensitive
        ''' String.Equals, so "Abc" and "ABC" are different records.
        ''' </summary>
        Property TXT As CSV_TXT
        Property IsEinstellpunkt As Boolean
        ReadOnly Property VWMP As String
        Property AlnAxis As Common.Math.MELBERENAlnAxis
        Property WrappedPOPunkt As Common.PCDWrapper.ClsCommandWrapper
        ''' <summary>
        ''' CollectionOfCSVFeature's constructor does not call this method; it casts each
        ''' ICSVFeature straight to ClsCSVFeature with CType. That cast throws InvalidCastException
        ''' for an implementation that is not a ClsCSVFeature.
        ''' </summary>
        Function GetCSVFeature() As ClsCSVFeature
    End Interface
End Namespace
