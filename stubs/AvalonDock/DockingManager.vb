' Stand-in for the docking library AvalonDock (package not served here): only what the parts
' call. The docking manager is the control that hosts the layout.
Imports System.Windows.Controls

Public Class DockingManager
    Inherits Control
End Class
