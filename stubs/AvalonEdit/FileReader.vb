' Stand-in for the one member of the text editor library AvalonEdit (package not served here)
' that the parts call: opening a text stream whose encoding is taken from its byte order mark.
Imports System.IO
Imports System.Text

Namespace Global.ICSharpCode.AvalonEdit.Utils

    Public NotInheritable Class FileReader

        Private Sub New()
        End Sub

        ''' <summary>A reader that takes the encoding from a byte order mark, else defaultEncoding.</summary>
        Public Shared Function OpenStream(stream As Stream, defaultEncoding As Encoding) As StreamReader
            Return New StreamReader(stream, defaultEncoding, True)
        End Function
    End Class

End Namespace
