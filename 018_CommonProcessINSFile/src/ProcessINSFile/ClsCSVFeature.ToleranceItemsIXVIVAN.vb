' Builds a feature's list of tolerance entries (CSV_TOL) in TG from values held in
' ImportDictionary, checks how many axis numbers suit the feature's check direction, and finds or
' creates the tolerance entry for a single axis. ProcessTOLItemIXVIVAN first decides from the
' feature type which of nine tolerance slots may apply. It then reads each slot's upper and lower
' bounds through Get_ValueFromDictionaryIfKeyExist and adds an entry only when at least one bound
' is present. Process_AxisLanromex works on that TG afterwards: it reuses or creates the entry for
' an axis, keeps X, Y and Z at the front, and hands out K-fields and level attributes by advancing
' two ByRef counters that the caller carries from one axis call to the next. Every method catches
' its own exceptions, shows them in a warning message box and returns its default result.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Xml.Serialization
Imports Common.BasisKlassen._ClsBasisKlassen
Imports Common.CommonEnumerations
Imports Common.Helper
Imports Common.Localization
Imports Common.ProcessINSFile.ProcessThePPCommands._ClsExtensionMethodProcessThePPCommands
Imports Common.ProcessIPDFile._ClsExtensionMethodProcessIPDFile
Imports Common.PCDWrapper._ClsPCDWrapper.ClsPCDWrapper
Imports Common.SerializableCommentClasses
Imports Common.WpfCustomControlLib
Imports IPPDMService
Imports Common.Localization.ClsLocalTranslationService

Namespace ProcessINSFile

    Partial Public Class ClsCSVFeature
        Implements ICloneable
        Implements INotifyPropertyChanged
        Implements ICSVFeature

        ''' <summary>
        ''' Returns True once all nine slots have been evaluated and False if any exception occurs;
        ''' TG is rebuilt from scratch on each call and stays Nothing when no slot produces an
        ''' entry.
        ''' </summary>
        Public Function ProcessTOLItemIXVIVAN() As Boolean
            Dim bResult As Boolean = False

            Try
                ' One flag per tolerance slot, all starting False; the feature type switches some
                ' of them on, and each is switched off again later when its upper and lower bounds
                ' are both missing.
                Dim bIsTolDefined1_IsERuleDimension As Boolean = False
                Dim bIsTolDefined2_IsERuleDimension As Boolean = False
                Dim bIsTolDefined3_IsERuleDimension As Boolean = False
                Dim bIsTolDefined4_IsERuleDimension As Boolean = False
                Dim bIsTolDefined5_IsERuleDimension As Boolean = False
                Dim bIsTolDefined6_IsERuleDimension As Boolean = False
                Dim bIsTolDefined7_IsERuleDimension As Boolean = False
                Dim bIsTolDefined8_IsERuleDimension As Boolean = False
                Dim bIsTolDefined9_IsERuleDimension As Boolean = False

                ' Clearing TG drops any entries from an earlier run, so this method is the first
                ' one to fill the list and later axis processing builds on its result.
                TG = Nothing
                Dim sUpper As String
                Dim sLower As String

                ' Selects the slots that may apply: the four cleaning, groove, slot and area types
                ' get slots 1-4; MeaspointPP and ProfileLinePN get 1, 2, 3, 5, 8 and 9; the two
                ' contour types get 1, 2, 3, 6 and 7; any other type, ProfileSurfacePN included,
                ' gets none and so adds no entries.
                Select Case Me.PCDFeatureFeatureType
                    Case enumFeatureType.CleaningPN, enumFeatureType.FillingGroovePN, enumFeatureType.CuttingThroughSlotPN, enumFeatureType.FDauschAreaPN
                        bIsTolDefined1_IsERuleDimension = True
                        bIsTolDefined2_IsERuleDimension = True
                        bIsTolDefined3_IsERuleDimension = True
                        bIsTolDefined4_IsERuleDimension = True
                    Case enumFeatureType.MeaspointPP, enumFeatureType.ProfileLinePN
                        bIsTolDefined1_IsERuleDimension = True
                        bIsTolDefined2_IsERuleDimension = True
                        bIsTolDefined3_IsERuleDimension = True
                        bIsTolDefined5_IsERuleDimension = True
                        bIsTolDefined8_IsERuleDimension = True
                        bIsTolDefined9_IsERuleDimension = True
                    Case enumFeatureType.OuterContourPN, enumFeatureType.InnerContourPN
                        bIsTolDefined1_IsERuleDimension = True
                        bIsTolDefined2_IsERuleDimension = True
                        bIsTolDefined3_IsERuleDimension = True
                        bIsTolDefined6_IsERuleDimension = True
                        bIsTolDefined7_IsERuleDimension = True
                End Select

                ' Slot 1 (X) reads TolCharacteristic2 for ProfileLinePN, TolCharacteristic1 for
                ' ProfileSurfacePN and the TolAxisPosX pair for every other type.
                Select Case Me.PCDFeatureFeatureType
                    Case Is = enumFeatureType.ProfileSurfacePN
                        sUpper = Get_ValueFromDictionaryIfKeyExist("TolCharacteristic1.UpperToleranceValue")
                        sLower = Get_ValueFromDictionaryIfKeyExist("TolCharacteristic1.LowerToleranceValue")
                    Case Is = enumFeatureType.ProfileLinePN
                        sUpper = Get_ValueFromDictionaryIfKeyExist("TolCharacteristic2.UpperToleranceValue")
                        sLower = Get_ValueFromDictionaryIfKeyExist("TolCharacteristic2.LowerToleranceValue")
                    Case Else
                        sUpper = Get_ValueFromDictionaryIfKeyExist("TolAxisPosX.UpperToleranceValue")
                        sLower = Get_ValueFromDictionaryIfKeyExist("TolAxisPosX.LowerToleranceValue")
                End Select

                ' A slot counts as defined when either bound is present; for example upper "0.1"
                ' with no lower key still produces an entry. An empty string is treated the same
                ' as a missing key.
                If String.IsNullOrEmpty(sUpper) AndAlso String.IsNullOrEmpty(sLower) Then bIsTolDefined1_IsERuleDimension = False
                If bIsTolDefined1_IsERuleDimension = True Then
                    ' The output flag is only ever set to True here, never reset, so a True left
                    ' from an earlier call stays in place even when the slot is now empty.
                    Me.OutputFlags.Is_TolItem_1_ERuleDimension = True
                    'Toleranz nur output, wenn in der CAD eingetragen wurde
                    Dim oTol As New CSV_TOL
                    ' Type "10" pairs with axis letter X and takes the feature's X coordinate as
                    ' its nominal value.
                    oTol.Type = "10"
                    oTol.Upper = ConvertToFormattedString(sUpper, 6)
                    oTol.Lower = ConvertToFormattedString(sLower, 6)
                    oTol.AxisLetter = "X"
                    oTol.Nominal = X
                    ' TG is created lazily on the first entry, so TolItems follows slot order: X,
                    ' Y and Z first, then the remaining slots.
                    If TG Is Nothing Then TG = New CSV_TG
                    TG.TolItems.Add(oTol)

                End If

                ' Slot 2 (Y) reads TolCharacteristic3 for ProfileLinePN and the TolAxisPosY pair
                ' for every other type.
                Select Case Me.PCDFeatureFeatureType
                    Case Is = enumFeatureType.ProfileLinePN
                        sUpper = Get_ValueFromDictionaryIfKeyExist("TolCharacteristic3.UpperToleranceValue")
                        sLower = Get_ValueFromDictionaryIfKeyExist("TolCharacteristic3.LowerToleranceValue")
                    Case Else
                        sUpper = Get_ValueFromDictionaryIfKeyExist("TolAxisPosY.UpperToleranceValue")
                        sLower = Get_ValueFromDictionaryIfKeyExist("TolAxisPosY.LowerToleranceValue")
                End Select
                If String.IsNullOrEmpty(sUpper) AndAlso String.IsNullOrEmpty(sLower) Then bIsTolDefined2_IsERuleDimension = False
                If bIsTolDefined2_IsERuleDimension = True Then
                    Me.OutputFlags.Is_TolItem_2_ERuleDimension = True
                    'Toleranz nur output, wenn in der CAD eingetragen wurde
                    Dim oTol As New CSV_TOL
                    ' Type "11" pairs with axis letter Y and the feature's Y coordinate.
                    oTol.Type = "11"
                    oTol.Upper = ConvertToFormattedString(sUpper, 6)
                    oTol.Lower = ConvertToFormattedString(sLower, 6)
                    oTol.AxisLetter = "Y"
                    oTol.Nominal = Y
                    If TG Is Nothing Then TG = New CSV_TG
                    TG.TolItems.Add(oTol)
                End If

                ' Slot 3 (Z) reads TolCharacteristic4 for ProfileLinePN and the TolAxisPosZ pair
                ' for every other type.
                Select Case Me.PCDFeatureFeatureType
                    Case Is = enumFeatureType.ProfileLinePN
                        sUpper = Get_ValueFromDictionaryIfKeyExist("TolCharacteristic4.UpperToleranceValue")
                        sLower = Get_ValueFromDictionaryIfKeyExist("TolCharacteristic4.LowerToleranceValue")
                    Case Else
                        sUpper = Get_ValueFromDictionaryIfKeyExist("TolAxisPosZ.UpperToleranceValue")
                        sLower = Get_ValueFromDictionaryIfKeyExist("TolAxisPosZ.LowerToleranceValue")
                End Select
                If String.IsNullOrEmpty(sUpper) AndAlso String.IsNullOrEmpty(sLower) Then bIsTolDefined3_IsERuleDimension = False
                If bIsTolDefined3_IsERuleDimension = True Then
                    Me.OutputFlags.Is_TolItem_3_ERuleDimension = True
                    'Toleranz nur output, wenn in der CAD eingetragen wurde
                    Dim oTol As New CSV_TOL
                    ' Type "12" pairs with axis letter Z and the feature's Z coordinate.
                    oTol.Type = "12"
                    oTol.Upper = ConvertToFormattedString(sUpper, 6)
                    oTol.Lower = ConvertToFormattedString(sLower, 6)
                    oTol.AxisLetter = "Z"
                    oTol.Nominal = Z
                    If TG Is Nothing Then TG = New CSV_TG
                    TG.TolItems.Add(oTol)
                End If

                ' Slot 4 reads TolCharacteristic1 for every type, but only the cleaning, groove,
                ' slot and area types enable it.
                sUpper = Get_ValueFromDictionaryIfKeyExist("TolCharacteristic1.UpperToleranceValue")
                sLower = Get_ValueFromDictionaryIfKeyExist("TolCharacteristic1.LowerToleranceValue")
                If String.IsNullOrEmpty(sUpper) AndAlso String.IsNullOrEmpty(sLower) Then bIsTolDefined4_IsERuleDimension = False

                If bIsTolDefined4_IsERuleDimension = True Then
                    Me.OutputFlags.Is_TolItem_4_ERuleDimension = True
                    'Toleranz nur output, wenn in der CAD eingetragen wurde
                    Dim oTol As New CSV_TOL
                    ' Type "3" with axis letter RT is the same type code that Process_AxisLanromex
                    ' falls back to for type "1" and looks for under the RT rule.
                    oTol.Type = "3"
                    oTol.Upper = ConvertToFormattedString(sUpper, 6)
                    oTol.Lower = ConvertToFormattedString(sLower, 6)
                    oTol.AxisLetter = "RT"
                    ' RT entries always carry nominal 0, the same as in Process_AxisLanromex.
                    oTol.Nominal = 0 'should always be written as 0
                    If TG Is Nothing Then TG = New CSV_TG
                    TG.TolItems.Add(oTol)
                End If

                ' Slot 5 is enabled only for MeaspointPP and ProfileLinePN and reads the
                ' TolCharacteristic1 bounds in both branches.
                Select Case Me.PCDFeatureFeatureType
                    Case Is = enumFeatureType.ProfileLinePN
                        sUpper = Get_ValueFromDictionaryIfKeyExist("TolCharacteristic1.UpperToleranceValue")
                        sLower = Get_ValueFromDictionaryIfKeyExist("TolCharacteristic1.LowerToleranceValue")
                    Case Else
                        sUpper = Get_ValueFromDictionaryIfKeyExist("TolCharacteristic1.UpperToleranceValue")
                        sLower = Get_ValueFromDictionaryIfKeyExist("TolCharacteristic1.LowerToleranceValue")
                End Select
                If String.IsNullOrEmpty(sUpper) AndAlso String.IsNullOrEmpty(sLower) Then bIsTolDefined5_IsERuleDimension = False
                If bIsTolDefined5_IsERuleDimension = True Then
                    Me.OutputFlags.Is_TolItem_4_ERuleDimension = True
                    'Toleranz nur output, wenn in der CAD eingetragen wurde
                    Dim oTol As New CSV_TOL
                    With oTol
                        .Type = "4"
                        .Upper = ConvertToFormattedString(sUpper, 6)
                        .Lower = ConvertToFormattedString(sLower, 6)
                        ' ProfileLinePN labels this entry "3D" and MeaspointPP labels it "D"; both
                        ' use type "4" with Var1 as the nominal value.
                        Select Case Me.PCDFeatureFeatureType
                            Case Is = enumFeatureType.ProfileLinePN
                                .AxisLetter = "3D"
                            Case Else
                                .AxisLetter = "D"
                        End Select
                        .Nominal = Var1
                    End With
                    If TG Is Nothing Then TG = New CSV_TG
                    TG.TolItems.Add(oTol)
                End If

                ' Slot 6 is enabled only for the two contour types; it records the
                ' TolCharacteristic1 bounds as a type "3" entry with axis letter D and nominal
                ' Var1.
                sUpper = Get_ValueFromDictionaryIfKeyExist("TolCharacteristic1.UpperToleranceValue")
                sLower = Get_ValueFromDictionaryIfKeyExist("TolCharacteristic1.LowerToleranceValue")
                If String.IsNullOrEmpty(sUpper) AndAlso String.IsNullOrEmpty(sLower) Then bIsTolDefined6_IsERuleDimension = False
                If bIsTolDefined6_IsERuleDimension = True Then
                    Me.OutputFlags.Is_TolItem_4_ERuleDimension = True
                    'Toleranz nur output, wenn in der CAD eingetragen wurde
                    Dim oTol As New CSV_TOL
                    With oTol
                        .Upper = ConvertToFormattedString(sUpper, 6)
                        .Lower = ConvertToFormattedString(sLower, 6)
                        .Type = "3"
                        .AxisLetter = "D"
                        .Nominal = Var1
                    End With
                    If TG Is Nothing Then TG = New CSV_TG
                    TG.TolItems.Add(oTol)

                End If

                ' Slot 7, also for the contour types only, takes the TolCharacteristic2 bounds as
                ' a type "13" entry with axis letter L and nominal Var2.
                sUpper = Get_ValueFromDictionaryIfKeyExist("TolCharacteristic2.UpperToleranceValue")
                sLower = Get_ValueFromDictionaryIfKeyExist("TolCharacteristic2.LowerToleranceValue")
                If String.IsNullOrEmpty(sUpper) AndAlso String.IsNullOrEmpty(sLower) Then bIsTolDefined7_IsERuleDimension = False
                If bIsTolDefined7_IsERuleDimension = True Then
                    Me.OutputFlags.Is_TolItem_5_ERuleDimension = True
                    'Toleranz nur output, wenn in der CAD eingetragen wurde
                    Dim oTol As New CSV_TOL
                    With oTol
                        .Type = "13"
                        .Upper = ConvertToFormattedString(sUpper, 6)
                        .Lower = ConvertToFormattedString(sLower, 6)
                        .AxisLetter = "L"
                        .Nominal = Var2
                    End With
                    If TG Is Nothing Then TG = New CSV_TG
                    TG.TolItems.Add(oTol)
                End If

                ' Slots 8 and 9 apply to MeaspointPP and ProfileLinePN and carry no nominal value,
                ' which is written as an empty string.
                sUpper = Get_ValueFromDictionaryIfKeyExist("TolCharacteristic5.UpperToleranceValue")
                sLower = Get_ValueFromDictionaryIfKeyExist("TolCharacteristic5.LowerToleranceValue")

                If String.IsNullOrEmpty(sUpper) AndAlso String.IsNullOrEmpty(sLower) Then bIsTolDefined8_IsERuleDimension = False
                If bIsTolDefined8_IsERuleDimension = True Then
                    Me.OutputFlags.Is_TolItem_5_ERuleDimension = True
                    'Toleranz nur output, wenn in der CAD eingetragen wurde
                    Dim oTol As New CSV_TOL
                    With oTol
                        .Type = "dA"
                        .Upper = ConvertToFormattedString(sUpper, 6)
                        .Lower = ConvertToFormattedString(sLower, 6)
                        .AxisLetter = "DA"
                        .Nominal = String.Empty
                    End With
                    If TG Is Nothing Then TG = New CSV_TG
                    TG.TolItems.Add(oTol)
                End If

                ' Slot 9 mirrors slot 8 but reads TolCharacteristic6 and writes type "dB" with
                ' axis letter DB.
                sUpper = Get_ValueFromDictionaryIfKeyExist("TolCharacteristic6.UpperToleranceValue")
                sLower = Get_ValueFromDictionaryIfKeyExist("TolCharacteristic6.LowerToleranceValue")
                If String.IsNullOrEmpty(sUpper) AndAlso String.IsNullOrEmpty(sLower) Then bIsTolDefined9_IsERuleDimension = False
                If bIsTolDefined9_IsERuleDimension = True Then
                    Me.OutputFlags.Is_TolItem_6_ERuleDimension = True
                    'Toleranz nur output, wenn in der CAD eingetragen wurde
                    Dim oTol As New CSV_TOL
                    With oTol
                        .Type = "dB"
                        .Upper = ConvertToFormattedString(sUpper, 6)
                        .Lower = ConvertToFormattedString(sLower, 6)
                        .AxisLetter = "DB"
                        .Nominal = String.Empty
                    End With
                    If TG Is Nothing Then TG = New CSV_TG
                    TG.TolItems.Add(oTol)
                End If

                ' This line is reached only when every slot ran without an exception; entries
                ' added before a failure stay in TG even though the method returns False.
                bResult = True
            Catch ex As Exception
                ' The caption includes the feature name, so a failure can be traced to the feature
                ' that caused it.
                MessageBox.Show(ex.Message, "ClsCSVFeature - ProcessTOLItemIXVIVAN() - " & Me.CSVFeatureName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return bResult
        End Function

        ''' <summary>
        ''' Returns the stored string, or Nothing when ImportDictionary is Nothing or does not
        ''' contain the key; callers cannot tell these two cases apart and only test the result with
        ''' String.IsNullOrEmpty.
        ''' </summary>
        Public Function Get_ValueFromDictionaryIfKeyExist(ByVal sKey As String) As String
            Dim strResult As String = Nothing

            Try
                Dim strValue As String = Nothing
                If Me.ImportDictionary IsNot Nothing Then
                    ' TryGetValue avoids the exception that a plain indexer would raise for an
                    ' absent key, so a missing characteristic is normal and not an error.
                    If Me.ImportDictionary.TryGetValue(sKey, strValue) = True Then strResult = strValue
                End If
            Catch ex As Exception
                MessageBox.Show(ex.Message, "ClsCSVFeature - Get_ValueFromDictionaryIfKeyExist()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return strResult
        End Function

        '''<summary><paramref name="sArr"/>enthält die Zahlen zu bestimmtem Buchstabe. Daraus wird befühlt, welche Zahlen zu welchem Buchstaben sein sollen.</summary>
        Public Function Find_MismatchWithAxisNumber(sArr As String()) As Boolean
            ' Defaults to False, so the branches that list an expected direction leave the result
            ' as "no mismatch".
            Dim bErrorFind As Boolean

            Dim bResult As Boolean = False
            Try
                ' The array length is compared with the allowed check directions: 3 numbers need
                ' "A"; 2 need "P", "F" or "S"; 1 needs one of X, Y, Z, V, D, W, L or N; 0 is never
                ' a mismatch; more than 3 is always one. For example, 2 numbers with direction "X"
                ' return True.
                Select Case sArr.Length
                    Case Is = 3
                        'Hier ist Richtung L, Richtung W bleibt noch offen.
                        Select Case Me.DirectionOfCheck
                            ' An empty Case matches and does nothing, and VB Select never falls
                            ' through to the next Case, so the flag stays False.
                            Case "A"
                            Case Else
                                'W wird nicht geprüft
                                bErrorFind = True
                        End Select
                    Case Is = 2
                        ' For two numbers, only the directions P, F and S are accepted; any other
                        ' direction is reported as a mismatch.
                        Select Case Me.DirectionOfCheck
                            Case "P"
                            Case "F"
                            Case "S"
                            Case Else
                                'LV wird nicht geprüft
                                bErrorFind = True
                        End Select
                    Case Is = 1
                        ' For one number, each listed single-letter direction is accepted and
                        ' anything else is a mismatch.
                        Select Case Me.DirectionOfCheck
                            Case "X"
                            Case "Y"
                            Case "Z"
                            Case "V"
                            Case "D"
                            Case "W"
                            Case "L"
                            Case "N"
                            Case Else
                                bErrorFind = True
                        End Select
                    Case 0  'Hier ist nichts passiert, bei PK-059
                    Case Else
                        bErrorFind = True
                End Select
                ' True means a mismatch was found. If sArr is Nothing, reading its Length throws,
                ' the message box appears and the method returns False.
                bResult = bErrorFind
            Catch ex As Exception
                MessageBox.Show(ex.Message, "ClsCSVFeature - Find_MismatchWithAxisNumber()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return bResult
        End Function

        ''' <summary>
        ''' Returns True when an existing entry of the requested type was reused and False when one
        ''' had to be created with the default tolerance, when TG is Nothing, or when an exception
        ''' occurs. Both ByRef indexes advance only when an attribute is actually assigned.
        ''' </summary>
        Private Function Process_AxisLanromex(ByVal sType As String, ByVal sAxisLetter As String, ByRef indexAxisKFeld As Integer, ByRef indexAxisLevel As Integer) As Boolean
            Dim bResult As Boolean = False

            Try
                If Me.TG IsNot Nothing Then
                    Dim oTargetTol As CSV_TOL = Nothing
                    Select Case sAxisLetter
                        Case Is = "X", "Y", "Z"
                            ' Under the new RT rule, the X, Y and Z axes always target the first
                            ' item of TolItems instead of looking the entry up by type.
                            If Me.IsNewRTRuleForPointLabelActive = True Then
                                oTargetTol = Me.TG.TolItems(0)
                            End If
                    End Select

                    If oTargetTol Is Nothing Then
                        ' Looks the entry up by type code; a missing type "1" falls back to an
                        ' existing type "3" entry, as the comment below explains.
                        oTargetTol = Me.TG.TolItems.FindByType(sType)
                        Select Case sType
                            Case Is = "1"
                                If oTargetTol Is Nothing Then
                                    'WennTyp 1 nicht vorhanden ist und gebraucht wird, es kann vorkommen, bei CUSTOM weil die Daten vom ReferenceTool vorbereitet und CAD nicht vorhanden ist. z.B. für Kapselung.
                                    oTargetTol = Me.TG.TolItems.FindByType("3")
                                End If
                        End Select
                    End If

                    ' A newly created entry gets a symmetric default band: with DimensionTolerance
                    ' 0.05, Upper becomes "0.050" and Lower "-0.050", formatted with the current
                    ' culture. The IsFromDefault flags mark both values as not coming from the CAD
                    ' data.
                    If oTargetTol Is Nothing Then
                        'Wenn noch nicht vorhanden ist.
                        oTargetTol = New CSV_TOL
                        oTargetTol.Type = sType
                        With oTargetTol
                            .Upper = Me.CSVSettings.DimensionTolerance.ToString("F3")
                            .Lower = (-Me.CSVSettings.DimensionTolerance).ToString("F3")
                            .IsUpperFromDefaultTolerance = True
                            .IsLowerFromDefaultTolerance = True
                        End With
                        ' The new entry is placed by axis to keep the order X, Y, Z at the front.
                        ' For example, with items [X, RT] and a new Y entry, Count 2 is greater
                        ' than 1, so it is inserted at index 1, giving [X, Y, RT]; when the list
                        ' is shorter, the entry is appended.
                        If Me.TG.TolItems.Count = 0 Then
                            Me.TG.TolItems.Add(oTargetTol)
                        Else
                            Select Case sAxisLetter
                                Case Is = "X"
                                    If Me.TG.TolItems.Count > 0 Then
                                        Me.TG.TolItems.Insert(0, oTargetTol)
                                    Else
                                        Me.TG.TolItems.Add(oTargetTol)
                                    End If
                                Case Is = "Y"
                                    If Me.TG.TolItems.Count > 1 Then
                                        Me.TG.TolItems.Insert(1, oTargetTol)
                                    Else
                                        Me.TG.TolItems.Add(oTargetTol)
                                    End If
                                Case Is = "Z"
                                    If Me.TG.TolItems.Count > 2 Then
                                        Me.TG.TolItems.Insert(2, oTargetTol)
                                    Else
                                        Me.TG.TolItems.Add(oTargetTol)
                                    End If
                                Case Else
                                    Me.TG.TolItems.Add(oTargetTol)
                            End Select
                        End If
                        ' False tells the caller that this axis had no tolerance of its own and
                        ' now carries the default tolerance.
                        bResult = False
                    Else
                        bResult = True
                    End If

                    ' The nominal value is refreshed from the feature's coordinates for X, Y and Z
                    ' and forced to 0 for RT; any other axis letter keeps the nominal value it
                    ' already had.
                    Select Case sAxisLetter
                        Case Is = "X"
                            oTargetTol.Nominal = Me.X
                        Case Is = "Y"
                            oTargetTol.Nominal = Me.Y
                        Case Is = "Z"
                            oTargetTol.Nominal = Me.Z
                        Case Is = "RT"
                            oTargetTol.Nominal = 0  'should always be written as 0
                    End Select
                    ' The target's type code becomes its only possible axis value, its axis letter
                    ' is overwritten with the requested one, and the entry is marked for output.
                    oTargetTol.PossibleAxisLetters = {sType}
                    oTargetTol.AxisLetter = sAxisLetter
                    oTargetTol.OutputFlag = "1"

                    Dim oKField As ClsKFieldsPerAxis

                    ' The K-field and the tolerance are linked in both directions. The counter
                    ' moves on only when an item existed at that index; for example, with two
                    ' K-fields and an index of 2, nothing is assigned and the index stays at 2 for
                    ' the next axis.
                    If Me.LanromexIDAttributes IsNot Nothing Then
                        If Me.LanromexIDAttributes.KFieldsPerFeature.Count > indexAxisKFeld Then
                            oKField = Me.LanromexIDAttributes.KFieldsPerFeature.Item(indexAxisKFeld)
                            oTargetTol.LanromexKFields = oKField
                            oKField.Tol = oTargetTol
                            indexAxisKFeld += 1
                        End If

                        ' Level attributes are handed out the same way, using their own counter,
                        ' and are skipped when the array is Nothing or already used up.
                        If Me.LanromexIDAttributes.AxisLevelAttributesPerFeature IsNot Nothing AndAlso Me.LanromexIDAttributes.AxisLevelAttributesPerFeature.Length > indexAxisLevel Then
                            oTargetTol.LanromexLevelAttribute = Me.LanromexIDAttributes.AxisLevelAttributesPerFeature(indexAxisLevel)
                            indexAxisLevel += 1
                        End If
                    End If

                    ' Under the new RT rule, processing an X, Y or Z axis also guarantees a type
                    ' "3" RT entry and the three coordinate entries.
                    Select Case sAxisLetter
                        Case Is = "X", "Y", "Z"
                            If Me.IsNewRTRuleForPointLabelActive = True Then
                                Dim oToleTypeRT As CSV_TOL = Me.TG.TolItems.FindByType("3")
                                If oToleTypeRT Is Nothing Then
                                    'Wenn es kein Typ 3 gibt für Richtung "L" z.B , aber für Richtung "RT" nicht. 
                                    Dim oTol3 As CSV_TOL = oTargetTol.Clone
                                    oTol3.Type = "3"
                                    oTol3.AxisLetter = "RT"
                                    oTol3.PossibleAxisLetters = {"3"}
                                    oTol3.Nominal = 0
                                    TG.TolItems.Add(oTol3)
                                    TG.TolItems.Remove(oTargetTol)
                                End If
                                ' Missing coordinate entries are created with the default
                                ' tolerance. Inserting type "10" at index 0, then "11" at 1, then
                                ' "12" at 2, in that order, leaves them at the front in X, Y, Z
                                ' order.
                                If Me.TG.TolItems.FindByType("10") Is Nothing Then
                                    oTargetTol = New CSV_TOL
                                    With oTargetTol
                                        .Type = "10"
                                        .AxisLetter = "X"
                                        .PossibleAxisLetters = {"10"}
                                        .Nominal = X
                                        .Upper = Me.CSVSettings.DimensionTolerance.ToString("F3")
                                        .Lower = (-Me.CSVSettings.DimensionTolerance).ToString("F3")
                                        .IsUpperFromDefaultTolerance = True
                                        .IsLowerFromDefaultTolerance = True
                                        .OutputFlag = "1"
                                    End With
                                    Me.TG.TolItems.Insert(0, oTargetTol)
                                End If
                                If Me.TG.TolItems.FindByType("11") Is Nothing Then
                                    oTargetTol = New CSV_TOL
                                    With oTargetTol
                                        .Type = "11"
                                        .AxisLetter = "Y"
                                        .PossibleAxisLetters = {"11"}
                                        .Nominal = Y
                                        .Upper = Me.CSVSettings.DimensionTolerance.ToString("F3")
                                        .Lower = (-Me.CSVSettings.DimensionTolerance).ToString("F3")
                                        .IsUpperFromDefaultTolerance = True
                                        .IsLowerFromDefaultTolerance = True
                                        .OutputFlag = "1"
                                    End With
                                    Me.TG.TolItems.Insert(1, oTargetTol)
                                End If
                                If Me.TG.TolItems.FindByType("12") Is Nothing Then
                                    oTargetTol = New CSV_TOL
                                    With oTargetTol
                                        .Type = "12"
                                        .AxisLetter = "Z"
                                        .PossibleAxisLetters = {"12"}
                                        .Nominal = Z
                                        .Upper = Me.CSVSettings.DimensionTolerance.ToString("F3")
                                        .Lower = (-Me.CSVSettings.DimensionTolerance).ToString("F3")
                                        .IsUpperFromDefaultTolerance = True
                                        .IsLowerFromDefaultTolerance = True
                                        .OutputFlag = "1"
                                    End With
                                    Me.TG.TolItems.Insert(2, oTargetTol)
                                End If
                            End If
                    End Select
                End If
            Catch ex As Exception
                ' The exception is swallowed after the message, so the caller sees only a False
                ' result; TG may already have been partly changed at that point.
                MessageBox.Show(ex.Message, "ClsCSVFeature - Process_AxisLanromex()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return bResult
        End Function

    End Class

End Namespace
