' Two helpers for a PCDLRN part program. VerifyAlignment decides whether an alignment-start
' command is a nominal shift alignment by looking for "WKS" in two text fields of the command.
' PositionCursor moves the program's insertion point before new commands are written. It chooses
' the cursor, the end of the program or a labelled command according to the CSV settings, with
' separate settings for features and for dimensions. It returns the command that is current after
' the move.
Imports System.Diagnostics.CodeAnalysis
Imports Common.PCDWrapper
Imports Common.CommonEnumerations
Imports PCDLRN
Imports System.Windows


Namespace ProcessINSFile

  Public Class VerifyAlignment

#Region "Private Constants"

    'Class and Sub names:
    Private Const ConstClassName As String = "VerifyAlignment"

#End Region

#Region "Constructors"

    Public Sub New()

    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' A Nothing command counts as not a shift alignment. It matches when the first text equals
    ''' "WKS" or the second contains it, both compared ordinally and case-sensitively. Any exception
    ''' also gives False, after a message box.
    ''' </summary>
    Public Shared Function IsNominalShiftAlignment(cmdStartAlgn As Command) As Boolean

      Dim bIsShiftAlignment As Boolean
      If cmdStartAlgn Is Nothing Then
        bIsShiftAlignment = False
      Else

        Try
          Dim sAlignMode As String = cmdStartAlgn.GetText(CType(3, ENUM_FIELD_TYPES), 1)

          Dim sCommandText As String = cmdStartAlgn.GetText(CType(3, ENUM_FIELD_TYPES), 2)
          ' OrElse skips the second test when the mode already matches. If the second text is
          ' Nothing and the mode does not match, Contains throws and the Catch returns False.
          If String.Equals(sAlignMode, "WKS", StringComparison.Ordinal) OrElse
            sCommandText.Contains("WKS", StringComparison.Ordinal) Then
            bIsShiftAlignment = True
          Else
            bIsShiftAlignment = False
          End If


        Catch ex As Exception
          MessageBox.Show(ex.Message, String.Format("{0} - {1}", ConstClassName, "IsNominalShiftAlignment"),
                          MessageBoxButton.OK, MessageBoxImage.Warning)
          bIsShiftAlignment = False
        End Try

      End If

      Return bIsShiftAlignment

    End Function

#End Region

  End Class

  Public Class PositionCursor

#Region "Enumerations"

    Public Enum ENUM_FOR As Integer
      FEATURE = 0
      DIMENSION = 1
    End Enum

#End Region

#Region "Constructors"

    Public Sub New()

    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' cmds is passed ByRef, but only its insertion point is changed. ForCommandType chooses
    ''' whether the feature settings or the dimension settings apply.
    ''' </summary>
    Public Shared Function BasedOnSettings(ByRef cmds As Commands, CSVSettings As oCSVSettings, ForCommandType As PositionCursor.ENUM_FOR) As Command

      Dim cmdRetVal As Command = Nothing
      Dim cmdCurrent As Command
      Dim cmdLast As Command
      Dim cmdInsertAt As Command
      Dim eInsertAtMode As oCSVSettings.ENUM_INSERTATMODE

      Try
        cmdCurrent = cmds.CurrentCommand
        cmdLast = cmds.LastCommand
        cmdInsertAt = Nothing

        Select Case ForCommandType
          Case ENUM_FOR.FEATURE

            Select Case CSVSettings.Firma
              Case CType(6, ENUM_COMPANIES)
                eInsertAtMode = CSVSettings.InsertAtMode
              Case CType(1, ENUM_COMPANIES), CType(4, ENUM_COMPANIES), CType(5, ENUM_COMPANIES)
                eInsertAtMode = CSVSettings.InsertAtMode
              Case CType(0, ENUM_COMPANIES), CType(2, ENUM_COMPANIES), CType(3, ENUM_COMPANIES)
                eInsertAtMode = CSVSettings.InsertAtMode
              Case Else
                eInsertAtMode = CSVSettings.InsertAtMode
            End Select

            ' The label is looked up before the mode is known, so the lookup runs even when the
            ' mode is not ID.
            cmdInsertAt = cmds.Item(CSVSettings.InsertAtLabel)

          Case ENUM_FOR.DIMENSION
            eInsertAtMode = CSVSettings.DimensionWriteAtMode
            cmdInsertAt = cmds.Item(CSVSettings.DimensionsInsertAtLabel)
        End Select

        ' A mode outside these three cases leaves the insertion point where it was.
        Select Case eInsertAtMode
          Case oCSVSettings.ENUM_INSERTATMODE.CURSOR
            cmds.InsertionPointAfter(cmdCurrent)
          Case oCSVSettings.ENUM_INSERTATMODE.END_OF_PARTPROGRAM
            cmds.InsertionPointAfter(cmdLast)
          Case oCSVSettings.ENUM_INSERTATMODE.ID
            If cmdInsertAt IsNot Nothing Then
              ' Prev steps this command object back by one, so inserting after it places new
              ' commands just before the labelled command.
              cmdInsertAt.Prev()
              cmds.InsertionPointAfter(cmdInsertAt)
            Else
              ' Falls back to the end of the program when no command has the configured label.
              cmds.InsertionPointAfter(cmdLast)
            End If
        End Select

        ' Returns the command that is current after the move. If an exception occurred, Nothing is
        ' returned instead.
        cmdRetVal = cmds.CurrentCommand

      Catch ex As Exception
        MessageBox.Show(ex.Message, "PositionCursor - BasedOnSettings()",
                        MessageBoxButton.OK, MessageBoxImage.Warning)
      End Try

      Return cmdRetVal

    End Function

#End Region

  End Class

End Namespace
