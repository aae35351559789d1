' Holds the alignment wrappers of one feature context in insertion order and finds them by the ID
' of each wrapper's first command. Alongside the list it keeps the wrapper registered as the
' nominal-shift alignment, a level axis and a localized text. The feature context, nominal shift
' and text are NonSerialized and so are Nothing after deserialization, while the list items and
' level axis are stored.
Imports System
Imports System.Collections.ObjectModel
Imports System.Windows
Imports Common.BasisKlassen.BasisKlassen
Imports Common.ProcessThePPCommands

Namespace ProcessINSFile
    <Serializable()> _
    Public Class ChangeManager_AlignCmds
        Inherits Collection(Of ChangeManager_AlignCmd)


#Region "Members"

        <NonSerialized()> _
        Protected _CM_VWFeatureInPCD As ChangeManager_VWFeatureInPCD
        ''' <summary>
        ''' Starts as an empty string but, being NonSerialized, is Nothing after deserialization.
        ''' </summary>
        <NonSerialized()> Protected _sLocalized_USE_ACTIVE_ALIGNMENT As String = String.Empty

        Private _PCDLevelAxis As PCDLRN.ENUM_AXIS_TYPE
        <NonSerialized()> _
        Protected _Aln_NominalShift As ChangeManager_AlignCmd
        ''' <summary>
        ''' Add and Insert both pass through here.
        ''' </summary>
        Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As ChangeManager_AlignCmd)
            MyBase.InsertItem(index, item)

        End Sub
        Protected Sub RemoveItem(ByVal index As Integer, ByVal item As ChangeManager_AlignCmd)
            MyBase.RemoveItem(index)
        End Sub

#End Region ' Member

#Region "Constructors"
        Public Sub New(ByRef _ChangeManager_VWFeatureInPCD As ChangeManager_VWFeatureInPCD)
            Try
                _CM_VWFeatureInPCD = _ChangeManager_VWFeatureInPCD


            Catch ex As Exception
                MessageBox.Show(ex.Message, "ChangeManager_FeatCmds - New()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub


#End Region 'Constructors

#Region "Properties"
        Public Property CM_VWFeatureInPCD() As ChangeManager_VWFeatureInPCD
            Get
                Return _CM_VWFeatureInPCD
            End Get
            Set(ByVal value As ChangeManager_VWFeatureInPCD)
                _CM_VWFeatureInPCD = value
            End Set
        End Property

        Public Property sLocalized_USE_ACTIVE_ALIGNMENT() As String
            Get
                Return _sLocalized_USE_ACTIVE_ALIGNMENT
            End Get
            Set(ByVal value As String)
                _sLocalized_USE_ACTIVE_ALIGNMENT = value
            End Set
        End Property

        Public Property PCDLevelAxis() As PCDLRN.ENUM_AXIS_TYPE
            Get
                Return _PCDLevelAxis
            End Get
            Set(ByVal value As PCDLRN.ENUM_AXIS_TYPE)
                _PCDLevelAxis = value
            End Set
        End Property

        Public Property Aln_NominalShift() As ChangeManager_AlignCmd
            Get
                Return _Aln_NominalShift
            End Get
            Set(ByVal value As ChangeManager_AlignCmd)
                _Aln_NominalShift = value
            End Set
        End Property

        ''' <summary>
        ''' Returns Nothing for an empty list instead of throwing.
        ''' </summary>
        Public ReadOnly Property LastItem() As ChangeManager_AlignCmd
            Get
                Dim _LastItem As ChangeManager_AlignCmd = Nothing
                If Me.Count > 0 Then
                    _LastItem = (MyBase.Items(Me.Count - 1))
                End If

                Return _LastItem
            End Get
        End Property

        Public ReadOnly Property FirstItem() As ChangeManager_AlignCmd
            Get
                Dim _FirstItem As ChangeManager_AlignCmd = Nothing
                If Me.Count > 0 Then
                    _FirstItem = (MyBase.Items(0))
                End If

                Return _FirstItem
            End Get
        End Property
#End Region 'Properties

#Region "Methods"

        ''' <summary>
        ''' Scans in insertion order and returns the first wrapper whose first-command ID equals the
        ''' argument, compared case-sensitively; with no match the result is Nothing. An entry with
        ''' an empty command list has no START_ALIGN, so the scan throws, the message box appears
        ''' and Nothing is returned even if a later entry would match.
        ''' </summary>
        Public Function FindByAlignmentID(sAlignmentID As String) As ChangeManager_AlignCmd
            Dim _ChangeManager_AlignCmd As ChangeManager_AlignCmd = Nothing
            Try
                For Each _ChangeManager_AlignCmd In Me
                    If String.Equals(sAlignmentID, _ChangeManager_AlignCmd.START_ALIGN.ID) Then
                        Return _ChangeManager_AlignCmd
                    End If

                Next

            Catch ex As Exception
                MessageBox.Show(ex.Message, "ChangeManager_AlignCmds - FindByAlignmentID()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Function

#End Region 'Methods

    End Class

End Namespace
