Imports Common.PCDWrapper

Namespace ProcessINSFile
    ''' <summary>
    ''' Base of the writers that put a plan feature into the routine: the feature being written.
    ''' </summary>
    <Serializable()> Public Class ClsSchreibeBaseClass
        Public Sub New()
        End Sub

        Public Sub New(_CSVFeature As ClsCSVFeature)
            CSVFeature = _CSVFeature
        End Sub

        Public Property CSVFeature As ClsCSVFeature

        ''' <summary>
        ''' Gives the command to the arm of the assignment (through the feature's arm handling).
        ''' </summary>
        Public Function ArmZuweisen(ByRef Cmd As PCDLRN.Command, ArmAssignment As ENUM_ARMASSIGNMENT) As Boolean
            Return CSVFeature.Sub_AssignArm(Cmd, ArmAssignment)
        End Function
    End Class

    ''' <summary>
    ''' The temporary structure in the routine that a feature's commands are first written into:
    ''' a start and an end marker with the commands between them.
    ''' </summary>
    <Serializable()> Public Class ClsSchreibeStruktur
        Inherits ClsSchreibeBaseClass

        Public Const CONST_TMPSTART_LABEL As String = "TMP_STRUKTUR_START"
        Public Const CONST_TMPEND_LABEL As String = "TMP_STRUKTUR_END"

        Public Sub New(_CSVFeature As ClsCSVFeature)
            MyBase.New(_CSVFeature)
        End Sub

        Public Property wTmpStartlabelCmd As ClsCommandWrapper
        Public Property wTmpEndlabelCmd As ClsCommandWrapper

        ''' <summary>
        ''' Writes the start and end markers behind the command; new commands then go between them.
        ''' </summary>
        Public Function TmpStrukturLabel(Cmd As PCDLRN.Command) As Boolean
            Dim cmds As PCDLRN.Commands = Cmd.Parent
            cmds.InsertionPointAfter(Cmd)
            Dim startCmd As PCDLRN.Command = cmds.Add(PCDLRN.OBTYPE.COMMENT, True)
            startCmd.ID = CONST_TMPSTART_LABEL
            Dim endCmd As PCDLRN.Command = cmds.Add(PCDLRN.OBTYPE.COMMENT, True)
            endCmd.ID = CONST_TMPEND_LABEL
            wTmpStartlabelCmd = New ClsCommandWrapper(startCmd, Nothing)
            wTmpEndlabelCmd = New ClsCommandWrapper(endCmd, Nothing)
            cmds.InsertionPointAfter(startCmd)
            Return True
        End Function

        ''' <summary>
        ''' True when the routine holds both markers.
        ''' </summary>
        Public Function VerifyIsTMPStructurePresent(Cmds As PCDLRN.Commands) As Boolean
            Return Cmds.Item(CONST_TMPSTART_LABEL) IsNot Nothing AndAlso Cmds.Item(CONST_TMPEND_LABEL) IsNot Nothing
        End Function
    End Class

    ''' <summary>
    ''' Writes the probe commands of a feature.
    ''' </summary>
    <Serializable()> Public Class ClsSchreibeTaster
        Inherits ClsSchreibeBaseClass

        Public Sub New(_CSVFeature As ClsCSVFeature)
            MyBase.New(_CSVFeature)
        End Sub
    End Class

    ''' <summary>
    ''' Writes the workplane commands of a feature.
    ''' </summary>
    <Serializable()> Public Class ClsSchreibeWorkplane
        Inherits ClsSchreibeBaseClass

        Public Sub New(_CSVFeature As ClsCSVFeature)
            MyBase.New(_CSVFeature)
        End Sub
    End Class

    ''' <summary>
    ''' Writes the alignment commands of a feature.
    ''' </summary>
    <Serializable()> Public Class ClsSchreibeAusrichtung
        Inherits ClsSchreibeBaseClass

        Public Sub New(_CSVFeature As ClsCSVFeature)
            MyBase.New(_CSVFeature)
        End Sub
    End Class
End Namespace
