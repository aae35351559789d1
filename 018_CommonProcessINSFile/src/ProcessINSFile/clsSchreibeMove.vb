' Inserts a move-to-point command into a PCDLRN part program directly after a given command. Nach
' builds the command, optionally assigns an arm, fills in the X, Y and Z coordinates, and then
' moves the caller's insertion reference forward to the new command.
Imports PCDLRN
Imports Common.Math.FastMath.nVector

Namespace ProcessINSFile

    ''' <summary>
    ''' class with all functions to write a Move command to PCD
    ''' </summary>
    <Serializable()> Public Class ClsSchreibeMove
        Inherits ClsSchreibeBaseClass


#Region "SubsNew"

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal _CSVFeature As ClsCSVFeature)
            MyBase.New(_CSVFeature)
        End Sub

#End Region

#Region "Functions & Subs"

        ''' <summary>
        ''' Write a move command to go to a position
        ''' </summary>
        ''' <param name="CmdToInsertAt"></param>
        ''' <param name="_XYZ"></param>
        Public Function Nach(ByRef CmdToInsertAt As PCDLRN.Command, _XYZ As Common.Math.SOLLETIX.Point,
                             Optional _ArmAssignment As ENUM_ARMASSIGNMENT = ENUM_ARMASSIGNMENT.NOTDEFINED) As PCDWrapper.ClsCommandWrapper

            ' Stays Nothing when CmdToInsertAt is Nothing or any PCDLRN call throws, so callers
            ' can test the result instead of catching.
            Dim _Result As PCDWrapper.ClsCommandWrapper = Nothing

            Try

                If CmdToInsertAt Is Nothing Then
                    _Result = Nothing
                    Exit Try
                End If


                Dim _Cmds As PCDLRN.Commands = CmdToInsertAt.Parent
                _Cmds.InsertionPointAfter(CmdToInsertAt)
                Dim _cmd As PCDLRN.Command
                _cmd = _Cmds.Add(OBTYPE.OB_MOVETOPOINT, True)
                ' Arm assignment is only written when the caller passes a value, which leaves the
                ' command's default arm untouched for NOTDEFINED.
                If _ArmAssignment <> ENUM_ARMASSIGNMENT.NOTDEFINED Then
                    ArmZuweisen(_cmd, _ArmAssignment)
                End If
                _cmd.SetToggleString(1, ENUM_FIELD_TYPES.FLD_MOVE_PATH, 0)
                ' CStr formats with the current culture, so the decimal separator in the X, Y and
                ' Z fields follows the thread's culture settings.
                _cmd.PutText(CStr(_XYZ.X), ENUM_FIELD_TYPES.FLD_X, 0)
                _cmd.PutText(CStr(_XYZ.Y), ENUM_FIELD_TYPES.FLD_Y, 0)
                _cmd.PutText(CStr(_XYZ.Z), ENUM_FIELD_TYPES.FLD_Z, 0)
                _cmd.Marked = True
                _cmd.ReDraw()


                ' CmdToInsertAt is ByRef, so the caller's reference now points at the new move and
                ' a following write is placed after it.
                CmdToInsertAt = _cmd
                _Result = New PCDWrapper.ClsCommandWrapper(_cmd, Nothing)

            Catch ex As Exception
                Dim _Err As String = String.Format(Globalization.CultureInfo.CurrentCulture, "{0} - {1}", "ClsSchreibeMove", "Nach")
                System.Windows.MessageBox.Show(ex.Message, _Err, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Exclamation)
            End Try

            Return _Result
        End Function

        ''' <summary>
        ''' Marks and redraws cmd, points the caller's reference at it and sets the insertion point
        ''' after it, so the next Add lands behind this command.
        ''' </summary>
        Private Shared Sub FinalizeMoveCommand(ByVal cmds As PCDLRN.Commands, ByVal cmd As PCDLRN.Command, ByRef CmdToInsertAt As PCDLRN.Command)
            cmd.Marked = True
            cmd.ReDraw()
            CmdToInsertAt = cmd
            cmds.InsertionPointAfter(CmdToInsertAt)
        End Sub

#End Region

    End Class

End Namespace
