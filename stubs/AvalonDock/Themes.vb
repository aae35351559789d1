' Stand-in for the docking library AvalonDock (package not served here): only what the parts
' call. The themes a docking manager can be given; here they carry no styles.
Namespace Themes

    Public Class AeroTheme
    End Class

    Public Class VS2010Theme
    End Class

    Public Class MetroTheme
    End Class

End Namespace
