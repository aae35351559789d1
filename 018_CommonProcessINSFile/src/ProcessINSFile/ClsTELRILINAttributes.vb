' Carries per-hole settings tied to a CSV feature: whether a plunged hole is examined, and whether
' the section plane comes straight from the CAD surface. The feature given to the second
' constructor is kept read-only. The parameterless constructor leaves it Nothing, and both flags
' start False.
Imports Common.ProcessINSFile.ProcessINSFile
Imports System.Diagnostics.CodeAnalysis
Imports Common.SerializableCommentClasses
Imports System.Windows

Namespace ProcessINSFile

  <Serializable()>
  Public Class ClsTELRILINAttributes

#Region "Fields"

    ''' <summary>
    ''' Can be assigned only in a constructor, so it cannot be replaced after construction.
    ''' </summary>
    Private ReadOnly CSVFeature As ClsCSVFeature

#End Region

#Region "Constructors"

    Public Sub New()

    End Sub

    Public Sub New(_CSVFeature As ClsCSVFeature)

      Dim sEBEClassName As String = String.Format("{0} - Sub New()", "ClsTELRILINAttributes")
      Try

        CSVFeature = _CSVFeature

      Catch ex As Exception
        MessageBox.Show(ex.Message, sEBEClassName, MessageBoxButton.OK, MessageBoxImage.Information)
      End Try

    End Sub

#End Region

#Region "Properties"

    Private _IsExaminePlungedHole As Boolean
    Property IsExaminePlungedHole() As Boolean
      Get
        Return _IsExaminePlungedHole
      End Get
      Set(ByVal Value As Boolean)
        _IsExaminePlungedHole = Value
      End Set
    End Property

    ''' <summary>
    ''' The section plane of the hole is taken directly from the CAD surface.
    ''' </summary>
    Property AutoDirect() As Boolean

#End Region

  End Class

End Namespace
