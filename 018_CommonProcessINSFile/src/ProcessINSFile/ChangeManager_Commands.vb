Imports System.Windows
Imports Common.PCDWrapper
Imports Common.ProcessThePPCommands.ProcessThePPCommands

Namespace ProcessINSFile
    ''' <summary>
    ''' A command of a VW feature that the change manager keeps (feature, alignment, move,
    ''' dimension, comment).
    ''' </summary>
    Public Interface IChangeManagerCommand
        Property CM_VWFeatureInPCD As ChangeManager_VWFeatureInPCD
    End Interface

    ''' <summary>
    ''' The feature commands of a VW feature. ReadNominals keeps their nominal position and
    ''' vector where their writers put them, RestoreNominals puts back what it found.
    ''' </summary>
    Public Class ChangeManager_FeatCmd
        Inherits PCDCommandClass
        Implements IChangeManagerCommand

        ' The feature writers put the nominals under the specified nominal data in machine
        ' coordinates; vector points and VW hits put point (0) and vector (1) under data set 100 in
        ' coordinate system 13.
        Private Shared ReadOnly NominalPlaces As (DataType As PCDLRN.FDATA_TYPES, DataSet As PCDLRN.FDATA_DATASET, CoordSys As PCDLRN.FDATA_COORDSYS)() = {
            (PCDLRN.FDATA_TYPES.FDATA_POINT, PCDLRN.FDATA_DATASET.DATASET_NOMINAL_SPECIFIED, PCDLRN.FDATA_COORDSYS.CS_MACHINE),
            (PCDLRN.FDATA_TYPES.FDATA_VECTOR, PCDLRN.FDATA_DATASET.DATASET_NOMINAL_SPECIFIED, PCDLRN.FDATA_COORDSYS.CS_MACHINE),
            (CType(0, PCDLRN.FDATA_TYPES), CType(100, PCDLRN.FDATA_DATASET), CType(13, PCDLRN.FDATA_COORDSYS)),
            (CType(1, PCDLRN.FDATA_TYPES), CType(100, PCDLRN.FDATA_DATASET), CType(13, PCDLRN.FDATA_COORDSYS))}

        Private ReadOnly _Nominals As New Dictionary(Of PCDLRN.Command, List(Of (Place As Integer, Data As PCDLRN.PointData)))

        Public Sub New(Cmds As PCDCommandClass, CM_VWFeatureInPCD As ChangeManager_VWFeatureInPCD, CM_FeatCmds As ChangeManager_FeatCmds)
            For Each c As PCDLRN.Command In Cmds
                Add(c)
            Next
            Me.CM_VWFeatureInPCD = CM_VWFeatureInPCD
            Me.CM_FeatCmds = CM_FeatCmds
        End Sub

        Public Property CM_VWFeatureInPCD As ChangeManager_VWFeatureInPCD Implements IChangeManagerCommand.CM_VWFeatureInPCD
        Public Property CM_FeatCmds As ChangeManager_FeatCmds

        Public Sub ReadNominals()
            _Nominals.Clear()
            For Each cmd As PCDLRN.Command In Me
                If Not cmd.IsFeature Then Continue For
                Dim found As New List(Of (Place As Integer, Data As PCDLRN.PointData))
                For n = 0 To NominalPlaces.Length - 1
                    Dim p As New PCDLRN.PointData
                    With NominalPlaces(n)
                        If cmd.FeatureCommand.GetData(p, .DataType, .DataSet, .CoordSys, "") Then found.Add((n, p))
                    End With
                Next
                _Nominals(cmd) = found
            Next
        End Sub

        Public Sub RestoreNominals()
            For Each kv In _Nominals
                For Each f In kv.Value
                    With NominalPlaces(f.Place)
                        kv.Key.FeatureCommand.PutData(f.Data, .DataType, .DataSet, .CoordSys, "")
                    End With
                Next
                kv.Key.ReDraw()
            Next
        End Sub
    End Class

    Public Class ChangeManager_FeatCmds
        Inherits List(Of ChangeManager_FeatCmd)

        Public Sub New(CM_VWFeatureInPCD As ChangeManager_VWFeatureInPCD)
            Me.CM_VWFeatureInPCD = CM_VWFeatureInPCD
        End Sub

        Public Property CM_VWFeatureInPCD As ChangeManager_VWFeatureInPCD
    End Class

    ''' <summary>
    ''' The moves of a VW feature. ReadNominals keeps their positions, RestoreNominals puts them
    ''' back.
    ''' </summary>
    Public Class ChangeManager_Move
        Inherits PCDCommandClass
        Implements IChangeManagerCommand

        Private ReadOnly _Positions As New Dictionary(Of PCDLRN.Command, PCDLRN.PointData)

        Public Sub New(Cmds As PCDCommandClass, CM_VWFeatureInPCD As ChangeManager_VWFeatureInPCD)
            For Each c As PCDLRN.Command In Cmds
                Add(c)
            Next
            Me.CM_VWFeatureInPCD = CM_VWFeatureInPCD
        End Sub

        Public Property CM_VWFeatureInPCD As ChangeManager_VWFeatureInPCD Implements IChangeManagerCommand.CM_VWFeatureInPCD

        Public Sub ReadNominals()
            _Positions.Clear()
            For Each cmd As PCDLRN.Command In Me
                Dim m As PCDLRN.MoveCmd = cmd.MoveCommand
                If m IsNot Nothing Then _Positions(cmd) = m.XYZ
            Next
        End Sub

        Public Sub RestoreNominals()
            For Each kv In _Positions
                kv.Key.MoveCommand.XYZ = kv.Value
                kv.Key.ReDraw()
            Next
        End Sub
    End Class

    ''' <summary>
    ''' A flow-control command (label) of a VW feature.
    ''' </summary>
    Public Class ChangeManager_FlowCmdClass
        Inherits PCDCommandClass
        Implements IChangeManagerCommand

        Public Sub New(Cmd As PCDLRN.Command, CM_VWFeatureInPCD As ChangeManager_VWFeatureInPCD)
            Add(Cmd)
            Me.CM_VWFeatureInPCD = CM_VWFeatureInPCD
        End Sub

        Public Property CM_VWFeatureInPCD As ChangeManager_VWFeatureInPCD Implements IChangeManagerCommand.CM_VWFeatureInPCD
    End Class

    ''' <summary>
    ''' The trace-field commands of a VW feature.
    ''' </summary>
    Public Class ChangeManager_TraceFieldCmds
        Inherits List(Of PCDLRN.Command)

        Public Sub New(CM_VWFeatureInPCD As ChangeManager_VWFeatureInPCD)
            Me.CM_VWFeatureInPCD = CM_VWFeatureInPCD
        End Sub

        Public Property CM_VWFeatureInPCD As ChangeManager_VWFeatureInPCD
    End Class

    ''' <summary>
    ''' The hits of a dimensioned feature.
    ''' </summary>
    Public Class ChangeManager_Hits
        Inherits List(Of PCDLRN.Command)
    End Class

    ''' <summary>
    ''' Base of the dimension commands that the change manager reads from the routine.
    ''' </summary>
    <Serializable>
    Public Class ChangeManager_DimensionCommandBase
        <NonSerialized> Protected _Uid As ClsUID

        Public ReadOnly Property Uid As ClsUID
            Get
                Return _Uid
            End Get
        End Property
    End Class

    ''' <summary>
    ''' A distance dimension of a VW feature and the texts T1 to T3 that it carries.
    ''' </summary>
    <Serializable>
    Public Class ChangeManager_DistanceDimensionCommand
        Inherits ChangeManager_ProfileDimensionCommand

        Public Sub New(command As PCDLRN.Command)
            MyBase.New(command)
        End Sub

        Public Property T1 As String
        Public Property T2 As String
        Public Property T3 As String
    End Class

    <Serializable>
    Public Class ChangeManager_DistanceDimensions
        Inherits List(Of ChangeManager_DistanceDimensionCommand)

        Public Function GetFirstDistanceDimensionCommand() As ChangeManager_DistanceDimensionCommand
            Return FirstOrDefault()
        End Function
    End Class

    ''' <summary>
    ''' A location dimension of a VW feature: its start command and the dimensions of its axes.
    ''' </summary>
    <Serializable>
    Public Class ChangeManager_LocationDimensionCommand
        <NonSerialized> Private _Start As PCDLRN.DimensionCmd

        Public Property DIMENSION_START_LOCATION As PCDLRN.DimensionCmd
            Get
                Return _Start
            End Get
            Set(value As PCDLRN.DimensionCmd)
                _Start = value
            End Set
        End Property

        Public Property DIMENSION_X_LOCATION As PCDLRN.DimensionCmd
        Public Property DIMENSION_Y_LOCATION As PCDLRN.DimensionCmd
        Public Property DIMENSION_Z_LOCATION As PCDLRN.DimensionCmd
    End Class

    <Serializable>
    Public Class ChangeManager_LocationDimensionCommands
        Inherits List(Of ChangeManager_LocationDimensionCommand)
    End Class
End Namespace
