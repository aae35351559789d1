' Supplies a ComponentResourceKey naming the Metro theme's main background color resource.
Imports System.Windows

Namespace Themes
Public NotInheritable Class MetroColors
    Private Sub New()
    End Sub
    Public Shared ReadOnly MainBackColor As New ComponentResourceKey(GetType(MetroColors), "MainBackColor")
End Class

End Namespace
