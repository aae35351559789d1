Imports System.Runtime.CompilerServices

''' <summary>Helpers on PC-DMIS commands.</summary>
Public Module PCDCommandExtensions

    ''' <summary>A variable or expression worked out at the command.</summary>
    <Extension()>
    Public Function OptimizedSolveExpression(ByVal Cmd As PCDLRN.Command, ByVal Expression As String) As PCDLRN.Variable
        Return Cmd.SolveExpression(Expression)
    End Function

End Module
