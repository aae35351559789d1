Option Strict On
Option Explicit On
Option Infer Off

Imports PCDLRN
Imports Common.Math.FastMath.nVector

Namespace ProcessINSFile

    ''' <summary>
    '''   Class to write a group around cmds
    ''' </summary>
    <Serializable()> Public Class ClsSchreibeGruppe
        Inherits ClsSchreibeBaseClass


        Private Const CONST_GROUPSTART_LABEL As String = "TMP_GROUPSTART"
        Private Const CONST_GROUPEND_LABEL As String = "TMP_GROUPEND"


#Region "Subs New"
        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal _CSVFeature As ClsCSVFeature)
            MyBase.New(_CSVFeature)
        End Sub

#End Region

#Region "PROPERTIES"

        ''' <summary>
        ''' These are shared, so every call overwrites them for all instances. They hold only the
        ''' most recent group's start and end commands.
        ''' </summary>
        Public Shared Property wStartGroup As PCDWrapper.ClsCommandWrapper

        Public Shared Property wEndGroup As PCDWrapper.ClsCommandWrapper


#End Region ' PROPERTIES

#Region " functions & subs"

        ''' <summary>
        ''' insert a group around the commands
        ''' GROUP/CUSTOM, Istwert_von_Solllochdurchmesser;TAS,20.2; CAD,20.0
        ''' ==> the commands will be grouped
        ''' ENDGP/
        ''' </summary>
        ''' <param name="CmdToInsertAt"></param>
        ''' <param name="_GroupID"></param>
        ''' <returns></returns>
        Public Shared Function SchreibeGruppe(ByRef CmdToInsertAt As PCDLRN.Command, ByVal _GroupID As String) As Boolean
            Dim _ResultofOp As Boolean = False
            Try
                ' A null CmdToInsertAt inserts nothing and shows no message.
                If CmdToInsertAt Is Nothing Then
                    _ResultofOp = False
                    Exit Try
                End If

                Dim _Cmds As PCDLRN.Commands = CmdToInsertAt.Parent
                Dim _cmd As PCDLRN.Command = CmdToInsertAt
                ' The start group is inserted directly behind CmdToInsertAt.
                _Cmds.InsertionPointAfter(_cmd)
                Dim sCommand As String

                ' Insert the group name here
                sCommand = _GroupID
                ' The end group is added right after the start group, so the group is empty when
                ' this returns. Both new commands are marked, and the group text is the given ID.
                _cmd = _Cmds.Add(OBTYPE.OB_STARTGROUP, True)
                _cmd.PutText(sCommand, ENUM_FIELD_TYPES.FLD_CUSTOM_TEXT, 0)
                _cmd.ID = sCommand
                _cmd.Marked = True
                wStartGroup = New PCDWrapper.ClsCommandWrapper(_cmd, Nothing)

                ' insert a command (EndGroup) after the last command of the group
                _cmd = _Cmds.Add(OBTYPE.OB_ENDGROUP, True)
                _cmd.Marked = True
                _cmd.ReDraw()
                wEndGroup = New PCDWrapper.ClsCommandWrapper(_cmd, Nothing)

                ' prepare the command for next entry insert.  do this by finding the command
                ' that was just entered and then redrawing it so that it is not selected
                ' anymore - this positions the cursor behind this last inserted command
                ' so the new commands will be inserted behind the current command
                wStartGroup.Uid.FindCommandAndPositionCursorBehindIt().ReDraw()

                ' continue behind the end of the group
                CmdToInsertAt = wEndGroup.Uid.FindCommandAndPositionCursorBehindIt()
                _ResultofOp = True

            Catch ex As Exception
                Dim _Err As String = String.Format(Globalization.CultureInfo.CurrentCulture, "{0} - {1}", "ClsSchreibeStruktur", "SchreibeGruppe")
                System.Windows.MessageBox.Show(ex.Message, _Err, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Exclamation)
            End Try

            Return _ResultofOp
        End Function

#End Region ' functions & subs


    End Class

End Namespace
