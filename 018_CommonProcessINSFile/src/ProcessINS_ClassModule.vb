' Wraps PCDLRN Command objects so that they can be collected and found by ID. GroupCommand pairs a
' start command with an end command, and LabelCommand holds a single command. Each collection
' searches its items in order and returns the first whose command ID equals the given text
' exactly. Any exception during a search, such as an item whose command is Nothing, ends the
' search with a warning and a result of Nothing, even if a later item would have matched.
Imports System.Runtime.CompilerServices
Imports System.Xml.Serialization
Imports System.Windows
Imports PCDLRN
Imports Common.PCDWrapper


Public Class GroupCommand

    Protected _GroupStart As Command
    Protected _GroupEnd As Command

    Public Property GroupStart As Command
        Get
            Return _GroupStart
        End Get
        Set(value As Command)
            _GroupStart = value
        End Set
    End Property
    Public Property GroupEnd As Command
        Get
            Return _GroupEnd
        End Get
        Set(value As Command)
            _GroupEnd = value
        End Set
    End Property

End Class

Public Class GroupCommands : Inherits ObjectModel.Collection(Of GroupCommand)


    ''' <summary>
    ''' Only GroupStart is compared; GroupEnd plays no part in the lookup.
    ''' </summary>
    Public Function FindByID(sID As String) As GroupCommand
        Dim oRet As GroupCommand = Nothing

        Try

            For Each aCommand In Me


                ' String.Equals compares ordinally and with case, so "a1" does not find a group
                ' whose start ID is "A1".
                If String.Equals(aCommand.GroupStart.ID, sID) Then
                    oRet = aCommand
                    Exit For
                End If
            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message, "GroupCommands - FindByID()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return oRet

    End Function


End Class

Public Class LabelCommand

    Protected _LabelCommand As Command

    Public Property LabelCommand As Command
        Get
            Return _LabelCommand
        End Get
        Set(value As Command)
            _LabelCommand = value
        End Set
    End Property

End Class

Public Class LabelCommands : Inherits ObjectModel.Collection(Of LabelCommand)

    ''' <summary>
    ''' Same first-match search as GroupCommands.FindByID, applied to each item's LabelCommand.
    ''' </summary>
    Public Function FindByID(sID As String) As LabelCommand
        Dim oRet As LabelCommand = Nothing

        Try
            For Each aCommand In Me
                If String.Equals(aCommand.LabelCommand.ID, sID) Then
                    oRet = aCommand
                    Exit For
                End If
            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message, "LabelCommands - FindByID()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return oRet

    End Function

End Class
