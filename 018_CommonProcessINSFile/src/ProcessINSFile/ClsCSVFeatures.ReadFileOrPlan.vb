' Extends the ClsCSVFeatures collection with feature lookups, mapping of CSV feature type codes to
' a PCDLRN.OBTYPE value and an image URI, reading a feature list from a CSV file or an IppDms
' plan, and splitting off measured features. The CSV path sets CSVSettings, ImportFileInfo and the
' header file name first, fills ImportLinesFromCSVFileList from the file or from another
' collection, and then passes those lines to Einlesen_VonStringList for parsing. The plan path
' sets the same shared state and hands all reading to ClsEinlesenIppDMS. Most methods catch their
' own exceptions and show a message box, so callers see a False or Nothing result rather than an
' exception.
Imports System.Collections.ObjectModel
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Windows
Imports System.Windows.Documents
Imports Common.BasisKlassen
Imports Common.CommonEnumerations
Imports Common.Localization.CSVConverterView
Imports Common.ProcessThePPCommands
Imports Common.Resources
Imports Common.SerializableCSVFeature
Imports Common.Math
Imports Common.SerializableCommentClasses

Namespace ProcessINSFile

    Partial Public Class ClsCSVFeatures
        Inherits ObservableCollection(Of ClsCSVFeature)

        ''' <summary>
        '''     Finds the ID in the list of features and operations.
        ''' </summary>
        ''' <param name="ID">The identifier.</param>
        ''' <param name="ListOfFeatureAndOperation">The list of feature and operation.</param>
        ''' <returns>ClsCSVFeature.</returns>
        Public Shared Function Find_CSVFeatureByName(ID As String, ListOfFeatureAndOperation As ICSVFeatures) As ClsCSVFeature
            ' The first match in list order wins. For a CSV_OPR element, the operation's own Name
            ' is checked first, which yields the operation's CSVFeature, and then the Name of each
            ' feature in FeatureInExecutionOrder. String.Equals is ordinal and case-sensitive. The
            ' result is Nothing when nothing matches or when an exception is shown.
            Dim foundFeature As ClsCSVFeature = Nothing
            Try
                For Each oCSVObjekt As ICSVFeature In ListOfFeatureAndOperation
                    If TypeOf oCSVObjekt Is CSV_OPR Then
                        Dim curOperation As CSV_OPR = CType(oCSVObjekt, CSV_OPR)
                        If String.Equals(curOperation.Name, ID) Then
                            foundFeature = curOperation.CSVFeature
                            ' This Exit For leaves the outer loop, because it is not inside the
                            ' inner For Each.
                            Exit For
                        Else
                            For Each curFeature As ClsCSVFeature In curOperation.FeatureInExecutionOrder
                                If String.Equals(curFeature.CSVFeatureName, ID) Then
                                    foundFeature = curFeature
                                    ' This exits only the inner loop over the operation's
                                    ' features, so the check below is needed to stop the outer
                                    ' loop as well.
                                    Exit For
                                End If
                            Next
                            If foundFeature IsNot Nothing Then Exit For
                        End If
                    End If
                    ' The ClsCSVFeature check also runs after an operation that did not match; any
                    ' element that is not a ClsCSVFeature casts to Nothing and is skipped.
                    Dim CSVFeature As ClsCSVFeature = TryCast(oCSVObjekt, ClsCSVFeature)
                    If CSVFeature IsNot Nothing Then
                        If String.Equals(CSVFeature.CSVFeatureName, ID) Then
                            foundFeature = CSVFeature
                            Exit For
                        End If
                    End If
                Next
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Find_CSVFeatureByName", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
            Return foundFeature
        End Function

        ''' <summary>
        ''' ObservableCollection sends both Add and Insert through this override, so every added
        ''' item gets this collection's CSVSettings on its Parent. The base insert runs first, so an
        ''' item whose Parent is Nothing still ends up in the collection; the resulting exception is
        ''' only shown.
        ''' </summary>
        Protected Overrides Sub InsertItem(index As Integer, item As ClsCSVFeature)
            MyBase.InsertItem(index, item)
            Try
                item.Parent.CSVSettings = Me.CSVSettings
            Catch ex As Exception
                MessageBox.Show(ex.Message, "ClsCSVFeatures - InsertItem()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
        End Sub

        ''' <summary>
        ''' Looks only at the top-level items, never at features nested in operations. Uses an exact
        ''' ordinal, case-sensitive comparison and returns the first match, or Nothing.
        ''' </summary>
        Public Function Find(ID As String) As ClsCSVFeature
            Dim gefundenesFeature As ClsCSVFeature = Nothing
            For Each oFeature As ClsCSVFeature In Me
                If String.Equals(oFeature.CSVFeatureName, ID) Then
                    gefundenesFeature = oFeature
                    Exit For
                End If
            Next
            Return gefundenesFeature
        End Function

        ''' <summary>
        ''' ID is used as a regular expression pattern, and a feature is taken only when the pattern
        ''' matches exactly once in its name. For example, pattern "P1" accepts "P1" and "AP1" but
        ''' rejects "P1_P1" with 2 matches. Metacharacters such as "." are not escaped, and an
        ''' invalid pattern throws from the Regex constructor, which nothing here catches.
        ''' </summary>
        Public Function FindMatch(ID As String) As ClsCSVFeature
            Dim gefundenesFeature As ClsCSVFeature = Nothing
            Dim regex As New Regex(ID)
            For Each oFeature As ClsCSVFeature In Me
                If regex.Matches(oFeature.CSVFeatureName).Count = 1 Then
                    gefundenesFeature = oFeature
                    Exit For
                End If
            Next
            Return gefundenesFeature
        End Function

        ''' <summary>
        ''' Works in two passes. The first sets the type and the image from CSVFeatureType; the
        ''' second, for three ENUM_COMPANIES settings, can overwrite that result based on the
        ''' feature name. A type code that no Case covers leaves both properties as they were,
        ''' unless the second pass changes them.
        ''' </summary>
        Public Sub FindPCDTypeAndAssignAssociatedImage(ByRef curCSVFeature As ClsCSVFeature)
            Try
                Select Case curCSVFeature.CSVFeatureType
                    Case "PT"
                        If CSVSettings.Firma = ENUM_COMPANIES.WOB Then
                            ' Throws when the name is shorter than 3 characters; the outer Catch
                            ' shows the error, and no property has been assigned at that point.
                            ' For example, "HOLE_PIT" gives "PIT".
                            Dim lastThreeCharacters As String = curCSVFeature.CSVFeatureName.Substring(curCSVFeature.CSVFeatureName.Length() - 3, 3)
                            If lastThreeCharacters = "PIT" OrElse lastThreeCharacters = "SYM" Then
                                curCSVFeature.PCDFeatureFeatureType = PCDLRN.OBTYPE.OB_TYPE_PATTERN_PIT
                                curCSVFeature.PCDFeatureBitmapSourceUri = GlobalImageSourceUriClass.DIMENSION_LOCATION
                                ' Exit Sub also skips the company-specific override pass below.
                                Exit Sub
                            End If
                        End If
                        ' A "PT" feature becomes a vector point whenever the company check or the
                        ' suffix check fails.
                        curCSVFeature.PCDFeatureFeatureType = PCDLRN.OBTYPE.OB_TYPE_VECTOR
                        curCSVFeature.PCDFeatureBitmapSourceUri = GlobalImageSourceUriClass.AUTO_VECTOR_FEATURE

                    Case "BPT"
                        curCSVFeature.PCDFeatureFeatureType = PCDLRN.OBTYPE.OB_TYPE_EDGE
                        curCSVFeature.PCDFeatureBitmapSourceUri = GlobalImageSourceUriClass.AUTO_EDGE_FEATURE

                    Case "LN"
                        curCSVFeature.PCDFeatureFeatureType = PCDLRN.OBTYPE.OB_TYPE_AUTO_LINE
                        curCSVFeature.PCDFeatureBitmapSourceUri = GlobalImageSourceUriClass.AUTO_LINE_FEATURE

                    Case "CIR"
                        curCSVFeature.PCDFeatureFeatureType = PCDLRN.OBTYPE.OB_TYPE_AUTO_CIRCLE
                        curCSVFeature.PCDFeatureBitmapSourceUri = GlobalImageSourceUriClass.AUTO_CIRCLE_FEATURE

                    Case "SLT"
                        ' Only an Attr1 of exactly "FLAT" gives a square slot; any other value,
                        ' including an empty one, gives a round slot.
                        Select Case curCSVFeature.Attr1
                            Case "FLAT"
                                curCSVFeature.PCDFeatureFeatureType = PCDLRN.OBTYPE.OB_TYPE_AUTO_SQUARESLOT
                                curCSVFeature.PCDFeatureBitmapSourceUri = GlobalImageSourceUriClass.AUTO_SQUARESLOT_FEATURE

                            Case Else
                                curCSVFeature.PCDFeatureFeatureType = PCDLRN.OBTYPE.OB_TYPE_AUTO_ROUNDSLOT
                                curCSVFeature.PCDFeatureBitmapSourceUri = GlobalImageSourceUriClass.AUTO_ROUNDSLOT_FEATURE

                        End Select

                    Case "PLN"
                        curCSVFeature.PCDFeatureFeatureType = PCDLRN.OBTYPE.OB_TYPE_AUTO_PLANE
                        curCSVFeature.PCDFeatureBitmapSourceUri = GlobalImageSourceUriClass.AUTO_PLANE_FEATURE

                    Case "CYL"
                        curCSVFeature.PCDFeatureFeatureType = PCDLRN.OBTYPE.OB_TYPE_AUTO_CYLINDER
                        curCSVFeature.PCDFeatureBitmapSourceUri = GlobalImageSourceUriClass.AUTO_CYLINDER_FEATURE

                    Case "SPH"
                        curCSVFeature.PCDFeatureFeatureType = PCDLRN.OBTYPE.OB_TYPE_AUTO_SPHERE
                        curCSVFeature.PCDFeatureBitmapSourceUri = GlobalImageSourceUriClass.AUTO_SPHERE_FEATURE

                    Case "CON"
                        curCSVFeature.PCDFeatureFeatureType = PCDLRN.OBTYPE.OB_TYPE_AUTO_CONE
                        curCSVFeature.PCDFeatureBitmapSourceUri = GlobalImageSourceUriClass.AUTO_CONE_FEATURE

                    Case "HEX"
                        curCSVFeature.PCDFeatureFeatureType = PCDLRN.OBTYPE.OB_TYPE_AUTO_POLYGON
                        curCSVFeature.PCDFeatureBitmapSourceUri = GlobalImageSourceUriClass.AUTO_POLYGON_FEATURE

                    Case "ELL"
                        curCSVFeature.PCDFeatureFeatureType = PCDLRN.OBTYPE.OB_TYPE_AUTO_ELLIPSE
                        curCSVFeature.PCDFeatureBitmapSourceUri = GlobalImageSourceUriClass.AUTO_ELLIPSE_FEATURE

                    Case "SLT-C"
                        curCSVFeature.PCDFeatureFeatureType = PCDLRN.OBTYPE.OB_TYPE_CONS_SLOT
                        curCSVFeature.PCDFeatureBitmapSourceUri = GlobalImageSourceUriClass.CONST_SLOT

                    Case "CIR-C"
                        curCSVFeature.PCDFeatureFeatureType = PCDLRN.OBTYPE.OB_TYPE_CONS_CIRCLE
                        curCSVFeature.PCDFeatureBitmapSourceUri = GlobalImageSourceUriClass.CONST_CIRCLE

                    Case "PLN-C"
                        curCSVFeature.PCDFeatureFeatureType = PCDLRN.OBTYPE.OB_TYPE_CONS_PLANE
                        curCSVFeature.PCDFeatureBitmapSourceUri = GlobalImageSourceUriClass.CONST_PLANE

                    Case "LN-C"
                        curCSVFeature.PCDFeatureFeatureType = PCDLRN.OBTYPE.OB_TYPE_CONS_LINE
                        curCSVFeature.PCDFeatureBitmapSourceUri = GlobalImageSourceUriClass.CONST_LINE

                    Case "PT-C"
                        curCSVFeature.PCDFeatureFeatureType = PCDLRN.OBTYPE.OB_TYPE_CONS_POINT
                        curCSVFeature.PCDFeatureBitmapSourceUri = GlobalImageSourceUriClass.CONST_POINT

                    Case "UDF"
                        curCSVFeature.PCDFeatureFeatureType = PCDLRN.OBTYPE.OB_TYPE_NO_TYPE
                        curCSVFeature.PCDFeatureBitmapSourceUri = GlobalImageSourceUriClass.EMPTY

                    ' Five distance codes share one dimension type and one image.
                    Case "DIST", "DIST-C", "ADIS-C", "TELRILIN_DIST_PT_2PT", "TELRILIN_DIST_PT_3PT"
                        curCSVFeature.PCDFeatureFeatureType = PCDLRN.OBTYPE.OB_TYPE_DISTANCE_DIM
                        curCSVFeature.PCDFeatureBitmapSourceUri = GlobalImageSourceUriClass.DIMENSION_DISTANCE

                    Case "SEC"
                        curCSVFeature.PCDFeatureFeatureType = PCDLRN.OBTYPE.OB_TYPE_USERDEF
                        curCSVFeature.PCDFeatureBitmapSourceUri = GlobalImageSourceUriClass.USERDEFINED_FEATURE
                End Select
                ' Runs after the type-code Select, so a match here overrides the type and the
                ' image already set, whatever the CSVFeatureType.
                Select Case CSVSettings.Firma
                    Case ENUM_COMPANIES.IXVIVAN, ENUM_COMPANIES.VW, ENUM_COMPANIES.GALVATEC
                        Dim mst As String = curCSVFeature.MSTName
                        Dim verbindungskenner As String = String.Empty
                        ' Only names of exactly 14 characters qualify, and Substring(12, 2) then
                        ' takes the last two. For example, a 14-character name ending in "LC"
                        ' becomes a sphere. Names of any other length keep the first-pass result.
                        If curCSVFeature.CSVFeatureName.Length = 14 Then
                            verbindungskenner = curCSVFeature.CSVFeatureName.Substring(12, 2)
                            Select Case verbindungskenner
                                Case "LA", "LF"  'conical Feature
                                    curCSVFeature.PCDFeatureFeatureType = PCDLRN.OBTYPE.OB_TYPE_AUTO_CONE
                                    curCSVFeature.PCDFeatureBitmapSourceUri = GlobalImageSourceUriClass.AUTO_CONE_FEATURE

                                Case "LC"  'Spherical Feature
                                    curCSVFeature.PCDFeatureFeatureType = PCDLRN.OBTYPE.OB_TYPE_AUTO_SPHERE
                                    curCSVFeature.PCDFeatureBitmapSourceUri = GlobalImageSourceUriClass.AUTO_SPHERE_FEATURE

                                Case "LD", "LB", "LG"  'cylindric Feature
                                    curCSVFeature.PCDFeatureFeatureType = PCDLRN.OBTYPE.OB_TYPE_AUTO_CYLINDER
                                    curCSVFeature.PCDFeatureBitmapSourceUri = GlobalImageSourceUriClass.AUTO_CYLINDER_FEATURE

                                Case "LE", "HK", "CK"  'circular Feature
                                    curCSVFeature.PCDFeatureFeatureType = PCDLRN.OBTYPE.OB_TYPE_AUTO_CIRCLE
                                    curCSVFeature.PCDFeatureBitmapSourceUri = GlobalImageSourceUriClass.AUTO_CIRCLE_FEATURE

                                Case "DK", "IK" 'round slot
                                    curCSVFeature.PCDFeatureFeatureType = PCDLRN.OBTYPE.OB_TYPE_AUTO_ROUNDSLOT
                                    curCSVFeature.PCDFeatureBitmapSourceUri = GlobalImageSourceUriClass.AUTO_ROUNDSLOT_FEATURE

                                Case "EK" 'square slot
                                    curCSVFeature.PCDFeatureFeatureType = PCDLRN.OBTYPE.OB_TYPE_AUTO_SQUARESLOT
                                    curCSVFeature.PCDFeatureBitmapSourceUri = GlobalImageSourceUriClass.AUTO_SQUARESLOT_FEATURE

                            End Select
                        End If
                End Select

            Catch ex As Exception
                ' The error title combines the class constant and the method name, for example
                ' "<ConstClassName> - FindPCDTypeAndAssignAssociatedImage".
                Dim methodname As String = String.Format("{0} - {1}", ConstClassName, NameOf(FindPCDTypeAndAssignAssociatedImage))
                MessageBox.Show(ex.Message, methodname, MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
        End Sub

        ''' <summary>
        ''' Rewrites the file in place with every control character removed from each line. Line
        ''' breaks survive because ReadLine strips them and WriteLine adds new ones. Tabs are
        ''' control characters and are dropped, so "A&lt;tab&gt;B" becomes "AB" and tab-separated
        ''' columns run together. Both streams use code page 1252, like the read in
        ''' Einlesen_DerStringListAusDatei.
        ''' </summary>
        Public Shared Sub SubCleanCSVDatei(sFile As String)
            ' Code page 1252 needs the CodePagesEncodingProvider, as in Einlesen_DerStringListAusDatei.
            Text.Encoding.RegisterProvider(System.Text.CodePagesEncodingProvider.Instance)
            ' The reader is built with byte order mark detection, so a file that starts with a BOM
            ' is read in the encoding that mark indicates, while the writer always writes code
            ' page 1252.
            Dim codePageEncoding As System.Text.Encoding = System.Text.Encoding.GetEncoding(1252)
            ' temp file
            Dim sFile2 As String = sFile & "_tmp"
            ' stream file
            Using fs As New FileStream(sFile, FileMode.Open, FileAccess.Read)
                ' reader text
                Using sr As New StreamReader(fs, codePageEncoding, True)
                    ' Removes a temp file left over from an earlier run. Any failure is ignored
                    ' here, but a file that still exists makes FileMode.CreateNew below throw an
                    ' IOException, and the original file then stays unchanged.
                    Try
                        File.Delete(sFile2)
                    Catch
                    End Try
                    ' writer text
                    Using fs2 As New FileStream(sFile2, FileMode.CreateNew, FileAccess.Write)
                        ' writer stream
                        Using sw As New StreamWriter(fs2, codePageEncoding)
                            ' A line that holds only control characters is still written, as an
                            ' empty line, so the line count stays the same.
                            Do Until (sr.EndOfStream)
                                Dim sLine As String = sr.ReadLine
                                Dim sNewLine As String = ""
                                ' find sonder charactere
                                For Each iChar As Char In sLine
                                    If Not Char.IsControl(iChar) Then sNewLine &= CStr(iChar)
                                Next
                                ' write newline
                                sw.WriteLine(sNewLine)
                            Loop
                        End Using
                    End Using
                End Using
            End Using
            ' The Using blocks have released both files by now. The original is deleted only after
            ' the temp file is fully written; File.Move then gives the temp file the original name.
            File.Delete(sFile)
            File.Move(sFile2, sFile)
        End Sub

        ''' <summary>
        ''' Get and Set pass straight through to the backing field, with no checks and no change
        ''' notification.
        ''' </summary>
        Public Property EinlesenBMWCSV As ClsEinlesenBMWCSV
            Get
                Return _EinlesenBMWCSV
            End Get
            Set(value As ClsEinlesenBMWCSV)
                _EinlesenBMWCSV = value
            End Set
        End Property

        ''' <summary>
        ''' Returns True only when reading the lines and parsing them both finish without an
        ''' exception. Any error is shown in a message box and gives False. The lines come from the
        ''' file for ImportFile and ImportPP, come from locAllCSVFeatures for ApplicationImportFile,
        ''' and any other Operation throws.
        ''' </summary>
        Public Function Einlesen_CSVDatei(sInsDatei As String,
                                          ByRef locAllCSVFeatures As ClsCSVFeatures,
                                          CurrentCSVSettings As oCSVSettings,
                                          Operation As ENUM_OPERATION,
                                          Optional progress As IProgress(Of ClsStatusBarInfo) = Nothing,
                                          Optional cancellationToken As System.Threading.CancellationToken = Nothing) As Boolean
            Dim functionReturnValue As Boolean = False
            Dim curRowIndex As Integer
            Dim methodname As String = String.Format("{0} - {1}", ConstClassName, NameOf(Einlesen_CSVDatei))

            Try

                Dim fiInsDatei As FileInfo = New FileInfo(sInsDatei)
                FileInfoCSVFile = fiInsDatei
                ImportFileInfo = fiInsDatei
                CSVFileHeader.FileName = fiInsDatei.Name
                ' The settings have to be in place before the file is read, because
                ' Einlesen_DerStringListAusDatei branches on CSVSettings.Firma.
                CSVSettings = CurrentCSVSettings
                locAllCSVFeatures.CSVSettings = CurrentCSVSettings
                Dim curSelectedLanguage As String = CurrentCSVSettings.SelectedLanguage

                Dim sbStatusBarInfo As New ClsStatusBarInfo
                sbStatusBarInfo.Operation = Operation
                sbStatusBarInfo.Message = $"{Localize.Activity.Activity_Read} {fiInsDatei.Name}"
                sbStatusBarInfo.HasAllDefined = True
                sbStatusBarInfo.IsIndeterminate = False

                Dim listOfCSVOperation As New List(Of CSV_OPR)
                Dim listOfCSV_MST As New List(Of oCSV_MST)
                Dim listOfTolerances As New List(Of CSV_TG)
                Dim listOfTexts As New List(Of CSV_TOL)
                Dim listOfMKS As New List(Of CSV_TXT)
                Dim listOfFeatures As New List(Of ClsCSVFeature)
                Trace.WriteLine("Einlesen_CSVDatei - Entry ----------------------------------------------------------")
                Trace.Flush()
                ' Starts empty; each supported Operation branch below replaces this list.
                ImportLinesFromCSVFileList = New List(Of String)

                Select Case Operation
                    Case ENUM_OPERATION.ImportFile, ENUM_OPERATION.ImportPP
                        ' Einlesen_DerStringListAusDatei already shows its own error. The
                        ' exception thrown here also keeps parsing from running and makes this
                        ' method return False.
                        If Einlesen_DerStringListAusDatei(sInsDatei, ImportLinesFromCSVFileList) Then
                        Else
                            Throw New Exception("Could NOT read from file")
                        End If
                    Case ENUM_OPERATION.ApplicationImportFile
                        ' The lines are taken from locAllCSVFeatures as they are, without reading
                        ' the file again.
                        ImportLinesFromCSVFileList = locAllCSVFeatures.ImportLinesFromCSVFileList
                    Case Else
                        ' Enum.GetName gives the member name of the unsupported value, which the
                        ' exception message then includes.
                        Dim errormsg As String = System.Enum.GetName(Operation.[GetType](), Operation)
                        Throw New Exception($"Unsupported Operation: {errormsg}")
                End Select

                ' Progress and cancellation are passed on to the parser. An exception there skips
                ' the True assignment below.
                Einlesen_VonStringList(fiInsDatei, ImportLinesFromCSVFileList, locAllCSVFeatures, Operation, progress, cancellationToken)
                functionReturnValue = True

            Catch ex As Exception
                MessageBox.Show(ex.Message & vbCrLf & vbCrLf & "Zeile " & curRowIndex + 1, methodname, MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
            Return functionReturnValue
        End Function

        ''' <summary>
        ''' On success, all lines are assigned to the ByRef list and True is returned. On any
        ''' exception, the list keeps its previous value and False is returned. An empty file gives
        ''' an empty list and True. CSVSettings has to be set first, because it is read for every
        ''' line.
        ''' </summary>
        Private Function Einlesen_DerStringListAusDatei(sInsDatei As String, ByRef _LinesFromCSVFile As List(Of String)) As Boolean
            Dim functionReturnValue As Boolean = False
            Dim methodname As String = String.Format("{0} - {1}", ConstClassName, NameOf(Einlesen_DerStringListAusDatei))

            Try

                Dim allLines As New List(Of String)
                Dim codePageEncoding As System.Text.Encoding
                Text.Encoding.RegisterProvider(System.Text.CodePagesEncodingProvider.Instance)
                codePageEncoding = System.Text.Encoding.GetEncoding(1252)

                Using DerStreamReader As StreamReader = New StreamReader(sInsDatei, codePageEncoding, True)
                    ' Peek returns -1 at the end of the stream, so the loop reads every line,
                    ' including a final line that has no line break.
                    While DerStreamReader.Peek() <> -1
                        Dim newline As String = DerStreamReader.ReadLine
                        Select Case CSVSettings.Firma
                            Case ENUM_COMPANIES.IXVIVAN, ENUM_COMPANIES.VW, ENUM_COMPANIES.GALVATEC
                                ' For these three company settings, every double quote is removed,
                                ' including escaped ones. For example, "A";"B" becomes A;B, and a
                                ' value with "" inside it loses both quotes.
                                newline = newline.Replace("""", "")
                        End Select
                        allLines.Add(newline)
                    End While
                End Using
                _LinesFromCSVFile = allLines
                functionReturnValue = True

            Catch ex As Exception
                MessageBox.Show(ex.Message, methodname, MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try

            Return functionReturnValue

        End Function

        ''' <summary>
        ''' Sets ImportFileInfo, the header file name and CSVSettings like the CSV path, but not
        ''' FileInfoCSVFile, and leaves all reading and parsing to ClsEinlesenIppDMS. Its Einlesen
        ''' result becomes the return value. An exception from its constructor or from Einlesen is
        ''' shown and gives False.
        ''' </summary>
        Public Function Einlesen_FromIppDmsPlan(ByVal sInsDatei As String, ByRef locAllCSVFeatures As ClsCSVFeatures, CurrentCSVSettings As oCSVSettings, Operation As ENUM_OPERATION, Optional progress As IProgress(Of ClsStatusBarInfo) = Nothing, Optional cancellationToken As System.Threading.CancellationToken = Nothing) As Boolean
            Dim methodname As String = $"{ConstClassName} {NameOf(Einlesen_FromIppDmsPlan)}"
            Dim functionReturnValue As Boolean = False
            Dim curRowIndex As Integer

            Try

                Dim fiInsDatei As FileInfo = New FileInfo(sInsDatei)
                ImportFileInfo = fiInsDatei
                CSVFileHeader.FileName = fiInsDatei.Name
                CSVSettings = CurrentCSVSettings
                locAllCSVFeatures.CSVSettings = CurrentCSVSettings
                Dim sbStatusBarInfo As New ClsStatusBarInfo
                sbStatusBarInfo.Operation = Operation
                sbStatusBarInfo.Message = $"{Localize.Activity.Activity_Read} {fiInsDatei.Name}"
                sbStatusBarInfo.HasAllDefined = True
                sbStatusBarInfo.IsIndeterminate = False

                Trace.WriteLine("Einlesen_IppDmsPlan - Entry ----------------------------------------------------------")
                Trace.Flush()
                Dim EinlesenIppDMS As New ClsEinlesenIppDMS(fiInsDatei, locAllCSVFeatures, cancellationToken, progress)
                functionReturnValue = EinlesenIppDMS.Einlesen()

                ' The exit trace line is written only when no exception was raised.
                Trace.WriteLine("Einlesen_FromIppDmsPlan Exit ----------------------------------------------------------")
                Trace.Flush()
            Catch ex As Exception
                MessageBox.Show(ex.Message & vbCrLf & vbCrLf & "Zeile " & curRowIndex + 1, methodname, MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
            Return functionReturnValue
        End Function

        ''' <summary>
        ''' Only for the ENUM_COMPANIES.VALVIVIA setting, the input is split in order. Measured
        ''' features are appended to AllMeasuredFeatures, and the rest go into a new list that is
        ''' returned. For every other setting, the input is returned unchanged and
        ''' AllMeasuredFeatures is not touched.
        ''' </summary>
        Public Function FilterTheMeasuredFeatures(csvFeaturesAndOperations As ICSVFeatures) As ICSVFeatures
            Dim resultCSVFeatures As ICSVFeatures = csvFeaturesAndOperations
            Dim methodname As String = $"{ConstClassName} {NameOf(FilterTheMeasuredFeatures)}()"
            Try
                ' The new list is created for every setting but replaces the result only in the
                ' VALVIVIA branch.
                Dim CSVFeaturesWithoutMeasuredFeatures = New ICSVFeatures

                Select Case CSVSettings.Firma
                    Case ENUM_COMPANIES.VALVIVIA
                        For Each curFeature In csvFeaturesAndOperations
                            If curFeature.IsMeasuredFeature Then
                                ' AllMeasuredFeatures is appended to and never cleared here, so a
                                ' second call with the same input adds the same features again.
                                AllMeasuredFeatures.Add(curFeature)
                            Else
                                CSVFeaturesWithoutMeasuredFeatures.Add(curFeature)
                            End If
                        Next
                        resultCSVFeatures = CSVFeaturesWithoutMeasuredFeatures
                End Select

            Catch ex As Exception
                ' After an exception, the original input is returned, while AllMeasuredFeatures
                ' may already hold the features appended before the failure.
                MessageBox.Show(ex.Message, methodname, MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
            Return resultCSVFeatures

        End Function

    End Class
End Namespace
