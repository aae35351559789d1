''' <summary>
''' The RPS axes of a feature: X, Y and Z for the axes it fixes in the alignment (tags Fx, Fy,
''' Fz), fx, fy and fz for the axes it only adjusts (tags fx, fy, fz).
''' </summary>
Public Class MELBERENAlnAxis

    Public Property X As Boolean
    Public Property Y As Boolean
    Public Property Z As Boolean
    Public Property fx As Boolean
    Public Property fy As Boolean
    Public Property fz As Boolean
    Public Property IsRPSFeature As Boolean
    Public Property IsNebenRPSFeatureInSymmetriepunkt As Boolean
    Public Property sRPSFeatureNummer As String

    ''' <summary>
    ''' Reads the axis tags from the lines of a comment (Lines.Items), written as in
    ''' "LS-POINT 1001 [ADJ|RPS|Fx|fy]". True when a line holds at least one.
    ''' </summary>
    Public Function ReadRPSInformationsFromCommentLines(ByVal Lines As Object) As Boolean
        Dim found As Boolean = False
        For Each line As Object In Lines.Items
            For Each tag As String In CStr(line).Split(" "c, "|"c, "["c, "]"c)
                found = SetAxis(tag) OrElse found
            Next
        Next
        Return found
    End Function

    ' Tags are case-sensitive: upper case fixes an axis, lower case adjusts it.
    Private Function SetAxis(tag As String) As Boolean
        Select Case tag
            Case "Fx" : X = True
            Case "Fy" : Y = True
            Case "Fz" : Z = True
            Case "fx" : fx = True
            Case "fy" : fy = True
            Case "fz" : fz = True
            Case Else : Return False
        End Select
        If tag.StartsWith("F") Then IsRPSFeature = True
        Return True
    End Function

    ''' <summary>
    ''' The comment line for Feature (its CSVFeatureName), in the tag form that
    ''' ReadRPSInformationsFromCommentLines reads, e.g. "RPS 1001 F1 [Fx|fy]".
    ''' </summary>
    Public Function CreateFeatureRPSAlignmentComment(ByVal Feature As Object) As String
        Dim tags As New List(Of String)
        If X Then tags.Add("Fx")
        If Y Then tags.Add("Fy")
        If Z Then tags.Add("Fz")
        If fx Then tags.Add("fx")
        If fy Then tags.Add("fy")
        If fz Then tags.Add("fz")
        Return $"RPS {sRPSFeatureNummer} {Feature.CSVFeatureName} [{String.Join("|", tags)}]"
    End Function

End Class
