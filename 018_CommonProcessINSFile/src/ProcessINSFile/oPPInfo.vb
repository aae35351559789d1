' Groups two feature collections from a part program, one of type oVWFeatures and one of toolkit
' features, into a single object that is passed around as a unit. Both are created with the
' object, so they are never Nothing unless a caller sets them so.
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.ProcessThePPCommands.ProcessThePPCommands
Imports System.Diagnostics.CodeAnalysis

Namespace ProcessINSFile

  Public Class oPPInfo

#Region "Constructors"
    Public Sub New()

    End Sub

#End Region

#Region "Properties"
    Protected _IVWFeatures As oVWFeatures = New oVWFeatures()
    Public Property IVWFeatures() As oVWFeatures
      Get
        Return _IVWFeatures
      End Get
      Set(ByVal value As oVWFeatures)
        _IVWFeatures = value
      End Set
    End Property

    Protected _ToolKitFeatures As oToolkitFeatures = New oToolkitFeatures()
    Public Property ToolKitFeatures() As oToolkitFeatures
      Get
        Return _ToolKitFeatures
      End Get
      Set(ByVal value As oToolkitFeatures)
        _ToolKitFeatures = value
      End Set
    End Property
#End Region

  End Class

End Namespace
