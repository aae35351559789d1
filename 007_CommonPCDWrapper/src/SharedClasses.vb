Namespace SharedClasses

    ''' <summary>The label of an alignment, handed on with the commands written under it.</summary>
    Public Class ClsAlignmentLabel
    End Class

    ''' <summary>
    ''' The label of a feature's group in the routine: prefix, feature name and kind, joined by
    ''' "_" (e.g. "BMWIPP_F1_GROUP"); an empty prefix is left out.
    ''' </summary>
    Public Class ClsFeatureLabel

        Public Sub New(_Prefix As String, _FeatureName As String, _Kind As String)
            Prefix = _Prefix
            FeatureName = _FeatureName
            Kind = _Kind
        End Sub

        Public ReadOnly Property Prefix As String
        Public ReadOnly Property FeatureName As String
        Public ReadOnly Property Kind As String

        Public ReadOnly Property Group_Definition As String
            Get
                Return String.Join("_", {Prefix, FeatureName, Kind}.Where(Function(s) Not String.IsNullOrEmpty(s)))
            End Get
        End Property

    End Class

    ''' <summary>Looks commands up in a routine.</summary>
    Public NotInheritable Class ClsGiveMe

        ''' <summary>
        ''' The vector point of the routine whose ID is _ID (case ignored), wrapped; Nothing when
        ''' there is none. The company does not change where the point is found.
        ''' </summary>
        Public Shared Function VectorPointCommandFromPP(_Cmds As PCDLRN.Commands, _ID As String, _Firma As Object) As ClsCommandWrapper
            Dim cmd As PCDLRN.Command = _Cmds.Item(_ID)
            If cmd Is Nothing OrElse cmd.Type <> PCDLRN.OBTYPE.OB_TYPE_VECTOR Then Return Nothing
            Return New ClsCommandWrapper(cmd)
        End Function

    End Class

End Namespace
