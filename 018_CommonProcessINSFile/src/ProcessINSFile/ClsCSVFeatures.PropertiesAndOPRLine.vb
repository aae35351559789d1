' Holds a list of parsed CSV features that can be observed for changes, together with the state of
' an import: settings, version data, status objects and several derived feature lists and lookups.
' Shared helpers turn single input lines into objects. One splits a comma-separated point line
' into a point feature and reads task and direction from fixed positions in its name. Another
' reads an OPR line into either a feature-name list or a list of role/feature pairs. The number
' helpers rewrite decimal strings as invariant text with fixed decimals or parse them back, and
' the mirror helper swaps L and R in an ID. Every helper catches its own exceptions, shows a
' warning box, and returns the input, NaN, False or an empty value instead of throwing.
Imports System.Collections.ObjectModel
Imports System.Globalization
Imports System.IO
Imports System.Windows
Imports System.Xml.Serialization
Imports Common.CommonEnumerations
Imports Common.ProcessIPDFile.ProcessIPDFile.BenoetigteNormteileNS
Imports Common.ProcessThePPCommands.ProcessPPCommands.ClsExternalFunctions.PartProgramCommands
Imports Common.ProcessThePPCommands.ProcessPPCommands.DatumZeit
Imports IppDMSServiceLibraryNS.IppDMSwh

Namespace ProcessINSFile
    Partial Public Class ClsCSVFeatures
        Inherits ObservableCollection(Of ClsCSVFeature)

        ''' <summary>
        ''' Seeds the observable collection with the items of the given collection, in their
        ''' enumeration order.
        ''' </summary>
        Public Sub New(collection As ICollection(Of ClsCSVFeature))
            MyBase.New(collection)
        End Sub

        Public Property Localize As Common.Localization.CSVConverterView.ViewModel.LocalizeCSV

        Public Property LastCSVFileDir As String

        Public Property IsCSVEinlesenOhneFehler As Boolean = True

        Public Property FileInfoCSVFile As FileInfo

        ''' <summary>
        ''' Each derived list gets its own new instance here, so it is not Nothing until a caller
        ''' assigns something else.
        ''' </summary>
        Public Property AllCSVFeaturesAndOperations As ICSVFeatures = New ICSVFeatures()

        Public Property AllMeasuredFeatures As ICSVFeatures = New ICSVFeatures()

        Public Property AllCSVFeaturesAndOperationsInExecutionOrder As ICSVFeatures = New ICSVFeatures()

        Public Property AllCSVFeaturesAndOperationsInExecutionOrderOrderedBySets As ICSVFeatures = New ICSVFeatures()

        Public Property ImportLinesFromCSVFileList As List(Of String) = New List(Of String)

        Public Property AllPlaneFeatures As List(Of ClsCSVFeature) = New List(Of ClsCSVFeature)
        ''' <summary>
        ''' Keys use the default Dictionary comparer, so lookups are case-sensitive: "PLN1" and
        ''' "pln1" are different entries.
        ''' </summary>
        Public Property PlaneFeatureDictionary As Dictionary(Of String, ClsCSVFeature) =
                New Dictionary(Of String, ClsCSVFeature)


        Public Property CSVFileNames As String()

        Public Property IppDmsPlan As IPlan = Nothing ' An IppDMS Plan - not really needed; only for planes

        Public Property NumberOfMarkedFeatures As Integer

        Public Property StreamWriter_DistancesToSectionCutPlanes As StreamWriter = Nothing

        ''' <summary>
        ''' Read-only, so callers can add header lines to this one list but can never replace it.
        ''' </summary>
        Public ReadOnly Property CSVHeaderLinesList As ArrayList = New ArrayList

        Public Property CSVPlanName As String

        Public Property HasCSVSet As Boolean = False

        Private _IsTxtFileImport As Boolean = False

        Public Property IsTxtFileImport As Boolean
            Get
                Return _IsTxtFileImport
            End Get
            Set(ByVal Value As Boolean)
                _IsTxtFileImport = Value
            End Set
        End Property

        Public Property VersionOfInterface As String

        Public Property MTAVersionInformation As ClsVERInformation
        Public Property VersionOfVALVIVIAExtensions As String

        Public Property GeneratingSystem As String

        Public Property VersionOfGeneratingSystem As String

        Public Property VER_CSVLine As String

        Public Property MTAMayorBuild As Integer

        Public Property MTAMinorBuild As Integer
        Public Property StatusFeatures As New StatusFeatures()
        Public Property StatusCSVImport As New StatusFeatures()

        ''' <summary>
        ''' Starts with a new settings object, so CSVSettings is not Nothing unless a caller sets it
        ''' to Nothing.
        ''' </summary>
        Private _Settings As New oCSVSettings()

        Public Property CSVSettings As oCSVSettings
            Get
                Return _Settings
            End Get
            Set(ByVal Value As oCSVSettings)
                _Settings = Value
            End Set
        End Property

        Public Property Operation As ENUM_OPERATION
        Public Property ImportFileInfo As FileInfo

        <XmlIgnore()>
        Public Property IPDDefaults As Common.ProcessIPDFile.ProcessIPDFile.IPDDefaults

        Public Property AvailableESFsOptical As AvailableESFsOptical

        ''' <summary>
        ''' Nothing on an enum property means its zero value.
        ''' </summary>
        Public Property TypeOfCSVFile As ENUM_CSVFILE_TYPE = Nothing

        Public Shared Function ProcessTheLanromexTXTFiles(curCSVFeatures As ClsCSVFeature) As ClsCSVFeature
            Try
                ' The split does no quote handling, so a comma inside a value also starts a new
                ' field.
                Dim CSVFields As String() = curCSVFeatures.CSVInputLine.Split(New Char() {","c})

                curCSVFeatures.CSVFeatureType = "PT"
                curCSVFeatures.PCDFeatureFeatureType = CType(641, PCDLRN.OBTYPE)

                ' String.Split always returns at least one element, so this test always passes and
                ' field 0 is read even from an empty line.
                If CSVFields.Length > 0 Then
                    curCSVFeatures.CSVFeatureName = CSVFields(0).Trim()

                    ' Both substrings need a name of at least 10 characters. A shorter name throws
                    ' and reaches the Catch, leaving type and name set but X to K untouched.
                    curCSVFeatures.MeasuringTask = curCSVFeatures.CSVFeatureName.Substring(8, 1)
                    curCSVFeatures.DirectionOfCheck = curCSVFeatures.CSVFeatureName.Substring(9, 1)
                End If
                ' Each trailing field is optional; when a line has fewer fields, the matching
                ' value keeps whatever it held before.
                If CSVFields.Length > 1 Then
                    curCSVFeatures.X = CSVFields(1).Trim()
                End If
                If CSVFields.Length > 2 Then
                    curCSVFeatures.Y = CSVFields(2).Trim()
                End If
                If CSVFields.Length > 3 Then
                    curCSVFeatures.Z = CSVFields(3).Trim()
                End If
                If CSVFields.Length > 4 Then
                    curCSVFeatures.I = CSVFields(4).Trim()
                End If
                If CSVFields.Length > 5 Then
                    curCSVFeatures.J = CSVFields(5).Trim()
                End If
                If CSVFields.Length > 6 Then
                    curCSVFeatures.K = CSVFields(6).Trim()
                End If
            Catch ex As Exception
                MessageBox.Show(ex.Message, "ProcessTheLanromexTXTFiles", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            ' Returns the parameter, filled in as far as parsing got, also after an exception.
            Return curCSVFeatures
        End Function

        ''' <summary>
        ''' Field layout: 1 is the name, 2 the operation type, 3 a count, then names or pairs from
        ''' field 4 on. Returns True only after the DIST or EDGE path finishes.
        ''' </summary>
        Public Shared Function Einlesen_OPRZeile(ByRef curOPR As CSV_OPR, CSVSettings As oCSVSettings) As Boolean

            Dim returnValue = False

            ' Used only as the caption of the warning box in the Catch.
            Dim FunctionName = String.Format(CultureInfo.CurrentCulture, "{0} - {1}", ConstClassName, "Einlesen_CSVZeile")

            Dim ErrorMessage As String = String.Empty

            Try

                Dim CSVFields As String() = curOPR.CSVInputLine.Split(New Char() {","c})
                If CSVFields.Length >= 2 Then
                    If Not String.IsNullOrEmpty(CSVFields(1)) Then
                        curOPR.Name = CSVFields(1)
                        ' Appended to any error text, so the warning shows the operation name
                        ' after a blank line.
                        ErrorMessage = String.Format(CultureInfo.CurrentCulture, "{0}{0}{1}", Environment.NewLine, curOPR.Name)
                    End If
                End If

                ' A line without a type field is rejected quietly, with no message box.
                If CSVFields.Length < 3 Then
                    Return False
                End If

                If String.IsNullOrEmpty(CSVFields(2)) Then
                    Return False
                End If

                curOPR.OperationType = CSVFields(2)

                ' The match is exact and case-sensitive. Every listed type except MOVE, TELRILIN_EDGE
                ' and TELRILIN_HOLE shares the DIST path.
                Select Case curOPR.OperationType

                    Case "DIST"
                        GoTo processTheDIST
                    Case "ANG"
                        GoTo processTheDIST
                    Case "SYM"
                        GoTo processTheDIST
                    Case "PROJ"
                        GoTo processTheDIST
                    Case "CUT"
                        GoTo processTheDIST
                    Case "CORN"
                        GoTo processTheDIST
                    Case "SWP"
                        GoTo processTheDIST
                    Case "PT"
                        GoTo processTheDIST
                    Case "BPT"
                        GoTo processTheDIST
                    Case "LN"
                        GoTo processTheDIST
                    Case "PLN"
                        GoTo processTheDIST
                    Case "CIR"
                        GoTo processTheDIST
                    Case "SLT"
                        GoTo processTheDIST
                    Case "HEX"
                        GoTo processTheDIST
                    Case "ELL"
                        GoTo processTheDIST
                    Case "UDF"
                        GoTo processTheDIST
                    Case "CYL"
                        GoTo processTheDIST
                    Case "SPH"
                        GoTo processTheDIST
                    Case "CON"
                        GoTo processTheDIST
                    Case "PITCH3"
                        GoTo processTheDIST
                    Case "PITCH4"
                        GoTo processTheDIST
                    Case "TELRILIN_DIST_PT_PLN"
                        GoTo processTheDIST
                    Case "TELRILIN_REF"
                        GoTo processTheDIST
                    Case "TELRILIN_PROFILE"
                        GoTo processTheDIST
                    Case "TELRILIN_DIST_PT_2PT"
                        GoTo processTheDIST
                    Case "TELRILIN_DIST_PT_3PT"
                        GoTo processTheDIST
                    Case "TELRILIN_POS_SQUARE"
                        GoTo processTheDIST
                    Case "MOVE"
                        GoTo processtheMOVE
                    Case "TELRILIN_EDGE"
                        GoTo processtheTELRILIN_EDGE
                    Case "TELRILIN_HOLE"
                        GoTo processtheTELRILIN_EDGE

                    Case Else
                        ' Thrown inside the Try, so it ends in the Catch below as a warning box
                        ' and a False result.
                        Throw New Exception("Unkown OPR type: " & curOPR.OperationType & vbCrLf & vbCrLf & curOPR.Name)

                End Select

processTheDIST:

                If CSVFields.Length >= 4 Then
                    If Not String.IsNullOrEmpty(CSVFields(3)) Then
                        ' A count that is not numeric makes CInt throw, which the Catch turns into
                        ' a warning and False.
                        Dim i = CInt(CSVFields(3))
                        curOPR.NumberOfFeatures = i

                        Select Case curOPR.OperationType
                            Case "TELRILIN_PROFILE", "TELRILIN_POS_SQUARE"
                                ' Here field 4 holds an axis and is counted in field 3, so the
                                ' count is reduced by one. A line with only four fields throws at
                                ' this index.
                                curOPR.Axis = CSVFields(4)
                                'PP0014 TELRILIN_PROFILE,19000400,PROFILE,4, ,FT_16|FT_153|FT_9|FT_32|FT_152|FT_25
                                curOPR.NumberOfFeatures -= 1
                        End Select


                        ' Theoretically It is possible that after the partprogram name there is an entry in the axis field

                    End If

                End If
                ' If field 3 was missing or empty, the loop uses the NumberOfFeatures value curOPR
                ' already held; zero or less runs no pass. Example "OPR,D1,DIST,2,F1,F2": rr=1
                ' reads field 4 "F1", rr=2 reads field 5 "F2". For
                ' "OPR,P1,TELRILIN_PROFILE,3,X,A,B" the count drops to 2 and fields 5 and 6 give
                ' "A" and "B".
                For rr As Integer = 1 To CInt(curOPR.NumberOfFeatures)
                    ' The guard uses the same offset as the read below. Names missing from the end
                    ' of a short line are skipped without error.
                    If CSVFields.Length >= 4 + rr + If(curOPR.OperationType = "TELRILIN_PROFILE" OrElse curOPR.OperationType = "TELRILIN_POS_SQUARE", 1, 0) Then
                        Dim sFeatureName As String = CSVFields(4 + rr - 1)
                        Select Case curOPR.OperationType
                            Case "TELRILIN_PROFILE", "TELRILIN_POS_SQUARE"
                                sFeatureName = CSVFields(4 + rr)
                        End Select
                        If Not String.IsNullOrEmpty(sFeatureName) Then
                            ' For LANROMEX one field may hold several names separated by '|'. Each
                            ' name is added on its own. Other companies add the whole field as one
                            ' name. Empty fields are skipped.
                            If CSVSettings.Firma = ENUM_COMPANIES.LANROMEX Then
                                ' Split keeps empty pieces, so "A||B" adds "A", an empty name and
                                ' "B".
                                Dim FeatureNames As String() = sFeatureName.Split("|"c)
                                For i = 0 To FeatureNames.Length - 1
                                    curOPR.Features.Add(FeatureNames(i))
                                Next
                            Else
                                curOPR.Features.Add(sFeatureName)
                            End If
                        End If
                    End If
                Next
                returnValue = True
                ' Skips the MOVE and EDGE blocks and jumps past End Try to the single Return.
                GoTo TerminateTheFunction

processtheMOVE:

                ' MOVE operations are always rejected, with no message.
                Return False


' Field 3 holds a pair count here, and each pair takes two fields: a role name, then a feature
' name.
processtheTELRILIN_EDGE:

                If CSVFields.Length >= 2 Then
                    If Not String.IsNullOrEmpty(CSVFields(1)) Then
                        curOPR.Name = CSVFields(1)
                    End If

                End If


                If CSVFields.Length >= 4 Then
                    If Not String.IsNullOrEmpty(CSVFields(3)) Then
                        Dim i = CInt(CSVFields(3))
                        curOPR.NumberOfPairs = i
                    End If

                End If

                ' As with NumberOfFeatures, a missing count leaves the earlier NumberOfPairs value
                ' in place for the loop.
                For rr As Integer = 1 To CInt(curOPR.NumberOfPairs)
                    Dim curPair As New oPair()


                    ' Worked indices: rr=1 gives iIndex 5, role in field 4 and feature in field 5.
                    ' rr=2 gives iIndex 7, role in field 6 and feature in field 7. For
                    ' "OPR,E1,TELRILIN_EDGE,2,R1,F1,R2,F2" (8 fields), both pairs pass their
                    ' length guards.
                    Dim iNameIndex = 2 * rr - 1

                    Dim iIndex = 3 + iNameIndex + 1
                    Dim iIndexName = iIndex - 1
                    ' Used only as the length needed before field iIndex can be read; the feature
                    ' name itself comes from iIndex.
                    Dim iIndexFeatureName = iIndex + 1
                    If CSVFields.Length >= iIndex Then
                        If Not String.IsNullOrEmpty(CSVFields(iIndexName)) Then
                            curPair.RoleName = CSVFields(iIndexName)
                        End If
                    End If
                    If CSVFields.Length >= iIndexFeatureName Then
                        If Not String.IsNullOrEmpty(CSVFields(iIndex)) Then
                            curPair.FeatureName = CSVFields(iIndex).Trim()
                        End If
                    End If
                    ' A pair is added on every pass, even when its fields are missing or empty, so
                    ' Pairs always gets one entry per counted pair.
                    curOPR.Pairs.Add(curPair)
                Next

                returnValue = True
                GoTo TerminateTheFunction

            Catch ex As Exception
                MessageBox.Show(ex.Message & ErrorMessage, FunctionName, MessageBoxButton.OK, MessageBoxImage.Warning)
                returnValue = False
            End Try

' Both success paths jump here. The label sits outside the Try, so the value set in the Catch is
' also returned here.
TerminateTheFunction:
            Return returnValue
        End Function

        ''' <summary>
        ''' Removes all spaces, parses with invariant rules that accept a decimal point, a sign and
        ''' group commas, then writes exactly seven decimals with no grouping. Example " 12.5 "
        ''' becomes "12.5000000". Text that does not parse comes back unchanged; Nothing fails at
        ''' Trim, shows a box and returns Nothing.
        ''' </summary>
        Public Shared Function ToMTAFormattedString(sValue As String) As String

            Dim returnValue As String = sValue

            Try
                Dim sCleanValue As String = sValue.Trim().Replace(" ", "")
                Dim numberStyle As NumberStyles = NumberStyles.Number
                Dim usCulture As CultureInfo = CultureInfo.CreateSpecificCulture("en-US")

                Try
                    returnValue = Double.Parse(sCleanValue, numberStyle, CultureInfo.InvariantCulture).ToString("F7", usCulture)
                Catch ex As Exception
                    returnValue = sValue
                End Try

            Catch ex As Exception
                MessageBox.Show(ex.Message, "ClsCSVFeatures - ToMTAFormattedString()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return returnValue
        End Function

        ''' <summary>
        ''' Same as the one-argument form, but the decimal count is chosen by the caller: "3.14159"
        ''' with 2 gives "3.14". A count that "F" does not accept throws in ToString and is caught
        ''' by the inner Try, so the input comes back unchanged.
        ''' </summary>
        Public Shared Function ToMTAFormattedString(sValue As String, _Nachkommastellen As Integer) As String

            Dim returnValue As String = sValue

            Try
                Dim sCleanValue As String = sValue.Trim().Replace(" ", "")
                Dim numberStyle As NumberStyles = NumberStyles.Number
                Dim usCulture As CultureInfo = CultureInfo.CreateSpecificCulture("en-US")

                Try
                    returnValue = Double.Parse(sCleanValue, numberStyle, CultureInfo.InvariantCulture).ToString("F" & _Nachkommastellen, usCulture)
                Catch ex As Exception
                    returnValue = sValue
                End Try

            Catch ex As Exception
                MessageBox.Show(ex.Message, "ClsCSVFeatures - ToMTAFormattedCoordinateString()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return returnValue
        End Function

        ''' <summary>
        ''' Reverses ToMTAFormattedString: "12.5000000" gives 12.5. Text that does not parse, or
        ''' Nothing, shows a warning box and returns NaN, so callers must test for NaN.
        ''' </summary>
        Public Shared Function ToDouble(sMTAFormattedZahl As String) As Double

            Dim returnValue As Double = Double.NaN

            Try
                Dim numberStyle As NumberStyles = NumberStyles.Number
                returnValue = Double.Parse(sMTAFormattedZahl, numberStyle, CultureInfo.InvariantCulture)
            Catch ex As Exception
                MessageBox.Show(ex.Message, "ClsCSVFeatures - ToDouble()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return returnValue
        End Function

        ''' <summary>
        ''' Swaps L and R at index 1 and, for IDs longer than 10 characters, at index 10; all other
        ''' characters stay as they are. Example "XL00000000R5" becomes "XR00000000L5". Nothing or
        ''' an empty ID returns an empty string.
        ''' </summary>
        Public Shared Function Get_MirroredFeatureID(sOriginalFeatureID As String) As String

            Dim returnValue As String = String.Empty

            Try
                If String.IsNullOrEmpty(sOriginalFeatureID) Then
                    Return returnValue
                End If

                Dim FeatureIDChars As Char() = sOriginalFeatureID.ToCharArray()

                If FeatureIDChars.Length > 1 Then
                    Select Case FeatureIDChars(1)
                        Case "L"c
                            FeatureIDChars(1) = "R"c
                        Case "R"c
                            FeatureIDChars(1) = "L"c
                    End Select
                End If

                If FeatureIDChars.Length > 10 Then
                    Select Case FeatureIDChars(10)
                        Case "L"c
                            FeatureIDChars(10) = "R"c
                        Case "R"c
                            FeatureIDChars(10) = "L"c
                    End Select
                End If

                returnValue = Convert.ToString(New String(FeatureIDChars))

            Catch ex As Exception
                MessageBox.Show(ex.Message, "Get_MirroredFeatureID - " & sOriginalFeatureID, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return returnValue
        End Function

    End Class
End Namespace
