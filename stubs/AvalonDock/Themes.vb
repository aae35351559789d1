' Stand-in for the docking library AvalonDock (package not served here): only what the parts
' call. The themes a docking manager can be given; here they carry no styles.
Namespace Themes

    Public MustInherit Class Theme
    End Class

    Public Class AeroTheme
        Inherits Theme
    End Class

    Public Class VS2010Theme
        Inherits Theme
    End Class

    Public Class MetroTheme
        Inherits Theme
    End Class

End Namespace
