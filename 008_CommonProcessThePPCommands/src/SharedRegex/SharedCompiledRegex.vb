Imports System.Text.RegularExpressions
Imports Common.ProcessThePPCommands.SharedPattern

Namespace SharedRegex
    ''' <summary>
    ''' The feature-ID patterns of RegexPattern, compiled once and shared.
    ''' </summary>
    Public Class SharedCompiledRegex
        ''' <summary>
        ''' Shared property initializers run once, when the class is first used. Each pattern is
        ''' therefore parsed and compiled a single time, and every caller shares that instance.
        ''' Compiled makes the first use slower and later matching faster, and a Regex may be used
        ''' from several threads at once.
        ''' </summary>
        Public Shared ReadOnly Property RegexVW As New Regex(RegexPattern.PatternVWMP, RegexOptions.Compiled)
        Public Shared ReadOnly Property RegexVWFeatureOderHilfspunkt As New Regex(RegexPattern.PatternVWFeatureIDMitHilfsPunkten, RegexOptions.Compiled)
        Public Shared ReadOnly Property RegexLanromexFeature As New Regex(RegexPattern.PatternLanromexFeature, RegexOptions.Compiled)
        Public Shared ReadOnly Property RegexDaimlerFeature As New Regex(RegexPattern.PatternDaimlerFeatureID, RegexOptions.Compiled)
        Public Shared ReadOnly Property RegexIXVIVANFeature As New Regex(RegexPattern.PatternIXVIVANFeature, RegexOptions.Compiled)
        Public Shared ReadOnly Property RegexTorlaRiaFeature As New Regex(RegexPattern.PatternTorlaRiaFeatureID, RegexOptions.Compiled)
    End Class
End Namespace
