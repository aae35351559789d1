' Exposes two relay commands taken from a measurement object's CSV feature writer as properties,
' so other code can bind to or invoke them through this class. The constructor that takes a
' ClsVWLochMessung copies the commands over, and the parameterless one leaves them empty.
Imports CommunityToolkit.Mvvm
Imports Common.Helper.nRelayCommand
Imports System.ComponentModel

Namespace VWLochmessung
<Serializable()>
Public Class ClsVWLochmessungCommands
#Region "Private const Category Constants"
    ''' <summary>Category für Bohrungen</summary>
    Private Const CategoryBoundaryPoints As String = "BoundaryPoints"
    ''' <summary>Category für Ebenen</summary>
    Private Const CategoryPlanes As String = "Planes"
    Private Const CategoryCalc As String = "CalcPoints"
    Private Const CategoryMessung As String = "Messung"
    ''' <summary>Category die von Flip abhängig ist</summary>
    Private Const CategoryMessungFlipDependent As String = "MessungFlipDependent"
    Private Const CategoryCSVFeature As String = "CSVFeature"
#End Region

#Region "ClsCSVFeature"
    Private _RemoveTmpGroup As RelayCommand
    Private _AddNominalesElement As RelayCommand
#End Region

#Region "Konstruktor"
    ''' <summary>
    ''' Both commands stay Nothing here until they are assigned through the properties.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Sub New(ByVal _VWLochMessung As ClsVWLochMessung)
        With _VWLochMessung
            Dim csvFeature = .CSVFeature
            ' If either CSVFeature or its Schreibe is Nothing, no exception is thrown and both
            ' commands stay Nothing. Otherwise both are set together, so one is never assigned
            ' without the other.
            If csvFeature IsNot Nothing AndAlso csvFeature.Schreibe IsNot Nothing Then
                Me.RemoveTmpGroup = csvFeature.Schreibe.Command_RemoveAllCommandsInTMPStructure
                Me.AddNominalesElement = csvFeature.Schreibe.Command_SchreibeNominalesElementNachPCD
            End If
        End With
    End Sub
#End Region

#Region "Automapper RelayCommands ClsMessung"

#Region "Automapper RelayCommands ClsCSVFeature"
    ''' <summary>
    ''' The display name matches the property name, so the command shows up as RemoveTmpGroup.
    ''' </summary>
    <DisplayName("RemoveTmpGroup")>
    Public Property RemoveTmpGroup As RelayCommand
        Get
            Return Me._RemoveTmpGroup
        End Get
        Set(value As RelayCommand)
            Me._RemoveTmpGroup = value
        End Set
    End Property

    ''' <summary>
    ''' Like RemoveTmpGroup, the getter returns the stored reference without checking it, so callers
    ''' get Nothing when the constructor skipped assignment.
    ''' </summary>
    <DisplayName("AddNominalesElement")>
    Public Property AddNominalesElement As RelayCommand
        Get
            Return Me._AddNominalesElement
        End Get
        Set(value As RelayCommand)
            Me._AddNominalesElement = value
        End Set
    End Property
#End Region

#End Region


End Class
End Namespace
