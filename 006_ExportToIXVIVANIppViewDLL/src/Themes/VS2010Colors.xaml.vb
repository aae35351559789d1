' Supplies a ComponentResourceKey naming the VS2010 theme's main background color resource.
Imports System.Windows

Namespace Themes
Public NotInheritable Class VS2010Colors
    Private Sub New()
    End Sub
    Public Shared ReadOnly MainBackColor As New ComponentResourceKey(GetType(VS2010Colors), "MainBackColor")
End Class

End Namespace
