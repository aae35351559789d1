' Holds regular-expression strings that recognise feature and label IDs of several naming schemes,
' plus one helper that tests an ID against any of them. Many patterns are built by concatenating a
' base pattern with prefixes, suffixes or alternatives when the shared properties are initialised,
' so later reassigning a base property does not change the patterns already derived from it.
' IsIDMatchingPattern compiles the chosen pattern and counts how often it occurs in the ID.
#Region "Imports"
Imports System.Text.RegularExpressions
Imports System.Windows

#End Region


Namespace SharedPattern
Public Class RegexPattern
#Region "Properties"

    'Skoda
    Public Shared Property PatternFunktionsMassSKODA As String = "\d[_]\d[_]\d{1,2}[_][XYZD][XYZ]{0,2}[_]?[P,L]?"

    Public Shared Property PatternDistanz As String = "[D][LRN][A-Z][A-Z][A-Z]\d\d\d\d"

    'VW
    Public Shared Property PatternFunktionsMass As String = "[ABMFQ][LRN][A-Z][A-Z][A-Z]\d\d\d\d|" & PatternFunktionsMassSKODA

    ''' <summary>
    ''' Core nine-character point ID plus five further characters; the label, group, auxiliary-point
    ''' and DMIS patterns below append their suffixes to it, and those without an anchor can match
    ''' anywhere inside a longer string.
    ''' </summary>
    Public Shared Property PatternVWMP As String = "[MFQBENAH][LR][A-Z][A-Z][A-Z]\d\d\d\d[A-Z_][LRVHOU_][A-Z_0-9][A-Z][A-Z]"
    Public Shared Property PatternVWFunktionsMassCSV As String = "[A-Z]{3}\d{3}$"
    Public Shared Property PatternVWDistance As String = PatternVWMP & "[X,Y,Z,D]"
    Public Shared Property PatternVW_Label_S As String = PatternVWMP & "_S$"
    Public Shared Property PatternVW_Label_E As String = PatternVWMP & "_E$"
    ''' <summary>
    ''' Similar to the standard VW-Labels S and E. Used to differentiate the labels
    ''' </summary>
    ''' <remarks>_BK = Bohrung Kreis</remarks>
    Public Shared Property PatternVW_Label As String = PatternVWMP & "_[SE]K?$"
    Public Shared Property PatternVWMP_DMISFeature_Label_B As String = "L@" & PatternVWMP & "_B$"
    Public Shared Property PatternVWMP_DMISFeature_Label_BK As String = "L@" & PatternVWMP & "_BK$"
    Public Shared Property PatternVWMP_DMISFeature_Label_E As String = "L@" & PatternVWMP & "_E$"
    Public Shared Property PatternVWMP_DMISFeature_Label_EK As String = "L@" & PatternVWMP & "_EK$"
    Public Shared Property PatternVWFeatureID_PO As String = PatternVWMP & "_PO"
    Public Shared Property PatternVW_VektorPunktFromCAD_PO As String = "_" & PatternVWMP & "_PO"
    ''' <summary>
    ''' Alternation has the lowest precedence, so this matches either the point ID followed by _VWG
    ''' or the literal alignment name.
    ''' </summary>
    Public Shared Property PatternVW_GroupLabel As String = PatternVWMP & "[_][V][W][G]" & "|" & "WKS_ALIGNMENT_TELRILIN"
    Public Shared Property PatternVW_RefPlane As String = "[A-Z][LRN][A-Z][A-Z][A-Z]\d\d\d\d[_A-Z]{4,}"
    Public Shared Property PatternVWMPHilfspunkt As String = PatternVWMP & "_\d\d$"
    ''' <summary>
    ''' Accepts an ID that ends either with the bare point ID or with the point ID plus an
    ''' underscore and two digits.
    ''' </summary>
    Public Shared Property PatternVWFeatureIDMitHilfsPunkten As String = PatternVWMP & "$" & "|" & PatternVWMPHilfspunkt

    'VALVIVIA
    Public Shared Property m_PatternVALVIVIAWzb As String = "LTA_"

    'Lanromex
    Private Const LanromexIDZwoelf As String = "[M]?[RLCU]\d\d\d[A-Z_0-9][A-Z][A-Z][A-Z_0-9]{5}"
    Private Const LanromexIDSieben As String = "[RLCU]\d\d\d[A-Z_0-9][A-Z][A-Z]"

    ''' <summary>
    ''' The twelve-character form is listed first so that, at a given position, the engine tries it
    ''' before the seven-character form.
    ''' </summary>
    Public Shared Property PatternLanromexFeature As String = $"{LanromexIDZwoelf}|{LanromexIDSieben}"

    Public Shared Property PatternLanromexFeatureID_PO As String = $"{LanromexIDZwoelf}_PO|{LanromexIDSieben}_PO"
    Public Shared Property m_PatternLanromexID_Label_S As String = $"{LanromexIDZwoelf}_S$|{LanromexIDSieben}_S$"
    Public Shared Property m_PatternLanromexID_Label_E As String = $"{LanromexIDZwoelf}_E$|{LanromexIDSieben}_E$"
    Public Shared Property m_PatternLanromexID_Label_GRP As String = $"{LanromexIDZwoelf}_GRP$|{LanromexIDSieben}_GRP$"

    'Daimler
    Public Shared Property PatternDaimlerFeatureID As String = "[A-Z]{7}\d_\d\d[M]?|[A-Z]\d{10}_\d{4}"
    Public Shared Property PatternDaimlerFeatureID_PO As String = PatternDaimlerFeatureID & "_PO"

    'IXVIVAN
    Public Shared Property PatternIXVIVANFeature As String = "\d{0,2}_?[LR]\d{1,4}_?[A-Z]?"
    Public Shared Property PatternIXVIVANFeature_PO As String = "_" & PatternIXVIVANFeature

    'TorlaRia
    ' L = X, W = Y, H = Z , Q = XY, R = YZ
    Public Shared Property PatternTorlaRiaFeatureID As String =
        "[A-Z0-9]{4}[ASTHPIXYZVWQR][LRC][FRUDIO]$"
    Public Shared Property PatternTorlaRiaFeatureID_PO As String = "_" & PatternTorlaRiaFeatureID
    'BMWIPP
    'Old "L01|RPS" new "RPS" and from 2013 "RPS|L01"
    Public Shared Property RPSIndentifier As Object = "RPS|L01" 'It Changes over time from L01 => RPS => RPS|L01
    Public Shared Property RPSMainAlignAxis As String = "[HFTSfh][xXyYzZ][xXyYzZ]?[xXyYzZ]?"
    ''' <summary>
    ''' Expands to RPS_ddd_ or L01_ddd_ followed by the axis pattern; the axis part is written out
    ''' again here rather than taken from RPSMainAlignAxis.
    ''' </summary>
    Public Shared Property RPSFeature As String = String.Format("{0}{2}|{1}{2}", "RPS_\d\d\d_", "L01_\d\d\d_", "[HFTSfh][xXyYzZ][xXyYzZ]?[xXyYzZ]?")
#End Region

#Region "Methods"

    Public Shared Function IsIDMatchingPattern(sID As String, Pattern As String) As Boolean
        Dim m_PatternSearch As Regex
        Dim m_Match As MatchCollection
        Dim m_Matched As Boolean

        Try

            m_Matched = False

            ' Prüfoverhead rauseodieren
            If String.IsNullOrEmpty(sID) OrElse String.IsNullOrEmpty(Pattern) Then
                m_Matched = False
                GoTo Leave
            End If

            m_PatternSearch = New Regex(Pattern)
            m_Match = m_PatternSearch.Matches(sID)

            ' Only exactly one occurrence counts as a match: with PatternDistanz, DLABC1234 gives
            ' one match and True, while DLABC1234_DLABC5678 gives two and False.
            If m_Match.Count = 1 Then
                m_Matched = True
            End If

        Catch ex As Exception
            ' An invalid pattern makes the Regex constructor throw; the message is shown and the
            ' result stays False.
            MessageBox.Show(ex.Message, "RegexPattern - IsNameMatchingVW_RefPlane")
        End Try

Leave:
        Return m_Matched

    End Function
#End Region

End Class
End Namespace
