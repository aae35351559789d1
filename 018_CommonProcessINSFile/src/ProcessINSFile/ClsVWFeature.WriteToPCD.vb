' Copies one measured feature's data into the toolkit-data store of a PCDLRN part-program command,
' so the command carries its IDs, coordinates, vectors, tolerances, comment texts and measuring
' options. Write_VWFeature gets the command and a data-point prefix sDP, which is put in front of
' most toolkit keys. It moves the program's insertion point behind the command and then writes
' each group of values. Most groups are written only when the matching IsChangeOn_* flag on the
' companion ClsCSVFeature is set, and that flag is cleared right after. A second call with no new
' changes therefore writes only the values that are always written.
Imports Common.ProcessIPDFile.ProcessIPDFile
Imports Common.SerializableCommentClasses
Imports Common.CommonEnumerations
Imports Common.Localization
Imports Common.PCDWrapper
Imports Common.ProcessThePPCommands
Imports Common.Math

Namespace ProcessINSFile
    Partial Public Class ClsVWFeature
        Inherits ClsVWFeatureBase
        Implements IVWFeature

#Region "Write"

        ''' <summary>
        ''' Asks every Object if it is not nothing an calls its toolkitdata item
        ''' </summary>
        Function Write_VWFeature(ByVal sDP As String, ByRef cmd As PCDLRN.Command, _
                                 Optional ByRef CSVFeature As ClsCSVFeature = Nothing) As Boolean


            ' Stays False unless the whole write runs through, so any exception caught below makes
            ' the function return False.
            Dim bReturn As Boolean = False
            Dim sT1, sT2, sT3 As String

            Try
                ' The parameter is ByRef, so a caller who passes a variable holding Nothing gets
                ' the newly created ClsCSVFeature back in that variable.
                If CSVFeature Is Nothing Then CSVFeature = New ClsCSVFeature

                ' The command is stored on the feature before anything else. Its parent Commands
                ' collection is used both to set the insertion point and, further down, to look up
                ' a relative-measure ID in the part program.
                Me.PCDCmd = cmd 'Zugehöriges PCD-Kommando zu diesem Feature

                Dim oCmds As PCDLRN.Commands = Me.PCDCmd.Parent

                'InsertionPointAfter the PCDCMD

                If TypeOf cmd Is ClsCommandWrapper Then
                    ' A wrapped command finds itself through its Uid and places the cursor behind
                    ' itself. A plain command is placed through the collection's
                    ' InsertionPointAfter instead. In both cases commands created afterwards land
                    ' right after this feature.
                    WPCDCmd = CType(cmd, ClsCommandWrapper)
                    WPCDCmd.Uid.FindCommandAndPositionCursorBehindIt()
                Else

                    oCmds.InsertionPointAfter(cmd)
                End If
                Dim Parent As ClsCSVFeatures = CSVFeature.Parent


                '2. CSVFeature verändert den PCDCMD
                '2.1 ID (String) (Eltern-ID)
                '2.2 Toleranz-Typ (String)
                '2.3 Upper-Tolerance (Double)
                '2.4 Lower-Tolerance (Double)
                'usw. siehe ArrayList items
                '---------------------------------------------------------------------------
                CSVFeature.SetIsChangeStatus()

                ' Avoidance moves are written only for a newly created feature whose prefix is
                ' empty or Nothing. The DEFAULT value goes first and is overwritten below only
                ' when the wrapped point allows auto moves. Because sDP is empty in this branch,
                ' the key "SafeDistance", which has no prefix, matches the other keys.
                If String.IsNullOrEmpty(sDP) AndAlso Me.WriteCase = ENUM_WRITECASE.NEW_CREATED_FEATURE Then
                    '08.09.09 WriteToolkitData weiterhin beibehalten, obgleich AnvoidanceMove zum Punkt 
                    'mitgespeichert wird, doch es gibt den Fall, wenn er in CNC-Treiber zum MP zugefügt wird,
                    '(eine Aufwertung des GOP's zum IPP's), wird hier als sDP ein "" (String.Empty) definiert
                    'weil der PP-Kopf ja keine Unterdatenpunkte hat, er selber stellt den Datenpunkt der AnvoidanceMove dar.
                    cmd.PutToolkitData(ENUM_AUTOMOVE.DEFAULT, sDP & "AvoidanceMove")
                    ' The check on WrappedPOPunkt short-circuits, so a missing wrapped point skips
                    ' all auto-move data and leaves the DEFAULT value in place.
                    If Not CSVFeature.WrappedPOPunkt Is Nothing AndAlso CSVFeature.WrappedPOPunkt.WFeature.IsAutoMovesCanBeWrittenToFeature Then
                        ' A distance of zero is treated as "not set" and no SafeDistance is
                        ' written.
                        If CSVFeature.AutoMoveDistance <> 0 Then
                            cmd.PutToolkitData(CSVFeature.AutoMoveDistance, "SafeDistance")
                        End If

                        ' Any AutoMoveType other than the four listed keeps the DEFAULT avoidance
                        ' move written above.
                        Select Case CSVFeature.AutoMoveType
                            Case ENUM_AUTOMOVE.SPECIAL
                                ' The hole/slot test is given "VW" joined to the MP value. A
                                ' SPECIAL move on a hole or slot is therefore stored as
                                ' INPUT_Z_MINUS rather than SPECIAL.
                                If VerifyIf.IsVWHoleOrSlot("VW" & CSVFeature.MP) Then
                                    cmd.PutToolkitData(CInt(ENUM_AUTOMOVE.INPUT_Z_MINUS), sDP & "AvoidanceMove")
                                Else
                                    cmd.PutToolkitData(CInt(ENUM_AUTOMOVE.SPECIAL), sDP & "AvoidanceMove")
                                End If
                                ' A nonzero second distance replaces the SafeDistance written a
                                ' few lines above, so it wins when both are set.
                                If CSVFeature.AutoMoveDistance2 <> 0 Then
                                    cmd.PutToolkitData(CSVFeature.AutoMoveDistance2, "SafeDistance")
                                End If
                            Case ENUM_AUTOMOVE.INPUT_Z_PLUS
                                cmd.PutToolkitData(CInt(ENUM_AUTOMOVE.INPUT_Z_PLUS), sDP & "AvoidanceMove")
                            Case ENUM_AUTOMOVE.INPUT_Z_MINUS
                                cmd.PutToolkitData(CInt(ENUM_AUTOMOVE.INPUT_Z_MINUS), sDP & "AvoidanceMove")
                            Case ENUM_AUTOMOVE.DEFAULT
                                cmd.PutToolkitData(CInt(ENUM_AUTOMOVE.DEFAULT), sDP & "AvoidanceMove")
                        End Select

                    End If
                End If

                '27.10.09 Beginn Thickness im Voraus, dass es später als Übergabeparameterwert Thickness
                'bei UpperLowerLimit benötigt wird.------------------------------------------------------------------------------------------------------
                If CSVFeature.IsChangeOn_Thick Then

                    ' The thickness comes from Me.CSVFeature, while the change flag is read from
                    ' and cleared on the parameter CSVFeature. The two can be different objects
                    ' when a caller passes its own instance.
                    cmd.PutToolkitData(Me.CSVFeature.Thick, "ActlThickness")
                    cmd.PutToolkitData(Me.ThicknessToggle, "ThicknessToggle")

                    CSVFeature.IsChangeOn_Thick = False

                End If

                'Ende Thickness 27.10.09----------------------------------------------------------------------------



                'Die Initialisierung von RelMeasure findet in der spezifischen Klasse, also der PP-Klasse statt
                If Me IsNot Nothing Then

                    '2.0.1 ---------------Vor allem--------------
                    '23.02.10 aus SMReading-Methode ScannerForMessStrategyData wird diese Methode weitergeführt
                    'und eine Drittpartei, die PP-Klasse wird gelesen und geschrieben. Das eigentliche Lesen
                    'was dieser Methode vorausgeht, wird gelesen in der Lesemethode zum Kommentar im Fall
                    'später handelt es sich um reine oder HLoch. In diesen Fällen werden die RelatifeMessfeatures
                    'unkenntlich gemacht
                    '03.03.10
                    'Vor allem FAAUS bei einem RelativeFeature (aktuell das SMerk-Feature) werden die TOleranzen
                    'mit 0 genullt. es handelt sich nicht um TF sondern laut VW um RF.
                    'Die Daten die als TF aus IPD-Datei kommen, stammen nur von IXVIVAN-Progs. Doch VW&IXVIVAN behandlen 
                    'es als RF, was in OPC zwar nicht greift, doch es sei hier erwähnt, dass nach OPC-Regelung
                    'RF AUSNAHME-RF kein Toleranz haben dürfen und es hier um eine kleine Lücke zugeht.
                    If Me.RMeas.ID IsNot Nothing Then
                        'Liefert nur eine TRANSLATIONFRAME RelativeMeasureFeauture-ID, falls vorhanden > für Preview in PP
                        Dim sRMEASIDFromPartProgram As String = CSVFeature.Get_RMEASIDFromPartProgram(oCmds)
                        ' The relative-measure keys are written only when the feature has an RMeas
                        ' ID and the part program returns a non-empty ID. The same ID then goes to
                        ' the general key and to its X, Y and Z variants.
                        If Not String.IsNullOrEmpty(sRMEASIDFromPartProgram) Then
                            cmd.PutToolkitData(1, sDP & "RMEASTYPE")
                            Dim dummy As Object = cmd.GetToolkitData("RMEASTYPE")
                            cmd.PutToolkitData(sRMEASIDFromPartProgram, sDP & "RELATIVEMEASUREFEATURE")
                            cmd.PutToolkitData(sRMEASIDFromPartProgram, sDP & "RELATIVEMEASUREFEATUREX")
                            cmd.PutToolkitData(sRMEASIDFromPartProgram, sDP & "RELATIVEMEASUREFEATUREY")
                            cmd.PutToolkitData(sRMEASIDFromPartProgram, sDP & "RELATIVEMEASUREFEATUREZ")
                        End If
                    End If

                    ' These three flags sort the feature by the two-character code at zero-based
                    ' positions 12 and 13 of Me.ID. For example, an ID with "CB" there sets
                    ' IsRMeasure, and a code not listed leaves all three False.
                    Dim IsRFeature As Boolean = False
                    Dim IsHoleSlotVW As Boolean = False
                    Dim IsRMeasure As Boolean = False

                    'Verifikation, ob Soll-Geom niht Relativ ist bei VW in IES, dann werden die Tolleranzen Nullen,s. 02.09.09
                    'weil es bei VW keine Relative-Features gibt, alles absolut-Features
                    Select Case Me.ID.Substring(12, 2)
                        ' Substring(12, 2) throws when Me.ID is shorter than 14 characters. The
                        ' Catch below then shows the message and the function returns False, with
                        ' the remaining change flags still set.
                        Case "AA", "AC", "BA", "BB", "BC", "BD", "BF", "BG", "BH", "BM", "BN", "BO", "BP", "BK"
                            IsRFeature = True
                        Case "CA", "CB", "CC", "CD" 'nur bei VW
                            IsRMeasure = True
                        Case "DA", "DB", "DC", "DE", "DF", "DG", "DH" 'nur bei VW
                            IsRMeasure = True
                        Case "EA", "EB", "EC", "EE", "EF", "EG", "EH"
                            IsRMeasure = True
                        Case "HA", "HB", "HC", "HD"
                            IsRMeasure = True
                        Case "IA", "IB", "IC", "IE", "IF", "IG", "IH"
                            IsRMeasure = True
                        Case "LA", "LB", "LC", "LD", "LE", "LF", "LG", "LH"
                            IsRMeasure = True
                        Case "VA", "VB", "VC", "ZZ" 'nur bei VW
                            IsHoleSlotVW = True
                    End Select

                    '09.08.10
                    Select Case ERule

                        Case "N"
                            If IsRFeature = True Then

                            End If

                        Case "O"
                            If IsRMeasure = True Then

                            End If
                        Case "L"
                            If IsHoleSlotVW = True Then

                            End If

                        Case "X"
                        Case "Y"
                        Case "Z"
                        Case "A"
                        Case "B"
                        Case "C"
                        Case "D"
                        Case "U"
                            If IsRFeature OrElse IsRMeasure OrElse IsHoleSlotVW = False Then

                            End If
                        Case "V"
                            If IsRFeature OrElse IsRMeasure OrElse IsHoleSlotVW = False Then

                            End If
                        Case "W"
                            If IsRFeature OrElse IsRMeasure OrElse IsHoleSlotVW = False Then

                            End If
                        Case "E"
                            If IsRFeature OrElse IsRMeasure OrElse IsHoleSlotVW = False Then

                            End If
                        Case "F"
                            If IsRFeature OrElse IsRMeasure OrElse IsHoleSlotVW = False Then

                            End If
                        Case "G"
                            If IsRFeature OrElse IsRMeasure OrElse IsHoleSlotVW = False Then

                            End If
                        Case "H"
                            If IsRFeature = True Then

                            ElseIf IsRMeasure = True Then

                            End If
                    End Select

                    ' The setting is read once. When it is on, the X, Y and Z dimension flags are
                    ' set True whatever the tolerance group says.
                    Dim bWriteXYZDimensionsUnconditioned As Boolean = CSVSettings.IsXYZOutputUnconditioned

                    ' The feature ID is written only when sDP is not Nothing, though an empty
                    ' prefix is accepted. With sDP Nothing the change flag stays set, so a later
                    ' call can still write the ID.
                    If CSVFeature.IsChangeOn_ID Then
                        If Not sDP Is Nothing Then 'nur das ERROR FÜHRT ZU 0.1 Hauptachsparallel
                            cmd.PutToolkitData(Me.ID, sDP & "FeatureID")
                            CSVFeature.IsChangeOn_ID = False
                        End If
                    End If


                    ' ERuleString, Skip and DimensionID are written on every call, changed or not.
                    cmd.PutToolkitData(Me.ERule, sDP & "ERuleString")

                    If bWriteXYZDimensionsUnconditioned = True Then
                        cmd.PutToolkitData(True, sDP & "IsDimensionX")
                        cmd.PutToolkitData(True, sDP & "IsDimensionY")
                        cmd.PutToolkitData(True, sDP & "IsDimensionZ")
                    End If

                    ' Each tolerance item can only switch a dimension flag to True, and only when
                    ' its OutputFlag is exactly "1". Nothing here resets a flag to False, so flags
                    ' set by the unconditioned setting or an earlier call remain.
                    If CSVFeature.TG IsNot Nothing Then
                        For Each Tol As CSV_TOL In CSVFeature.TG.TolItems
                            Select Case Tol.Type
                                Case "10"
                                    If String.Equals(Tol.OutputFlag, "1") Then cmd.PutToolkitData(True, sDP & "IsDimensionX")
                                Case "11"
                                    If String.Equals(Tol.OutputFlag, "1") Then cmd.PutToolkitData(True, sDP & "IsDimensionY")
                                Case "12"
                                    If String.Equals(Tol.OutputFlag, "1") Then cmd.PutToolkitData(True, sDP & "IsDimensionZ")
                                Case "13"
                                    If String.Equals(Tol.OutputFlag, "1") Then cmd.PutToolkitData(True, sDP & "IsDimensionL")
                                ' Type "4" switches on both the W and the D dimension. Type "2"
                                ' switches on RT, and types "10" to "13" map to X, Y, Z and L.
                                Case "4" 'Cut
                                    If String.Equals(Tol.OutputFlag, "1") Then
                                        cmd.PutToolkitData(True, sDP & "IsDimensionW")
                                        cmd.PutToolkitData(True, sDP & "IsDimensionD")
                                    End If
                                Case "2"
                                    If String.Equals(Tol.OutputFlag, "1") Then cmd.PutToolkitData(True, sDP & "IsDimensionRT")
                            End Select
                        Next
                    End If


                    cmd.PutToolkitData(Me.Skip, sDP & "Skip")
                    cmd.PutToolkitData(Me.DimensionID, sDP & "DimensionID")

                    '3.
                    If CSVFeature.IsChangeOn_X Then
                        ' Each axis writes the nominal and the measured center together, so one
                        ' change flag covers both keys.
                        cmd.PutToolkitData(Me.THEO.X, sDP & "TheoCenter.X")
                        cmd.PutToolkitData(Me.ACTL.X, sDP & "MeasCenter.X")
                        CSVFeature.IsChangeOn_X = False
                        Dim dummy As Object = cmd.GetToolkitData("PPP2TheoCenter.X")
                    End If
                    Dim dummy2 As Object = cmd.GetToolkitData("PPP2TheoCenter.X")

                    If CSVFeature.IsChangeOn_Y Then
                        cmd.PutToolkitData(Me.THEO.Y, sDP & "TheoCenter.Y")
                        cmd.PutToolkitData(Me.ACTL.Y, sDP & "MeasCenter.Y")
                        CSVFeature.IsChangeOn_Y = False
                    End If

                    If CSVFeature.IsChangeOn_Z Then
                        cmd.PutToolkitData(Me.THEO.Z, sDP & "TheoCenter.Z")
                        cmd.PutToolkitData(Me.ACTL.Z, sDP & "MeasCenter.Z")
                        CSVFeature.IsChangeOn_Z = False
                    End If

                    If CSVFeature.IsChangeOn_I Then
                        ' Each vector component writes the nominal vector, the measured vector and
                        ' the report vector from the same flag.
                        cmd.PutToolkitData(Me.THEO.I, sDP & "TheoVector.X")
                        cmd.PutToolkitData(Me.ACTL.I, sDP & "MeasVector.X")
                        cmd.PutToolkitData(Me.ReportVector.I, sDP & "TheoReportVector.X")
                        CSVFeature.IsChangeOn_I = False
                    End If

                    If CSVFeature.IsChangeOn_J Then
                        cmd.PutToolkitData(Me.THEO.J, sDP & "TheoVector.Y")
                        cmd.PutToolkitData(Me.ACTL.J, sDP & "MeasVector.Y")
                        cmd.PutToolkitData(Me.ReportVector.J, sDP & "TheoReportVector.Y")
                        CSVFeature.IsChangeOn_J = False
                    End If

                    If CSVFeature.IsChangeOn_K Then
                        cmd.PutToolkitData(Me.THEO.K, sDP & "TheoVector.Z")
                        cmd.PutToolkitData(Me.ACTL.K, sDP & "MeasVector.Z")
                        cmd.PutToolkitData(Me.ReportVector.K, sDP & "TheoReportVector.Z")
                        CSVFeature.IsChangeOn_K = False
                    End If

                    ' Missing comment texts become empty strings, so the toolkit never gets
                    ' Nothing for T1 to T3.
                    sT1 = If(Me.T1, String.Empty)
                    sT2 = If(Me.T2, String.Empty)
                    sT3 = If(Me.T3, String.Empty)

                    ' The "MP <name>" header is stripped from the comment texts only for commands
                    ' written in an RPS alignment. Elsewhere the texts are written unchanged.
                    Dim bIsAlignment As Boolean = VerifyIf.IsCommandWrittenInRPSAlignment(Me.wCommandToFindAlignment) 'Xml

                    ' For example, with CSVFeatureName "12" and T1 "MP 12 left", sT1 becomes "
                    ' left" with its leading space kept. Replace removes every occurrence of the
                    ' header, not only the leading one.
                    Dim sCommentHead As String = String.Format("MP {0}", CSVFeature.CSVFeatureName)
                    If bIsAlignment Then
                        If Not Me.T1 Is Nothing AndAlso Me.T1.StartsWith(sCommentHead) Then
                            sT1 = Me.T1.Replace(sCommentHead, "")
                        End If
                        If Not Me.T2 Is Nothing AndAlso Me.T2.StartsWith(sCommentHead) Then
                            sT2 = Me.T2.Replace(sCommentHead, "")
                        End If
                        If Not Me.T3 Is Nothing AndAlso Me.T3.StartsWith(sCommentHead) Then
                            sT3 = Me.T3.Replace(sCommentHead, "")
                        End If
                    End If
                    If CSVFeature.IsChangeOn_T1 Then
                        cmd.PutToolkitData(sT1, sDP & "T1")
                        CSVFeature.IsChangeOn_T1 = False
                    End If
                    If CSVFeature.IsChangeOn_T2 Then
                        cmd.PutToolkitData(sT2, sDP & "T2")
                        Dim dummy As Object = cmd.GetToolkitData(sDP & "T2")
                        CSVFeature.IsChangeOn_T2 = False
                    End If
                    If CSVFeature.IsChangeOn_T3 Then
                        If sT3 Is Nothing Then sT3 = String.Empty
                        cmd.PutToolkitData(sT3, sDP & "T3")
                        CSVFeature.IsChangeOn_T3 = False
                    End If

                    If CSVFeature.IsChangeOn_UpTolItem_1 Then
                        cmd.PutToolkitData(Me.DimAxis_X.UpTol, sDP & "plusTol_X")
                        CSVFeature.IsChangeOn_UpTolItem_1 = False
                    End If

                    If CSVFeature.IsChangeOn_UpTolItem_2 Then
                        cmd.PutToolkitData(Me.DimAxis_Y.UpTol, sDP & "plusTol_Y")
                        CSVFeature.IsChangeOn_UpTolItem_2 = False
                    End If

                    If CSVFeature.IsChangeOn_UpTolItem_3 Then
                        cmd.PutToolkitData(Me.DimAxis_Z.UpTol, sDP & "plusTol_Z")
                        CSVFeature.IsChangeOn_UpTolItem_3 = False
                    End If

                    ' Upper tolerance item 4 fills three keys: RT from DimAxis_RT, and both D and
                    ' W from DimAxis_D, so W always receives the same value as D.
                    If CSVFeature.IsChangeOn_UpTolItem_4 Then
                        cmd.PutToolkitData(Me.DimAxis_RT.UpTol, sDP & "plusTol_RT")
                        cmd.PutToolkitData(Me.DimAxis_D.UpTol, sDP & "plusTol_D")
                        cmd.PutToolkitData(Me.DimAxis_D.UpTol, sDP & "plusTol_W")
                        CSVFeature.IsChangeOn_UpTolItem_4 = False
                    End If


                    ' Item 5 is the length axis L and matches tolerance type "13" in the loop
                    ' above.
                    If CSVFeature.IsChangeOn_UpTolItem_5 Then
                        cmd.PutToolkitData(Me.DimAxis_L.UpTol, sDP & "plusTol_L")
                        CSVFeature.IsChangeOn_UpTolItem_5 = False
                    End If

                    If CSVFeature.IsChangeOn_LoTolItem_1 Then
                        cmd.PutToolkitData(Me.DimAxis_X.LoTol, sDP & "minusTol_X")
                        Dim dummy As String = CStr(cmd.GetToolkitData(sDP & "minusTol_X"))
                        CSVFeature.IsChangeOn_LoTolItem_1 = False
                    End If

                    If CSVFeature.IsChangeOn_LoTolItem_2 Then
                        cmd.PutToolkitData(Me.DimAxis_Y.LoTol, sDP & "minusTol_Y")
                        CSVFeature.IsChangeOn_LoTolItem_2 = False
                    End If

                    If CSVFeature.IsChangeOn_LoTolItem_3 Then
                        cmd.PutToolkitData(Me.DimAxis_Z.LoTol, sDP & "minusTol_Z")
                        CSVFeature.IsChangeOn_LoTolItem_3 = False
                    End If
                    ' Lower tolerance item 4 mirrors the upper one: RT from DimAxis_RT, and D and
                    ' W both from DimAxis_D.
                    If CSVFeature.IsChangeOn_LoTolItem_4 Then
                        cmd.PutToolkitData(Me.DimAxis_RT.LoTol, sDP & "minusTol_RT")
                        cmd.PutToolkitData(Me.DimAxis_D.LoTol, sDP & "minusTol_D")
                        cmd.PutToolkitData(Me.DimAxis_D.LoTol, sDP & "minusTol_W")
                        CSVFeature.IsChangeOn_LoTolItem_4 = False
                    End If


                    If CSVFeature.IsChangeOn_LoTolItem_5 Then
                        cmd.PutToolkitData(Me.DimAxis_L.LoTol, sDP & "minusTol_L")
                        CSVFeature.IsChangeOn_LoTolItem_5 = False
                    End If

                    ' A change on any one component writes all three, and all three flags are
                    ' cleared together. Both the nominal and the measured axis vector get
                    ' SlotVectorTheo, so the measured keys hold the nominal slot direction.
                    If CSVFeature.IsChangeOn_I1 OrElse CSVFeature.IsChangeOn_J1 OrElse CSVFeature.IsChangeOn_K1 Then
                        cmd.PutToolkitData(Me.SlotVectorTheo.I, sDP & "TheoAxisVector.X")
                        cmd.PutToolkitData(Me.SlotVectorTheo.J, sDP & "TheoAxisVector.Y")
                        cmd.PutToolkitData(Me.SlotVectorTheo.K, sDP & "TheoAxisVector.Z")
                        cmd.PutToolkitData(Me.SlotVectorTheo.I, sDP & "MeasAxisVector.X")
                        cmd.PutToolkitData(Me.SlotVectorTheo.J, sDP & "MeasAxisVector.Y")
                        cmd.PutToolkitData(Me.SlotVectorTheo.K, sDP & "MeasAxisVector.Z")
                        CSVFeature.IsChangeOn_I1 = False
                        CSVFeature.IsChangeOn_J1 = False
                        CSVFeature.IsChangeOn_K1 = False
                    End If

                    ' Same rule for the pin vector: any changed component writes all three
                    ' components of PlaneVector to both the nominal and the measured keys, then
                    ' clears all three flags.
                    If CSVFeature.IsChangeOn_I2 OrElse CSVFeature.IsChangeOn_J2 OrElse CSVFeature.IsChangeOn_K2 Then
                        cmd.PutToolkitData(Me.PlaneVector.I, sDP & "TheoPinVector.X")
                        cmd.PutToolkitData(Me.PlaneVector.J, sDP & "TheoPinVector.Y")
                        cmd.PutToolkitData(Me.PlaneVector.K, sDP & "TheoPinVector.Z")
                        cmd.PutToolkitData(Me.PlaneVector.I, sDP & "MeasPinVector.X")
                        cmd.PutToolkitData(Me.PlaneVector.J, sDP & "MeasPinVector.Y")
                        cmd.PutToolkitData(Me.PlaneVector.K, sDP & "MeasPinVector.Z")
                        CSVFeature.IsChangeOn_I2 = False
                        CSVFeature.IsChangeOn_J2 = False
                        CSVFeature.IsChangeOn_K2 = False
                    End If

                    ' Optical settings are written only when the feature is marked as written
                    ' ESF_OPTICAL. Their keys have no sDP prefix, so they apply to the command as
                    ' a whole.
                    If Not CSVFeature.IsWrittenAs Is Nothing AndAlso CSVFeature.IsWrittenAs.IsWrittenAS = ClsWriteMode.ENUM_WRITTEN_AS.ESF_OPTICAL Then
                        ' The measuring type is "3" when the strategy name found on the feature or
                        ' OPR is a hole or slot, and "2" otherwise.
                        If VerifyIf.IsVWHoleOrSlot(CSVFeature.GetMessStrategyNameFromCSVFeatureOrOPR()) Then
                            cmd.PutToolkitData("3", "MeasurementTypeOptTact") 'Lochmeß
                        Else
                            cmd.PutToolkitData("2", "MeasurementTypeOptTact") 'FormAllg
                        End If
                        ' The point cloud name starts from the settings' CopID. For the DEFAULT
                        ' operation with a wrapped point present, it is replaced by that point's
                        ' text for field type 3, index 0.
                        Dim sCopID As String = CSVFeature.CSVSettings.CopID
                        Dim eCase As ENUM_OPERATION = CSVFeature.Operation
                        Select Case eCase
                            Case ENUM_OPERATION.DEFAULT
                                If Not CSVFeature.WrappedPOPunkt Is Nothing Then
                                    sCopID = CSVFeature.WrappedPOPunkt.GetText(CType(3, PCDLRN.ENUM_FIELD_TYPES), 0)
                                End If
                        End Select
                        ' An empty or missing name leaves any PointCloudName already on the
                        ' command untouched.
                        If Not String.IsNullOrEmpty(sCopID) Then cmd.PutToolkitData(sCopID, "PointCloudName")
                    End If
                    ' Symmetrical is only ever written as True, so a command already marked
                    ' symmetrical stays marked when the feature is no longer symmetrical.
                    If Me.CSVFeature.IsSymmetrical Then
                        cmd.PutToolkitData(True, "Symmetrical")
                    End If

                    ' Reached only when every write above went through. Flags cleared before a
                    ' failure stay cleared, and those after it stay set.
                    bReturn = True
                End If

            Catch ex As Exception
                ' Errors are not passed to the caller. The user sees a message box, and the caller
                ' sees only the False return value.
                System.Windows.MessageBox.Show(ex.Message, "Write_VWFeature", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error)
            End Try
            Return bReturn
        End Function

#End Region
    End Class

End Namespace
