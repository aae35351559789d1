' Checks a parsed CSV feature set for repeated IDs, looks up features and operations by name,
' regex or nearest position, and supplies filter predicates for collection views.
' AreDuplicateFeaturesPresentInTheCSVFiles walks AllCSVFeaturesAndOperations, rebuilds
' FeaturesDictionary and DuplicateFeaturesDictionary on each call and adds error entries to
' StatusFeatures. Most lookups scan a list in order and return the first match, or Nothing when
' there is none; any exception is shown in a MessageBox and the default result is returned. Some
' instance lookups put the wanted ID into the field i_IDToFind before searching, because a list
' predicate receives only the item. ApplyFinalExecutionOrder builds
' AllCSVFeaturesAndOperationsInExecutionOrder and marks every entry as not yet written.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports System.Threading
Imports System.Windows
Imports Common.SerializableCommentClasses
Imports Common.BasisKlassen
Imports Common.CommonEnumerations
Namespace ProcessINSFile
Partial Public Class ClsCSVFeatures
    Inherits ObservableCollection(Of ClsCSVFeature)

    ''' <summary>
    ''' Checks all features and operations for IDs that are present more than once
    ''' </summary>
    ''' <returns>True if at least one duplicate was found</returns>
    Public Function AreDuplicateFeaturesPresentInTheCSVFiles() As Boolean
        ' Stays False unless at least one repeat is recorded, and also when an exception is caught
        ' part way through the scan.
        Dim locRet As Boolean = False
        Dim mname As String = String.Format("{0} {1}()", ConstClassName, NameOf(AreDuplicateFeaturesPresentInTheCSVFiles))
        Dim locMessage As String
        Try
            ' Both dictionaries are replaced on every call, so results from an earlier check never
            ' carry over. FeaturesDictionary is keyed by ID with the default ordinal,
            ' case-sensitive comparer.
            DuplicateFeaturesDictionary = New Dictionary(Of Integer, ICSVFeature)
            FeaturesDictionary = New Dictionary(Of String, ICSVFeature)

            For Each locFeatureOrOPR As ICSVFeature In AllCSVFeaturesAndOperations
                Dim locOPR As CSV_OPR = TryCast(locFeatureOrOPR, CSV_OPR)
                ' An operation with no CSVFeature gets a placeholder built from its own ID, line
                ' number and file name, so GetCSVFeature below has something to report line and
                ' file from.
                If Not locOPR Is Nothing AndAlso locOPR.CSVFeature Is Nothing Then
                    locOPR.CSVFeature = New ClsCSVFeature With {.ID = locFeatureOrOPR.ID, .LineNumberInCSVFile = locOPR.LineNumberInCSVFile, .CSVFileName = locOPR.CSVFileName}
                End If

                Dim locCSVFeature As ClsCSVFeature = locFeatureOrOPR.GetCSVFeature
                If locCSVFeature Is Nothing Then
                    ' Pauses an attached debugger when an entry still yields no ClsCSVFeature;
                    ' without a debugger execution simply continues.
                    Debugger.Break()
                End If

                ' TryAdd keeps the first occurrence of each ID and returns False for every later
                ' one, which then counts as a repeat.
                If Not FeaturesDictionary.TryAdd(locFeatureOrOPR.ID, locFeatureOrOPR) Then
                    Dim locFirstFeature As ICSVFeature = Nothing
                    ' The IsPresentInCSVMoreThanOnce flag makes sure the first occurrence is
                    ' flagged and reported only once, however many repeats follow. Example: IDs A,
                    ' B, A, A give one entry for the first A plus one for each of the two later
                    ' A's, three status errors in all.
                    If FeaturesDictionary.TryGetValue(locFeatureOrOPR.ID, locFirstFeature) AndAlso Not locFirstFeature.IsPresentInCSVMoreThanOnce Then
                        locFirstFeature.IsPresentInCSVMoreThanOnce = True
                        locMessage = String.Format("{0}: {1} {2}: {3}", "Line", locFirstFeature.GetCSVFeature.LineNumberInCSVFile, "File", locFirstFeature.CSVFileName)
                        StatusFeatures.Add(New ClsStatusFeature(locFirstFeature.GetCSVFeature, ENUM_STATUS.STATUS_ERROR, ENUM_STATUS_TYPE.STATUS_FEATURE_EXISTS_MORE_THAN_ONCE, "The feature exists more than once", locMessage))
                    End If

                    ' Keys are numbered 1, 2, 3… in the order repeats are met, so the dictionary
                    ' behaves like an ordered list of every occurrence after the first.
                    DuplicateFeaturesDictionary.Add(DuplicateFeaturesDictionary.Keys.Count + 1, locFeatureOrOPR)
                    locMessage = String.Format("{0}: {1} {2}: {3}", "Line", locCSVFeature.LineNumberInCSVFile, "File", locCSVFeature.CSVFileName)
                    StatusFeatures.Add(New ClsStatusFeature(locCSVFeature, ENUM_STATUS.STATUS_ERROR, ENUM_STATUS_TYPE.STATUS_FEATURE_EXISTS_MORE_THAN_ONCE, "The feature exists more than once", locMessage))
                End If
            Next

            ' Any recorded repeat makes the result True; the details stay in
            ' DuplicateFeaturesDictionary and StatusFeatures for the caller.
            If DuplicateFeaturesDictionary.Keys.Count > 0 Then
                locRet = True
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, mname, MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
        Return locRet
    End Function

    ''' <summary>
    ''' Gets the arm assignment of a feature by its Y coordinate
    ''' </summary>
    ''' <param name="locCSVFeature">Feature to check</param>
    ''' <returns>NOTDEFINED if no assignment is possible</returns>
    Public Shared Function Get_ArmAssignment(locCSVFeature As ClsCSVFeature) As ENUM_ARMASSIGNMENT
        ' Stays NOTDEFINED for a null feature, an empty Y, an import setting that disables arm
        ' assignment, or a Y that cannot be converted.
        Dim locArmAssignment As ENUM_ARMASSIGNMENT = ENUM_ARMASSIGNMENT.NOTDEFINED
        Try
            If Not locCSVFeature Is Nothing AndAlso Not String.Equals(locCSVFeature.Y, String.Empty) Then
                If locCSVFeature.CSVSettings.IsAssignArmEnvironmentDuringImport Then
                    ' CDbl converts using the current culture. Y = "-12.5" or "0" gives ARM1 and Y
                    ' = "3" gives ARM2. A non-numeric Y throws, shows a message and leaves
                    ' NOTDEFINED.
                    If CDbl(locCSVFeature.Y) <= 0 Then
                        locArmAssignment = ENUM_ARMASSIGNMENT.ARM1
                    Else
                        locArmAssignment = ENUM_ARMASSIGNMENT.ARM2
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Get_ArmAssignment", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
        Return locArmAssignment
    End Function

    Public Function FindCSVFeatureByName(ID As String) As ClsCSVFeature
        ' The ID is stored in i_IDToFind before Find is called, so the field always holds the last
        ' ID requested.
        i_IDToFind = ID
        Dim locCSVFeature As ClsCSVFeature = Find(ID)
        Return locCSVFeature
    End Function

    ''' <summary>
    ''' Finds in given List of strings a corresponding oCSVMST
    ''' </summary>
    ''' <param name="ID">ID of message strategy feature</param>
    ''' <param name="ListOfMST">List of message strategies</param>
    ''' <returns>If not found NULL</returns>
    Public Shared Function FindMSTByName(ID As String, ListOfMST As List(Of oCSV_MST)) As oCSV_MST
        Dim locCSVMSTFeature As oCSV_MST = Nothing
        Try
            ' List.Find takes a predicate that receives only the item, so the wanted ID travels
            ' inside a MyCSV_MSTPredicate instance and CompareNames is passed as the predicate.
            Dim mySearch As New MyCSV_MSTPredicate(ID)

            ' List.Find returns the first match in list order, or Nothing when none matches. A
            ' null list throws, which is caught and reported.
            Dim locMST As oCSV_MST = ListOfMST.Find(AddressOf mySearch.CompareNames)

            If Not locMST Is Nothing Then
                locCSVMSTFeature = locMST
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "FindMSTByName", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
        Return locCSVMSTFeature
    End Function


    ''' <summary>
    ''' Finds in given List of strings a corresponding CSV_TXT
    ''' </summary>
    ''' <param name="ID">ID of text feature</param>
    ''' <param name="ListOfTXTFeature">List of TXT features</param>
    ''' <returns>If not found NULL</returns>
    Public Shared Function FindTXTByName(ID As String, ListOfTXTFeature As List(Of CSV_TXT)) As CSV_TXT
        Dim locCSVTXTFeature As CSV_TXT = Nothing
        Try
            ' Same predicate-object pattern as FindMSTByName: MyCSV_TXTPredicate carries the ID
            ' and CompareNames tests each item.
            Dim mySearch As New MyCSV_TXTPredicate(ID)

            Dim locTXTFeature As CSV_TXT = ListOfTXTFeature.Find(AddressOf mySearch.CompareNames)

            If Not locTXTFeature Is Nothing Then
                locCSVTXTFeature = locTXTFeature
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "FindTXTByName", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
        Return locCSVTXTFeature
    End Function


    ''' <summary>
    ''' Finds in given List of strings a corresponding oCSVTG
    ''' </summary>
    ''' <param name="ID">ID of message strategy feature</param>
    ''' <param name="ListOfTG">List of TG features</param>
    ''' <returns>If not found NULL</returns>
    Public Shared Function FindTGByName(ID As String, ListOfTG As List(Of CSV_TG)) As CSV_TG
        Dim locCSVTGFeature As CSV_TG = Nothing
        Try
            ' MyCSV_TGPredicate carries the ID, and List.Find returns the first CSV_TG its
            ' CompareNames accepts, or Nothing.
            Dim mySearch As New MyCSV_TGPredicate(ID)

            Dim locTG As CSV_TG = ListOfTG.Find(AddressOf mySearch.CompareNames)

            If Not locTG Is Nothing Then
                locCSVTGFeature = locTG
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "FindTGByName", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
        Return locCSVTGFeature
    End Function


    ''' <summary>
    ''' Finds in given List of strings a corresponding CSV_TOL
    ''' </summary>
    ''' <param name="ID">ID of message strategy feature</param>
    ''' <param name="ListOfTOL">List of TOL features</param>
    ''' <returns>If not found NULL</returns>
    Public Shared Function FindTOLByName(ID As String, ListOfTOL As List(Of CSV_TOL)) As CSV_TOL
        Dim locCSVTOLFeature As CSV_TOL = Nothing
        Try
            ' MyCSV_TOLPredicate carries the ID, and List.Find returns the first CSV_TOL its
            ' CompareNames accepts, or Nothing.
            Dim mySearch As New MyCSV_TOLPredicate(ID)

            Dim locTOL As CSV_TOL = ListOfTOL.Find(AddressOf mySearch.CompareNames)

            If Not locTOL Is Nothing Then
                locCSVTOLFeature = locTOL
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "FindTOLByName", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
        Return locCSVTOLFeature
    End Function

    ''' <summary>
    ''' Treats ID as a regex pattern, collects the features it matches, then returns the one whose
    ''' Center is nearest to CSVMarginFeature, but only within a distance of 20. Otherwise the
    ''' result is Nothing.
    ''' </summary>
    Public Function FindClosestCSVFeatureByRegex(ID As String, CSVMarginFeature As ClsCSVFeature) As ClsCSVFeature
        Dim locCSVFeature As ClsCSVFeature = Nothing
        Try
            Dim ListOfCSVFeatures As New ICSVFeatures

            ' The pattern is compiled as given. An invalid pattern throws, which is caught and
            ' reported, and the result stays Nothing.
            Dim locRegex As New System.Text.RegularExpressions.Regex(ID)
            For Each locFeature As ClsCSVFeature In Me
                Dim matches As MatchCollection = locRegex.Matches(locFeature.CSVFeatureName)

                ' Only names with exactly one match become candidates; a name matched zero times
                ' or two or more times is skipped.
                If matches.Count = 1 Then
                    ListOfCSVFeatures.Add(locFeature)
                End If
            Next locFeature

            If ListOfCSVFeatures.Count = 0 Then
                Return Nothing
            Else
                '' Now we have to find the closest because there might be more than one with the same regex

                Dim ShortestDistance As Double = Double.MaxValue
                Dim ShortestDistanceFeature As ClsCSVFeature = Nothing

                For Each locFeature As ClsCSVFeature In ListOfCSVFeatures
                    ' Distance is the length of the vector between the two centers.
                    Dim locLinearVektor = CSVMarginFeature.Center - locFeature.Center
                    Dim LocDistance = locLinearVektor.Lenght

                    ' The strict comparison keeps the earlier candidate on a tie. Example:
                    ' candidates at 5.2 and 18.0 return the 5.2 one.
                    If LocDistance < ShortestDistance Then
                        ShortestDistance = LocDistance
                        ShortestDistanceFeature = locFeature
                    End If
                Next

                ' The nearest candidate is accepted only at a distance of 20 or less. At 25.0 an
                ' information message shows the name and distance, and Nothing is returned.
                If ShortestDistance <= 20 Then
                    locCSVFeature = ShortestDistanceFeature
                Else
                    MessageBox.Show("ShortestDist <= 20" & vbNewLine & vbNewLine & ShortestDistanceFeature.CSVFeatureName & vbNewLine & vbNewLine & "Dist = " & ShortestDistance.ToString("F3"), "FindClosestCSVFeatureByRegex()", MessageBoxButton.OK, MessageBoxImage.Information)
                End If

            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "FindClosestCSVFeatureByRegex()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
        Return locCSVFeature
    End Function

    Public Function FindCSVFeatureByRegex(ID As String) As ClsCSVFeature
        Dim locCSVFeature As ClsCSVFeature = Nothing

        Try

            ' The lookup itself is done by FindMatch; this wrapper only turns an exception into a
            ' message and a Nothing result.
            locCSVFeature = FindMatch(ID)

        Catch ex As Exception
            MessageBox.Show(ex.Message, "FindCSVFeatureByRegex()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try

        Return locCSVFeature

    End Function

    Public Shared Function FindCSVFeatureByName(ID As String, ListOfFeatureAndOperation As ICSVFeatures) As ClsCSVFeature
        Dim locCSVFeature As ClsCSVFeature = Nothing

        Try
            ' Each entry is reduced to its ClsCSVFeature through GetCSVFeature, so operations take
            ' part through their feature. Entries that yield Nothing are skipped.
            For Each locAllFeatureAndOPR In ListOfFeatureAndOperation
                Dim locFeature As ClsCSVFeature = locAllFeatureAndOPR.GetCSVFeature
                If Not locFeature Is Nothing Then
                    ' Ordinal, case-sensitive comparison against CSVFeatureName. The first match
                    ' in list order wins.
                    If String.Equals(locFeature.CSVFeatureName, ID) Then
                        locCSVFeature = locFeature
                        Exit For
                    End If
                End If
            Next locAllFeatureAndOPR

        Catch ex As Exception
            MessageBox.Show(ex.Message, "FindCSVFeatureByName", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try

        Return locCSVFeature

    End Function

    Public Shared Function FindCSVFeatureByName(ID As String, ListOfCSVFeature As List(Of ClsCSVFeature)) As ClsCSVFeature
        Dim locCSVFeature As ClsCSVFeature = Nothing

        Try

            ' Same first-match rule as the ICSVFeatures overload, but over plain ClsCSVFeature
            ' items, so no GetCSVFeature step is needed.
            For Each loCSVFeature In ListOfCSVFeature
                If String.Equals(loCSVFeature.CSVFeatureName, ID) Then
                    locCSVFeature = loCSVFeature
                    Exit For
                End If
            Next loCSVFeature

        Catch ex As Exception
            MessageBox.Show(ex.Message, "FindCSVFeatureByName", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try

        Return locCSVFeature

    End Function

    ''' <summary>
    ''' Finds a feature or an operation by name
    ''' </summary>
    ''' <param name="ID">ID (= name) of feature or operation to find</param>
    ''' <returns>Corresponding operation or Feature</returns>
    Public Function FindCSVFeatureOrOPRByName(ID As String, ListOfFeatureAndOperation As ICSVFeatures) As ICSVFeature
        Dim locCSVOPRorFeature As ICSVFeature = Nothing

        Try
            For Each loCSVOPROrFeature As ICSVFeature In ListOfFeatureAndOperation
                ' Only entries whose ID equals the searched text are examined further.
                If String.Equals(loCSVOPROrFeature.ID, ID) Then
                    ' Dispatch uses the runtime type's simple name, so only objects of exactly
                    ' CSV_OPR or ClsCSVFeature are handled; other types fall through unmatched.
                    Select Case loCSVOPROrFeature.GetType.Name
                        Case "CSV_OPR"
                            Dim locCSV_OPR As CSV_OPR = TryCast(loCSVOPROrFeature, CSV_OPR)
                            ' A match on the operation's own Name returns the operation itself and
                            ' ends the whole scan.
                            If String.Equals(locCSV_OPR.Name, ID) Then
                                locCSVOPRorFeature = loCSVOPROrFeature
                                Exit For
                            Else
                                ' Member features are searched only for operations without a
                                ' CONSTorDISTFeature.
                                If locCSV_OPR.CONSTorDISTFeature Is Nothing Then
                                    For Each loCSVFeature In locCSV_OPR.FeatureInExecutionOrder
                                        If Not loCSVFeature Is Nothing Then
                                            If String.Equals(loCSVFeature.CSVFeatureName, ID) Then
                                                ' For a TELRILIN_EDGE operation the whole operation is
                                                ' returned instead of its member feature, so callers
                                                ' get the edge operation when they look up one of
                                                ' its points.
                                                Select Case locCSV_OPR.OperationType
                                                    Case "TELRILIN_EDGE"
                                                        locCSVOPRorFeature = locCSV_OPR
                                                    Case Else
                                                        locCSVOPRorFeature = loCSVFeature
                                                End Select
                                                ' This Exit For leaves only the loop over member
                                                ' features. The outer scan goes on, so a later entry
                                                ' that matches replaces this result.
                                                Exit For
                                            End If
                                        End If
                                    Next
                                End If
                            End If


                        ' A plain feature is returned only when its CSVFeatureName also equals the
                        ' ID.
                        Case "ClsCSVFeature"
                            Dim locFeature As ClsCSVFeature = TryCast(loCSVOPROrFeature, ClsCSVFeature)
                            If String.Equals(locFeature.CSVFeatureName, ID) Then
                                locCSVOPRorFeature = loCSVOPROrFeature
                                Exit For
                            End If
                    End Select
                End If
            Next

        Catch ex As Exception
            MessageBox.Show(ex.Message, "FindCSVFeatureOrOPRByName")
        End Try
        Return locCSVOPRorFeature
    End Function

    ''' <summary>
    ''' Finds in given List of CSVFeatures and CSVOperations corresponding oPROperation
    ''' </summary>
    ''' <param name="ID">ID (= Name) of operation to find</param>
    ''' <param name="ListOfOperation">List of operations</param>
    ''' <returns>Corresponding operation or NULL if nothing found? </returns>
    Public Shared Function FindOPRByName(ID As String, ListOfOperation As List(Of CSV_OPR)) As CSV_OPR
        Dim locCSVOPR As CSV_OPR = Nothing

        Try
            For Each loCSVOPROrFeature As CSV_OPR In ListOfOperation
                ' The test compares the full runtime type name with a fixed string, so only items
                ' of exactly that namespace and type are searched.
                Select Case loCSVOPROrFeature.GetType.FullName
                    Case "Common.ProcessINSFile.ProcessINSFile.CSV_OPR"
                        '' Without a calling object to get the class name of...
                        Dim locOPR As CSV_OPR = TryCast(loCSVOPROrFeature, CSV_OPR)
                        ' Name equality returns the operation directly and stops the scan.
                        If String.Equals(locOPR.Name, ID) Then
                            locCSVOPR = locOPR
                            Exit For
                        Else
                            ' Otherwise, for operations without a CONSTorDISTFeature, a member
                            ' feature with a matching name yields the operation that the feature
                            ' references through its OPR. Features whose OPR is Nothing are passed
                            ' over and the search continues.
                            If locOPR.CONSTorDISTFeature Is Nothing Then
                                For Each locFeature In locOPR.FeatureInExecutionOrder
                                    If String.Equals(locFeature.CSVFeatureName, ID) Then
                                        If Not locFeature.OPR Is Nothing Then
                                            locCSVOPR = locFeature.OPR
                                            ' Returns at once with the feature's OPR, which can be
                                            ' a different object from the operation being scanned.
                                            Return locCSVOPR
                                        End If
                                    End If
                                Next
                            End If
                        End If
                End Select
            Next loCSVOPROrFeature

        Catch ex As Exception
            MessageBox.Show(ex.Message, "FindOPRByName", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try

        Return locCSVOPR

    End Function

    Public Function FindOPRFeatureByName(ID As String) As CSV_OPR
        i_IDToFind = ID
        ' FindOPRByID is used as the List.Find predicate and gets only the item, so i_IDToFind
        ' must be set first, as the line above does.
        Dim locCSVOPR As CSV_OPR = allOPRCommands.Find(AddressOf FindOPRByID)
        Return locCSVOPR
    End Function


    ''' <summary>
    ''' Finds in given List of CSVOperations a corresponding Operation ID
    ''' </summary>
    ''' <param name="ID">ID of feature operation</param>
    ''' <param name="ListOfFeatureAndOperation">List of features and operations</param>
    ''' <returns>If not found NULL</returns>
    Public Shared Function FindOPRFeatureByName(ID As String, ListOfFeatureAndOperation As ArrayList) As Object
        Dim locCSVFeature As Object = Nothing
        Try
            For Each loFeatureAndOPR As Object In ListOfFeatureAndOperation
                ' IndexOf rescans the ArrayList for each item, so every pass costs time in
                ' proportion to the list length.
                Dim FeatureIndex As Integer = ListOfFeatureAndOperation.IndexOf(loFeatureAndOPR)
                ' Only exact CSV_OPR objects can match, and only by Name. ClsCSVFeature entries
                ' fall into an empty case, so features are never returned here.
                Select Case loFeatureAndOPR.GetType.FullName
                    Case "Common.ProcessINSFile.ProcessINSFile.CSV_OPR"
                        '' Without a calling object to get the class name of...
                        Dim locOPR As CSV_OPR = TryCast(loFeatureAndOPR, CSV_OPR)
                        If locOPR.Name = ID Then
                            locCSVFeature = locOPR
                            Exit For
                        End If
                    Case "Common.ProcessINSFile.ProcessINSFile.ClsCSVFeature"
                End Select
            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message, "FindOPRFeatureByName", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
        Return locCSVFeature
    End Function

    ''' <summary>
    ''' Finds in given List of CSVOperations a corresponding oCSV_OPR
    ''' </summary>
    ''' <param name="ID">ID of feature operation</param>
    ''' <param name="ListOfOPR">List of operations</param>
    ''' <returns>If not found NULL</returns>
    Public Function FindOPRFeatureByName(ID As String, ListOfOPR As List(Of CSV_OPR)) As CSV_OPR
        Dim locCSVFeature As CSV_OPR = Nothing
        Try
            ' Must precede the Find call, because FindOPRByID reads the wanted ID from this field
            ' rather than from a parameter.
            i_IDToFind = ID
            locCSVFeature = ListOfOPR.Find(AddressOf FindOPRByID)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "FindOPRFeatureByName", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
        Return locCSVFeature
    End Function

#Region "Filter for Viewsource"

    ''' <summary>
    ''' Filter predicate for a collection view: items that are not a ClsCSVFeature, or that have no
    ''' NorralorAttributes, are filtered out.
    ''' </summary>
    Public Function IsElementsitzFilter(de As Object) As Boolean
        Dim locRet As Boolean = False
        Try
            Dim locFeature As ClsCSVFeature = TryCast(de, ClsCSVFeature)
            If Not locFeature Is Nothing Then
                If Not locFeature.NorralorAttributes Is Nothing Then
                    If locFeature.NorralorAttributes.Formelementtyp = oNORRALORAttributes.ENUM_FORMELEMENTTYP.ELEMENTSITZ_S1H Then
                        locRet = True
                    End If
                End If

            End If
        Catch ex As Exception
            Dim mname As String = String.Format("{0} - {1}()", ConstClassName, NameOf(IsElementsitzFilter))
            MessageBox.Show(ex.Message, mname, MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
        Return locRet
    End Function

    ''' <summary>
    ''' Collection-view filter: it passes only ClsCSVFeature items whose
    ''' NorralorAttributes.Formelementtyp is TIEFLOCHBOHRUNG_S1H. Other types and items with no
    ''' NorralorAttributes are filtered out.
    ''' </summary>
    Public Function IsTieflochbohrungFilter(de As Object) As Boolean
        Dim locRet As Boolean = False
        Try
            Dim locFeature As ClsCSVFeature = TryCast(de, ClsCSVFeature)
            If Not locFeature Is Nothing Then
                If Not locFeature.NorralorAttributes Is Nothing Then
                    If locFeature.NorralorAttributes.Formelementtyp = oNORRALORAttributes.ENUM_FORMELEMENTTYP.TIEFLOCHBOHRUNG_S1H Then
                        locRet = True
                    End If
                End If

            End If
        Catch ex As Exception
            Dim mname As String = String.Format("{0} - {1}()", ConstClassName, NameOf(IsTieflochbohrungFilter))
            MessageBox.Show(ex.Message, mname, MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
        Return locRet
    End Function

    ''' <summary>
    ''' Collection-view filter: it passes only ClsCSVFeature items whose
    ''' NorralorAttributes.Formelementtyp is ELEMENTSTIFT. Other types and items with no
    ''' NorralorAttributes are filtered out.
    ''' </summary>
    Public Function IsElementstiftFilter(de As Object) As Boolean
        Dim locRet As Boolean = False
        Try
            Dim locFeature As ClsCSVFeature = TryCast(de, ClsCSVFeature)
            If Not locFeature Is Nothing Then
                If Not locFeature.NorralorAttributes Is Nothing Then
                    If locFeature.NorralorAttributes.Formelementtyp = oNORRALORAttributes.ENUM_FORMELEMENTTYP.ELEMENTSTIFT Then
                        locRet = True
                    End If
                End If

            End If
        Catch ex As Exception
            Dim mname As String = String.Format("{0} - {1}()", ConstClassName, NameOf(IsElementstiftFilter))
            MessageBox.Show(ex.Message, mname, MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
        Return locRet
    End Function

    ''' <summary>
    ''' Shared filter that passes an item only when it is a ClsCSVFeature with IsMarkedForWriteIt
    ''' set.
    ''' </summary>
    Public Shared Function IsMarkedForWriteItFilter(de As Object) As Boolean
        Dim locRet As Boolean = False
        Try
            Dim locFeature As ClsCSVFeature = TryCast(de, ClsCSVFeature)
            If locFeature.IsMarkedForWriteIt Then
                locRet = True
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, "ViewModel_FeaturesAndOperationsInExecutionOrder - IsMarkedForWriteItFilter()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
        Return locRet
    End Function

    ''' <summary>
    ''' The sMST is the CSVFeature.MessStrategyName   or or Part of CSVFeature.MessStrategyName  
    ''' </summary>
    Public Function IsCheckedToWriteAsESFTactile(sMST As String) As Boolean
        Dim locRet As Boolean = False
        Try

            Dim locShortMSTName As String = String.Empty
            ' Reduces the name to a two-character key: a 2-character value is used whole, and a
            ' 6-character value gives its last two characters. Example: "XXXXT1" gives "T1". Any
            ' other length returns False at once.
            Select Case sMST.Length
                Case 2 ' This is the CSVFeature.ToTasterName
                    locShortMSTName = sMST
                Case 6
                    locShortMSTName = sMST.Substring(4, 2)
                Case Else
                    locRet = False
                    Exit Function
            End Select

            ' Entries are matched by ID in AvailableESFsOptical. The first matching entry that is
            ' available for tactile use decides the result through IsMarkedTactile. A matching
            ' entry without tactile availability is skipped, and no match leaves False.
            For Each location As AvailableESF In AvailableESFsOptical
                If String.Equals(locShortMSTName, location.ID) Then
                    If location.IsAvailableTactile Then
                        Return location.IsMarkedTactile
                    End If
                End If
            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message, "ClsCSVFeatures - IsCheckedToWriteAsESFTactile()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
        Return locRet
    End Function

    ''' <summary>
    ''' Same rule as IsCheckedToWriteAsESFTactile, but it takes the name from the feature's
    ''' GetOriginalMessStrategyName and tests optical availability and marking.
    ''' </summary>
    Public Function IsCheckedToWriteAsESFOptical(curCSVFeature As ClsCSVFeature) As Boolean
        Dim locRet As Boolean = False
        Try
            Dim locCSVTasterName As String = String.Empty
            locCSVTasterName = curCSVFeature.GetOriginalMessStrategyName
            Dim locShortMSTName As String = String.Empty
            ' A 2-character name is used whole and a 6-character name gives its last two
            ' characters; any other length returns False without searching.
            Select Case locCSVTasterName.Length
                Case 2 ' This is the CSVFeature.ToTasterName
                    locShortMSTName = locCSVTasterName
                Case 6
                    locShortMSTName = locCSVTasterName.Substring(4, 2)
                Case Else
                    locRet = False
                    Exit Function
            End Select

            ' The first entry with the same ID and IsAvailableOptical returns its IsMarkedOptical.
            ' Entries that are not optically available are skipped, and no match returns False.
            For Each location As AvailableESF In AvailableESFsOptical
                If String.Equals(locShortMSTName, location.ID) Then
                    If location.IsAvailableOptical Then
                        Return location.IsMarkedOptical
                    End If
                End If
            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message, "ClsCSVFeatures - IsCheckedToWriteAsESFOptical()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
        Return locRet
    End Function

#End Region

    ''' <summary>
    ''' True only for the three IppDMS operations (import, reimport and update); every other
    ''' Operation value gives False.
    ''' </summary>
    Public ReadOnly Property IsIppDMSImport As Boolean
        Get
            Dim locRet As Boolean
            Select Case Operation
                Case ENUM_OPERATION.IPPDMS_IMPORT, ENUM_OPERATION.IPPDMS_REIMPORT, ENUM_OPERATION.IPPDMS_UPDATE
                    locRet = True
                Case Else
                    locRet = False
            End Select
            Return locRet
        End Get
    End Property

    ''' <summary>
    ''' Builds the final execution-ordered list, then clears every entry's IsWrittenAlready, so a
    ''' later write pass treats every feature and operation as not yet written.
    ''' </summary>
    Private Sub ApplyFinalExecutionOrder(token As CancellationToken, progress As IProgress(Of ClsStatusBarInfo), statusBarInfo As ClsStatusBarInfo)
        Dim locListInPPOrder As ICSVFeatures
        If IsIppDMSImport Then
            locListInPPOrder = CreateListOfIppDMSFeaturesInPPOrder(token, progress)
            ' When the IppDMS builder returns Nothing, the previous execution order is kept
            ' unchanged.
            If Not locListInPPOrder Is Nothing Then
                AllCSVFeaturesAndOperationsInExecutionOrder = locListInPPOrder
            End If
        Else
            ' The RMEAS-ordered list is assigned first, and the PP-order sort result on the next
            ' line then replaces it as the final value.
            AllCSVFeaturesAndOperationsInExecutionOrder = Get_ListOfFeaturesInRMEASOrder()
            AllCSVFeaturesAndOperationsInExecutionOrder = Get_TheSortedFeaturesInThePPOrderList(token, progress)
        End If

        For Each locFeatureOrOPR As ICSVFeature In AllCSVFeaturesAndOperationsInExecutionOrder
            If TypeOf locFeatureOrOPR Is CSV_OPR Then
                ' Only CSV_OPR and ClsCSVFeature entries are reset; entries of any other
                ' ICSVFeature type keep their flag.
                CType(locFeatureOrOPR, CSV_OPR).IsWrittenAlready = False
            ElseIf TypeOf locFeatureOrOPR Is ClsCSVFeature Then
                CType(locFeatureOrOPR, ClsCSVFeature).IsWrittenAlready = False
            End If
        Next

        ' statusBarInfo must not be Nothing, because its Message is set whether or not a progress
        ' reporter was passed in.
        statusBarInfo.Message = "Create_TheExecutionOrderedLists - Done"
        If Not progress Is Nothing Then
            progress.Report(statusBarInfo)
        End If
    End Sub

End Class
End Namespace
