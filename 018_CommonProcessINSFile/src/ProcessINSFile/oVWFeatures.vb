' Holds the view-model features of one operation as an observable collection and offers two
' lookups by ID. FindByID matches a feature's own ID, while FindParentFeatureByID returns the
' contour point whose linked control or tool point carries that ID. Both scan in collection order,
' stop at the first match and return Nothing when none is found. Errors are shown in a message box
' instead of being thrown, so callers only ever see Nothing.
Imports System.Collections.ObjectModel
Imports System.Windows

Namespace ProcessINSFile
    ''' <summary>
    ''' List of features as collected in one Operation
    ''' </summary>
    Public Class oVWFeatures
        Inherits ObservableCollection(Of IVWFeature)


#Region " --- Public Procedures"

        Public Function FindByID(ByVal sID As String) As IVWFeature
            Dim FindThisFeature As IVWFeature = Nothing

            Try

                ' An empty or Nothing ID skips the scan entirely, so the result stays Nothing.
                If Not String.IsNullOrEmpty(sID) Then

                    For Each vwfeature As IVWFeature In Me
                        ' String.Equals on two strings compares ordinally and case-sensitively,
                        ' and a feature whose ID is Nothing never matches a non-empty sID.
                        If String.Equals(vwfeature.ID, sID) Then
                            FindThisFeature = vwfeature
                            Exit For
                        End If
                    Next vwfeature

                End If

            Catch ex As Exception
                MessageBox.Show(ex.Message,
                        "oVWFeatures - FindByID()",
                        MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try

            Return FindThisFeature

        End Function


        ''' <summary>
        ''' Finds the parent feature that contains the specified feature ID 
        ''' when the given ID corresponds to one of the linked Control or Tool Points, 
        ''' i.e., PPP1, PPP2, DP1, DP2, DP3, DP4, or DP5 inside a contur-point or contur-circular-arc.
        ''' </summary>
        Public Function FindParentFeatureByID(ByVal sID As String) As IVWFeature
            Dim FindThisFeature As IVWFeature = Nothing

            Try

                If Not String.IsNullOrEmpty(sID) Then

                    For Each vwfeature As IVWFeature In Me
                        Dim typeOfFeature = vwfeature.GetType()
                        ' The check is on the runtime class name only. An unsupported type shows a
                        ' box once per such item during the scan and is still passed on to the
                        ' TryCast below.
                        Select Case typeOfFeature.Name
                            Case "VW_Point", "VWContourPoint"
                                ' OK
                            Case Else
                                MessageBox.Show("Not yet supported type : " & typeOfFeature.Name,
                                        "oVWFeatures - FindParentFeatureByID()",
                                        MessageBoxButton.OK, MessageBoxImage.Exclamation)
                        End Select

                        ' Only items that cast to VWContourPoint can match; any item for which
                        ' TryCast gives Nothing is skipped.
                        Dim castVWFeature = TryCast(vwfeature, VWContourPoint)
                        If castVWFeature IsNot Nothing Then
                            ' The linked points are tried in the order PPP1, PPP2, DP1 to DP5,
                            ' with empty slots passed over. For example, an ID equal to DP3.ID of
                            ' the second contour point returns that second point.
                            If castVWFeature.PPP1 IsNot Nothing AndAlso String.Equals(castVWFeature.PPP1.ID, sID) Then
                                FindThisFeature = vwfeature
                                Exit For
                            ElseIf castVWFeature.PPP2 IsNot Nothing AndAlso String.Equals(castVWFeature.PPP2.ID, sID) Then
                                FindThisFeature = vwfeature
                                Exit For
                            ElseIf castVWFeature.DP1 IsNot Nothing AndAlso String.Equals(castVWFeature.DP1.ID, sID) Then
                                FindThisFeature = vwfeature
                                Exit For
                            ElseIf castVWFeature.DP2 IsNot Nothing AndAlso String.Equals(castVWFeature.DP2.ID, sID) Then
                                FindThisFeature = vwfeature
                                Exit For
                            ElseIf castVWFeature.DP3 IsNot Nothing AndAlso String.Equals(castVWFeature.DP3.ID, sID) Then
                                FindThisFeature = vwfeature
                                Exit For
                            ElseIf castVWFeature.DP4 IsNot Nothing AndAlso String.Equals(castVWFeature.DP4.ID, sID) Then
                                FindThisFeature = vwfeature
                                Exit For
                            ElseIf castVWFeature.DP5 IsNot Nothing AndAlso String.Equals(castVWFeature.DP5.ID, sID) Then
                                FindThisFeature = vwfeature
                                Exit For

                            End If

                        End If


                    Next vwfeature
                End If
            Catch ex As Exception
                ' The searched ID is appended so the failing lookup can be identified.
                MessageBox.Show(ex.Message & vbCrLf & vbCrLf & sID,
                        "oVWFeatures - FindParentFeatureByID()",
                        MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try

            ' Nothing here means either no match or that an exception was caught above.
            Return FindThisFeature

        End Function
#End Region


    End Class
End Namespace
