' Keeps MELBERENFeature objects in an untyped inner list and builds a reordered copy of them.
' ElementeInListeSortieren walks the source list once by index. For RMEAS features, it pulls the
' features they reference either out of the copy built so far or from later positions in the
' source, so related features end up next to each other. A feature placed early is marked
' RMEASFeatureIsWritten, and the main loop checks that flag to skip it when its own position comes
' up. The helpers share the copy and the loop index, and they change flags and ID arrays on the
' shared feature objects, so sorting alters the source list's items.
Option Strict On
Option Explicit On
Imports System.Windows
Imports Common.ProcessThePPCommands


Namespace ProcessINSFile
''' <summary>
''' Typed list of MELBERENFeature. ElementeInListeSortieren builds a reordered copy in which reference
''' and registration points come before the features that depend on them.
''' </summary>
Public Class MELBERENFeatures
    Inherits CollectionBase


    Public Function Add(ByRef Value As MELBERENFeature) As MELBERENFeature
        InnerList.Add(Value)

        Return Value
    End Function


    ''' <summary>
    ''' index may equal Count to append at the end; a negative or larger index makes the inner
    ''' ArrayList throw ArgumentOutOfRangeException.
    ''' </summary>
    Public Function InsertAt(ByVal index As Integer, ByRef Value As MELBERENFeature) As MELBERENFeature
        InnerList.Insert(index, Value)

        Return Value
    End Function


    ''' <summary>
    ''' Returns -1 when the feature is not in the list; matching goes through Equals, which is
    ''' reference identity unless MELBERENFeature overrides it.
    ''' </summary>
    Public Function Index(ByRef Value As MELBERENFeature) As Integer
        Return InnerList.IndexOf(Value)

    End Function


    Public Function Item(ByVal Index As Integer) As MELBERENFeature
        Return CType(InnerList.Item(Index), MELBERENFeature)
    End Function


    ''' <summary>
    ''' The feature must be in the list: an absent one gives index -1, and the following lookup then
    ''' throws ArgumentOutOfRangeException.
    ''' </summary>
    Public Function Item(ByVal MELBERENFeature As MELBERENFeature) As MELBERENFeature
        Dim Index As Integer = InnerList.IndexOf(MELBERENFeature)
        Return CType(InnerList.Item(Index), MELBERENFeature)
    End Function


    ''' <summary>
    ''' Removes only the first occurrence; a feature that is not in the list is ignored without
    ''' error.
    ''' </summary>
    Public Overloads Sub Remove(ByVal MELBERENFeature As MELBERENFeature)
        InnerList.Remove(MELBERENFeature)

    End Sub


    ''' <summary>
    ''' Looks up the object at Index and then removes it by value; ElementeInRMEASReihenfolgeBringen
    ''' calls it right after matching that same position.
    ''' </summary>
    Public Overloads Sub Remove(ByVal Index As Integer)
        Dim element As MELBERENFeature = CType(InnerList.Item(Index), MELBERENFeature)
        If element IsNot Nothing Then
            InnerList.Remove(element)
        End If

    End Sub


    ''' <summary>
    ''' Returns a new list and leaves the order of the source list as it is, but the feature objects
    ''' are shared with the result and get their RMEAS flags and ID arrays changed. On an exception
    ''' only a message box is shown, and the partly built list is returned.
    ''' </summary>
    Public Function ElementeInListeSortieren() As MELBERENFeatures
        Dim SortedList As New MELBERENFeatures
        Try


            Dim i As Integer
            Dim curEl As MELBERENFeature

            ' The loop is index-based because the helpers need the current position i so that they
            ' search only the later features.
            For i = 0 To Me.Count - 1
                curEl = Me.Item(i)
                With curEl
                    ' Already placed by an earlier feature's look-ahead, so adding it again would
                    ' put it into the result twice.
                    If .RMEASFeatureIsWritten Then
                        Continue For

                    End If

                    ' An RMEAS feature without reference IDs falls to the Else branch and is kept
                    ' at its original place.
                    If .IsRMEASFeature AndAlso .RMEASFeatureIDs IsNot Nothing Then
                        ' RMEASType values other than those in the Case lines are not added to
                        ' SortedList at all.
                        Select Case .RMEASType
                            ' Not added at this point; it reaches the result only if another
                            ' feature's look-ahead pulls it in, for example an F feature that
                            ' references its ID.
                            Case "R"
                                Continue For
                            ' The feature named by RMEASFeatureIDs(0) must sit directly before
                            ' curEl. Example: a source [P, Q, F1] where F1 references P gives [P,
                            ' Q] after two steps; P is then removed and re-added, and F1 follows,
                            ' giving [Q, P, F1].
                            Case "F"
                                Dim fIsOK As Boolean = False
                                'Suchen, ob der Feature in der Liste SortedList ist.
                                For Each currentFeature As MELBERENFeature In SortedList
                                    If currentFeature.ID = curEl.RMEASFeatureIDs(0) Then
                                        currentFeature.IsRMEASFeature = True
                                        currentFeature.RMEASType = "F"
                                        ' Remove followed by Add moves the feature to the end; the
                                        ' Exit For right after keeps the For Each from advancing
                                        ' over the changed list.
                                        SortedList.Remove(currentFeature)
                                        currentFeature.RMEASFeatureIsWritten = True
                                        currentFeature.RMEASIsVerified = True
                                        curEl.RMEASIsVerified = True
                                        SortedList.Add(currentFeature)
                                        fIsOK = True
                                        Exit For
                                    End If
                                Next
                                ' The referenced feature is not placed yet, so only features after
                                ' i are searched; the found one is marked written so the main loop
                                ' skips it at its own position. If nothing is found, curEl is
                                ' still added alone.
                                If fIsOK = False Then
                                    For ii As Integer = i + 1 To Me.Count - 1
                                        Dim curEl1 As MELBERENFeature = Me.Item(ii)
                                        If curEl1.ID = curEl.RMEASFeatureIDs(0) Then
                                            curEl1.IsRMEASFeature = True
                                            curEl1.RMEASType = "F"
                                            curEl1.RMEASFeatureIsWritten = True
                                            curEl1.RMEASIsVerified = True
                                            curEl.RMEASIsVerified = True
                                            SortedList.Add(curEl1)
                                            Exit For
                                        End If
                                    Next
                                End If

                                SortedList.Add(curEl)
                                Continue For
                            ' Group measurement: the partner is a later feature whose ID contains
                            ' the first 9 characters of curEl's first reference and whose own
                            ' first reference, cut to 9 characters, occurs in curEl.ID. curEl is
                            ' added first, then the partner. Reference IDs shorter than 9
                            ' characters make Substring throw, which ends the whole sort in the
                            ' Catch.
                            Case "G"
                                If .RMEASFeatureIsWritten = False Then
                                    'Die Gruppenpr mit allen reggistrierungspkt.
                                    'sind hier nicht reg., und in der richtigen Reih.!!!
                                    For i2 As Integer = i + 1 To Me.Count - 1
                                        Dim CurFeature As MELBERENFeature = Me.Item(i2)

                                        Dim sIDKey As String = .RMEASFeatureIDs(0).Substring(0, 9)

                                        Dim CurFeatureRMEASID As String = ""
                                        If CurFeature.RMEASFeatureIDs IsNot Nothing Then
                                            CurFeatureRMEASID = CurFeature.RMEASFeatureIDs(0).Substring(0, 9)
                                        End If


                                        If CurFeature.ID.Contains(sIDKey) AndAlso curEl.ID.Contains(CurFeatureRMEASID) Then
                                            'Wenn die 1.Messung der Gruppe gefunden worden ist.
                                            'Die Gruppe herausfiltern

                                            CurFeature.RMEASIsVerified = True
                                            curEl.RMEASIsVerified = True
                                            SortedList.Add(curEl)
                                            curEl.RMEASFeatureIsWritten = True
                                            SortedList.Add(CurFeature)
                                            CurFeature.RMEASFeatureIsWritten = True
                                            Exit For
                                        End If
                                    Next
                                    ' No partner was found, so curEl is still kept at its own
                                    ' position.
                                    If curEl.RMEASFeatureIsWritten = False Then
                                        SortedList.Add(curEl)
                                    End If
                                End If
                                Continue For
                            ' The helper moves or pulls in all referenced points and appends curEl
                            ' after them; with no Continue For here, control simply falls through
                            ' to the next i.
                            Case "CORNERPUNKT"
                                'Suchen, obe die Punkte alle in der Liste sind, bzw. ob sie später in der Liste kommen.
                                If .RMEASFeatureIsWritten = False Then
                                    ElementeInRMEASReihenfolgeBringen(SortedList, curEl, i)
                                End If
                            ' A BA point is kept at its place here without pulling in the points
                            ' it references.
                            Case "BA-PUNKT"
                                'Element bei BA-PUncktmessung herausfiltern.
                                SortedList.Add(curEl)

                        End Select

                    Else
                        If curEl.RMEASFeatureIsWritten = False Then
                            SortedList.Add(curEl)
                        End If

                    End If
                End With

            Next
        Catch ex As Exception
            ' The exception text is not shown; the list built so far is still returned below.
            MessageBox.Show("Error in ElementeInListeSortieren")
        End Try

        Return SortedList

    End Function

    ''' <summary>
    ''' Appends curEl, then appends the first later feature whose ID starts with curEl's first
    ''' reference and whose first reference is a prefix of curEl.ID, and marks both as written. The
    ''' outcome is carried by SortedList and the feature flags.
    ''' </summary>
    Private Function GPunkteInRMEASReihenfolgeBringen(ByRef SortedList As MELBERENFeatures, _
                                                      ByRef curEl As MELBERENFeature, _
                                                      ByVal Index As Integer) As MELBERENFeatures

        Dim NoOfGP As New MELBERENFeatures

        If curEl.RMEASFeatureIsWritten = False Then
            SortedList.Add(curEl)
            curEl.RMEASFeatureIsWritten = True   'Die Punkte wird als eingetrag.makiert um es für der Such.Reg.Punkt m.Gr.punkt einzufachen.

            'Die Parent Punkte mit FormInfo suchen.
            For i2 As Integer = Index + 1 To Me.Count - 1
                Dim CurFeature As MELBERENFeature = Me.Item(i2)
                ' Both directions must match, so the two features have to reference each other by
                ' ID prefix.
                If CurFeature.ID.StartsWith(curEl.RMEASFeatureIDs(0)) AndAlso _
                   curEl.ID.StartsWith(CurFeature.RMEASFeatureIDs(0)) Then

                    CurFeature.RMEASIsVerified = True  'Kommt noch rauf
                    curEl.RMEASIsVerified = True       'Kommt noch rauf
                    SortedList.Add(CurFeature)
                    CurFeature.RMEASFeatureIsWritten = True
                    Exit For
                End If
            Next
        End If

        Return NoOfGP
    End Function


    ''' <summary>
    ''' For CORNERPUNKT or BA-PUNKT, gathers the features named in RMEASFeatureIDs in that order,
    ''' appends them to SortedList and then appends RMEASFeature itself; any other type changes
    ''' nothing. Example: SortedList [X, A] and corner C referencing {A, B}, with B later in the
    ''' source. A is taken out of SortedList, B is found ahead and marked written, and SortedList
    ''' ends as [X, A, B, C].
    ''' </summary>
    Private Function ElementeInRMEASReihenfolgeBringen(ByRef SortedList As MELBERENFeatures, _
                                                      ByRef RMEASFeature As MELBERENFeature, _
                                                      ByVal Index As Integer) As MELBERENFeatures


        Dim NoOfRP As New MELBERENFeatures
        If RMEASFeature.RMEASType = "CORNERPUNKT" Or RMEASFeature.RMEASType = "BA-PUNKT" Then
            Dim IsNotRegistered As Boolean = False
            Select Case RMEASFeature.RMEASType
                Case "CORNERPUNKT"
                    ' The flag is set on the feature even when some of its references are never
                    ' found.
                    RMEASFeature.IsCornerpunktFeature = True
                Case "BA-PUNKT"
                    RMEASFeature.IsBAPunktFeature = True
            End Select

            Dim RMeasID As String
            For i As Integer = 1 To RMEASFeature.RMEASFeatureIDs.Length
                RMeasID = RMEASFeature.RMEASFeatureIDs(i - 1)
                'Den Punkt in der kleinen Liste Finden, wenn vorhanden
                Dim isFound As Boolean = False
                ' References already placed are taken out so that they can be re-appended directly
                ' before the corner point.
                For i2 As Integer = 0 To SortedList.Count - 1
                    If RMeasID = SortedList.Item(i2).ID Then
                        NoOfRP.Add(SortedList.Item(i2))
                        ' This is the Integer overload of Remove; the Exit For right after avoids
                        ' going on with shifted indexes.
                        SortedList.Remove(i2)
                        isFound = True
                        Exit For
                    End If
                Next

                'Wenn nicht gefunden, die Liste durchlaufen
                Dim bFoundInList As Boolean = False
                If Not isFound Then
                    ' Only features after Index are searched; marking them written makes the main
                    ' loop skip them at their own position.
                    For i2 As Integer = Index + 1 To Me.Count - 1
                        If RMeasID = Me.Item(i2).ID Then
                            Me.Item(i2).RMEASFeatureIsWritten = True
                            NoOfRP.Add(Me.Item(i2))
                            bFoundInList = True
                            Exit For
                        End If
                    Next

                End If

                ' One missing reference is enough to leave the corner point unverified and its ID
                ' list unchanged; the references that were found are still moved.
                If Not isFound AndAlso Not bFoundInList Then
                    IsNotRegistered = True

                Else
                    NoOfRP.Item(NoOfRP.Count - 1).RMEASIsVerified = True
                    ' Each found reference gets the corner's reference list plus the corner's own
                    ' ID; for example, references {A, B} on corner C give {A, B, C}.
                    ' RMEASFeature.RMEASFeatureIDs is extended only after this loop, so every
                    ' reference receives the same list.
                    Dim newRMEASFeaureIDs() As String = (String.Join(",", RMEASFeature.RMEASFeatureIDs) & "," & RMEASFeature.ID).Split(","c)
                    NoOfRP.Item(NoOfRP.Count - 1).RMEASFeatureIDs = newRMEASFeaureIDs
                    NoOfRP.Item(NoOfRP.Count - 1).IsRMEASFeature = True
                    NoOfRP.Item(NoOfRP.Count - 1).RMEASType = RMEASFeature.RMEASType

                End If
            Next

            If IsNotRegistered = False Then
                RMEASFeature.RMEASIsVerified = True
                ' The corner point's own list gets its ID appended as well, so {A, B} on C becomes
                ' {A, B, C}.
                Dim newRMEASFeaureIDs() As String = (String.Join(",", RMEASFeature.RMEASFeatureIDs) & "," & RMEASFeature.ID).Split(","c)
                RMEASFeature.RMEASFeatureIDs = newRMEASFeaureIDs
            End If
            'Den Punkt mit FormInfo an letzter Stelle bringen
            For i As Integer = 0 To NoOfRP.Count - 1
                SortedList.Add(NoOfRP.Item(i))
            Next

            ' The corner point goes last, after all of its references.
            RMEASFeature.RMEASFeatureIsWritten = True
            SortedList.Add(RMEASFeature)

        End If

        Return NoOfRP
    End Function
  

    ''' <summary>
    ''' For a BA-PUNKT feature, collects related BA points by the first 10 characters of their IDs
    ''' and references, searching only after Index, and appends them to SortedList in a fixed order.
    ''' The outcome is carried by SortedList and the RMEASFeatureIsWritten flags.
    ''' </summary>
    Private Function BAPunkt_ElementeInRMEASReihenfolgeBringen(ByRef SortedList As MELBERENFeatures, _
                                                      ByRef RMEASFeature As MELBERENFeature, _
                                                      ByVal Index As Integer) As MELBERENFeatures

        Try

            Dim BAPunkte As New MELBERENFeatures
            If RMEASFeature.RMEASType = "BA-PUNKT" Then
                RMEASFeature.IsBAPunktFeature = True
                Dim ThreeBAPunkte As New MELBERENFeatures
                ThreeBAPunkte.Add(RMEASFeature)
                ' IDs or references shorter than 10 characters make Substring throw, which the
                ' Catch below reports in a message box.
                Dim sBAPCadID As String = RMEASFeature.RMEASFeatureIDs(0).Substring(0, 10)
                'Spiegelbild-Cadid zu der gefundenen BA-Punkt ID suchen und auch in der Liste einfügen, falls vorhanden
                For i2 As Integer = Index + 1 To Me.Count - 1
                    Dim sCurentID As String = Me.Item(i2).ID.Substring(0, 10)
                    ' Only later features that are already flagged IsBAPunktFeature count as
                    ' matches.
                    If sBAPCadID = sCurentID AndAlso Me.Item(i2).IsBAPunktFeature Then
                        ThreeBAPunkte.Add(Me.Item(i2))
                        'Jetzt die RmesID vom Gefundenem Feature ermitteln, und auch in die Liste schreiben, da es meistens vergessen wird 
                        Dim sRMEASID As String = Me.Item(i2).RMEASFeatureIDs(CInt(0)).Substring(0, 10)
                        For i3 As Integer = Index + 1 To Me.Count - 1
                            Dim sCurrentRMEASID = Me.Item(i3).ID.Substring(0, 10)
                            If sRMEASID = sCurrentRMEASID AndAlso Me.Item(i3).IsBAPunktFeature Then
                                ThreeBAPunkte.Add(Me.Item(i3))
                                Exit For
                            End If
                        Next

                    End If
                    ' Stops the scan as soon as exactly three points have been collected.
                    If ThreeBAPunkte.Count = 3 Then
                        Exit For
                    End If
                Next

                Select Case ThreeBAPunkte.Count
                    ' With fewer than three points, they are appended in the order they were
                    ' found, starting with RMEASFeature.
                    Case 1, 2
                        For Each Feature As MELBERENFeature In ThreeBAPunkte
                            SortedList.Add(Feature)
                            Feature.RMEASFeatureIsWritten = True
                        Next
                    ' With three points, the order is the Vorantast point first, then a
                    ' non-Vorantast point whose ID prefix differs from the Vorantast point's
                    ' reference prefix, then the point that shares that second point's reference
                    ' prefix. If no point has Vorantast in T3, none of the three is appended.
                    Case 3
                        'Hier noch das Vorantast feature einfügen, 
                        'Vorantast hat als RmeasID .Distanz,.Droehbewgrun,.Drehwinkel,.Holwert,.MesshoeheRMess

                        'Den Vorantastpunkt finden
                        For Each Feature As MELBERENFeature In New ArrayList(ThreeBAPunkte)
                            Dim vorID As String

                            If Feature.T3.Contains("Vorantast") Then
                                SortedList.Add(Feature)
                                ThreeBAPunkte.Remove(Feature)
                                Feature.RMEASFeatureIsWritten = True

                                vorID = Feature.RMEASFeatureIDs(0).Substring(0, 10)
                                'Die Punkte suchen, die nicht Vorantast sind, und deren ersten 10 Zeichen anders sind, als vorID
                                ' und auch die Punkte in die Liste eintragen, die innerhalb der 3er oder wenigere 
                                For Each feature1 As MELBERENFeature In New ArrayList(ThreeBAPunkte)
                                    Dim Cadid As String = feature1.ID.Substring(0, 10)
                                    ' The Index >= 0 check skips a point that the inner step
                                    ' already appended during an earlier pass.
                                    If ThreeBAPunkte.Index(feature1) >= 0 AndAlso vorID <> Cadid And Not feature1.T3.Contains("Vorantast") Then
                                        'Den Punkt in die Liste eintragen
                                        SortedList.Add(feature1)
                                        ThreeBAPunkte.Remove(feature1)
                                        feature1.RMEASFeatureIsWritten = True

                                        Dim CadIdRmes As String = feature1.RMEASFeatureIDs(0).Substring(0, 10)
                                        'Jetzt die Punkte suchen, die auch innerhalb der 3-er oder wenigere sind, übereinstimmendes CadIdRems haben
                                        ' und auch in Liste eintragen
                                        For Each feature2 As MELBERENFeature In ThreeBAPunkte
                                            Dim tmpCadidRems As String = feature2.RMEASFeatureIDs(0).Substring(0, 10)
                                            If CadIdRmes = tmpCadidRems And Not feature2.T3.Contains("Vorantast") Then
                                                'Den Punkt eintragen
                                                SortedList.Add(feature2)
                                                ThreeBAPunkte.Remove(feature2)
                                                feature2.RMEASFeatureIsWritten = True

                                                Exit For
                                            End If
                                        Next
                                    End If


                                    If ThreeBAPunkte.Count = 0 Then
                                        Exit For
                                    End If
                                Next

                            End If

                            If ThreeBAPunkte.Count = 0 Then
                                Exit For
                            End If
                        Next

                End Select

            End If

            Return BAPunkte

        Catch ex As Exception
            MessageBox.Show(ex.Message, "BAPunkt_ElementeInRMEASReihenfolgeBringen", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try


    End Function
  
End Class
End Namespace
