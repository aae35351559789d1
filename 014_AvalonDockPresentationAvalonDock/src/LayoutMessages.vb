Namespace Global.AvalonDock.Presentation.Messages

    ''' <summary>
    ''' Asks the view for the current docking layout; the recipient puts the XML into
    ''' LayoutXmlString.
    ''' </summary>
    Public Class GetXmlLayoutStringMessage
        Public Sub New(layoutXmlString As String)
            Me.LayoutXmlString = layoutXmlString
        End Sub

        Public Property LayoutXmlString As String
    End Class

    ''' <summary>Tells the view to apply the given layout XML (read from LayoutFileName, if any).</summary>
    Public Class LayoutLoadMessage
        Public Sub New(layoutXmlString As String, layoutFileName As String)
            Me.LayoutXmlString = layoutXmlString
            Me.LayoutFileName = layoutFileName
        End Sub

        Public ReadOnly Property LayoutXmlString As String
        Public ReadOnly Property LayoutFileName As String
    End Class

    ''' <summary>Tells the view that the layout files were deleted and the default layout is due.</summary>
    Public Class LayoutResetMessage
        Public Sub New(layoutFileName As String)
            Me.LayoutFileName = layoutFileName
        End Sub

        Public ReadOnly Property LayoutFileName As String
    End Class

End Namespace
