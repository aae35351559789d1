Imports System
Imports System.Windows
Imports Common.BasisKlassen.BasisKlassen
Imports Common.ProcessThePPCommands.ProcessThePPCommands
Imports Common.ProcessThePPCommands.ProcessThePPCommands.PCDCommandClass
Imports Common.ProcessThePPCommands
Imports Common.ProcessThePPCommands.ProcessThePPCommandClasses
Imports Common.ProcessThePPCommands.SharedPattern

Namespace ProcessINSFile


    <Serializable()> _
    Public Class ChangeManager_CommentCmdClass
        Inherits PCDCommandClass

        Implements IEquatable(Of ChangeManager_CommentCmdClass)
        Implements IChangeManagerCommand
#Region "Members"

        ''' <summary>
        ''' Marked NonSerialized, so a serialized copy carries no reference to the feature; after
        ''' deserialization this is Nothing until the CM_VWFeatureInPCD setter assigns it.
        ''' </summary>
        <NonSerialized()> _
        Protected _CM_VWFeatureInPCD As ChangeManager_VWFeatureInPCD


        ''' <summary>
        ''' Also excluded from serialization and hidden from the debugger view; every comment reader
        ''' below goes through PCDCmd.CommentCommand, so this must be set before any of them is
        ''' used.
        ''' </summary>
        <NonSerialized()> _
        <DebuggerBrowsable(DebuggerBrowsableState.Never)> _
        Protected _PCDCmd As PCDLRN.Command


#End Region 'Members

#Region "Constructors"
        ''' <summary>
        ''' Leaves both fields Nothing and adds no list entry; callers must assign PCDCmd before
        ''' reading or writing comment lines.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' The comment command is both the single list entry and PCDCmd.
        ''' </summary>
        Public Sub New(ByVal cmdComment As PCDLRN.Command, ByRef _ChangeManager_VWFeatureInPCD As ChangeManager_VWFeatureInPCD)

            ' Errors are shown in a warning box rather than thrown, so construction always
            ' completes, possibly with later fields still unset.
            Try
                _CM_VWFeatureInPCD = _ChangeManager_VWFeatureInPCD
                _CommandType = ENUM_VWCMD_TYPE.ePCDCOMMENT

                ' Add comes from the base class; together with the next assignment the same
                ' command object is both the list entry and PCDCmd.
                Me.Add(cmdComment)

                _PCDCmd = cmdComment


            Catch ex As Exception
                MessageBox.Show(ex.Message, "ChangeManager_CommentCmdClass  - Sub New()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub
#End Region 'Constructors

#Region "Properties"
        ''' <summary>
        ''' Exposed through IChangeManagerCommand so code holding only the interface can reach the
        ''' owning feature.
        ''' </summary>
        Public Property CM_VWFeatureInPCD() As ChangeManager_VWFeatureInPCD Implements IChangeManagerCommand.CM_VWFeatureInPCD
            Get
                Return _CM_VWFeatureInPCD
            End Get
            Set(ByVal value As ChangeManager_VWFeatureInPCD)
                _CM_VWFeatureInPCD = value
            End Set
        End Property

        Public Property PCDCmd() As PCDLRN.Command
            Get
                Return _PCDCmd
            End Get
            Set(ByVal value As PCDLRN.Command)
                _PCDCmd = value
            End Set
        End Property

        Public ReadOnly Property CSVInputLine() As String
            Get
                Dim sCSVInputLine As String = String.Empty
                Dim Comments As PCDLRN.Comment = PCDCmd.CommentCommand


                ' At most ten comment lines are inspected, so ten OPR lines in a row give an empty
                ' result.
                For CommentLine As Integer = 1 To 10
                    Dim sAsciiString As String = Comments.GetLine(CommentLine)
                    If sAsciiString.Contains(SharedStrings.CSVFidesLineIndicator) Then
                        ' Substring(6) drops a fixed prefix, so the indicator and the space that
                        ' UpdateFidesComment writes after it must together fill the first six
                        ' characters.
                        sCSVInputLine = sAsciiString.Substring(6, sAsciiString.Length - 6).Trim()

                        If sCSVInputLine.Contains("OPR") Then
                            sCSVInputLine = String.Empty
                            Continue For
                        End If

                    End If
                    ' Reached on the first line that is not an OPR line, so the loop never looks
                    ' past it.
                    Return sCSVInputLine
                Next

                Return String.Empty
            End Get
        End Property

        ''' <summary>
        ''' Unlike CSVInputLine, this keeps every indicator line, OPR lines included, in comment
        ''' order, and passes over lines without the indicator instead of stopping.
        ''' </summary>
        Public ReadOnly Property CSVInputLines() As List(Of String)
            Get
                Dim sCSVInputLines As List(Of String) = New List(Of String)
                Dim Comments As PCDLRN.Comment = PCDCmd.CommentCommand


                For CommentLine As Integer = 1 To 10
                    Dim sAsciiString As String = Comments.GetLine(CommentLine)
                    ' An empty or Nothing line ends the list, so lines after a gap are not read.
                    If String.IsNullOrEmpty(sAsciiString) Then
                        Exit For
                    End If
                    If sAsciiString.Contains(SharedStrings.CSVFidesLineIndicator) Then

                        sCSVInputLines.Add(sAsciiString.Substring(6, sAsciiString.Length - 6).Trim())

                    End If

                Next

                Return sCSVInputLines
            End Get
        End Property

        Public ReadOnly Property OPRInputLine() As String
            Get
                Dim sOPRInputLine As String = String.Empty
                Dim Comments As PCDLRN.Comment = PCDCmd.CommentCommand

                'Wenn keine Operation dann keine Kommentarzeilen
                Dim CommentLine As Integer = 1

                Dim sAsciiString As String = Comments.GetLine(CommentLine)
                If sAsciiString.Contains(SharedStrings.CSVFidesLineIndicator) Then

                    If sAsciiString.Contains("OPR") Then
                        sOPRInputLine = sAsciiString.Substring(6, sAsciiString.Length - 6).Trim()

                    End If

                End If

                Return sOPRInputLine
            End Get
        End Property

        Public Function UpdateFidesComment(ByVal _CSVInputLines As List(Of String)) As Boolean

            ' Stays True unless SetLine throws; lines written before a failure remain written.
            UpdateFidesComment = True

            Try
                Dim Comments As PCDLRN.Comment = PCDCmd.CommentCommand


                Dim iLine As Integer = 0
                ' An empty list writes nothing and still returns True.
                For Each CSVInputLine As String In _CSVInputLines
                    iLine += 1

                    Comments.SetLine(iLine, SharedStrings.CSVFidesLineIndicator & " " & CSVInputLine)

                Next


            Catch ex As Exception
                MessageBox.Show(ex.Message, "ChangeManager_CommentCmdClass  - UpdateFidesComment()", MessageBoxButton.OK, MessageBoxImage.Warning)
                UpdateFidesComment = False
            End Try
        End Function

        ''' <summary>
        ''' Collects the leading run of feature-comment lines, at most 100, and stops at the first
        ''' line that does not start with the indicator. After an error the lines read so far are
        ''' returned.
        ''' </summary>
        Public Function GetFeatureComments() As List(Of String)
            Dim sFeatureComments As List(Of String) = New List(Of String)

            Try

                Dim Comments As PCDLRN.Comment = PCDCmd.CommentCommand

                For iLine As Integer = 1 To 100

                    Dim sCommentLine As String = Comments.GetLine(iLine)

                    ' Uses StartsWith, not Contains as in the CSV readers, so the indicator must
                    ' open the line.
                    If sCommentLine.StartsWith(SharedStrings.IXVIVANIppFeatureCommentIndicator) Then ''$-1 ... $-3$
                        sFeatureComments.Add(sCommentLine)
                    Else
                        Exit For
                    End If


                Next

                Return sFeatureComments

            Catch ex As Exception
                MessageBox.Show(ex.Message, "ChangeManager_CommentCmdClass  - UpdateFidesComment()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return sFeatureComments
        End Function

#End Region 'Properties

#Region "Methods"

        ''' <summary>
        ''' Filters out Nothing and other types before delegating to the typed overload. After an
        ''' error the function returns its default value, False.
        ''' </summary>
        Public Overrides Function Equals(ByVal obj As Object) As Boolean

            Try
                If obj Is Nothing Then
                    Return False
                End If

                Dim objnew As ChangeManager_CommentCmdClass = TryCast(obj, ChangeManager_CommentCmdClass)
                If objnew Is Nothing Then
                    Return False
                Else
                    ' Resolves to the IEquatable overload rather than Object.Equals, because
                    ' objnew is statically typed as this class.
                    Return Equals(objnew)
                End If
            Catch ex As Exception
                MessageBox.Show(ex.Message, "ChangeManager_CommentCmdClass - Equals()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

        End Function

        ''' <summary>
        ''' Equality is by the ID of the wrapped comment command. A Nothing PCDCmd on either side
        ''' throws; the error is shown and the result is False.
        ''' </summary>
        Public Overloads Function Equals(ByVal other As ChangeManager_CommentCmdClass) As Boolean Implements IEquatable(Of ChangeManager_CommentCmdClass).Equals

            Try
                If other Is Nothing Then
                    Return False
                End If

                ' Two wrappers around the same PCD command compare equal even if their feature
                ' references differ.
                Return PCDCmd.ID.Equals(other.PCDCmd.ID)
            Catch ex As Exception
                MessageBox.Show(ex.Message, "ChangeManager_CommentCmdClass - Equals()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

        End Function

#End Region 'Methods

    End Class


End Namespace
