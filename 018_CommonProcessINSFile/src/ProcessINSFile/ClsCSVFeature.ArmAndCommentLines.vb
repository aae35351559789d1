' Inserts commands into a PCDLRN part program for one CSV feature: a block of comment lines, and a
' dimension block with one command per tolerance entry. Each insertion moves the Commands
' collection's insertion point after the last command added, so new commands follow the starting
' command in order. Every new command goes through Sub_AssignArm, which remembers the last arm in
' i_ActArm across calls so the part program's current arm is rewritten only when the assignment
' changes. Exceptions are caught and shown in a warning box, and the method then returns False.
Imports System.Runtime.CompilerServices
Imports System.ComponentModel
Imports System.Xml.Serialization
Imports Common.BasisKlassen
Imports Common.Math
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.SerializableCommentClasses
Imports Common.WpfCustomControlLib
Imports IppDMS.Klassen
Imports System.Xml.Serialization.XmlIgnoreAttribute
Imports Common.ProcessIPDFile
Imports System.Text.Json.Serialization


Namespace ProcessINSFile
    Partial Public Class ClsCSVFeature
        Implements ICloneable, INotifyPropertyChanged, ICSVFeature

#Region "Properties"


#End Region
#Region "Methods"


        ''' <summary>
        ''' For ARM1 and ARM2, the part program's CurrentArm is written only when the requested arm
        ''' differs from the one cached in i_ActArm. For example, two ARM2 commands in a row set
        ''' CurrentArm to 2 once. BOTHARMS updates the cache but never writes CurrentArm. Returns
        ''' True after the redraw and False if any call throws.
        ''' </summary>
        Public Function Sub_AssignArm(ByRef curCmd As PCDLRN.Command, ByVal ArmAssignment As ENUM_ARMASSIGNMENT,
                                   Optional isNominalDistCmd_l As Boolean = False) As Boolean
            Sub_AssignArm = False
            Try
                ' The command's parent is its Commands collection, and that collection's parent is
                ' the part program.
                Dim myPartProgram As PCDLRN.PartProgram = curCmd.Parent.Parent

                Dim isArmChanged = False

                ' The cache is updated before the Select, so the next call compares against this
                ' assignment.
                If i_ActArm <> ArmAssignment Then
                    i_ActArm = ArmAssignment
                    isArmChanged = True
                End If

                Select Case ArmAssignment
                    Case ENUM_ARMASSIGNMENT.ARM1
                        If isArmChanged Then myPartProgram.CurrentArm = 1
                        curCmd.SetMasterArm()
                    Case ENUM_ARMASSIGNMENT.ARM2
                        If isArmChanged Then myPartProgram.CurrentArm = 2
                        curCmd.SetSlaveArm()
                    Case ENUM_ARMASSIGNMENT.BOTHARMS
                        curCmd.SetBothArms()
                End Select

                curCmd.ReDraw()

                Sub_AssignArm = True
            Catch ex As Exception
                System.Windows.MessageBox.Show(ex.Message, "Sub_AssignArm", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try
        End Function


        ''' <summary>
        ''' Because cmd is ByRef, the caller's cmd points at the inserted comment command
        ''' afterwards, so later insertions can continue after it. When TXT is Nothing or empty,
        ''' nothing is inserted, cmd is unchanged and the result is still True.
        ''' </summary>
        Public Function Schreibe_KommentarzeilenFürCSVFeature(ByRef cmd As PCDLRN.Command) As Boolean
            Schreibe_KommentarzeilenFürCSVFeature = False
            Try

                Dim cmds As PCDLRN.Commands = cmd.Parent
                If Not IsNothing(TXT) AndAlso TXT.Items.Count <> 0 Then
                    cmds.InsertionPointAfter(cmd)
                    cmd = cmds.Add(CType(170, PCDLRN.OBTYPE), True)
                    ' The comment command uses the arm stored in Me.ArmAssignment, so that
                    ' property should be set before this runs.
                    Sub_AssignArm(cmd, Me.ArmAssignment)
                    cmd.SetToggleString(2, CType(190, PCDLRN.ENUM_FIELD_TYPES), 0)
                    Dim Comment As PCDLRN.Comment = cmd.CommentCommand
                    Dim Line As Integer = 0
                    For lineIndex As Integer = 0 To TXT.Items.Count - 1
                        Line += 1
                        ' A null or empty item is replaced with a single space inside TXT itself,
                        ' so every written line gets non-empty text and the list stays changed
                        ' after the call.
                        If String.IsNullOrEmpty(TXT.Items(lineIndex)) Then
                            TXT.Items(lineIndex) = " "
                        End If
                        Comment.SetLine(Line, TXT.Items(lineIndex))

                    Next
                    cmd.Marked = True
                    cmd.ReDraw()
                End If


                Schreibe_KommentarzeilenFürCSVFeature = True

            Catch ex As Exception
                System.Windows.MessageBox.Show(ex.Message, "ClsCSVFeature - Schreibe_KommentarzeilenFürCSVFeature()", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try
        End Function

        ''' <summary>
        ''' cmd is ByVal, so the caller's reference stays on the starting command, while the local
        ''' cmd moves forward with each insertion. Me.ArmAssignment is overwritten first so that
        ''' every inserted command uses the passed arm.
        ''' </summary>
        Public Function Schreibe_QualitätsKriteriumFürCSVFeature(cmd As PCDLRN.Command, CurArmAssignment As ENUM_ARMASSIGNMENT, sDimensionID As String) As Boolean
            Dim cmds As PCDLRN.Commands = cmd.Parent
            Schreibe_QualitätsKriteriumFürCSVFeature = False
            Try
                Me.ArmAssignment = CurArmAssignment

                ' Names with an underscore as the twelfth character get no dimension, and the
                ' method returns False here. The name needs at least 12 characters; a shorter name
                ' makes Substring throw, and the Catch reports that.
                If String.Equals(Me.CSVFeatureName.Substring(11, 1), "_") Then Exit Function
                ' When TG is Nothing or holds no tolerance items, nothing is inserted and the
                ' method returns True.
                If Not IsNothing(TG) AndAlso TG.TolItems.Count <> 0 Then
                    cmds.InsertionPointAfter(cmd)
                    cmd = cmds.Add(CType(1000, PCDLRN.OBTYPE), True)
                    Sub_AssignArm(cmd, ArmAssignment)
                    Dim Mass As PCDLRN.DimensionCmd = cmd.DimensionCommand
                    ' Prefix keeps only the non-digit characters of the ID the new dimension
                    ' starts with. For example, "LOC12" gives "LOC".
                    Dim Prefix As String = ""
                    For Each cc As Char In Mass.ID
                        If Not Char.IsDigit(cc) Then
                            Prefix &= cc
                        End If
                    Next

                    ' A passed ID is used as it stands. Otherwise the ID is built as Prefix, an
                    ' underscore, then the feature name.
                    If Not sDimensionID Is Nothing Then
                        Mass.ID = sDimensionID
                    Else

                        Dim CSVFeatureName2 As String
                        CSVFeatureName2 = Me.CSVFeatureName
                        ' A primary feature of an RPS alignment whose flag is set gets a trailing
                        ' underscore, for example "LOC_ABC_". The flag is then cleared, so only
                        ' the first dimension written after it was set gets the suffix.
                        If (Not Me.RPSAlignmentFeature Is Nothing) And (Not Me.IsNebenRPS) Then
                            If Me.RPSAlignmentFeature.IsDimensionInRPSAlignment Then
                                CSVFeatureName2 &= "_"
                                Me.RPSAlignmentFeature.IsDimensionInRPSAlignment = False
                            End If

                        End If
                        Mass.ID = Prefix & "_" & CSVFeatureName2

                    End If

                    Dim Egalname As String

                    Egalname = Me.CSVFeatureName
                    ' In the ESF case the feature reference goes into field 3 as the text
                    ' "Name.ITEM[Name]", written both as plain text and as an expression.
                    ' Otherwise Feat1 is set to the feature name.
                    If Me.IsWrittenAs.IsESF = True Then
                        Dim ribas As String
                        ribas = Me.CSVFeatureName & ".ITEM[" & Me.CSVFeatureName & "]"

                        cmd.PutText(ribas, CType(3, PCDLRN.ENUM_FIELD_TYPES), 0)
                        cmd.SetExpression(ribas, CType(3, PCDLRN.ENUM_FIELD_TYPES), 0)
                    Else
                        Mass.Feat1 = Me.CSVFeatureName
                    End If


                    cmd.Marked = True

                    ' The final ID is recorded on this object after the optional suffix has been
                    ' applied.
                    PCDDimensionID = Mass.ID
                    ' Each tolerance item adds at most one command right after the previous one,
                    ' so the commands appear in TolItems order.
                    For Each curTOL As CSV_TOL In TG.TolItems

                        Select Case curTOL.Type
                            Case "10"  'Fangmaß XYZ
                                ' Types 10, 11 and 12 are written when OutputFlag is "1" or when
                                ' the setting IsXYZOutputUnconditioned is on. Types 13, 4 and 2
                                ' always need the flag.
                                If curTOL.OutputFlag <> "1" AndAlso Not Me.Parent.CSVSettings.IsXYZOutputUnconditioned Then Continue For
                                cmds.InsertionPointAfter(cmd)
                                cmd = cmds.Add(CType(1002, PCDLRN.OBTYPE), True)

                                Sub_AssignArm(cmd, ArmAssignment)

                                Mass = cmd.DimensionCommand

                                ' For feature type 1106 the nominal is the absolute difference of
                                ' the two values. For example, X = 105.5 and I = 100 give 5.5, and
                                ' X = 95 also gives 5.
                                Select Case Me.PCDFeatureFeatureType
                                    Case CType(1106, PCDLRN.OBTYPE)
                                        'Untermerkmal Mittelpunkt bestimmen, Obermerkmal bleibt Lochkreis, also Abstand kleiner
                                        Mass.NOMINAL = System.Math.Abs(CDbl(X) - CDbl(I))
                                    Case Else
                                        Mass.NOMINAL = X
                                End Select

                                Mass.Plus = curTOL.Upper
                                ' The lower tolerance is negated into Minus. For example, Lower =
                                ' -0.2 gives Minus = 0.2.
                                Mass.Minus = -curTOL.Lower

                                cmd.ReDraw()
                            Case "11" '  Fangmaß XYZ
                                If curTOL.OutputFlag <> "1" AndAlso Not Me.Parent.CSVSettings.IsXYZOutputUnconditioned Then Continue For

                                cmds.InsertionPointAfter(cmd)
                                cmd = cmds.Add(CType(1003, PCDLRN.OBTYPE), True)

                                Sub_AssignArm(cmd, ArmAssignment)
                                Mass = cmd.DimensionCommand
                                Select Case Me.PCDFeatureFeatureType
                                    Case CType(1106, PCDLRN.OBTYPE)
                                        'Untermerkmal Mittelpunkt bestimmen, Obermerkmal bleibt Lochkreis, also Abstand kleiner
                                        Mass.NOMINAL = System.Math.Abs(CDbl(Y) - CDbl(J))
                                    Case Else
                                        Mass.NOMINAL = Y
                                End Select

                                Mass.Plus = curTOL.Upper
                                Mass.Minus = -curTOL.Lower

                                cmd.ReDraw()
                            Case "12" '  Fangmaß XYZ
                                If curTOL.OutputFlag <> "1" AndAlso Not Me.Parent.CSVSettings.IsXYZOutputUnconditioned Then Continue For

                                cmds.InsertionPointAfter(cmd)
                                cmd = cmds.Add(CType(1004, PCDLRN.OBTYPE), True)

                                Sub_AssignArm(cmd, ArmAssignment)
                                Mass = cmd.DimensionCommand
                                Select Case Me.PCDFeatureFeatureType
                                    Case CType(1106, PCDLRN.OBTYPE)
                                        'Untermerkmal Mittelpunkt bestimmen, Obermerkmal bleibt Lochkreis, also Abstand kleiner
                                        Mass.NOMINAL = System.Math.Abs(CDbl(Z) - CDbl(K))
                                    Case Else
                                        Mass.NOMINAL = Z
                                End Select

                                Mass.Plus = curTOL.Upper
                                Mass.Minus = -curTOL.Lower

                                cmd.ReDraw()

                            Case "13" '  Wert eines Zusatzmerkmals  
                                If curTOL.OutputFlag <> "1" Then Continue For

                                cmds.InsertionPointAfter(cmd)
                                cmd = cmds.Add(CType(1005, PCDLRN.OBTYPE), True)


                                Sub_AssignArm(cmd, ArmAssignment)
                                Mass = cmd.DimensionCommand
                                ' The nominal comes from Var1 for every feature type.
                                Mass.NOMINAL = Var1
                                Mass.Plus = curTOL.Upper
                                Mass.Minus = -curTOL.Lower

                                cmd.ReDraw()

                            Case "4" ':  Qualitätkriterien 
                                If curTOL.OutputFlag <> "1" Then Continue For

                                cmds.InsertionPointAfter(cmd)

                                Select Case Me.PCDFeatureFeatureType
                                    ' For these five feature types, type 4 inserts a 1005 command
                                    ' with Var1 as nominal. All other types insert a 1012 command
                                    ' with Var2.
                                    Case CType(648, PCDLRN.OBTYPE), CType(654, PCDLRN.OBTYPE), CType(656, PCDLRN.OBTYPE), CType(657, PCDLRN.OBTYPE), CType(1106, PCDLRN.OBTYPE)
                                        cmd = cmds.Add(CType(1005, PCDLRN.OBTYPE), True)
                                        Sub_AssignArm(cmd, ArmAssignment)
                                        Mass = cmd.DimensionCommand
                                        Mass.NOMINAL = Var1
                                    Case Else
                                        cmd = cmds.Add(CType(1012, PCDLRN.OBTYPE), True)
                                        Sub_AssignArm(cmd, ArmAssignment)
                                        Mass = cmd.DimensionCommand
                                        Mass.NOMINAL = Var2
                                End Select

                                Mass = cmd.DimensionCommand
                                Mass.Plus = curTOL.Upper
                                Mass.Minus = -curTOL.Lower

                                cmd.ReDraw()

                            Case "2"  '  Winkel zwischen Begrenzungselementen
                                If curTOL.OutputFlag <> "1" Then Continue For
                                cmds.InsertionPointAfter(cmd)
                                ' Only the plus and minus tolerances are assigned for this type;
                                ' no nominal is set.
                                cmd = cmds.Add(CType(1014, PCDLRN.OBTYPE), True)


                                Sub_AssignArm(cmd, ArmAssignment)

                                Mass = cmd.DimensionCommand
                                Mass.Plus = curTOL.Upper
                                Mass.Minus = -curTOL.Lower

                                cmd.ReDraw()
                            Case Else
                                ' An unknown type only shows a message and inserts nothing, and
                                ' the loop continues with the next item.
                                System.Windows.MessageBox.Show("Schreibe_QualitätsKriteriumFürCSVFeature curTOL.Type: " & curTOL.Type)
                        End Select

                    Next

                    ' This 1001 command and the 1000 command inserted above bracket the
                    ' per-tolerance commands. It is added even when every tolerance item was
                    ' skipped.
                    cmds.InsertionPointAfter(cmd)
                    cmd = cmds.Add(CType(1001, PCDLRN.OBTYPE), True)

                    Sub_AssignArm(cmd, ArmAssignment)
                End If

                Schreibe_QualitätsKriteriumFürCSVFeature = True
            Catch ex As Exception
                System.Windows.MessageBox.Show(ex.Message, "Schreibe_ZugehörendesQualitätskriteriumFürCSVFeature", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try
        End Function


#End Region

    End Class

End Namespace
