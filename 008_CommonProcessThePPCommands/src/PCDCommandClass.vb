Namespace ProcessThePPCommands
    ''' <summary>
    ''' The routine commands that make up one command of a VW feature (a feature, an alignment, a
    ''' move, a dimension, a comment ...), in routine order.
    ''' </summary>
    Public Class PCDCommandClass
        Inherits ObjectModel.Collection(Of PCDLRN.Command)

        Public Enum ENUM_VWCMD_TYPE
            NONE
            ePCDALIGN
            ePCDCOMMENT
            DIMENSIONING_ACTIVITY
        End Enum

        Protected _CommandType As ENUM_VWCMD_TYPE

        Public Property CommandType As ENUM_VWCMD_TYPE
            Get
                Return _CommandType
            End Get
            Set(value As ENUM_VWCMD_TYPE)
                _CommandType = value
            End Set
        End Property

        ''' <summary>
        ''' How the commands are shown, e.g. the type of the first one.
        ''' </summary>
        Public Property ToStringForCommand As String

        ''' <summary>
        ''' The first command with this ID, Nothing if there is none.
        ''' </summary>
        Public Function FindByFeatureID(sID As String) As PCDLRN.Command
            Return Me.FirstOrDefault(Function(c) String.Equals(c.ID, sID))
        End Function
    End Class

    ''' <summary>
    ''' The commands of one VW feature, split into its feature, alignment and move commands, with
    ''' the comments and labels that belong to it.
    ''' </summary>
    Public Class PCDCommandsClass
        Inherits List(Of PCDCommandClass)

        Public Property ListOfFidesLines As New List(Of String)
        Public Property FidesComment As PCDLRN.Command
        Public Property IXVIVANIppFeatureLabel As PCDLRN.Command
        Public Property ListOfIXVIVANIppFeatureComments As New List(Of PCDLRN.Command)
        Public Property IXVIVANIppFeatureComment As PCDLRN.Command
    End Class
End Namespace
