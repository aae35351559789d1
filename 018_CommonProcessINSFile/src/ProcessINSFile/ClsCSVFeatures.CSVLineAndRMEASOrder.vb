' Parses comma-separated feature, reference-point and set lines into ClsCSVFeature, CSV_RPT and
' CSV_RSY objects, and reorders the collection's features and operations for output.
' Einlesen_CSVZeile fills a feature one field at a time by column position. It skips any column
' the line does not reach and hands some company-specific columns to helper objects as it goes.
' The ordering methods build new ICSVFeatures lists from an execution-order list, placing
' referenced features, calculation operands, or the features of SYM and DIST operations ahead of
' the items that need them, and check before adding so that an item is not listed twice. Every
' method catches its own exceptions and shows a message box, so callers get Nothing, False, an
' empty string or a partial result instead of an exception.
Imports System.Collections.ObjectModel
Imports System.Globalization
Imports System.Windows
Imports Common.BasisKlassen
Imports Common.CommonEnumerations
Imports Common.ProcessIPDFile
Imports Common.ProcessIPDFile.MTA.ClsMTADistanceOptions
Imports Common.SerializableCommentClasses
Imports IppDMSServiceLibraryNS.IppDMSwh

Namespace ProcessINSFile
Partial Public Class ClsCSVFeatures
    Inherits ObservableCollection(Of ClsCSVFeature)

    ''' <summary>
    ''' Einlesen aller CSVFeatures die vorhanden sind
    ''' </summary>
    ''' <param name="CSVSettings"></param>
    ''' <param name="Operation"></param>
    Public Shared Function Einlesen_CSVZeile(ByRef curCSVFeature As ClsCSVFeature, CSVSettings As oCSVSettings, Operation As ENUM_OPERATION, Optional cts As System.Threading.CancellationTokenSource = Nothing) As ClsCSVFeature
        Dim strMethodeName As String = String.Format(CultureInfo.CurrentCulture, "{0} - {1}", ConstClassName, "Einlesen_CSVZeile")
        ' Stays empty until the name column has been read, so an exception raised before that
        ' point is shown without a feature name.
        Dim LastFeatureName As String = String.Empty

        Try

            ' Split is a plain comma split with no quoting, so a comma inside a field shifts every
            ' later column; all column numbers below are zero-based indexes into this array.
            Dim InputLineAsArrayString As String() = curCSVFeature.CSVInputLine.Split(","c)

            ' CSVInputLines is reset to hold only this line, so parsing the same feature again
            ' does not pile up older lines.
            curCSVFeature.CSVInputLines.Clear()
            curCSVFeature.CSVInputLines.Add(curCSVFeature.CSVInputLine)

            'Parse feature type: "LN-C", "R", "C"
            If InputLineAsArrayString.Length > 0 Then
                'type for feature ID
                curCSVFeature.CSVFeatureType = InputLineAsArrayString(0).Trim()
                ' Only the value LN-C has a case, and it does nothing; every type string is kept
                ' exactly as trimmed, without any check.
                Select Case curCSVFeature.CSVFeatureType
                    Case "LN-C"
                        'nothing to do

                End Select
            End If
            'Parse Feature ID
            If InputLineAsArrayString.Length > 1 Then
                'feature id for feature ID
                curCSVFeature.CSVFeatureName = InputLineAsArrayString(1).Trim()

                ' Two line breaks followed by the name; the catch block appends this to the
                ' exception text so the user can tell which feature failed.
                LastFeatureName = String.Format(CultureInfo.CurrentCulture, "{0}{0}{1}", Environment.NewLine, curCSVFeature.CSVFeatureName)

                ' Only one company value gets the ID check here; for all other values the name is
                ' stored as read.
                Select Case CSVSettings.Firma
                    Case ENUM_COMPANIES.Lanromex

                        ' The attributes object is created before the length check, so it exists
                        ' even when the length is rejected and the user chooses OK; the TXTNAME
                        ' and MSTNAME columns further down are only analysed when it is not
                        ' Nothing.
                        curCSVFeature.LanromexIDAttributes = New ClsLanromexIDAttributes(curCSVFeature)

                        ' Lengths 7 and 12 both read the sixth and seventh characters (indexes 5
                        ' and 6), e.g. the 7-character name ABCDEFG gives MeasuringTask F and
                        ' DirectionOfCheck G; for 12 characters the last five are not read here.
                        Select Case curCSVFeature.CSVFeatureName.Length

                            Case 7, 12
                                curCSVFeature.MeasuringTask = curCSVFeature.CSVFeatureName.Substring(5, 1)
                                curCSVFeature.DirectionOfCheck = curCSVFeature.CSVFeatureName.Substring(6, 1)

                            Case Else

                                ' OK lets parsing go on with MeasuringTask and DirectionOfCheck
                                ' left as they were; Cancel signals the optional token and returns
                                ' Nothing, although the feature passed ByRef already holds the
                                ' type, the name and the attributes object.
                                Dim MyResult As MessageBoxResult = MessageBox.Show("The feature ID may only have 7 or 12 digits",
                                                                                   strMethodeName, MessageBoxButton.OKCancel, MessageBoxImage.Error)

                                If MyResult = MessageBoxResult.Cancel Then
                                    cts?.Cancel()
                                    Return Nothing
                                End If
                        End Select
                End Select

            End If
            'N-X
            If InputLineAsArrayString.Length > 2 Then
                ' X, Y and Z are overwritten whenever their column exists, even when it is empty,
                ' and they pass 3 as the second argument of ToMTAFormattedString, while the I, J
                ' and K columns below use its default.
                curCSVFeature.X = ToMTAFormattedString(InputLineAsArrayString(2), 3)
            End If
            'N-Y
            If InputLineAsArrayString.Length > 3 Then
                curCSVFeature.Y = ToMTAFormattedString(InputLineAsArrayString(3), 3)
            End If
            'N-Z
            If InputLineAsArrayString.Length > 4 Then
                curCSVFeature.Z = ToMTAFormattedString(InputLineAsArrayString(4), 3)
            End If
            'N-I
            If InputLineAsArrayString.Length > 5 Then
                ' An empty I, J or K column leaves the existing value, its Unflipped copy and the
                ' vector component untouched.
                If Not String.IsNullOrEmpty(InputLineAsArrayString(5)) Then
                    curCSVFeature.I = ToMTAFormattedString(InputLineAsArrayString(5))
                    'Add this since the level measuring can also flip the tool vector!
                    'Otherwise the tool vector at the INS File will be flipped.
                    curCSVFeature.IUnflipped = curCSVFeature.I
                    curCSVFeature.UnflippedSurfaceVector.I = ToDouble(curCSVFeature.I)
                End If
            End If
            'N-J
            If InputLineAsArrayString.Length > 6 Then
                If Not String.IsNullOrEmpty(InputLineAsArrayString(6)) Then
                    curCSVFeature.J = ToMTAFormattedString(InputLineAsArrayString(6))
                    curCSVFeature.JUnflipped = curCSVFeature.J
                    curCSVFeature.UnflippedSurfaceVector.J = ToDouble(curCSVFeature.J)
                End If
            End If
            'N-K
            If InputLineAsArrayString.Length > 7 Then
                If Not String.IsNullOrEmpty(InputLineAsArrayString(7)) Then
                    curCSVFeature.K = ToMTAFormattedString(InputLineAsArrayString(7))
                    curCSVFeature.KUnflipped = curCSVFeature.K
                    curCSVFeature.UnflippedSurfaceVector.K = ToDouble(curCSVFeature.K)
                End If
            End If
            'ATTR1
            If InputLineAsArrayString.Length > 8 Then
                ' ATTR1, VAR1 and VAR2 are stored as trimmed text with no conversion; the same
                ' holds for ORIENT, TOLNAME, THICK, ZGS and RAD below.
                curCSVFeature.Attr1 = InputLineAsArrayString(8).Trim
            End If
            'VAR1
            If InputLineAsArrayString.Length > 9 Then
                curCSVFeature.Var1 = InputLineAsArrayString(9).Trim
            End If
            'VAR2
            If InputLineAsArrayString.Length > 10 Then
                curCSVFeature.Var2 = InputLineAsArrayString(10).Trim
            End If
            'N-I1
            If InputLineAsArrayString.Length > 11 Then
                ' Unlike I, J and K, a blank I1 column replaces the value with an empty string,
                ' and the Unflipped copy is set in both branches, so it always matches I1 after
                ' this block; J1 and K1 follow the same rule.
                If Not String.IsNullOrWhiteSpace(InputLineAsArrayString(11).Trim) Then
                    curCSVFeature.I1 = ToMTAFormattedString(InputLineAsArrayString(11))
                Else
                    curCSVFeature.I1 = InputLineAsArrayString(11).Trim
                End If
                curCSVFeature.I1Unflipped = curCSVFeature.I1
            End If
            'N-J1
            If InputLineAsArrayString.Length > 12 Then
                If Not String.IsNullOrWhiteSpace(InputLineAsArrayString(12).Trim) Then
                    curCSVFeature.J1 = ToMTAFormattedString(InputLineAsArrayString(12))
                Else
                    curCSVFeature.J1 = InputLineAsArrayString(12).Trim
                End If
                curCSVFeature.J1Unflipped = curCSVFeature.J1
            End If
            'N-K1
            If InputLineAsArrayString.Length > 13 Then
                If Not String.IsNullOrWhiteSpace(InputLineAsArrayString(13).Trim) Then
                    curCSVFeature.K1 = ToMTAFormattedString(InputLineAsArrayString(13))
                Else
                    curCSVFeature.K1 = InputLineAsArrayString(13).Trim
                End If
                curCSVFeature.K1Unflipped = curCSVFeature.K1
            End If
            'ORIENT
            If InputLineAsArrayString.Length > 14 Then
                curCSVFeature.Orient = InputLineAsArrayString(14).Trim
            End If
            'TOLNAME
            If InputLineAsArrayString.Length > 15 Then
                curCSVFeature.TOLName = InputLineAsArrayString(15).Trim
            End If
            'LAYER
            If InputLineAsArrayString.Length > 16 Then
                curCSVFeature.Layer = InputLineAsArrayString(16).Trim
                Select Case CSVSettings.Firma
                    Case ENUM_COMPANIES.JLR, ENUM_COMPANIES.TELRILIN,
                         ENUM_COMPANIES.TELRILIN555
                        ' The extension object is built right after Layer is set but before THICK
                        ' and the later columns are read, so when it is constructed the feature
                        ' carries only columns 0 to 16 of this line.
                        curCSVFeature.LayerValviviaExtensions = New ClsLayerValviviaExtensions(curCSVFeature)
                End Select
            End If
            'THICK
            If InputLineAsArrayString.Length > 17 Then
                curCSVFeature.Thick = InputLineAsArrayString(17).Trim
            End If
            'ZGS
            If InputLineAsArrayString.Length > 18 Then
                curCSVFeature.ZGS = InputLineAsArrayString(18).Trim
            End If
            'RAD
            If InputLineAsArrayString.Length > 19 Then
                curCSVFeature.Rad = InputLineAsArrayString(19).Trim
            End If
            'TXTNAME
            If InputLineAsArrayString.Length > 20 Then
                curCSVFeature.TXTName = InputLineAsArrayString(20).Trim
                Select Case CSVSettings.Firma
                    Case ENUM_COMPANIES.Lanromex
                        ' Level analysis needs the attributes object, which exists only if the
                        ' name column was read under the same company value; an empty TXTNAME
                        ' skips it.
                        If curCSVFeature.LanromexIDAttributes Is Nothing Then
                            'no action
                        Else
                            If String.IsNullOrEmpty(curCSVFeature.TXTName) Then
                                'no action
                            Else
                                'Jetzt Analysieren für die Erstellung der führenden Operationen
                                curCSVFeature.LanromexIDAttributes.Level = curCSVFeature.TXTName
                                ' The raw TXTNAME text is first kept in Level and then passed,
                                ' together with the feature and the Operation, to build the level
                                ' information.
                                curCSVFeature.LanromexIDAttributes.AddLevelInformationFromLevelInputString(curCSVFeature, curCSVFeature.TXTName, Operation)
                            End If
                        End If

                End Select

            End If
            'MSTNAME
            If InputLineAsArrayString.Length > 21 Then
                curCSVFeature.MSTName = InputLineAsArrayString(21).Trim
                Select Case CSVSettings.Firma
                    Case ENUM_COMPANIES.Lanromex
                        ' Same precondition as for TXTNAME: both an attributes object and a
                        ' non-empty MSTNAME are required before Flags is set and the per-feature
                        ' fields are created from the text.
                        If curCSVFeature.LanromexIDAttributes Is Nothing Then
                            'no setting

                        Else
                            If String.IsNullOrEmpty(curCSVFeature.MSTName) Then
                                'no action
                            Else
                                'Jetzt Analysieren für die Erstellung der führenden Operationen
                                curCSVFeature.LanromexIDAttributes.Flags = curCSVFeature.MSTName
                                curCSVFeature.LanromexIDAttributes.KFieldsPerFeature.
                                    CreateInstanceFromInputString(curCSVFeature, curCSVFeature.MSTName, Operation)
                            End If
                        End If
                End Select
            End If
            'N-FLANGERD
            If InputLineAsArrayString.Length > 22 Then
                ' Flange radius and height are kept as trimmed text without a numeric check.
                curCSVFeature.FlangeRadius = InputLineAsArrayString(22).Trim
            End If
            'N-FLANGEH
            If InputLineAsArrayString.Length > 23 Then
                curCSVFeature.FlangeHeight = InputLineAsArrayString(23).Trim
            End If
            'I2
            If InputLineAsArrayString.Length > 24 Then
                ' A non-blank I2 that Double.TryParse rejects under the current culture leaves I2
                ' at its previous value with no message, yet I2Unflipped is still copied from it;
                ' a blank column sets both to an empty string. J2 and K2 follow the same rule.
                If Not String.IsNullOrWhiteSpace(InputLineAsArrayString(24).Trim) Then
                    Dim ValidDouble As Double
                    If Double.TryParse(InputLineAsArrayString(24).Trim, ValidDouble) Then
                        curCSVFeature.I2 = ToMTAFormattedString(InputLineAsArrayString(24))
                    End If
                Else
                    curCSVFeature.I2 = InputLineAsArrayString(24).Trim
                End If
                curCSVFeature.I2Unflipped = curCSVFeature.I2
            End If
            'J2
            If InputLineAsArrayString.Length > 25 Then
                If Not String.IsNullOrWhiteSpace(InputLineAsArrayString(25).Trim) Then
                    Dim ValidDouble As Double
                    If Double.TryParse(InputLineAsArrayString(25).Trim, ValidDouble) Then
                        curCSVFeature.J2 = ToMTAFormattedString(InputLineAsArrayString(25))
                    End If
                Else
                    curCSVFeature.J2 = InputLineAsArrayString(25).Trim
                End If
                curCSVFeature.J2Unflipped = curCSVFeature.J2
            End If
            'K2
            If InputLineAsArrayString.Length > 26 Then
                If Not String.IsNullOrWhiteSpace(InputLineAsArrayString(26).Trim) Then
                    Dim ValidDouble As Double
                    If Double.TryParse(InputLineAsArrayString(26).Trim, ValidDouble) Then
                        curCSVFeature.K2 = ToMTAFormattedString(InputLineAsArrayString(26))
                    End If
                Else
                    curCSVFeature.K2 = InputLineAsArrayString(26).Trim
                End If
                curCSVFeature.K2Unflipped = curCSVFeature.K2
            End If

            ' The same object that came in is returned; because it is passed ByRef, the caller's
            ' variable also refers to it.
            Return curCSVFeature

        Catch ex As Exception
            ' After an exception the feature keeps the fields set so far, but the function returns
            ' Nothing.
            MessageBox.Show(ex.Message & LastFeatureName, strMethodeName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return Nothing

    End Function
    ''' <summary>
    ''' Collects one Normteil for every TELRILIN_STANDARDPART parameter on features marked for
    ''' writing. Duplicates are kept, and after an exception the entries found so far are returned.
    ''' </summary>
    Private Function Get_DieBenoetigtenNormteile() As Normteile
        Dim Normteile As Normteile = Nothing
        Try

            Normteile = New Normteile

            For Each curCSVFeature In Me

                ' Features not marked for writing, and features without MST or without its
                ' parameter list, contribute nothing.
                If Not curCSVFeature.IsMarkedForWriteIt Then
                    Continue For
                End If
                If curCSVFeature.MST Is Nothing Then
                    Continue For
                End If
                If curCSVFeature.MST.ParamPairs Is Nothing Then
                    Continue For
                End If

                For Each Param In curCSVFeature.MST.ParamPairs

                    If Param.ParamName = "TELRILIN_STANDARDPART" Then
                        Dim curNorm As Normteil
                        curNorm = New Normteil
                        curNorm.FuerCSVFeature = curCSVFeature.CSVFeatureName
                        ' The parameter value becomes the ID, and the feature name is stored so
                        ' each entry can be traced back to the feature that asked for it.
                        curNorm.ID = Param.ParamValue
                        Normteile.Add(curNorm)
                    End If

                Next

            Next

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Get_BenoetigteNormTeile()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return Normteile

    End Function

    ''' <summary>
    ''' Returns Nothing for lines starting with #; any other line is parsed in Import mode with the
    ''' collection's CSVSettings and then gets its PCD type and image. No cancellation source is
    ''' passed and the parse result is not checked, so after a Cancel or a parse error the feature
    ''' still goes to FindPCDTypeAndAssignAssociatedImage and is returned.
    ''' </summary>
    Private Function ProcessTheWelbefenTXTFiles(curCSVFeature As ClsCSVFeature) As ClsCSVFeature
        Try

            If curCSVFeature.CSVInputLine.StartsWith("#"c) Then
                Return Nothing
            End If

            Einlesen_CSVZeile(curCSVFeature, CSVSettings, ENUM_OPERATION.Import)
            FindPCDTypeAndAssignAssociatedImage(curCSVFeature)

        Catch ex As Exception
            MessageBox.Show(ex.Message, "ProcessTheWelbefenTXTFiles", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return curCSVFeature

    End Function
    ''' <summary>
    ''' Fills a reference point by column position, ignoring column 0; it returns True whenever no
    ''' exception occurred, even if the line had fewer than seven columns and some fields stayed
    ''' unset.
    ''' </summary>
    Private Function Einlesen_RPTFeature(ByRef curRPT As CSV_RPT) As Boolean
        Dim RPTImportOK As Boolean = False
        Try
            Dim StringArray As String()
            StringArray = curRPT.CSVInputLine.Split(","c)
            'Parse RPT-Feature Name
            If StringArray.Length > 1 Then
                'RPTName
                StringArray(1) = StringArray(1).Replace("."c, "_"c)
                ' Dots in the name have just been replaced by underscores, e.g. P.1 becomes P_1.
                curRPT.NameOfReferencepoint = StringArray(1).Trim
            End If
            'RPT-Feature X-Coordinate
            If StringArray.Length > 2 Then
                curRPT.X = StringArray(2).Trim
            End If
            'RPT-Feature Y-Coordinate
            If StringArray.Length > 3 Then
                curRPT.Y = StringArray(3).Trim
            End If
            'RPT-Feature Z-Coordinate
            If StringArray.Length > 4 Then
                curRPT.Z = StringArray(4).Trim
            End If
            'RPT-Feature RPTTYPE
            If StringArray.Length > 5 Then
                curRPT.RPTFeatureType = StringArray(5).Trim
            End If
            'RPT-Feature NOMINAL
            If StringArray.Length > 6 Then
                curRPT.FeatureName = StringArray(6).Trim
            End If

            RPTImportOK = True

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Einlesen_RPTFeature", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return RPTImportOK

    End Function

    ''' <summary>
    ''' Reads a set line: column 1 becomes the name with dots replaced by underscores, and column 2
    ''' becomes the feature count. It returns False only when an exception occurs.
    ''' </summary>
    Private Function Einlesen_RSY(ByRef curRSY As CSV_RSY) As Boolean
        Dim RSYImportOK As Boolean = False
        Try
            Dim StringArray As String()
            StringArray = curRSY.CSVInputLine.Split(","c)
            'Parse RSY-Feature Name
            If StringArray.Length > 1 Then
                'RSYName
                StringArray(1) = StringArray(1).Replace("."c, "_"c)
                curRSY.Name = StringArray(1).Trim
            End If
            'RSY-Feature number of features
            If StringArray.Length > 2 Then
                ' CInt throws on non-numeric text such as abc, which leads to the message and a
                ' False result while Name has already been set.
                curRSY.NumberOfFeatures = CInt(StringArray(2).Trim)
            End If

            RSYImportOK = True

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Einlesen_RSY", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return RSYImportOK
    End Function

    ''' <summary>
    ''' Returns the row for the mirrored left-hand feature, or an empty string when the name does
    ''' not start with R. Y and J are taken from the feature, but J1 is read from column 12 of the
    ''' row; all three are negated using invariant culture. The caller's sCSVRowOUT array is changed
    ''' in place before it is joined, and it needs at least 13 entries.
    ''' </summary>
    Private Function Get_MirroredCSVLine(ByRef locCSVFeature As ClsCSVFeature, ByRef sCSVRowOUT() As String) As String
        Dim sCSVRowOUTMirrored As String = String.Empty
        Dim strMethodeName As String = String.Format("{0} - {1}", ConstClassName, "Get_MirroredCSVLine")
        Try
            'change the inputline to write only left holes if present, else take what you have
            If locCSVFeature.CSVFeatureName.StartsWith("R"c) Then
                Dim curMirroredFeature As New ClsCSVFeature
                'get the mirrored feature.
                curMirroredFeature.CSVFeatureName = "L" & locCSVFeature.CSVFeatureName.Substring(1)
                ' Example: Y 12.5 with an original column of '  12.50' (7 characters) gives
                ' -12.50, padded to ' -12.50'; a longer result is not cut. All parsing happens
                ' before the row is touched, so a value that fails to parse leaves sCSVRowOUT
                ' unchanged and returns an empty string.
                curMirroredFeature.Y = (-1.0 * Double.Parse(locCSVFeature.Y, CultureInfo.InvariantCulture)).ToString("0.00", CultureInfo.InvariantCulture).PadLeft(sCSVRowOUT(3).Length)
                curMirroredFeature.J = (-1.0 * Double.Parse(locCSVFeature.J, CultureInfo.InvariantCulture)).ToString("0.000", CultureInfo.InvariantCulture).PadLeft(sCSVRowOUT(6).Length)
                ' An empty column 12 is not parsed; the row then gets whatever J1 a new
                ' ClsCSVFeature holds.
                If Not String.IsNullOrEmpty(sCSVRowOUT(12)) Then
                    curMirroredFeature.J1 = (-1.0 * Double.Parse(sCSVRowOUT(12), CultureInfo.InvariantCulture)).ToString("0.000", CultureInfo.InvariantCulture).PadLeft(sCSVRowOUT(12).Length)
                End If
                'construct the mirrored row 
                sCSVRowOUT(1) = curMirroredFeature.CSVFeatureName
                sCSVRowOUT(3) = curMirroredFeature.Y
                sCSVRowOUT(6) = curMirroredFeature.J
                sCSVRowOUT(12) = curMirroredFeature.J1
                ' Joining with a plain comma rebuilds the line; only this text is returned, and
                ' the temporary feature object is discarded.
                curMirroredFeature.CSVInputLine = String.Join(",", sCSVRowOUT)
                sCSVRowOUTMirrored = curMirroredFeature.CSVInputLine
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, strMethodeName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return sCSVRowOUTMirrored
    End Function

    ''' <summary>
    ''' Maps a name starting with R to the same name starting with L and keeps a name starting with
    ''' C unchanged. Any other first letter returns an empty string, and an empty name throws in
    ''' Substring, shows a message and also returns an empty string.
    ''' </summary>
    Private Function Get_MirroredCSVFeatureNameForLanromex(sCSVFeatureNameToMirror As String) As String
        Dim CSVFeatureNameMirror As String = String.Empty
        Try
            Dim locNewCSVFeatureID As String = String.Empty

            Select Case sCSVFeatureNameToMirror.Substring(0, 1)
                Case "R"
                    locNewCSVFeatureID = "L" & sCSVFeatureNameToMirror.Substring(1)
                Case "C"
                    locNewCSVFeatureID = sCSVFeatureNameToMirror
            End Select

            CSVFeatureNameMirror = locNewCSVFeatureID

        Catch ex As Exception
            MessageBox.Show(ex.Message, "ClsCSVFeatures - Get_MirroredCSVFeatureNameForLanromex()",
                            MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return CSVFeatureNameMirror
    End Function

    ''' <summary>
    ''' Adds one feature to the set whose ID equals its ParentCSV_SET.ID, reusing a set already in
    ''' ArrayListBySets or else the feature's own ParentCSV_SET object. The previous set is listed
    ''' on the following call, once it holds items and no set with PrevSetID is listed yet, so the
    ''' set used by the last call is not in the list until the caller adds it. curCSVFeature is
    ''' typed Object, so ParentCSV_SET is resolved by late binding at run time.
    ''' </summary>
    Private Sub Sub_SaveSetAndCreateNewSetIfNotYetPresent(curCSVFeature As Object,
                                                          ByRef PrevSetID As String,
                                                          ByRef Loc_Set As CSV_SET,
                                                          ArrayListBySets As ICSVFeatures)
        Try
            ' With no set the call does nothing, so the caller must start with a non-Nothing
            ' Loc_Set.
            If (Loc_Set Is Nothing) Then
                Exit Sub
            End If

            'At this place write the loc_set to the result lists 1. list of Sets for writing. 2. set in execution order.
            If (Loc_Set.OperationsOrFeatures.Count <> 0) Then
                If (FindSetByID(PrevSetID, ArrayListBySets) Is Nothing) Then
                    ArrayListBySets.Add(Loc_Set)
                End If
            End If
            ' Features whose set ID was seen earlier go into that listed set, so sets are grouped
            ' by ID and not only by being adjacent.
            Loc_Set = FindSetByID(curCSVFeature.ParentCSV_SET.ID, ArrayListBySets)

            If (Loc_Set Is Nothing) Then
                Loc_Set = New CSV_SET
                Loc_Set = curCSVFeature.ParentCSV_SET
                'The Loc_Set is now prepared 
            End If
            Loc_Set.OperationsOrFeatures.Add(curCSVFeature)
            PrevSetID = curCSVFeature.ParentCSV_SET.ID

        Catch ex As Exception

            MessageBox.Show(ex.Message, "Sub_SaveSetAndCreateNewSetIfNotYetPresent", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the first CSV_SET whose ID equals ID and skips entries of other types; it returns
    ''' Nothing when no set matches or an exception occurs.
    ''' </summary>
    Private Function FindSetByID(ByVal ID As String, ArrayList_Sets As ICSVFeatures) As CSV_SET
        FindSetByID = Nothing
        Try
            For Each item As Object In ArrayList_Sets
                Dim curSet As CSV_SET = TryCast(item, CSV_SET)
                If (curSet IsNot Nothing) Then
                    If (curSet.ID = ID) Then
                        FindSetByID = curSet
                        Exit Function
                    End If
                End If
            Next

        Catch ex As Exception
            MessageBox.Show(ex.Message, "FindSetByID", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Function

    ''' <summary>
    ''' Orders features so that each one comes after the chain of features named by its
    ''' TELRILIN_MEASURE_REF. For example, if C refers to B and B refers to A, the result is A, B,
    ''' C, even when C comes first in execution order.
    ''' </summary>
    Private Function Get_ListOfFeaturesInRMEASOrder() As ICSVFeatures
        Dim _locListOfAllCSVFeaturesInRMEASOrder As New ICSVFeatures

        Try
            Dim locTELRILIN_MEASURE_REF As String

            ' Items are taken in execution order; the reference chain of each item is placed first
            ' and the item itself after it.
            For Each curCSVFeatureOrOPR In AllCSVFeaturesAndOperationsInExecutionOrder

                'Get the measure ref if available
                Dim locAbhängigesMerkmal As New List(Of ICSVFeature)
                locTELRILIN_MEASURE_REF = String.Empty
                ' When GetCSVFeature gives Nothing, the item is treated as having no reference.
                Dim curCSVFeature = curCSVFeatureOrOPR.GetCSVFeature()
                If curCSVFeature IsNot Nothing Then
                    locTELRILIN_MEASURE_REF = curCSVFeature.GetTELRILIN_MEASURE_REF()

                End If
                'Wenn kein Referenzierendes Merkmal vorhanden ist
                If String.IsNullOrEmpty(locTELRILIN_MEASURE_REF) Then
                    'Prüfen ob das Merkmal eventuell schon hinzugefügt wurde. 
                    Dim Index As Integer = _locListOfAllCSVFeaturesInRMEASOrder.IndexOf(curCSVFeatureOrOPR)
                    If Index = -1 Then
                        'Merkmal zur Liste hinzufügen
                        _locListOfAllCSVFeaturesInRMEASOrder.Add(curCSVFeatureOrOPR)
                    End If
                    Continue For
                End If

                'Referenzierendes Merkmal absteigend alle Rekursiv hinzufügen. 
                Do While Not String.IsNullOrEmpty(locTELRILIN_MEASURE_REF)

                    ' Each referenced item is looked up by name in the full execution-order list
                    ' and inserted at the front, so the deepest reference comes first. The walk
                    ' stops at an empty reference, an unknown name or an item already in this
                    ' chain, which ends loops: with A referring to B and B referring to A, the
                    ' chain for A is A, B, and A is not added a second time.
                    Dim locAbhängigesCSVFeatureOrSatzCSVOPR = FindCSVFeatureOrOPRByName(locTELRILIN_MEASURE_REF, AllCSVFeaturesAndOperationsInExecutionOrder)
                    If locAbhängigesCSVFeatureOrSatzCSVOPR IsNot Nothing Then
                        'Prüfen ob das Merkmal eventuell schon hinzugefügt wurde. 
                        Dim Index As Integer = locAbhängigesMerkmal.IndexOf(locAbhängigesCSVFeatureOrSatzCSVOPR)
                        If Index = -1 Then
                            locAbhängigesMerkmal.Insert(0, locAbhängigesCSVFeatureOrSatzCSVOPR)
                            locTELRILIN_MEASURE_REF = locAbhängigesCSVFeatureOrSatzCSVOPR.GetCSVFeature().GetTELRILIN_MEASURE_REF()
                        Else
                            Exit Do
                        End If
                    Else
                        Exit Do
                    End If

                Loop

                'Neu abhängiges Merkmal der Liste zufügen, oder nur das Hauptmerkmal falls nicht abhängig

                For Each CSVFeatureInExecOrder In locAbhängigesMerkmal
                    ' Items placed earlier keep their position; a chain only adds the items that
                    ' are still missing.
                    If _locListOfAllCSVFeaturesInRMEASOrder.IndexOf(CSVFeatureInExecOrder) = -1 Then
                        _locListOfAllCSVFeaturesInRMEASOrder.Add(CSVFeatureInExecOrder)
                    End If
                Next

                'Result Order ist noch nicht nach RMEAS geordnet,
                'Erst nach Überbleibende Merkmale behandeln
                If _locListOfAllCSVFeaturesInRMEASOrder.IndexOf(curCSVFeatureOrOPR) = -1 Then
                    ' The item itself follows its chain unless the chain, through a loop, has
                    ' already placed it.
                    _locListOfAllCSVFeaturesInRMEASOrder.Add(curCSVFeatureOrOPR)
                End If

            Next

            Return _locListOfAllCSVFeaturesInRMEASOrder

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Get_ListOfFeaturesInRMEASOrder", MessageBoxButton.OK, MessageBoxImage.Warning)
        Finally
            ' On success this is the same list that was returned; after an exception it makes the
            ' method return the partial list built so far.
            Get_ListOfFeaturesInRMEASOrder = _locListOfAllCSVFeaturesInRMEASOrder

        End Try

    End Function

    ''' <summary>
    ''' Diese Function ist nicht als Klassenfunktion sondern als Sortierhilfsfunktion entstanden.
    ''' Hier darf nur der direkte _MainIppDmsFeature verändert werden. Bei allen anderen wird bei jedem erneuten Aufruf das
    ''' DependentIppFeatureInExecOrderDictionary wieder neu angelegt wodurch weitere Swaps der FeaturesInExectonOrder möglich sind.
    ''' </summary>
    ''' <param name="_MainIppDmsFeature"></param>
    ''' <param name="_CSVFeature"></param>
    ''' <param name="_DictionaryCSVFeatures"></param>
    ''' <param name="_ListOfFeaturesAndOPRinPPOrder"></param>
    Public Sub CreateFeatureListInExecutionOrderRecursive(
                                                         _MainIppDmsFeature As IppDmsFeature,
                                                         _CSVFeature As ClsCSVFeature, _IppDmsPlan As IPlan,
                                                         _DictionaryCSVFeatures As Dictionary(Of String, ClsCSVFeature),
                                                         ByRef _ListOfFeaturesAndOPRinPPOrder As ICSVFeatures)
        Dim strMethodeName As String = String.Format("{0} - {1}", ConstClassName, "CreateFeatureListInExecutionOrderRecursive")
        Try
            Dim MainIppDmsFeature = _MainIppDmsFeature
            Dim CSVFeature = _CSVFeature
            Dim IppDmsFeature = CSVFeature.IppDmsFeature
            Dim DictionaryCSVFeatures = _DictionaryCSVFeatures
            Dim ListOfFeaturesAndOPRinPPOrder = _ListOfFeaturesAndOPRinPPOrder

            'Check if there is another dependent feature within the same plan and add it to the list according to the execution order.
            'Add also all dependent features of this dependent feature (starting at the last feature in the list (last in execution order )
            If TypeOf IppDmsFeature.IPE Is IppDMSServiceLibraryNS.IppDmsNS.IPE_Single Then
                Dim curIPE As IppDMSServiceLibraryNS.IppDmsNS.IPE_Single = CType(IppDmsFeature.IPE, IppDMSServiceLibraryNS.IppDmsNS.IPE_Single)
                Dim IPEid = curIPE.SystemID.uuid
                If curIPE.CalculatedElement Then
                    ' The dependency dictionary is created lazily on this feature and then gets
                    ' one entry for each operand found in DictionaryCSVFeatures.
                    If IppDmsFeature.DependentIppFeatureInExecOrderDictionary Is Nothing Then
                        IppDmsFeature.DependentIppFeatureInExecOrderDictionary = New Dictionary(Of String, IppDMSServiceLibraryNS.IppDmsNS.IPE)
                    End If

                    For Each Calculation In curIPE.Calculation_NominalElement
                        If Calculation.Operand IsNot Nothing Then
                            For Each Operand In Calculation.Operand
                                ' Only the first geometric reference of each operand is used; its
                                ' uuid is the key into DictionaryCSVFeatures, and operands without
                                ' a matching feature are ignored.
                                IPEid = Operand.IPE_Geometric_ref(0).SystemID.uuid

                                Dim DependentFeature As ClsCSVFeature = Nothing
                                If DictionaryCSVFeatures.TryGetValue(IPEid, DependentFeature) Then
                                    'Check if the dependent feature has also a dependent feature and add it then to the list
                                    CreateFeatureListInExecutionOrderRecursive(MainIppDmsFeature, DependentFeature, _IppDmsPlan, DictionaryCSVFeatures, ListOfFeaturesAndOPRinPPOrder)

                                    If ListOfFeaturesAndOPRinPPOrder.IndexOf(DependentFeature) = -1 Then
                                        ListOfFeaturesAndOPRinPPOrder.Add(DependentFeature)
                                    End If

                                    'Also the dependent list of this feature has to be added here. At first copy the dependent features of the new feature,
                                    'then add the new feature to this list
                                    If DependentFeature.IppDmsFeature.DependentIppFeatureInExecOrderDictionary IsNot Nothing Then
                                        For Each DependentIPP In DependentFeature.IppDmsFeature.DependentIppFeatureInExecOrderDictionary
                                            ' The operand's own dependencies are copied into the
                                            ' main feature's dictionary, and their keys must not
                                            ' already be there, since Dictionary.Add throws on a
                                            ' duplicate and the catch then ends this call before
                                            ' the feature is appended.
                                            MainIppDmsFeature.DependentIppFeatureInExecOrderDictionary.Add(DependentIPP.Key, DependentIPP.Value)
                                        Next
                                        ' Only when the operand already had a dictionary does it
                                        ' also get an entry for itself under its uuid.
                                        DependentFeature.IppDmsFeature.DependentIppFeatureInExecOrderDictionary.Add(IPEid, DependentFeature.IppDmsFeature)
                                    End If

                                    IppDmsFeature.DependentIppFeatureInExecOrderDictionary.Add(IPEid, DependentFeature.IppDmsFeature)

                                End If
                            Next
                        End If

                    Next

                End If

            End If
            ' Each call ends by appending its own feature if it is missing, which places it after
            ' all the operands added above.
            If ListOfFeaturesAndOPRinPPOrder.IndexOf(CSVFeature) = -1 Then
                ListOfFeaturesAndOPRinPPOrder.Add(CSVFeature)
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, strMethodeName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

    End Sub

    ''' <summary>
    ''' Copies the execution-order list while pulling the features named by each SYM or DIST
    ''' operation in front of that operation. Items are told apart by their full type name string,
    ''' so only CSV_OPR and ClsCSVFeature under exactly these namespace paths are copied; items of
    ''' any other type are left out of the result. Example: F1, SYM(F3, F2), F2, F3 becomes F1, F3,
    ''' F2, SYM, and the later F2 and F3 are skipped when they are the objects already placed.
    ''' </summary>
    Private Function Get_ReferenceSortedFeaturesForSYMorDIST(ByRef locAllCSVFeaturesAndOperationsInExecutionOrder As ICSVFeatures) As ICSVFeatures

        Dim locCurrentSortedListOfCSVFeatures As ICSVFeatures = New ICSVFeatures

        Try
            'Alle OPR auflisten und zur Liste hinzufügen falls vorhanden
            'Alle SYM Operationen auflisten und zur Liste hinzufügen, wenn vorhanden
            'Alle reference merkmale aufrelisten und zur Liste hinzufügen wenn vorhanden, Operationen vor Merkmalen, Merkmale nach Operatoionen
            For Each CSVFeatureOrCSVOPR As Object In locAllCSVFeaturesAndOperationsInExecutionOrder
                Dim objectTypeString As String = CSVFeatureOrCSVOPR.GetType.FullName
                Select Case objectTypeString
                    Case "Common.ProcessINSFile.ProcessINSFile.CSV_OPR"
                        'Prüfen ob die Operation benötigt wird (entweder Symmetrieoperation oder DIST-Operation.

                        Dim locGetCSVOpr As CSV_OPR = TryCast(CSVFeatureOrCSVOPR, CSV_OPR)

                        Select Case locGetCSVOpr.OperationType
                            Case "SYM", "DIST"
                                'Get all features which are related to this operation and add it to the list of sorted features if this has not already happened
                                For Each locCSVFeatureInOPR In locGetCSVOpr.FeatureInExecutionOrder
                                    ' The check is by name against the sorted list, and the
                                    ' feature is then taken by name from the full list, so a name
                                    ' missing from the full list is skipped without notice.
                                    Dim locCSVFeatureInOPRSorted = FindCSVFeatureOrOPRByName(locCSVFeatureInOPR.CSVFeatureName, locCurrentSortedListOfCSVFeatures)
                                    If locCSVFeatureInOPRSorted Is Nothing Then
                                        'Add it to the sorted list from the unsorted list locAllCSVFeaturesAndOperationsInExecutionOrder
                                        'Search for it
                                        Dim locCSVFeatureInOPRUnsorted = FindCSVFeatureOrOPRByName(locCSVFeatureInOPR.CSVFeatureName, locAllCSVFeaturesAndOperationsInExecutionOrder)
                                        If locCSVFeatureInOPRUnsorted IsNot Nothing Then
                                            locCurrentSortedListOfCSVFeatures.Add(locCSVFeatureInOPRUnsorted)
                                        End If
                                    End If
                                Next
                            Case Else
                        End Select
                        'At end only add the operation to the sorted list
                        If Not locCurrentSortedListOfCSVFeatures.IndexOf(CSVFeatureOrCSVOPR) <> -1 Then
                            locCurrentSortedListOfCSVFeatures.Add(CSVFeatureOrCSVOPR)
                        End If

                    Case "Common.ProcessINSFile.ProcessINSFile.ClsCSVFeature"
                        ' A plain feature is added at its execution-order place unless an earlier
                        ' operation has already pulled it forward.
                        If locCurrentSortedListOfCSVFeatures.IndexOf(CSVFeatureOrCSVOPR) = -1 Then
                            locCurrentSortedListOfCSVFeatures.Add(CSVFeatureOrCSVOPR)
                        End If
                    Case Else
                End Select
            Next

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Get_ReferenceSortedFeaturesForSYMorDIST", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return locCurrentSortedListOfCSVFeatures

    End Function


End Class
End Namespace
