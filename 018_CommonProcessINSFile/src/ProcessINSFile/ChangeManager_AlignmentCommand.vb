' Holds data classes for bolt and cylinder sizes and for the alignment commands of a PCDLRN
' measurement program. ChangeManager_AlignmentCommand keeps one start, three per-axis
' translation-offset and one end alignment command, and wraps each one in a ClsAlignCmndWrapper
' built against the shared Cmds list. The rotation-offset command set copies the commands of one
' alignment into its inherited item list. It then finds the alignment in force just before its
' START_ALIGN and inserts itself right after that alignment in the parent's feature-command list
' and alignment list. The translation-offset collection holds a list of commands as one entry and
' looks up its TRANS_OFFSET_ALIGN by axis. Most links to the parent and to PCDLRN commands are
' marked NonSerialized, so a serialized copy drops them.
Option Explicit On
Imports Common.ProcessThePPCommands.ProcessThePPCommands
Imports Common.PCDWrapper

Imports System.IO
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports System.Windows


Imports System.Xml.Serialization
Imports Microsoft.VisualBasic.CompilerServices



Namespace ProcessINSFile


    ''' <summary>
    ''' Dimensions of a bolt
    ''' </summary>
    <Serializable()>
    Public Class TBolt
        Implements ICloneable

        ''' <summary>
        ''' The four backing fields are hidden from the debugger's variable view, so only the
        ''' properties show there. The setters do no range checks, so zero or negative sizes are
        ''' stored as given.
        ''' </summary>
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _D As Double
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _DA As Double
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _H As Double
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _T As Double

        ''' <summary>
        ''' Every new bolt starts with DA 8.5, D 15.0, H 18.0 and T 11.5. A caller that needs other
        ''' sizes overwrites them through the properties after construction.
        ''' </summary>
        Public Sub New()
            Try
                _DA = 8.5
                _D = 15.0
                _H = 18.0
                _T = 11.5
            Catch ex As Exception
                MessageBox.Show(ex.Message, "TBolt - Sub New()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        Public Property D() As Double
            Get
                Return _D
            End Get
            Set(ByVal value As Double)
                _D = value
            End Set
        End Property

        Public Property DA() As Double
            Get
                Return _DA
            End Get
            Set(ByVal value As Double)
                _DA = value
            End Set
        End Property

        Public Property H() As Double
            Get
                Return _H
            End Get
            Set(ByVal value As Double)
                _H = value
            End Set
        End Property

        Public Property T() As Double
            Get
                Return _T
            End Get
            Set(ByVal value As Double)
                _T = value
            End Set
        End Property

        ''' <summary>
        ''' All four fields are Doubles, so the shallow MemberwiseClone copy is fully independent of
        ''' the original. Changing the clone's D leaves the source bolt untouched.
        ''' </summary>
        Public Function Clone() As Object Implements ICloneable.Clone
            Return MemberwiseClone()
        End Function
    End Class


    ''' <summary>
    ''' Dimensions of a cylinder
    ''' </summary>
    <Serializable()>
    Public Class Zylinder

        ''' <summary>
        ''' The fields have no initial values, so a new cylinder has D and H of 0 and
        ''' IsMeasureBasePlane False until they are set.
        ''' </summary>
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _D As Double
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _H As Double
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _IsMeasureBasePlane As Boolean

        Public Sub New()

        End Sub

        Public Property D() As Double
            Get
                Return _D
            End Get
            Set(ByVal value As Double)
                _D = value
            End Set
        End Property

        Public Property H() As Double
            Get
                Return _H
            End Get
            Set(ByVal value As Double)
                _H = value
            End Set
        End Property

        Public Property IsMeasureBasePlane() As Boolean
            Get
                Return _IsMeasureBasePlane
            End Get
            Set(ByVal value As Boolean)
                _IsMeasureBasePlane = value
            End Set
        End Property
    End Class


    ''' <summary>
    ''' Describes the alignment, rotation and translation commands for one single VW/HG
    ''' </summary>
    <Serializable()>
    Public Class ChangeManager_AlignmentCommand
        '''<summary>
        ''' List of ALL ChangeManager Alignment Commands for the selected VW. List of references to ChangeManager_Alignment instances.
        ''' </summary>
        <NonSerialized()>
        Protected _ListTransAlignments As PCDCommandClass = New PCDCommandClass
        ''' <summary>
        ''' The field initializer gives each instance its own empty list. The field is
        ''' NonSerialized, so binary deserialization leaves it Nothing rather than empty.
        ''' </summary>
        Public Property ListTransAlignments() As PCDCommandClass
            Get
                Return Me._ListTransAlignments
            End Get
            Set(ByVal value As PCDCommandClass)
                Me._ListTransAlignments = value
            End Set
        End Property

        <NonSerialized()>
        Private _Uid As ClsUID
        Public Property Uid() As ClsUID
            Get
                Return Me._Uid
            End Get
            Set(ByVal value As ClsUID)
                Me._Uid = value
            End Set
        End Property

        ''' <summary>
        ''' Each alignment setter below passes this list into the wrapper it creates, so Cmds must
        ''' be set before any of them. The constructor sets it first.
        ''' </summary>
        Private _Cmds As PCDLRN.Commands
        Public Property Cmds() As PCDLRN.Commands
            Get
                Return Me._Cmds
            End Get
            Set(ByVal value As PCDLRN.Commands)
                Me._Cmds = value
            End Set
        End Property

        ''' <summary>
        ''' Each W-prefixed wrapper is filled only by the setter of its matching alignment property.
        ''' Writing the protected field directly leaves the wrapper stale.
        ''' </summary>
        Private _WSTART_ALIGN As ClsAlignCmndWrapper
        Public Property WSTART_ALIGN() As ClsAlignCmndWrapper
            Get
                Return _WSTART_ALIGN
            End Get
            Set(ByVal value As ClsAlignCmndWrapper)
                _WSTART_ALIGN = value
            End Set
        End Property
        Private _WTRANSOFF_ALIGN_X As ClsAlignCmndWrapper
        Public Property WTRANSOFF_ALIGN_X() As ClsAlignCmndWrapper
            Get
                Return _WTRANSOFF_ALIGN_X
            End Get
            Set(ByVal value As ClsAlignCmndWrapper)
                _WTRANSOFF_ALIGN_X = value
            End Set
        End Property
        Private _WTRANSOFF_ALIGN_Y As ClsAlignCmndWrapper
        Public Property WTRANSOFF_ALIGN_Y() As ClsAlignCmndWrapper
            Get
                Return _WTRANSOFF_ALIGN_Y
            End Get
            Set(ByVal value As ClsAlignCmndWrapper)
                _WTRANSOFF_ALIGN_Y = value
            End Set
        End Property
        Private _WTRANSOFF_ALIGN_Z As ClsAlignCmndWrapper
        Public Property WTRANSOFF_ALIGN_Z() As ClsAlignCmndWrapper
            Get
                Return _WTRANSOFF_ALIGN_Z
            End Get
            Set(ByVal value As ClsAlignCmndWrapper)
                _WTRANSOFF_ALIGN_Z = value
            End Set
        End Property
        Private _WEND_ALIGN As ClsAlignCmndWrapper
        Public Property WEND_ALIGN() As ClsAlignCmndWrapper
            Get
                Return _WEND_ALIGN
            End Get
            Set(ByVal value As ClsAlignCmndWrapper)
                _WEND_ALIGN = value
            End Set
        End Property

        ''' <summary>
        ''' START_ALIGN
        ''' </summary>
        ''' <remarks></remarks>
        <NonSerialized()>
        Protected _START_ALIGN As PCDLRN.AlignCmnd
        Public Property START_ALIGN() As PCDLRN.AlignCmnd
            Get
                Return _START_ALIGN
            End Get
            Set(ByVal value As PCDLRN.AlignCmnd)
                ' The wrapper is built before the field is stored. If its constructor throws,
                ' _START_ALIGN keeps its previous value and the two stay consistent.
                WSTART_ALIGN = New ClsAlignCmndWrapper(value, Cmds)
                _START_ALIGN = value
            End Set
        End Property

        ''' <summary>
        ''' TRANSOFF_ALIGN_X
        ''' </summary>
        ''' <remarks></remarks>
        <NonSerialized()>
        Protected _TRANSOFF_ALIGN_X As PCDLRN.AlignCmnd
        Public Property TRANSOFF_ALIGN_X() As PCDLRN.AlignCmnd
            Get
                Return _TRANSOFF_ALIGN_X
            End Get
            Set(ByVal value As PCDLRN.AlignCmnd)
                ' Same pairing as START_ALIGN: wrapper first, then the raw command, using the
                ' current Cmds.
                WTRANSOFF_ALIGN_X = New ClsAlignCmndWrapper(value, Cmds)
                _TRANSOFF_ALIGN_X = value
            End Set
        End Property

        ''' <summary>
        ''' TRANSOFF_ALIGN_Y
        ''' </summary>
        ''' <remarks></remarks>
        <NonSerialized()>
        Protected _TRANSOFF_ALIGN_Y As PCDLRN.AlignCmnd
        Public Property TRANSOFF_ALIGN_Y() As PCDLRN.AlignCmnd
            Get
                Return _TRANSOFF_ALIGN_Y
            End Get
            Set(ByVal value As PCDLRN.AlignCmnd)
                ' Same pairing for the Y axis.
                WTRANSOFF_ALIGN_Y = New ClsAlignCmndWrapper(value, Cmds)
                _TRANSOFF_ALIGN_Y = value
            End Set
        End Property

        ''' <summary>
        ''' TRANSOFF_ALIGN_Z
        ''' </summary>
        ''' <remarks></remarks>
        <NonSerialized()>
        Protected _TRANSOFF_ALIGN_Z As PCDLRN.AlignCmnd
        Public Property TRANSOFF_ALIGN_Z() As PCDLRN.AlignCmnd
            Get
                Return _TRANSOFF_ALIGN_Z
            End Get
            Set(ByVal value As PCDLRN.AlignCmnd)
                ' Same pairing for the Z axis.
                WTRANSOFF_ALIGN_Z = New ClsAlignCmndWrapper(value, Cmds)
                _TRANSOFF_ALIGN_Z = value
            End Set
        End Property

        ''' <summary>
        ''' END_ALIGN
        ''' </summary>
        ''' <remarks></remarks>
        <NonSerialized()>
        Protected _END_ALIGN As PCDLRN.AlignCmnd
        Public Property END_ALIGN() As PCDLRN.AlignCmnd
            Get
                Return _END_ALIGN
            End Get
            Set(ByVal value As PCDLRN.AlignCmnd)
                ' Same pairing for the end of the alignment block.
                WEND_ALIGN = New ClsAlignCmndWrapper(value, Cmds)
                _END_ALIGN = value
            End Set
        End Property


        ''' <summary>
        ''' READ POINT VW PCD
        ''' </summary>
        ''' <remarks></remarks>
        <NonSerialized()>
        Protected _READ_POINT As PCDLRN.Command
        ''' <summary>
        ''' This command is kept without a wrapper, and assigning it has no side effects.
        ''' </summary>
        Public Property READ_POINT() As PCDLRN.Command
            Get
                Return _READ_POINT
            End Get
            Set(ByVal value As PCDLRN.Command)
                _READ_POINT = value
            End Set
        End Property

        ''' <summary>
        ''' The parameter shares its name with the private field, and the assignment goes through
        ''' the property. Every other member stays Nothing until a caller sets it.
        ''' </summary>
        Public Sub New(ByVal _Cmds As PCDLRN.Commands)
            Me.Cmds = _Cmds
        End Sub

    End Class


    ''' <summary>
    ''' Commandset for Rotateoffset alignment
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()>
    Public Class ChangeManager_RotateOffset_AlignCmd
        Inherits ChangeManager_AlignCmd

        ''' <summary>
        ''' Collection of commands for one rotation offset alignment
        ''' </summary>
        ''' <remarks></remarks>
        <NonSerialized()>
        Protected _PCDCommands As PCDCommandClass
        ''' <summary>
        ''' Holds the list passed to the building constructor, which is the same list whose commands
        ''' are copied into the inherited items.
        ''' </summary>
        Public Property PCDCommands() As PCDCommandClass
            Get
                Return Me._PCDCommands
            End Get
            Set(ByVal value As PCDCommandClass)
                Me._PCDCommands = value
            End Set
        End Property

        ''' <summary>
        ''' ROTATEOFF_ALIGN
        ''' </summary>
        ''' <remarks></remarks>
        <NonSerialized()>
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _ROTATEOFF_ALIGN As PCDLRN.Command
        Public Property ROTATEOFF_ALIGN() As PCDLRN.Command
            Get
                Return _ROTATEOFF_ALIGN
            End Get
            Set(ByVal value As PCDLRN.Command)
                _ROTATEOFF_ALIGN = value
            End Set
        End Property

        ''' <summary>
        ''' Leaves the parent links, the command list and AlignmentType unset.
        ''' </summary>
        Public Sub New()

        End Sub
        ''' <summary>
        ''' Build in AlignCmndWrapper
        ''' </summary>
        ''' <param name="_OnePCDAlignmentCommand"></param>
        ''' <param name="_ChangeManager_VWFeatureInPCD"></param>
        ''' <remarks></remarks>
        Public Sub New(ByVal _OnePCDAlignmentCommand As PCDCommandClass, ByRef _ChangeManager_VWFeatureInPCD As ChangeManager_VWFeatureInPCD)
            Try
                ' Parent
                Me._PCDCommands = _OnePCDAlignmentCommand
                ' The parent and its three lists are copied in first, because the lookups and
                ' inserts further down read CM_VWFeatureCommands and CM_AlignCmds.
                Me._CM_VWFeatureInPCD = _ChangeManager_VWFeatureInPCD
                Me._CM_AlignCmds = Me.CM_VWFeatureInPCD.CM_AlignCmds
                Me._CM_VWFeatureCommands = Me.CM_VWFeatureInPCD.CM_VWFeatureCommands
                Me._CM_PPCmds = Me.CM_VWFeatureInPCD.CM_PPCmds

                ' Marks this set as a single rotation offset for code that branches on
                ' AlignmentType.
                Me.AlignmentType = ENUM_ALGN_TYPE.IS_ONE_ROTOFFSET


                ' Copy all alignment commands
                For Each cmd As PCDLRN.Command In _OnePCDAlignmentCommand
                    ' Every command is copied in its original order, START_ALIGN included. The
                    ' Select only picks out the rotation and end commands, and if one type occurs
                    ' twice the later command wins.
                    MyBase.Items.Add(cmd)

                    Select Case cmd.Type
                        Case PCDLRN.OBTYPE.START_ALIGN
                            ' Do nothing
                        Case PCDLRN.OBTYPE.ROTATE_OFFSET_ALIGN
                            ''result of hg alignment is: there is a Ref.ID and Var.ID inside
                            _ROTATEOFF_ALIGN = cmd
                        Case PCDLRN.OBTYPE.END_ALIGN
                            _END_ALIGN = cmd
                    End Select
                Next

                Dim _Cmds As PCDLRN.Commands
                ' The parent of START_ALIGN is the program's whole command list, which the
                ' surrounding alignment is read from.
                _Cmds = Me.START_ALIGN.Parent

                Dim _Index As Integer = _Cmds.IndexOf(START_ALIGN)
                ' Takes the command directly before START_ALIGN. With START_ALIGN at index 12,
                ' this is item 11.
                Dim insertBeforecmd As PCDLRN.Command = _Cmds.Item(_Index - 1)

                ' Moving the insertion point after that command makes CurrentAlignment report the
                ' alignment in force where this one begins. The insertion point stays there after
                ' the constructor ends.
                _Cmds.InsertionPointAfter(insertBeforecmd)
                ' For example, if the command before START_ALIGN runs under alignment "A2",
                ' alignmentID becomes "A2". This object is then placed right after A2's entry in
                ' both lists below.
                Dim alignmentID As String = _Cmds.CurrentAlignment.ID

                Dim align_cmd As PCDCommandClass = Me.CM_VWFeatureCommands.FindAlgnCmdByID(alignmentID)
                ' If no alignment with that ID is in the feature-command list, this object is not
                ' added to that list at all.
                If align_cmd IsNot Nothing Then
                    Dim align_cmdindex As Integer = Me.CM_VWFeatureCommands.IndexOf(align_cmd)
                    ' Inserting at index + 1 keeps the list in program order. The new rotation
                    ' offset sits directly after the alignment it builds on.
                    Me.CM_VWFeatureCommands.Insert(align_cmdindex + 1, Me)
                End If

                ' The same lookup is repeated in the parent's alignment list, and each list is
                ' updated independently of the other.
                align_cmd = Me.CM_AlignCmds.FindByAlignmentID(alignmentID)
                If align_cmd IsNot Nothing Then
                    Dim align_cmdindex As Integer = Me.CM_AlignCmds.IndexOf(align_cmd)
                    Me.CM_AlignCmds.Insert(align_cmdindex + 1, Me)
                End If

                ' Begin - 07.09.2015
                ' Set the FirstRefID und SecondRefID
                Me.FirstRefID = START_ALIGN.GetText(PCDLRN.ENUM_FIELD_TYPES.REF_ID, 1)
                Me.SecondRefID = START_ALIGN.GetText(PCDLRN.ENUM_FIELD_TYPES.REF_ID, 2)
                ' End - 07.09.2015

            Catch ex As Exception
                ' A failure anywhere above is reported as a warning and then passed on to the
                ' caller, which does not receive a half-built object.
                MessageBox.Show(ex.Message, "ChangeManager_RotateOffset_AlignCmd - Sub New()", MessageBoxButton.OK, MessageBoxImage.Warning)
                Throw
            End Try
        End Sub

    End Class


    ''' <summary>
    ''' The collection of rotation alignment in a PCD file
    ''' </summary>
    <Serializable()>
    Public Class ChangeManager_RotateOffset_AlignCmds
        Inherits Collection(Of ChangeManager_RotateOffset_AlignCmd)
        Implements IChangeManagerCommand

        ''' <summary>
        ''' Reference to the parent Class ChangeManager_VWFeatureInPCD
        ''' </summary>
        ''' <remarks></remarks>
        <NonSerialized()>
        Protected _CM_VWFeatureInPCD As ChangeManager_VWFeatureInPCD
        ''' <summary>
        ''' Exposes the parent through IChangeManagerCommand, so code working on that interface
        ''' reaches the owning ChangeManager_VWFeatureInPCD.
        ''' </summary>
        Public Property CM_VWFeatureInPCD() As ChangeManager_VWFeatureInPCD Implements IChangeManagerCommand.CM_VWFeatureInPCD
            Get
                Return _CM_VWFeatureInPCD
            End Get
            Set(ByVal value As ChangeManager_VWFeatureInPCD)
                _CM_VWFeatureInPCD = value
            End Set
        End Property

        ''' <summary>
        ''' The parameter is passed ByRef but only stored. Any failure is shown as a warning box and
        ''' the empty collection is still returned.
        ''' </summary>
        Public Sub New(ByRef _ChangeManager_VWFeatureInPCD As ChangeManager_VWFeatureInPCD)
            Try
                Me._CM_VWFeatureInPCD = _ChangeManager_VWFeatureInPCD
            Catch ex As Exception
                MessageBox.Show(ex.Message, "ChangeManager_RotateOffset_AlignCmds  - Sub New()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        ''' <summary>
        ''' Gibt den letzten Eintrag in der Collection zurück
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property LastItem() As ChangeManager_RotateOffset_AlignCmd
            Get
                ' On an empty collection Count - 1 is -1, and the indexer throws
                ' ArgumentOutOfRangeException. Callers must check Count first.
                Return Items(Count - 1)
            End Get
        End Property


        ''' <summary>
        ''' Insertmethod of the collection
        ''' </summary>
        ''' <param name="index"></param>
        ''' <param name="item"></param>
        ''' <remarks></remarks>
        Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As ChangeManager_RotateOffset_AlignCmd)
            ' Passes straight to the base class, so Add and Insert behave as in a plain
            ' Collection(Of T).
            MyBase.InsertItem(index, item)
        End Sub
        ''' <summary>
        ''' This two-argument overload is separate from the base RemoveItem(index). Remove and
        ''' RemoveAt do not go through it, and the item argument is not used.
        ''' </summary>
        Protected Sub RemoveItem(ByVal index As Integer, ByVal item As ChangeManager_RotateOffset_AlignCmd)
            MyBase.RemoveItem(index)
        End Sub

        ''' <summary>
        ''' Find the rotation offset alignment in the collection by AlignmentID
        ''' </summary>
        ''' <param name="sAlignmentID"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function FindByAlignmentID(ByVal sAlignmentID As String) As ChangeManager_RotateOffset_AlignCmd
            ' Returns the first entry whose START_ALIGN.ID matches exactly. The match is ordinal
            ' and case-sensitive, and the result is Nothing when no entry matches.
            Dim FoundItem As ChangeManager_RotateOffset_AlignCmd = Nothing
            Try
                For Each Item As ChangeManager_AlignCmd In Me
                    ' An entry whose START_ALIGN is Nothing raises an exception here. The catch
                    ' shows a warning, and the function returns Nothing even if a later entry
                    ' would have matched.
                    If String.Equals(sAlignmentID, Item.START_ALIGN.ID) Then
                        FoundItem = Item
                        Exit For
                    End If
                Next
            Catch ex As Exception
                MessageBox.Show(ex.Message, "ChangeManager_RotateOffset_AlignCmds - FindByAlignmentID()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return FoundItem
        End Function

    End Class


    ''' <summary>
    ''' Commandset for Thicknessalignment
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()>
    Public Class ChangeManager_ThicknessAlignmentCommand

        ''' <summary>
        ''' TRANSOFF_ALIGN
        ''' </summary>
        ''' <remarks></remarks>
        <NonSerialized()>
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _TRANSOFF_ALIGN As PCDLRN.AlignCmnd
        Public Property TRANSOFF_ALIGN() As PCDLRN.AlignCmnd
            Get
                Return _TRANSOFF_ALIGN
            End Get
            Set(ByVal value As PCDLRN.AlignCmnd)
                _TRANSOFF_ALIGN = value
            End Set
        End Property

        ''' <summary>
        ''' Only stores the command: no wrapper, parent link or command list is attached.
        ''' </summary>
        Public Sub New(ByVal TransOff_Align As PCDLRN.AlignCmnd)
            Me._TRANSOFF_ALIGN = TransOff_Align
        End Sub
    End Class

    ''' <summary>
    ''' Commandset for Trans-RotOffset alignment
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()>
    Public Class ChangeManager_TransOffset_AlignCmd
        Inherits ChangeManager_AlignCmd

        ''' <summary>
        ''' TRANSOFF_ALIGN
        ''' </summary>
        ''' <remarks></remarks>
        <NonSerialized()>
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _TRANSOFF_ALIGN As PCDLRN.Command
        Public Property TRANSOFF_ALIGN() As PCDLRN.Command
            Get
                Return _TRANSOFF_ALIGN
            End Get
            Set(ByVal value As PCDLRN.Command)
                _TRANSOFF_ALIGN = value
            End Set
        End Property

        ''' <summary>
        ''' Leaves the translation command and the inherited members unset.
        ''' </summary>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' Buildin AlignCmndWrapper
        ''' </summary>
        ''' <param name="_OnePCDAlignmentCommand"></param>
        ''' <remarks></remarks>
        Public Sub New(ByVal _OnePCDAlignmentCommand As PCDCommandClass, ByRef _ChangeManager_VWFeatureInPCD As ChangeManager_VWFeatureInPCD)
            Try
                ' Unlike the rotation-offset set, this constructor does not use the parent
                ' argument, does not set AlignmentType and does not insert itself into any list.
                ' It only copies the commands in order.
                For Each cmd As PCDLRN.Command In _OnePCDAlignmentCommand
                    MyBase.Items.Add(cmd)

                    Select Case cmd.Type
                        Case PCDLRN.OBTYPE.START_ALIGN
                            ' Do nothing
                        Case PCDLRN.OBTYPE.TRANS_OFFSET_ALIGN
                            '' in result alignment cmmd there is No Ref.ID and Var.ID
                            _TRANSOFF_ALIGN = cmd
                        Case PCDLRN.OBTYPE.END_ALIGN
                            _END_ALIGN = cmd
                    End Select
                Next
            Catch ex As Exception
                ' The error is only shown, so the object is still returned holding whatever
                ' commands were copied before the failure.
                MessageBox.Show(ex.Message, "ChangeManager_AlignCmd_RotateOffset - Sub New()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

    End Class


    ''' <summary>
    ''' The collection of translation offset AlignCmds in a PCD file
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()>
    Public Class ChangeManager_TransOffset_AlignCmds
        Inherits Collection(Of ChangeManager_TransOffset_AlignCmd)

        ''' <summary>
        ''' Reference to the parent Class ChangeManager_VWFeatureInPCD
        ''' </summary>
        ''' <remarks></remarks>
        <NonSerialized()>
        Protected _CM_VWFeatureInPCD As ChangeManager_VWFeatureInPCD
        Public Property CM_VWFeatureInPCD() As ChangeManager_VWFeatureInPCD
            Get
                Return _CM_VWFeatureInPCD
            End Get
            Set(ByVal value As ChangeManager_VWFeatureInPCD)
                _CM_VWFeatureInPCD = value
            End Set
        End Property

        ''' <summary>
        ''' Leaves the parent and the dictionary Nothing.
        ''' </summary>
        Public Sub New()

        End Sub

        ' _TransOffsetAlignDictonary will be shared reference from ChangeManager_AlignCmds instance
        Public Sub New(ByVal CM_ListOfTransOffsetAlignment As PCDCommandClass, ByRef _ChangeManager_VWFeatureInPCD As ChangeManager_VWFeatureInPCD, ByVal _TransOffsetAlignDictionary As Dictionary(Of PCDLRN.ENUM_AXIS_TYPE, ChangeManager_TransOffset_AlignCmd))
            Try
                ' The parent is set before the entry is built below, because the new entry
                ' receives it through the CM_VWFeatureInPCD property.
                Me._CM_VWFeatureInPCD = _ChangeManager_VWFeatureInPCD
                ' The dictionary reference is stored as passed, so entries added elsewhere appear
                ' here and the other way round.
                Me.TransOffsetAlignDictionary = _TransOffsetAlignDictionary

                ' Parent
                MyBase.Add(New ChangeManager_TransOffset_AlignCmd(CM_ListOfTransOffsetAlignment, CM_VWFeatureInPCD))
            Catch ex As Exception
                MessageBox.Show(ex.Message, "ChangeManager_AlignCmds_RotateOffset  - Sub New()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        ''' <summary>
        ''' Dictionaries to managing access to the alignmentcommands using keys
        ''' </summary>
        ''' <remarks></remarks>
        Private _TransOffsetAlignDictionary As Dictionary(Of PCDLRN.ENUM_AXIS_TYPE, ChangeManager_TransOffset_AlignCmd)
        ''' <summary>
        ''' This class only stores the dictionary. Nothing in it adds or reads keys.
        ''' </summary>
        Public Property TransOffsetAlignDictionary() As Dictionary(Of PCDLRN.ENUM_AXIS_TYPE, ChangeManager_TransOffset_AlignCmd)
            Get
                Return _TransOffsetAlignDictionary
            End Get
            Set(ByVal value As Dictionary(Of PCDLRN.ENUM_AXIS_TYPE, ChangeManager_TransOffset_AlignCmd))
                _TransOffsetAlignDictionary = value
            End Set
        End Property

        ''' <summary>
        ''' Declared without Overrides, this hides the base InsertItem instead of replacing it. Add
        ''' and Insert on the collection still call the base version.
        ''' </summary>
        Protected Sub InsertItem(ByVal index As Integer, ByVal item As ChangeManager_TransOffset_AlignCmd)
            MyBase.InsertItem(index, item)
        End Sub

        ''' <summary>
        ''' Find the translation offset alignment in the collection by axis
        ''' </summary>
        ''' <param name="_Axis"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function Find_TransOffsetAlign_ByAxis(ByVal _Axis As PCDLRN.ENUM_AXIS_TYPE) As PCDLRN.Command
            ' Searches every entry's commands in order and returns the first TRANS_OFFSET_ALIGN
            ' whose axis matches. If only X and Y offsets exist, asking for Z returns Nothing.
            Dim _FoundItem As PCDLRN.Command = Nothing
            Try
                For Each _Alignment As ChangeManager_TransOffset_AlignCmd In Me
                    For Each _Cmd As PCDLRN.Command In _Alignment
                        Select Case _Cmd.Type
                            Case PCDLRN.OBTYPE.TRANS_OFFSET_ALIGN
                                If _Cmd.AlignmentCommand.AXIS = _Axis Then
                                    _FoundItem = _Cmd
                                    ' Exit Try leaves both loops at once and goes straight to the
                                    ' Return with the match.
                                    Exit Try
                                End If
                        End Select
                    Next
                Next
            Catch ex As Exception
                MessageBox.Show(ex.Message, String.Format("{0} - {1}", "ChangeManager_TransOffset_AlignCmds", "Find_TransOffsetAlign_ByAxis"), MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return _FoundItem
        End Function

    End Class

End Namespace
