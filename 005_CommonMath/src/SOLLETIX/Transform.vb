' Converts direction vectors between part, CAD and machine coordinates through the matrices of the
' current alignment in the command's parent list. Each of the four shared functions follows the
' same steps. It copies the vector into a new PointData as IJK and confirms that Cmd is the list's
' CurrentCommand by comparing both parts of their unique IDs. It then transforms with
' TransformDataForward or TransformDataBack and copies IJK out into a new Vektor3. The PointData
' is released both after a rejection and after a successful transform.
Imports Common.Math.SOLLETIX.Structures

Namespace SOLLETIX
Public Class Transform
    ''' <summary>
    ''' Uses TransformDataBack on CadToPartMatrix; CADtoPART differs only in calling
    ''' TransformDataForward on the same matrix. Cmd must not be Nothing, because Cmd.Parent is read
    ''' before any check.
    ''' </summary>
    Public Shared Function PARTtoCAD(ByVal Cmd As PCDLRN.Command, ByVal VectorToTransform As Vektor3) As Vektor3

        Dim pcdPoint As PCDLRN.PointData = New PCDLRN.PointData
        pcdPoint.IJK(VectorToTransform.I, VectorToTransform.J, VectorToTransform.K)

        Dim pcdCommands As PCDLRN.Commands = Cmd.Parent
        Dim aCmdSeqNumber As Integer
        Dim aCmdPkgNumber As Integer
        pcdCommands.CurrentCommand.GetUniqueID(aCmdSeqNumber, aCmdPkgNumber)

        Dim cmdSeqNumber As Integer
        Dim cmdPkgNumber As Integer
        Cmd.GetUniqueID(cmdSeqNumber, cmdPkgNumber)

        ' The command matches only if both the sequence number and the package number are equal. A
        ' difference in either shows a message box and returns Nothing, so callers must make Cmd
        ' the current command first and check the result.
        If cmdSeqNumber <> aCmdSeqNumber OrElse cmdPkgNumber <> aCmdPkgNumber Then
            MsgBox("Cmd is not the CurrentCommand", MsgBoxStyle.Information + MsgBoxStyle.OkOnly, "Vektor3")
            ReleasePointData(pcdPoint)
            Return Nothing
        End If

        ' The result is read from pcdPoint after this call, because the transform writes into the
        ' object passed in.
        pcdCommands.CurrentAlignment.AlignmentCommand.CadToPartMatrix.TransformDataBack(
pcdPoint, CType(1, PCDLRN.ENUM_TRANSFORMATION_TYPES),
CType(0, PCDLRN.ENUM_PLANE_TYPE))

        Dim NewVector As Vektor3 = New Vektor3(pcdPoint.I, pcdPoint.J, pcdPoint.K)
        ReleasePointData(pcdPoint)
        Return NewVector
    End Function

    Public Shared Function CADtoPART(ByVal Cmd As PCDLRN.Command, ByVal VectorToTransform As Vektor3) As Vektor3

        Dim pcdPoint As PCDLRN.PointData = New PCDLRN.PointData
        pcdPoint.IJK(VectorToTransform.I, VectorToTransform.J, VectorToTransform.K)

        Dim pcdCommands As PCDLRN.Commands = Cmd.Parent
        Dim aCmdSeqNumber As Integer
        Dim aCmdPkgNumber As Integer
        pcdCommands.CurrentCommand.GetUniqueID(aCmdSeqNumber, aCmdPkgNumber)

        Dim cmdSeqNumber As Integer
        Dim cmdPkgNumber As Integer
        Cmd.GetUniqueID(cmdSeqNumber, cmdPkgNumber)

        If cmdSeqNumber <> aCmdSeqNumber OrElse cmdPkgNumber <> aCmdPkgNumber Then
            MsgBox("Cmd is not the CurrentCommand", MsgBoxStyle.Information + MsgBoxStyle.OkOnly, "Vektor3")
            ReleasePointData(pcdPoint)
            Return Nothing
        End If

        pcdCommands.CurrentAlignment.AlignmentCommand.CadToPartMatrix.TransformDataForward(
pcdPoint, CType(1, PCDLRN.ENUM_TRANSFORMATION_TYPES),
CType(0, PCDLRN.ENUM_PLANE_TYPE))

        Dim NewVector As Vektor3 = New Vektor3(pcdPoint.I, pcdPoint.J, pcdPoint.K)
        ReleasePointData(pcdPoint)
        Return NewVector
    End Function

    ''' <summary>
    ''' Follows the same pattern as PARTtoCAD but with MachineToPartMatrix: TransformDataBack here,
    ''' TransformDataForward in MACHINEtoPART.
    ''' </summary>
    Public Shared Function PARTtoMACHINE(ByVal Cmd As PCDLRN.Command, ByVal VectorToTransform As Vektor3) As Vektor3

        Dim pcdPoint As PCDLRN.PointData = New PCDLRN.PointData
        pcdPoint.IJK(VectorToTransform.I, VectorToTransform.J, VectorToTransform.K)

        Dim pcdCommands As PCDLRN.Commands = Cmd.Parent
        Dim aCmdSeqNumber As Integer
        Dim aCmdPkgNumber As Integer
        pcdCommands.CurrentCommand.GetUniqueID(aCmdSeqNumber, aCmdPkgNumber)

        Dim cmdSeqNumber As Integer
        Dim cmdPkgNumber As Integer
        Cmd.GetUniqueID(cmdSeqNumber, cmdPkgNumber)

        If cmdSeqNumber <> aCmdSeqNumber OrElse cmdPkgNumber <> aCmdPkgNumber Then
            MsgBox("Cmd is not the CurrentCommand", MsgBoxStyle.Information + MsgBoxStyle.OkOnly, "Vektor3")
            ReleasePointData(pcdPoint)
            Return Nothing
        End If

        pcdCommands.CurrentAlignment.AlignmentCommand.MachineToPartMatrix.TransformDataBack(
pcdPoint, CType(1, PCDLRN.ENUM_TRANSFORMATION_TYPES),
CType(0, PCDLRN.ENUM_PLANE_TYPE))

        Dim NewVector As Vektor3 = New Vektor3(pcdPoint.I, pcdPoint.J, pcdPoint.K)
        ReleasePointData(pcdPoint)
        Return NewVector
    End Function

    Public Shared Function MACHINEtoPART(ByVal Cmd As PCDLRN.Command, ByVal VectorToTransform As Vektor3) As Vektor3

        Dim pcdPoint As PCDLRN.PointData = New PCDLRN.PointData
        pcdPoint.IJK(VectorToTransform.I, VectorToTransform.J, VectorToTransform.K)

        Dim pcdCommands As PCDLRN.Commands = Cmd.Parent
        Dim aCmdSeqNumber As Integer
        Dim aCmdPkgNumber As Integer
        pcdCommands.CurrentCommand.GetUniqueID(aCmdSeqNumber, aCmdPkgNumber)

        Dim cmdSeqNumber As Integer
        Dim cmdPkgNumber As Integer
        Cmd.GetUniqueID(cmdSeqNumber, cmdPkgNumber)

        If cmdSeqNumber <> aCmdSeqNumber OrElse cmdPkgNumber <> aCmdPkgNumber Then
            MsgBox("Cmd is not the CurrentCommand", MsgBoxStyle.Information + MsgBoxStyle.OkOnly, "Vektor3")
            ReleasePointData(pcdPoint)
            Return Nothing
        End If

        pcdCommands.CurrentAlignment.AlignmentCommand.MachineToPartMatrix.TransformDataForward(
pcdPoint, CType(1, PCDLRN.ENUM_TRANSFORMATION_TYPES),
CType(0, PCDLRN.ENUM_PLANE_TYPE))

        Dim NewVector As Vektor3 = New Vektor3(pcdPoint.I, pcdPoint.J, pcdPoint.K)
        ReleasePointData(pcdPoint)
        Return NewVector
    End Function

End Class
End Namespace
