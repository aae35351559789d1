Imports System.Collections.Concurrent

''' <summary>
''' Wraps an alignment command: its ID, the alignment it starts from (InitID), its
''' machine-to-part system, and the iterative alignment inside it.
''' </summary>
Public Class ClsAlignmentCommandWrapper

    Public Sub New(_Cmd As PCDLRN.Command)
        Cmd = _Cmd
    End Sub

    Public ReadOnly Property Cmd As PCDLRN.Command

    Public ReadOnly Property ID As String
        Get
            Return Cmd.ID
        End Get
    End Property

    Public ReadOnly Property InitID As String
        Get
            Return Cmd.AlignmentCommand.InitID
        End Get
    End Property

    Public ReadOnly Property WMachineToPart As ClsDmisMatrixWrapper
        Get
            Return New ClsDmisMatrixWrapper(Cmd.AlignmentCommand.MachineToPartMatrix, ID)
        End Get
    End Property

    ''' <summary>The iterative alignment in this alignment; Nothing for a plain one.</summary>
    Public Property WIteratAlignCommand As ClsAlignmentCommandWrapper

    ''' <summary>Set for an iterative alignment only.</summary>
    Public Property IterAligAttributes As ClsIterAligAttributes

End Class

''' <summary>
''' What belongs to an iterative alignment: the label its loop starts at, the alignment that
''' holds it, and the features measured within its loop.
''' </summary>
Public Class ClsIterAligAttributes

    Public Property StartLabel As String
    Public Property ParentAlignment As ClsAlignmentCommandWrapper
    Public Property DictionaryFeaturesMeasuredInAlignmentLoop As ConcurrentDictionary(Of Object, ClsCommandWrapper)

End Class

''' <summary>Wraps one alignment command of a routine, found again by its unique numbers.</summary>
Public Class ClsAlignCmndWrapper

    Public Sub New(_Cmd As PCDLRN.Command, _Cmds As PCDLRN.Commands)
        Uid = New ClsUID(_Cmd, _Cmds)
    End Sub

    Public ReadOnly Property Uid As ClsUID

    Public ReadOnly Property AlignCmnd As PCDLRN.AlignCmnd
        Get
            Return Uid.FindCommandFromUid()?.AlignmentCommand
        End Get
    End Property

End Class

''' <summary>A named PC-DMIS coordinate system that maps points and vectors.</summary>
Public Class ClsDmisMatrixWrapper

    Public Sub New(_DmisMatrix As PCDLRN.DmisMatrix, _Name As String)
        DmisMatrix = _DmisMatrix
        Name = _Name
    End Sub

    Public ReadOnly Property DmisMatrix As PCDLRN.DmisMatrix
    Public ReadOnly Property Name As String

    ''' <summary>The wrapper stands where its coordinate system is asked for.</summary>
    Public Shared Widening Operator CType(W As ClsDmisMatrixWrapper) As PCDLRN.DmisMatrix
        Return W?.DmisMatrix
    End Operator

    Public Function TransformDataForward(PointData As PCDLRN.PointData, TransformType As PCDLRN.ENUM_TRANSFORMATION_TYPES) As Boolean
        Return DmisMatrix.TransformDataForward(PointData, TransformType, PCDLRN.ENUM_PLANE_TYPE.PLANE_NONE)
    End Function

    Public Function TransformDataBack(PointData As PCDLRN.PointData, TransformType As PCDLRN.ENUM_TRANSFORMATION_TYPES) As Boolean
        Return DmisMatrix.TransformDataBack(PointData, TransformType, PCDLRN.ENUM_PLANE_TYPE.PLANE_NONE)
    End Function

    Public Overrides Function ToString() As String
        Return Name
    End Function

End Class
