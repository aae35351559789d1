Imports System.Windows

Namespace Global.Common.Helper.Validation

    Public Class PacketUri

        ''' <summary>
        ''' True when the pack URI names a resource that exists, so an image can be made from it.
        ''' </summary>
        Public Shared Function CanCreateImageFrom(ImageUri As Uri) As Boolean
            Try
                Dim Info = Application.GetResourceStream(ImageUri)
                If Info Is Nothing Then Return False
                Info.Stream.Dispose()
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

    End Class

End Namespace
