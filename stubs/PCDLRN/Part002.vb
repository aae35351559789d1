' Stand-in for PC-DMIS's automation interface (PCDLRN): what part 002 calls besides the core,
' the routine's variables (assignments and their values), comment lines and the lock count.

''' <summary>The value of a variable or of a solved expression.</summary>
Partial Public Class Variable
    Public Property VariableType As VARIABLE_TYPE_TYPES
    Public Property LongValue As Integer
    Public Property DoubleValue As Double
    Public Property StringValue As String = ""
End Class

Partial Public Class Command

    ''' <summary>
    ''' Solves the expression at this command: a quoted text, a number, or the name of a variable
    ''' assigned before it (the last such assignment counts). Nothing when it cannot be solved.
    ''' </summary>
    Public Function OptimizedSolveExpression(Expression As String) As Variable
        Dim expr As String = If(Expression, "").Trim()
        If expr.Length >= 2 AndAlso expr.StartsWith("""") AndAlso expr.EndsWith("""") Then
            Return New Variable With {.VariableType = VARIABLE_TYPE_TYPES.VARIABLE_TYPE_STRING, .StringValue = expr.Substring(1, expr.Length - 2)}
        End If
        Dim n As Integer
        If Integer.TryParse(expr, Globalization.NumberStyles.Integer, Globalization.CultureInfo.InvariantCulture, n) Then
            Return New Variable With {.VariableType = VARIABLE_TYPE_TYPES.VARIABLE_TYPE_LONG, .LongValue = n}
        End If
        Dim d As Double
        If Double.TryParse(expr, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, d) Then
            Return New Variable With {.VariableType = VARIABLE_TYPE_TYPES.VARIABLE_TYPE_DOUBLE, .DoubleValue = d}
        End If
        Dim assignment As Command = Nothing
        For Each c As Command In m_Parent
            If c Is Me Then Exit For
            If c.IsAssignmentOf(expr) Then assignment = c
        Next
        If assignment Is Nothing Then Return Nothing
        Return assignment.OptimizedSolveExpression(assignment.FlowControlCommand.GetRightSideOfAssignment())
    End Function

    Friend Function IsAssignmentOf(Name As String) As Boolean
        Dim fc As FlowControlCmd = FlowControlCommand
        Return fc IsNot Nothing AndAlso Name <> "" AndAlso String.Equals(fc.GetLeftSideOfAssignment(), Name, StringComparison.OrdinalIgnoreCase)
    End Function

End Class

Partial Public Class PartProgram

    ''' <summary>The value of the variable as last assigned in the routine; Nothing when it is never assigned.</summary>
    Public Function GetVariableValue(Name As String) As Variable
        Dim assignment As Command = Nothing
        For Each c As Command In m_Commands
            If c.IsAssignmentOf(Name) Then assignment = c
        Next
        If assignment Is Nothing Then Return Nothing
        Return assignment.OptimizedSolveExpression(assignment.FlowControlCommand.GetRightSideOfAssignment())
    End Function

End Class

Partial Public Class FlowControlCmd

    Public Function GetLeftSideOfExpression() As String
        Return GetLeftSideOfAssignment()
    End Function

    Public Function GetRightSideOfExpression() As String
        Return GetRightSideOfAssignment()
    End Function

End Class

Partial Public Class Comment

    ''' <summary>The line with the 1-based number; an empty string past the last line.</summary>
    Public Function GetLine(LineNumber As Integer) As String
        If LineNumber < 1 OrElse LineNumber > m_Lines.Count Then Return ""
        Return m_Lines(LineNumber - 1)
    End Function

End Class

Partial Public Class Application

    ''' <summary>Objects locked by automation clients; the routines in memory lock none.</summary>
    Public ReadOnly Property LockObjectCount As Integer
        Get
            Return 0
        End Get
    End Property

End Class
