Imports System.Diagnostics
Imports System
Imports System.Windows
Imports Common.PCDWrapper
Imports System.Linq

Namespace ProcessINSFile
    <Serializable()> Partial Public Class ClsVWFeature
        Inherits ClsVWFeatureBase
        Implements IVWFeature

        ''' <summary>
        ''' The class is marked Serializable. Fields without NonSerialized are written with the
        ''' feature, so every type they reference must be serializable too. The owner set through
        ''' Parent or the two-argument constructor is one of these fields.
        ''' </summary>
        Protected _parent As Object
        ''' <summary>
        ''' Used with the method name to build the message box title in the constructors, e.g.
        ''' "ClsVWFeature - Sub New(1)".
        ''' </summary>
        Private Const ConstClassName As String = "ClsVWFeature"
        Private _VWFeatureFromPPInRMeasList As VWFeatures
        ''' <summary>
        ''' Separate from VWFeatureFromPPInRMeasList. One collection is used for the PP-In
        ''' measurement list and the other for the CSV export.
        ''' </summary>
        Private _VWFeaturesForCSVExportToMTA As VWFeatures
        Private _IsSymmetrical As Boolean
        Private _WCommandsFeature As List(Of ClsCommandWrapper)
        Private _WMissingReferencePlaneList As List(Of ClsCommandWrapper)
        ''' <summary>
        ''' Hides only the backing field in the debugger. The value can still be read through the
        ''' Layer property.
        ''' </summary>
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _Layer As String
        Protected _CSVFeature As ClsCSVFeature
        Protected _IsVWMP As Boolean
        Protected _IsFidesFeature As Boolean
        Protected _CSVFidesFeature As ClsCSVFeature
        Protected _RMeas As oRMEAS
        Protected _IsCmdIsDCCFeature As Boolean
        Protected _IsDistanceDimension As Boolean
        Protected _IsDMISElement As Boolean
        Protected _SliceCADPlaneCSVFeature As ClsCSVFeature
        Protected _SliceCADPlaneID As String
        Protected _DMISFeature As DMISFeature
        Protected _IsPCDAutoElementByUser As Boolean
        <NonSerialized>
        Protected _FeatureListForCSVExport As List(Of String)

        ''' <summary>
        ''' This field and the ones below hold live PC-DMIS automation objects or state built from
        ''' them. They are excluded from serialization and are Nothing after deserialization, so
        ''' they must be rebuilt from the open measurement program before use.
        ''' </summary>
        <NonSerialized>
        Protected _PCDCommandsWithReferences As List(Of oRefID)
        <NonSerialized>
        Protected _PCDCmd As PCDLRN.Command
        <NonSerialized>
        Protected _WPCDCmd As ClsCommandWrapper
        <NonSerialized>
        Protected _WPCDFeatCmd As ClsFeatureCommandWrapper
        <NonSerialized>
        Protected _PCDConstOffsetPoint As PCDLRN.FeatCmd
        <NonSerialized>
        Protected _PCDConstPiercePoint As PCDLRN.FeatCmd
        <NonSerialized>
        Protected _PCDFeatCmd As PCDLRN.FeatCmd
        <NonSerialized>
        Protected _PCDAutoFeatCmd As PCDLRN.FeatCmd
        <NonSerialized>
        Protected _PCDConstAlignPlane As PCDLRN.FeatCmd

        ''' <summary>
        ''' Change managers are runtime state for editing the measurement program. Like the commands
        ''' above, they are not part of the serialized feature.
        ''' </summary>
        <NonSerialized>
        Protected _ChangeManagerDistanceDimensions As ChangeManager_DistanceDimensions
        <NonSerialized>
        Protected _ChangeManagerProfileDimensions As ChangeManager_ProfileDimensionCommands
        <NonSerialized>
        Protected _ChangeManagerLocationDimensionCommands As ChangeManager_LocationDimensionCommands
        <NonSerialized>
        Protected _ChangeManagerDimensionCommand As ChangeManager_LocationDimensionCommand
        <NonSerialized>
        Protected _ChangeManagerAlignmentCommand As ChangeManager_AlignmentCommand
        <NonSerialized>
        Protected _CM_VWFeatureInPCD As ChangeManager_VWFeatureInPCD
        <NonSerialized>
        Protected _ChangeManager_AlignmentsCommands_RotateToFeature As ChangeManager_TransOffset_AlignCmds
        ''' <summary>
        ''' The thickness commands are a list because one feature can be followed by several such
        ''' commands.
        ''' </summary>
        <NonSerialized>
        Protected _ChangeManager_ThicknessAlignmentCommand As List(Of ChangeManager_ThicknessAlignmentCommand)
        <NonSerialized>
        Protected _ChangeManager_KonturPunktMoves As List(Of PCDLRN.Command)
        <NonSerialized>
        Protected _ChangeManager_KonturPunktMovesBehindFeatureAndBeforeELabel As List(Of PCDLRN.Command)

        Protected _ID As String
        Protected _Skip As Boolean

        Protected _DistanceFromCorner As Double

        Protected _Distance As Double
        Protected _Var1 As Double
        Protected _Var2 As Double
        Protected _TELRILIN_STANDARDPART As String
        Protected _TELRILIN_OFFSET_PROBING_PT As Double
        Protected _TELRILIN_DIST_PLANE_PT As Double
        Protected _TELRILIN_DIST_PRE_PROBING_PT1 As Double
        Protected _TELRILIN_DIST_PRE_PROBING_PT2 As Double
        Protected _TELRILIN_DIST_FORM_PT1 As Double
        Protected _TELRILIN_DIST_FORM_PT2 As Double
        Protected _TELRILIN_DIST_FORM_PT_BK As Double
        Protected _TELRILIN_DIST_PRE_PROBING_PT_BK As Double
        Protected _ERule As String

        '---------------------------------------
        'ipp-Ergebnisse
        Protected _DimensionID As String

        ''' <summary>
        ''' Actual, nominal and target points are kept separately. TARG is the position driven to
        ''' and can differ from THEO.
        ''' </summary>
        Protected _ACTL As oPoint
        Protected _THEO As oPoint
        Protected _TARG As oPoint

        Protected _ReportVector As oIJK
        Protected _SurfaceVector As oIJK
        Protected _SurfaceVectorTheo As oIJK
        Protected _SurfaceVectorTarg As oIJK
        Protected _SurfaceReportVector As oIJK
        Protected _SlotVectorTheo As oIJK
        Protected _SlotVectorTarg As oIJK
        Protected _PlaneVector As oIJK
        Protected _DimAxis_X As oTol
        Protected _DimAxis_Y As oTol
        Protected _DimAxis_Z As oTol
        Protected _DimAxis_RT As oTol
        Protected _DimAxis_D As oTol
        Protected _DimAxis_L As oTol

        Protected _IsToolkitCommand As Boolean

        'Wenn ein Feature in einem anderen Feature eingebettet sind.
        Protected _ToolkitCommandOuterID As String

        ''' <summary>
        ''' Each flag marks which axis or dimension type is reported. They start as False, and each
        ''' one pairs with the DimAxis tolerance of the same letter where one exists.
        ''' </summary>
        Protected _IsDimensionX As Boolean
        Protected _IsDimensionY As Boolean
        Protected _IsDimensionZ As Boolean
        Protected _IsDimensionRT As Boolean
        Protected _IsDimensionD As Boolean
        Protected _IsDimensionDA As Boolean
        Protected _IsDimensionDB As Boolean
        Protected _IsDimensionL As Boolean
        Protected _T1 As String
        Protected _T2 As String
        Protected _T3 As String
        Protected _UID As ClsUID
        ''' <summary>
        ''' Position of the feature in the PP-In list. It stays 0 unless assigned.
        ''' </summary>
        Protected _IndexInPP As Integer

        Protected _DesiredPoint As String
        'Enthält bei Verschneidungen die Koordinaten , z.B. "XY-Ebene"

        Protected _RoleName As ENUM_ROLE = ENUM_ROLE.UNKOWN
        ''' <summary>
        ''' Field initializers run before every constructor body and before InitializeProperties.
        ''' These are the starting values unless that call or a later setter replaces them.
        ''' </summary>
        Protected _UpdateCase As ENUM_UPDATE_CASE = ENUM_UPDATE_CASE.IsNotSupported
        Protected _WriteCase As ENUM_WRITECASE = ENUM_WRITECASE.NEW_CREATED_FEATURE
        Protected _CSVExportCase As ENUM_CSVEXPORTCASE = ENUM_CSVEXPORTCASE.UNKNOWN

        Protected _ESFContourPoint As VWContourPoint

        ''' <summary>
        ''' Globale Einstellungen für den Export der CSV-Datei.
        ''' </summary>
        Private Shared i_CSVSettings As New oCSVSettings

        Sub New()
            Const ConstMethodName As String = "Sub New(0)"
            ' Title for error boxes, e.g. "ClsVWFeature - Sub New(0)".
            Dim ConstMainMethodName As String = String.Format("{0} - " & ConstMethodName, ConstClassName)
            Try
                ' Errors are shown in a message box and not rethrown. The caller still receives an
                ' instance, possibly only partly initialized.
                Me.InitializeProperties()
            Catch ex As Exception
                MessageBox.Show(ex.Message, ConstMainMethodName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
        End Sub

        Sub New(cmd As PCDLRN.Command)
            Const ConstMethodName As String = "Sub New(1)"
            Dim ConstMainMethodName As String = String.Format("{0} - " & ConstMethodName, ConstClassName)
            Try
                ' Initialization must come first so the command-specific values set below are not
                ' overwritten by defaults.
                Me.InitializeProperties()

                ' A ClsCommandWrapper is checked before the plain command so an existing wrapper
                ' is reused as is and not wrapped a second time. Swapping the two checks would
                ' wrap wrappers.
                If TypeOf cmd Is ClsCommandWrapper Then
                    Me.WPCDCmd = cmd
                ElseIf TypeOf cmd Is PCDLRN.Command Then
                    Me.WPCDCmd = New ClsCommandWrapper(cmd, Nothing)
                Else
                    ' Also reached when cmd is Nothing, because TypeOf Nothing is False. The
                    ' exception is caught below, so ID and IsCmdIsDCCFeature keep their defaults.
                    Throw New NotImplementedException("This case is not supported yet")
                End If
                ' ID and the DCC flag are copied once from the wrapper. Changing WPCDCmd later
                ' does not update them.
                Me.ID = Me.WPCDCmd.ID
                Me.IsCmdIsDCCFeature = Me.WPCDCmd.IsDCCFeature
            Catch ex As Exception
                ' Any failure, including an unsupported or missing command, ends up only in this
                ' message box. No exception reaches the caller.
                MessageBox.Show(ex.Message, ConstMainMethodName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
        End Sub

        ''' <summary>
        ''' This constructor has no error handling, so exceptions from InitializeProperties reach
        ''' the caller.
        ''' </summary>
        Sub New(ByVal Parent As Object, ByVal CSVSettings As oCSVSettings)
            Me.InitializeProperties()
            Me._parent = Parent
            ' CSVSettings is shared. Passing settings here replaces them for every ClsVWFeature
            ' instance, not just this one.
            ClsVWFeature.i_CSVSettings = CSVSettings
        End Sub

        Sub New(ByVal sDistance As String)
            Me.InitializeProperties()
            ' CDbl parses with the current culture, so the decimal separator depends on it. An
            ' empty or non-numeric string throws, and there is no catch here.
            Me._Distance = CDbl(sDistance)
        End Sub

        Sub New(ByVal CSVSettings As oCSVSettings)
            Me.InitializeProperties()
            ' Like the two-argument constructor, this overwrites the settings shared by all
            ' instances.
            ClsVWFeature.i_CSVSettings = CSVSettings
        End Sub

        ''' <summary>
        ''' Gibt an , ob es sich um ein Feature in PP-In oder um ein abgeleitetes Feature handelt
        ''' </summary>
        Property VWFeatureFromPPInRMeasList As VWFeatures
            Get
                Return Me._VWFeatureFromPPInRMeasList
            End Get
            Set(ByVal value As VWFeatures)
                Me._VWFeatureFromPPInRMeasList = value
            End Set
        End Property

        Property VWFeaturesForCSVExportToMTA As VWFeatures
            Get
                Return Me._VWFeaturesForCSVExportToMTA
            End Get
            Set(ByVal value As VWFeatures)
                Me._VWFeaturesForCSVExportToMTA = value
            End Set
        End Property


        ''' <summary>
        ''' Gibt an, ob die Dimension symmetrisch ist. D.h. es gibt einen Plus- und einen Minustoleranzbereich
        ''' </summary>
        Property IsSymmetrical As Boolean Implements IVWFeature.IsSymmetrical
            Get
                Return Me._IsSymmetrical
            End Get
            Set(ByVal value As Boolean)
                Me._IsSymmetrical = value
            End Set
        End Property
        ''' <summary>
        ''' Die W-Commands des Features
        ''' </summary>
        Public Property WCommandsFeature As List(Of ClsCommandWrapper)
            Get
                Return Me._WCommandsFeature
            End Get
            Set(ByVal value As List(Of ClsCommandWrapper))
                Me._WCommandsFeature = value
            End Set
        End Property

        ''' <summary>
        ''' Kommando innerhalb des FMEAS-Blocks, welches das Feature erstellt
        ''' Kommt beim FMEASTYPE_BKFM vor. Enthält auch Referencen, die etwas umständlich
        '''herausgesucht  werden müssen.
        ''' </summary>
        Public Property WMissingReferencePlaneList As List(Of ClsCommandWrapper)
            Get
                Return Me._WMissingReferencePlaneList
            End Get
            Set(ByVal value As List(Of ClsCommandWrapper))
                Me._WMissingReferencePlaneList = value
            End Set
        End Property

        ''' <summary>
        ''' Layer im Visual-CAD, z.B. 46
        ''' </summary>
        Public Property Layer As String Implements IVWFeature.Layer
            Get
                Return Me._Layer
            End Get
            Set(ByVal value As String)
                Me._Layer = value
            End Set
        End Property

        Property Parent As Object
            Get
                Return Me._parent
            End Get
            Set(ByVal value As Object)
                Me._parent = value
            End Set
        End Property

        ''' <summary>
        ''' Weitere Eigenschaften aus der csv-Datei,
        ''' </summary>
        Property CSVFeature As ClsCSVFeature
            Get
                Return Me._CSVFeature
            End Get
            Set(ByVal value As ClsCSVFeature)
                Me._CSVFeature = value
            End Set
        End Property
        Property IsVWMP As Boolean
            Get
                Return Me._IsVWMP
            End Get
            Set(ByVal value As Boolean)
                Me._IsVWMP = value
            End Set
        End Property
        Property IsFidesFeature As Boolean
            Get
                Return Me._IsFidesFeature
            End Get
            Set(ByVal value As Boolean)
                Me._IsFidesFeature = value
            End Set
        End Property

        ''' <summary>
        ''' Achtung, wird immer über die Property IsFidesFeature berechnet, damit die Property IsFidesFeature gesetzt ist.
        ''' </summary>
        Property CSVFidesFeature As ClsCSVFeature
            Get
                Return Me._CSVFidesFeature
            End Get
            Set(ByVal value As ClsCSVFeature)
                Me._CSVFidesFeature = value
            End Set
        End Property

        ''' <summary>
        ''' Globale Einstellungen für den Export der CSV-Datei.
        ''' </summary>
        Shared Property CSVSettings As oCSVSettings
            Get
                ' Shared members are not part of a serialized instance. After deserialization the
                ' settings are whatever the process last assigned.
                Return ClsVWFeature.i_CSVSettings
            End Get
            Set(ByVal value As oCSVSettings)
                ClsVWFeature.i_CSVSettings = value
            End Set
        End Property

        ''' <summary>
        ''' Referenz zur Metaklasse ClsRMEAS , die u.a. den Pfad der PP-In-Datei etc enthält,können aus der PP-In-Datei
        ''' einzulesen  Derzeit sind das nur der Pfad und die IMF-Datei
        ''' </summary>
        Property RMeas As oRMEAS Implements IVWFeature.RMeas
            Get
                Return Me._RMeas
            End Get
            Set(ByVal value As oRMEAS)
                Me._RMeas = value
            End Set
        End Property

        ''' <summary>
        ''' Kennzeichnet, ob es sich um ein Feature handelt, welches durch MELLETOR-INSPECT als DCC-Feature angelegt wurde.
        ''' </summary>
        Property IsCmdIsDCCFeature As Boolean
            Get
                Return Me._IsCmdIsDCCFeature
            End Get
            Set(ByVal value As Boolean)
                Me._IsCmdIsDCCFeature = value
            End Set
        End Property

        Property IsDistanceDimension As Boolean
            Get
                Return Me._IsDistanceDimension
            End Get
            Set(ByVal value As Boolean)
                Me._IsDistanceDimension = value
            End Set
        End Property

        Property IsDMISElement As Boolean
            Get
                Return Me._IsDMISElement
            End Get
            Set(ByVal value As Boolean)
                Me._IsDMISElement = value
                ' Every assignment, True or False, replaces DMISFeature with a new instance built
                ' from this feature. A DMISFeature assigned earlier is discarded, so set
                ' IsDMISElement before any custom DMISFeature.
                Me.DMISFeature = New DMISFeature(Me)
            End Set
        End Property

        ''' <summary>
        ''' Wenn gesetzt, dann wurde dem Feature ein Schnittebenen-Feature zugeordnet und
        ''' das verweist auf das csv-Feature , welches das Schnittebenen-Feature enthält
        ''' </summary>
        Property SliceCADPlaneCSVFeature As ClsCSVFeature Implements IVWFeature.SliceCADPlaneCSVFeature
            Get
                Return Me._SliceCADPlaneCSVFeature
            End Get
            Set(ByVal value As ClsCSVFeature)
                Me._SliceCADPlaneCSVFeature = value
            End Set
        End Property

        ''' <summary>
        ''' ID der Schnittebene, falls dem Feature eine Schnittebene , per Befehl auto zugeordnet wurde.
        ''' </summary>
        Property SliceCADPlaneID As String Implements IVWFeature.SliceCADPlaneID
            Get
                Return Me._SliceCADPlaneID
            End Get
            Set(ByVal value As String)
                Me._SliceCADPlaneID = value
            End Set
        End Property
        ''' <summary>
        ''' Ein wenig der Bezug zu den DMIS-Klassen
        ''' </summary>
        Property DMISFeature As DMISFeature
            Get
                Return Me._DMISFeature
            End Get
            Set(ByVal value As DMISFeature)
                Me._DMISFeature = value
            End Set
        End Property

        ''' <summary>
        ''' Bezieht sich auf den Auto-Element
        ''' </summary>
        Property IsPCDAutoElementByUser As Boolean
            Get
                Return Me._IsPCDAutoElementByUser
            End Get
            Set(ByVal value As Boolean)
                Me._IsPCDAutoElementByUser = value
            End Set
        End Property

        Property FeatureListForCSVExport As List(Of String)
            Get
                Return Me._FeatureListForCSVExport
            End Get
            Set(ByVal value As List(Of String))
                Me._FeatureListForCSVExport = value
            End Set
        End Property


        ''' <summary>
        ''' Enthält die Bemaßungsbefehle, zu denen das Feature referenziert
        ''' </summary>
        Property PCDCommandsWithReferences As List(Of oRefID)
            Get
                Return Me._PCDCommandsWithReferences
            End Get
            Set(ByVal value As List(Of oRefID))
                Me._PCDCommandsWithReferences = value
            End Set
        End Property

        ''' <summary>
        ''' Das originäre PCD-Feature-Command
        ''' </summary>
        Public Property PCDCmd As PCDLRN.Command
            Get
                ' Falls back to the wrapper when no command was set directly. Setting PCDCmd to
                ' Nothing therefore still returns the wrapper while WPCDCmd is assigned.
                If Me._PCDCmd Is Nothing AndAlso Not Me.WPCDCmd Is Nothing Then
                    Return Me.WPCDCmd
                Else
                    Return Me._PCDCmd
                End If
            End Get
            Set(ByVal value As PCDLRN.Command)
                Me._PCDCmd = value
            End Set
        End Property
        ''' <summary>
        ''' Das W-Command des Features
        ''' </summary>
        Public Property WPCDCmd As ClsCommandWrapper
            Get
                Return Me._WPCDCmd
            End Get
            Set(ByVal value As ClsCommandWrapper)
                Me._WPCDCmd = value
            End Set
        End Property
        ''' <summary>
        ''' Das W-Feature-Command des Features
        ''' </summary>
        Public Property WPCDFeatCmd As ClsFeatureCommandWrapper
            Get
                ' Read lazily from the wrapper and cached. A later change of WPCDCmd does not
                ' refresh it, so reset this property to Nothing to pick up the new wrapper. If
                ' WFeature returns Nothing, the lookup is repeated on the next read.
                If Me._WPCDFeatCmd Is Nothing AndAlso Not Me._WPCDCmd Is Nothing Then
                    Me._WPCDFeatCmd = Me._WPCDCmd.WFeature
                End If
                Return Me._WPCDFeatCmd
            End Get
            Set(ByVal value As ClsFeatureCommandWrapper)
                Me._WPCDFeatCmd = value
            End Set
        End Property

        Public Property PCDConstOffsetPoint As PCDLRN.FeatCmd
            Get
                Return Me._PCDConstOffsetPoint
            End Get
            Set(ByVal value As PCDLRN.FeatCmd)
                Me._PCDConstOffsetPoint = value
            End Set
        End Property
        ''' <summary>
        ''' Das Feature-Command für den Construction-Pierce-Point, wenn es sich um ein KONTP-Feature handelt.
        ''' Nicht wichtig für die Übertragung zur MTA-Software
        ''' </summary>
        Public Property PCDConstPiercePoint As PCDLRN.FeatCmd
            Get
                Return Me._PCDConstPiercePoint
            End Get
            Set(ByVal value As PCDLRN.FeatCmd)
                Me._PCDConstPiercePoint = value
            End Set
        End Property

        Public Property PCDFeatCmd As PCDLRN.FeatCmd
            Get
                Return Me._PCDFeatCmd
            End Get
            Set(ByVal value As PCDLRN.FeatCmd)
                Me._PCDFeatCmd = value
            End Set
        End Property

        ''' <summary>
        ''' AutoAlign Befehl
        ''' </summary>
        Public Property PCDAutoFeatCmd As PCDLRN.FeatCmd
            Get
                Return Me._PCDAutoFeatCmd
            End Get
            Set(ByVal value As PCDLRN.FeatCmd)
                Me._PCDAutoFeatCmd = value
            End Set
        End Property

        ''' <summary>
        ''' Alignbefehle, um eine Konstruktionsebene zu erzeugen. Dierienigen Kommandos ALIGN mit dem Befehl alignfeature mit Parallel vor einem Abstandsbefehl.
        ''' </summary>
        Public Property PCDConstAlignPlane As PCDLRN.FeatCmd
            Get
                Return Me._PCDConstAlignPlane
            End Get
            Set(ByVal value As PCDLRN.FeatCmd)
                Me._PCDConstAlignPlane = value
            End Set
        End Property

        Property ChangeManagerDistanceDimensions As ChangeManager_DistanceDimensions
            Get
                Return Me._ChangeManagerDistanceDimensions
            End Get
            Set(ByVal value As ChangeManager_DistanceDimensions)
                Me._ChangeManagerDistanceDimensions = value
            End Set
        End Property

        Property ChangeManagerProfileDimensions As ChangeManager_ProfileDimensionCommands
            Get
                Return Me._ChangeManagerProfileDimensions
            End Get
            Set(ByVal value As ChangeManager_ProfileDimensionCommands)
                Me._ChangeManagerProfileDimensions = value
            End Set
        End Property


        ''' <summary>
        ''' DiemsionCommand für die DimensionX-, Y- und Z-Kommandos
        ''' </summary>
        Property ChangeManagerLocationDimensionCommands As ChangeManager_LocationDimensionCommands
            Get
                Return Me._ChangeManagerLocationDimensionCommands
            End Get
            Set(ByVal value As ChangeManager_LocationDimensionCommands)
                Me._ChangeManagerLocationDimensionCommands = value
            End Set
        End Property

        Property ChangeManagerLocationDimensionCommand As ChangeManager_LocationDimensionCommand
            Get
                ' The backing field is _ChangeManagerDimensionCommand, which is separate from the
                ' plural ChangeManagerLocationDimensionCommands.
                Return Me._ChangeManagerDimensionCommand
            End Get
            Set(ByVal value As ChangeManager_LocationDimensionCommand)
                Me._ChangeManagerDimensionCommand = value
            End Set
        End Property


        ''' <summary>
        ''' Enthält beispielsweise die W-Commands ALIGN und KORND , die das Objekt in die richtige Lage für die max. Materialebene drehen
        ''' </summary>
        Property ChangeManagerAlignmentCommand As ChangeManager_AlignmentCommand
            Get
                Return Me._ChangeManagerAlignmentCommand
            End Get
            Set(ByVal value As ChangeManager_AlignmentCommand)
                Me._ChangeManagerAlignmentCommand = value
            End Set
        End Property

        ''' <summary>
        ''' Enthält die wichtigsten Eigenschaten des VWFeatures , die benötigt werden,
        ''' die Änderungen in der PCD durchzuführen. Beispielsweise dann , wenn wichtige Infos im Sonderparameter S8 stehen
        ''' oder andere wichtige Kommandos , die bei der Umstrukturierung des Features in der Calloutliste wichtig sind.
        ''' </summary>
        Public Property CM_VWFeatureInPCD As ChangeManager_VWFeatureInPCD
            Get
                Return Me._CM_VWFeatureInPCD
            End Get
            Set(ByVal value As ChangeManager_VWFeatureInPCD)
                Me._CM_VWFeatureInPCD = value
            End Set
        End Property

        ''' <summary>
        ''' Das Kommando , welches das Feature so trnasformiert bzw.dreht,dass es zur Extrusionsrichtung passt.
        ''' Tritt nur bei Kantprofilen bzw. Z-Profilen auf.
        ''' </summary>
        Public Property ChangeManager_AlignmentsCommands_RotateToFeature As ChangeManager_TransOffset_AlignCmds
            Get
                Return Me._ChangeManager_AlignmentsCommands_RotateToFeature
            End Get
            Set(ByVal value As ChangeManager_TransOffset_AlignCmds)
                Me._ChangeManager_AlignmentsCommands_RotateToFeature = value
            End Set
        End Property

        ''' <summary>
        ''' Bei Dickenmessungen kann es vorkommen , daß das erste Feature bereits im KA-Notation erstellt wurde z.B.
        ''' KA XZ = LIST/FEAT,LINE,132,PLANE,1,TWOINTERSEC,LINE,130,PLANE,1,PLANE,1
        ''' Wenn beim ersten Feature mehrere KA-Featurekommandos folgen ist das ein Hinweis für eine Dicke.
        ''' ACHTUNG: Der Thickness-Liste können auch die Referenzierungskommandos MRBASI als Sonderparameter S3 folgen , da die
        ''' Dickenreferenzen oft explizitauf Oberkanten angegeben werden müssen.
        ''' </summary>
        Property ChangeManager_ThicknessAlignmentCommand As List(Of ChangeManager_ThicknessAlignmentCommand)
            Get
                Return Me._ChangeManager_ThicknessAlignmentCommand
            End Get
            Set(ByVal value As List(Of ChangeManager_ThicknessAlignmentCommand))
                Me._ChangeManager_ThicknessAlignmentCommand = value
            End Set
        End Property

        ''' <summary>
        ''' Enthält die Liste der Konturpunktverschiebungen am Ende der PCD-Datei
        ''' </summary>
        Property ChangeManager_KonturPunktMoves As List(Of PCDLRN.Command)
            Get
                Return Me._ChangeManager_KonturPunktMoves
            End Get
            Set(ByVal value As List(Of PCDLRN.Command))
                Me._ChangeManager_KonturPunktMoves = value
            End Set
        End Property

        ''' <summary>
        ''' Kann alte ChangeManager_KonturPunktMoves gekippt werden.
        ''' Wird nur getestet , wenn ein ChangeManager_KonturPunktMove umzuschlüsseln ist.
        ''' Ist noch nicht wie gewünscht realisiert  
        ''' </summary>
        Public Property ChangeManager_KonturPunktMovesBehindFeatureAndBeforeELabel As List(Of PCDLRN.Command)
            Get
                Return Me._ChangeManager_KonturPunktMovesBehindFeatureAndBeforeELabel
            End Get
            Set(ByVal value As List(Of PCDLRN.Command))
                Me._ChangeManager_KonturPunktMovesBehindFeatureAndBeforeELabel = value
            End Set
        End Property

        'aus dem dmt-sheet
        ''' <summary>
        ''' redundant zu RMeas NOMINAL_ID
        ''' </summary>
        Property ID As String Implements IVWFeature.ID
            Get
                Return Me._ID
            End Get
            Set(ByVal value As String)
                Me._ID = value
            End Set
        End Property


        ''' <summary>
        ''' Sheet "CHECKRESULTS" Spalte 1
        ''' Empty
        ''' </summary>
        Property Skip As Boolean
            Get
                Return Me._Skip
            End Get
            Set(ByVal value As Boolean)
                Me._Skip = value
            End Set
        End Property

        ''' <summary>
        ''' Extrahierter Wert
        ''' </summary>
        Property DistanceFromCorner As Double
            Get
                Return Me._DistanceFromCorner
            End Get
            Set(ByVal value As Double)
                Me._DistanceFromCorner = value
            End Set
        End Property

        ''' <summary>
        ''' Distanz in mm
        ''' </summary>
        Property Distance As Double
            Get
                Return Me._Distance
            End Get
            Set(ByVal value As Double)
                Me._Distance = value
            End Set
        End Property


        ''' <summary>
        ''' Parameter aus MELLETOR-Inspect heißt im dmt-CHECKRESULT Sheet-Spalte D VW_MIS_PARAM1
        ''' </summary>
        Property Var1 As Double
            Get
                Return Me._Var1
            End Get
            Set(ByVal value As Double)
                Me._Var1 = value
            End Set
        End Property


        ''' <summary>
        ''' Parameter aus MELLETOR-Inspect Sheet-Spalte E
        ''' </summary>
        Property Var2 As Double
            Get
                Return Me._Var2
            End Get
            Set(ByVal value As Double)
                Me._Var2 = value
            End Set
        End Property


        ''' <summary>
        ''' Sheet "CHECKRESULTS" Spalte 35
        ''' Name (schließt Nullen ein)
        ''' Standard Part naming convention
        ''' Levels 3 through 9: 4 characters
        ''' Level 2: 3 characters
        ''' Level 1: 5 characters
        ''' </summary>
        Property TELRILIN_STANDARDPART As String
            Get
                Return Me._TELRILIN_STANDARDPART
            End Get
            Set(ByVal value As String)
                Me._TELRILIN_STANDARDPART = value
            End Set
        End Property

        ''' <summary>
        ''' Sheet "CHECKRESULTS" Spalte 36
        ''' Abstand des Suchpunktes vom Bestimmungspunkt
        ''' </summary>
        Property TELRILIN_OFFSET_PROBING_PT As Double
            Get
                Return Me._TELRILIN_OFFSET_PROBING_PT
            End Get
            Set(ByVal value As Double)
                Me._TELRILIN_OFFSET_PROBING_PT = value
            End Set
        End Property

        ''' <summary>
        ''' Sheet "CHECKRESULTS" Spalte 37
        ''' Distanz zur Fläche
        ''' </summary>
        Property TELRILIN_DIST_PLANE_PT As Double
            Get
                Return Me._TELRILIN_DIST_PLANE_PT
            End Get
            Set(ByVal value As Double)
                Me._TELRILIN_DIST_PLANE_PT = value
            End Set
        End Property

        ''' <summary>
        ''' Sheet "CHECKRESULTS" Spalte 38
        ''' Abstand des Suchtaststiftes von der Hälfte des Suchlochdurchmessers
        ''' Bei Punkt/Loch wird dieser Wert zum Radius des Suchlochs addiert.
        ''' </summary>
        Property TELRILIN_DIST_PRE_PROBING_PT1 As Double
            Get
                Return Me._TELRILIN_DIST_PRE_PROBING_PT1
            End Get
            Set(ByVal value As Double)
                Me._TELRILIN_DIST_PRE_PROBING_PT1 = value
            End Set
        End Property

        ''' <summary>
        ''' Sheet "CHECKRESULTS" Spalte 39
        ''' Tiefe des Sensors + halber Suchlochdurchmesser.
        ''' Falls kein Suchloch vorhanden ist und die Kontur/Breite Funktion generiert wird, wird dieser Wert auf 1.57 gesetzt.
        ''' </summary>
        Property TELRILIN_DIST_PRE_PROBING_PT2 As Double
            Get
                Return Me._TELRILIN_DIST_PRE_PROBING_PT2
            End Get
            Set(ByVal value As Double)
                Me._TELRILIN_DIST_PRE_PROBING_PT2 = value
            End Set
        End Property

        ''' <summary>
        ''' Sheet "CHECKRESULTS" Spalte 40
        ''' Hälfte der Werkzeuggröße bei FORM-Messungen.
        ''' Ansonsten Null.
        ''' </summary>
        Property TELRILIN_DIST_FORM_PT1 As Double
            Get
                Return Me._TELRILIN_DIST_FORM_PT1
            End Get
            Set(ByVal value As Double)
                Me._TELRILIN_DIST_FORM_PT1 = value
            End Set
        End Property

        ''' <summary>
        ''' Sheet "CHECKRESULTS" Spalte 41
        ''' Ansonsten Null.
        ''' Distanz parallel zur Suchpunktebene.
        ''' </summary>
        Property TELRILIN_DIST_FORM_PT2 As Double
            Get
                Return Me._TELRILIN_DIST_FORM_PT2
            End Get
            Set(ByVal value As Double)
                Me._TELRILIN_DIST_FORM_PT2 = value
            End Set
        End Property

        ''' <summary>
        ''' Sheet "CHECKRESULTS" Spalte 43
        ''' Wird für spätere Verwendung reserviert.
        ''' </summary>
        Property TELRILIN_DIST_FORM_PT_BK As Double
            Get
                Return Me._TELRILIN_DIST_FORM_PT_BK
            End Get
            Set(ByVal value As Double)
                Me._TELRILIN_DIST_FORM_PT_BK = value
            End Set
        End Property

        ''' <summary>
        ''' Wird für spätere Verwendung reserviert.
        ''' </summary>
        Property TELRILIN_DIST_PRE_PROBING_PT_BK As Double
            Get
                Return Me._TELRILIN_DIST_PRE_PROBING_PT_BK
            End Get
            Set(ByVal value As Double)
                Me._TELRILIN_DIST_PRE_PROBING_PT_BK = value
            End Set
        End Property

        '---------------------------------------
        'ipp-Ergebnisse
        ''' <summary>
        ''' Erstelle eine ID aus den Komponenten Ebene,Typ X,Y,Z ,Var1-2  und Sliceplane
        ''' </summary>
        Public Property ERule As String
            Get
                ' Plain storage. The getter does not build the rule string itself; it returns what
                ' was assigned.
                Return _ERule
            End Get
            Set(ByVal value As String)
                Me._ERule = value
            End Set
        End Property


        ''' <summary>
        ''' Gesamte Messpunkt-ID , die sich aus &lt;nominal-id&gt;.Slice&lt;schnittID für KantProfile&gt; zusammensetzt
        ''' </summary>
        Property DimensionID As String
            Get
                Return Me._DimensionID
            End Get
            Set(ByVal value As String)
                Me._DimensionID = value
            End Set
        End Property

        Property ACTL As oPoint
            Get
                Return Me._ACTL
            End Get
            Set(ByVal value As oPoint)
                Me._ACTL = value
            End Set
        End Property

        Property THEO As oPoint
            Get
                Return Me._THEO
            End Get
            Set(ByVal value As oPoint)
                Me._THEO = value
            End Set
        End Property

        ''' <summary>
        ''' Das ist der Punkt , der gefahren werden soll.
        ''' Kann von der Position von ThEO abweichen, wenn ein Suchprogramm mindestens startpunkt_int zugeordnet ist mit x/y/z to x/y/z Befehl.
        ''' </summary>
        Public Property TARG As oPoint
            Get
                Return Me._TARG
            End Get
            Set(value As oPoint)
                Me._TARG = value
            End Set
        End Property

        Property ReportVector As oIJK
            Get
                Return Me._ReportVector
            End Get
            Set(ByVal value As oIJK)
                Me._ReportVector = value
            End Set
        End Property

        Property SurfaceVector As oIJK
            Get
                Return Me._SurfaceVector
            End Get
            Set(ByVal value As oIJK)
                Me._SurfaceVector = value
            End Set
        End Property

        Property SurfaceVectorTheo As oIJK
            Get
                Return Me._SurfaceVectorTheo
            End Get
            Set(ByVal value As oIJK)
                Me._SurfaceVectorTheo = value
            End Set
        End Property

        Property SurfaceVectorTarg As oIJK
            Get
                Return Me._SurfaceVectorTarg
            End Get
            Set(value As oIJK)
                Me._SurfaceVectorTarg = value
            End Set
        End Property

        Property SurfaceReportVector As oIJK
            Get
                Return Me._SurfaceReportVector
            End Get
            Set(ByVal value As oIJK)
                Me._SurfaceReportVector = value
            End Set
        End Property

        Property SlotVectorTheo As oIJK
            Get
                Return Me._SlotVectorTheo
            End Get
            Set(ByVal value As oIJK)
                Me._SlotVectorTheo = value
            End Set
        End Property

        Property SlotVectorTarg As oIJK
            Get
                Return Me._SlotVectorTarg
            End Get
            Set(value As oIJK)
                Me._SlotVectorTarg = value
            End Set
        End Property


        Property PlaneVector As oIJK
            Get
                Return Me._PlaneVector
            End Get
            Set(ByVal value As oIJK)
                Me._PlaneVector = value
            End Set
        End Property

        Property DimAxis_X As oTol
            Get
                Return Me._DimAxis_X
            End Get
            Set(ByVal value As oTol)
                Me._DimAxis_X = value
            End Set
        End Property


        Property DimAxis_Y As oTol
            Get
                Return Me._DimAxis_Y
            End Get
            Set(ByVal value As oTol)
                Me._DimAxis_Y = value
            End Set
        End Property

        Property DimAxis_Z As oTol
            Get
                Return Me._DimAxis_Z
            End Get
            Set(ByVal value As oTol)
                Me._DimAxis_Z = value
            End Set
        End Property

        Property DimAxis_RT As oTol
            Get
                Return Me._DimAxis_RT
            End Get
            Set(ByVal value As oTol)
                Me._DimAxis_RT = value
            End Set
        End Property

        Property DimAxis_D As oTol
            Get
                Return Me._DimAxis_D
            End Get
            Set(ByVal value As oTol)
                Me._DimAxis_D = value
            End Set
        End Property

        Property DimAxis_L As oTol
            Get
                Return Me._DimAxis_L
            End Get
            Set(ByVal value As oTol)
                Me._DimAxis_L = value
            End Set
        End Property

        Property IsToolkitCommand As Boolean
            Get
                Return Me._IsToolkitCommand
            End Get
            Set(ByVal value As Boolean)
                Me._IsToolkitCommand = value
            End Set
        End Property

        ''' <summary>
        ''' Wenn der Toolkitkommando eingebettet ist , wird der Index des außenumspannenden Kommandos gespeichert
        ''' </summary>
        Public Property ToolkitCommandParentFeatureID As String
            Get
                ' Backed by _ToolkitCommandOuterID. The value is stored as a string and is not
                ' converted.
                Return Me._ToolkitCommandOuterID
            End Get
            Set(ByVal value As String)
                Me._ToolkitCommandOuterID = value
            End Set
        End Property

        Property IsDimensionX As Boolean
            Get
                Return Me._IsDimensionX
            End Get
            Set(ByVal value As Boolean)
                Me._IsDimensionX = value
            End Set
        End Property


        Property IsDimensionY As Boolean
            Get
                Return Me._IsDimensionY
            End Get
            Set(ByVal value As Boolean)
                Me._IsDimensionY = value
            End Set
        End Property


        Property IsDimensionZ As Boolean
            Get
                Return Me._IsDimensionZ
            End Get
            Set(ByVal value As Boolean)
                Me._IsDimensionZ = value
            End Set
        End Property

        Property IsDimensionRT As Boolean
            Get
                Return Me._IsDimensionRT
            End Get
            Set(ByVal value As Boolean)
                Me._IsDimensionRT = value
            End Set
        End Property

        Property IsDimensionD As Boolean
            Get
                Return Me._IsDimensionD
            End Get
            Set(ByVal value As Boolean)
                Me._IsDimensionD = value
            End Set
        End Property

        Property IsDimensionDA As Boolean
            Get
                Return Me._IsDimensionDA
            End Get
            Set(ByVal value As Boolean)
                Me._IsDimensionDA = value
            End Set
        End Property

        Property IsDimensionDB As Boolean
            Get
                Return Me._IsDimensionDB
            End Get
            Set(ByVal value As Boolean)
                Me._IsDimensionDB = value
            End Set
        End Property

        Property IsDimensionL As Boolean
            Get
                Return Me._IsDimensionL
            End Get
            Set(ByVal value As Boolean)
                Me._IsDimensionL = value
            End Set
        End Property


        Property T1 As String
            Get
                Return Me._T1
            End Get
            Set(ByVal value As String)
                Me._T1 = value
            End Set
        End Property

        Property T2 As String
            Get
                Return Me._T2
            End Get
            Set(ByVal value As String)
                Me._T2 = value
            End Set
        End Property

        Property T3 As String
            Get
                Return Me._T3
            End Get
            Set(ByVal value As String)
                Me._T3 = value
            End Set
        End Property


        Property UID As ClsUID
            Get
                Return Me._UID
            End Get
            Set(ByVal value As ClsUID)
                Me._UID = value
            End Set
        End Property


        Property IndexInPP As Integer Implements IVWFeature.IndexInPP
            Get
                Return Me._IndexInPP
            End Get
            Set(ByVal value As Integer)
                Me._IndexInPP = value
            End Set
        End Property

        ''' <summary>
        ''' Possible values could be : SURFACE/EDGE/MID/HOLE
        ''' </summary>
        Public Property DesiredPoint As String
            Get
                Return Me._DesiredPoint
            End Get
            Set(value As String)
                Me._DesiredPoint = value
            End Set
        End Property

        ''' <summary>
        ''' Spezifiziert die Rolle des Features
        ''' </summary>
        Property RoleName As ENUM_ROLE
            Get
                Return Me._RoleName
            End Get
            Set(ByVal value As ENUM_ROLE)
                Me._RoleName = value
            End Set
        End Property

        ''' <summary>
        ''' Legt die Updatecategory fest.
        ''' </summary>
        Property UpdateCase As ENUM_UPDATE_CASE
            Get
                ' Starts as IsNotSupported, so a feature counts as not updatable until a case is
                ' assigned.
                Return Me._UpdateCase
            End Get
            Set(ByVal value As ENUM_UPDATE_CASE)
                Me._UpdateCase = value
            End Set
        End Property

        Property WriteCase As ENUM_WRITECASE Implements IVWFeature.WriteCase
            Get
                ' Starts as NEW_CREATED_FEATURE, so a feature counts as newly created until
                ' another case is assigned.
                Return Me._WriteCase
            End Get
            Set(ByVal value As ENUM_WRITECASE)
                Me._WriteCase = value
            End Set
        End Property

        ''' <summary>
        ''' Wenn durch PP-In ein Kontur- oder Breitenfeature erzeugt wird, dann wird mit entsprechender Updateinformation in die Calloutliste
        ''' geschrieben  Der Kontur- bzw. Breitenpunkt wird dann als rot markierter Punkt dargestellt.
        ''' </summary>
        Property CSVExportCase As ENUM_CSVEXPORTCASE
            Get
                ' Starts as UNKNOWN until a case is assigned.
                Return Me._CSVExportCase
            End Get
            Set(ByVal value As ENUM_CSVEXPORTCASE)
                Me._CSVExportCase = value
            End Set
        End Property

        ''' <summary>
        ''' Die Meta-Klasse VWContourPoint
        ''' </summary>
        Property ESFContourPoint As VWContourPoint
            Get
                Return Me._ESFContourPoint
            End Get
            Set(ByVal value As VWContourPoint)
                Me._ESFContourPoint = value
            End Set
        End Property

    End Class
End Namespace
