' Declares one public, writable module field holding a fixed GUID-format string that is visible
' throughout the project.
Imports System.Runtime.CompilerServices

Module Module_GlobalDeclarations
    Public m_sCreationGUID As String = "e4c57f1d-2b9f-4660-a077-d02d34ad9026"
End Module
