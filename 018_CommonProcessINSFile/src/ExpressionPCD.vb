' Asks the command, through the PCDLRN automation library, to evaluate a GETSETTING expression and
' returns its string value; if evaluation throws, it shows a message box and returns an empty
' string.
Imports System.Windows
Imports PCDLRN

Public Class ExpressionPCD
    Public Shared Function UseActiveAlignmentLocalized(cmd As Command) As String
        Dim rS As String = String.Empty
        Try
            rS = cmd.SolveExpression("GETSETTING(""LangStr(57002)"")").StringValue
        Catch ex As Exception
            MessageBox.Show(ex.Message, "ExpressionPCD - UseActiveAlignmentLocalized()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
        Return rS
    End Function

End Class
