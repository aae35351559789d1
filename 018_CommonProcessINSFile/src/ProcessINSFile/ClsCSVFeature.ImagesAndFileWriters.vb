' Maps a feature's type name to a display image and a numeric PCDLRN.OBTYPE. It also writes a
' feature's tolerance group and text items to an open StreamWriter, in either a
' semicolon-terminated LOCATION/COMMENT line format or a DMIS-style T(...)/OUTPUT format. When
' GetImageFromName is given a feature, it stores the name, the OBTYPE and the image URI on it. The
' tolerance writers later read that stored OBTYPE to decide how a type "4" tolerance is labeled.
' GetRotatedVectorForHexagon is a separate helper that passes a unit X direction through a matrix
' built from a feature's vectors. Each method except ToString catches its own exceptions, shows
' them in a warning MessageBox and then returns Nothing or False instead of throwing.
Imports Common.Resources
Imports System.Windows
Imports Common.ProcessIPDFile.ProcessIPDFile

Namespace ProcessINSFile
Partial Public Class ClsCSVFeature
    Implements System.ComponentModel.INotifyPropertyChanged
    Implements ICSVFeature


    'Gibt den entsprechenden Image-Source Pfad je Feature-Typ zurück.
    Public Shared Function GetImageFromName(ByVal _name As String, Optional _csvfeature As ClsCSVFeature = Nothing) As System.Windows.Media.Imaging.BitmapSource
        ' Stays Nothing if a property setter or the BitmapImage constructor throws, so callers
        ' must be ready for a Nothing result after the warning box.
        Dim retSource As System.Windows.Media.Imaging.BitmapSource = Nothing

        Try
            ' Names are matched against these literal strings only, and any other name falls
            ' through to Case Else.
            Select Case _name

                ' Each branch follows the same pattern when a feature is passed: store the raw
                ' name, then a numeric OBTYPE, then the image URI. The returned bitmap always uses
                ' that same URI. Both spellings share this branch, and each is stored exactly as
                ' given.
                Case "IPE_Group", "IPEGroup"
                    If _csvfeature IsNot Nothing Then
                        _csvfeature.CSVFeatureType = _name
                        _csvfeature.PCDFeatureFeatureType = CType(596, PCDLRN.OBTYPE)
                        _csvfeature.PCDFeatureBitmapSourceUri = GlobalImageSourceUriClass.const_set
                    End If
                    retSource = New System.Windows.Media.Imaging.BitmapImage(GlobalImageSourceUriClass.const_set)
                ' Both point names get the same OBTYPE and image, so the stored CSVFeatureType is
                ' the only field that still tells them apart.
                Case "IPE_SurfacePoint", "IPE_HighestPoint"
                    If _csvfeature IsNot Nothing Then
                        _csvfeature.CSVFeatureType = _name
                        _csvfeature.PCDFeatureFeatureType = CType(602, PCDLRN.OBTYPE)
                        _csvfeature.PCDFeatureBitmapSourceUri = GlobalImageSourceUriClass.auto_vector_feature
                    End If
                    retSource = New System.Windows.Media.Imaging.BitmapImage(GlobalImageSourceUriClass.auto_vector_feature)
                Case "IPE_RoundHole"
                    If _csvfeature IsNot Nothing Then
                        _csvfeature.CSVFeatureType = _name
                        _csvfeature.PCDFeatureFeatureType = CType(612, PCDLRN.OBTYPE)
                        _csvfeature.PCDFeatureBitmapSourceUri = GlobalImageSourceUriClass.auto_circle_feature
                    End If
                    retSource = New System.Windows.Media.Imaging.BitmapImage(GlobalImageSourceUriClass.auto_circle_feature)
                Case "IPE_SymmetricPoint"
                    If _csvfeature IsNot Nothing Then
                        _csvfeature.CSVFeatureType = _name
                        _csvfeature.PCDFeatureFeatureType = CType(513, PCDLRN.OBTYPE)
                        _csvfeature.PCDFeatureBitmapSourceUri = GlobalImageSourceUriClass.dimension_symmetry
                    End If
                    retSource = New System.Windows.Media.Imaging.BitmapImage(GlobalImageSourceUriClass.dimension_symmetry)
                ' The 1106 stored here is one of the five OBTYPE values that the writers below
                ' treat specially for type "4" tolerances. As a result, these features export "D"
                ' or "DIAM" rather than "L" or "WIDTH ... SHORT".
                Case "IPE_Distance"
                    If _csvfeature IsNot Nothing Then
                        _csvfeature.CSVFeatureType = _name
                        _csvfeature.PCDFeatureFeatureType = CType(1106, PCDLRN.OBTYPE)
                        _csvfeature.PCDFeatureBitmapSourceUri = GlobalImageSourceUriClass.dimension_distance
                    End If
                    retSource = New System.Windows.Media.Imaging.BitmapImage(GlobalImageSourceUriClass.dimension_distance)
                Case "IPE_RectangularHole"
                    If _csvfeature IsNot Nothing Then
                        _csvfeature.CSVFeatureType = _name
                        _csvfeature.PCDFeatureFeatureType = CType(619, PCDLRN.OBTYPE)
                        _csvfeature.PCDFeatureBitmapSourceUri = GlobalImageSourceUriClass.auto_squareslot_feature
                    End If
                    retSource = New System.Windows.Media.Imaging.BitmapImage(GlobalImageSourceUriClass.auto_squareslot_feature)
                Case "IPE_OblongHole"
                    If _csvfeature IsNot Nothing Then
                        _csvfeature.CSVFeatureType = _name
                        _csvfeature.PCDFeatureFeatureType = CType(618, PCDLRN.OBTYPE)
                        _csvfeature.PCDFeatureBitmapSourceUri = GlobalImageSourceUriClass.auto_roundslot_feature
                    End If
                    retSource = New System.Windows.Media.Imaging.BitmapImage(GlobalImageSourceUriClass.auto_roundslot_feature)
                ' Shares its image with IPE_EdgePoint but gets a different OBTYPE (604 versus
                ' 642), so any code that branches on PCDFeatureFeatureType can tell the two apart.
                Case "IPE_CutPoint"
                    If _csvfeature IsNot Nothing Then
                        _csvfeature.CSVFeatureType = _name
                        _csvfeature.PCDFeatureFeatureType = CType(604, PCDLRN.OBTYPE)
                        _csvfeature.PCDFeatureBitmapSourceUri = GlobalImageSourceUriClass.auto_edge_feature
                    End If
                    retSource = New System.Windows.Media.Imaging.BitmapImage(GlobalImageSourceUriClass.auto_edge_feature)
                Case "IPE_Plane"
                    If _csvfeature IsNot Nothing Then
                        _csvfeature.CSVFeatureType = _name
                        _csvfeature.PCDFeatureFeatureType = CType(570, PCDLRN.OBTYPE)
                        _csvfeature.PCDFeatureBitmapSourceUri = GlobalImageSourceUriClass.auto_plane_feature
                    End If
                    retSource = New System.Windows.Media.Imaging.BitmapImage(GlobalImageSourceUriClass.auto_plane_feature)
                Case "IPE_Line"
                    If _csvfeature IsNot Nothing Then
                        _csvfeature.CSVFeatureType = _name
                        _csvfeature.PCDFeatureFeatureType = CType(540, PCDLRN.OBTYPE)
                        _csvfeature.PCDFeatureBitmapSourceUri = GlobalImageSourceUriClass.Const_Line
                    End If
                    retSource = New System.Windows.Media.Imaging.BitmapImage(GlobalImageSourceUriClass.Const_Line)
                Case "IPE_Angle"
                    If _csvfeature IsNot Nothing Then
                        _csvfeature.CSVFeatureType = _name
                        _csvfeature.PCDFeatureFeatureType = CType(1108, PCDLRN.OBTYPE)
                        _csvfeature.PCDFeatureBitmapSourceUri = GlobalImageSourceUriClass.dimension_angle
                    End If
                    retSource = New System.Windows.Media.Imaging.BitmapImage(GlobalImageSourceUriClass.dimension_angle)
                ' Uses the same image as the group names above but stores OBTYPE 597 instead of
                ' 596.
                Case "IPE_Generic"
                    If _csvfeature IsNot Nothing Then
                        _csvfeature.CSVFeatureType = _name
                        _csvfeature.PCDFeatureFeatureType = CType(597, PCDLRN.OBTYPE)
                        _csvfeature.PCDFeatureBitmapSourceUri = GlobalImageSourceUriClass.const_set
                    End If
                    retSource = New System.Windows.Media.Imaging.BitmapImage(GlobalImageSourceUriClass.const_set)
                Case "IPE_Form"
                    If _csvfeature IsNot Nothing Then
                        _csvfeature.CSVFeatureType = _name
                        _csvfeature.PCDFeatureFeatureType = CType(1105, PCDLRN.OBTYPE)
                        _csvfeature.PCDFeatureBitmapSourceUri = GlobalImageSourceUriClass.dimension_profile
                    End If
                    retSource = New System.Windows.Media.Imaging.BitmapImage(GlobalImageSourceUriClass.dimension_profile)
                Case "IPE_EdgePoint"
                    If _csvfeature IsNot Nothing Then
                        _csvfeature.CSVFeatureType = _name
                        _csvfeature.PCDFeatureFeatureType = CType(642, PCDLRN.OBTYPE)
                        _csvfeature.PCDFeatureBitmapSourceUri = GlobalImageSourceUriClass.auto_edge_feature
                    End If
                    retSource = New System.Windows.Media.Imaging.BitmapImage(GlobalImageSourceUriClass.auto_edge_feature)
                Case Else
                    ' Unknown names are not rejected. The name is traced, still stored on the
                    ' feature, and paired with OBTYPE 213 and the error image, so the feature
                    ' always ends up with some type and image.
                    Dim strMethodName As String = $"{ConstClassName} - {NameOf(GetImageFromName)}"
                    Trace.WriteLine($"{strMethodName} - unknown FeatureType: {_name}")
                    If _csvfeature IsNot Nothing Then
                        _csvfeature.CSVFeatureType = _name
                        _csvfeature.PCDFeatureFeatureType = CType(213, PCDLRN.OBTYPE)
                        _csvfeature.PCDFeatureBitmapSourceUri = GlobalImageSourceUriClass.error_png
                    End If
                    retSource = New System.Windows.Media.Imaging.BitmapImage(GlobalImageSourceUriClass.error_png)
            End Select
        Catch ex As Exception
            ' Reached only by an exception; the user sees a warning and the method returns
            ' Nothing.
            Dim strErrorText As String = $"{ConstClassName} - {NameOf(GetImageFromName)}"
            MessageBox.Show(ex.Message, strErrorText, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return retSource
    End Function


    Public Overrides Function ToString() As String
        ' Example: a feature named P1 of type IPE_Plane gives "[P1, IPE_Plane]".
        Return $"[{CSVFeatureName}, {CSVFeatureType}]"
    End Function


    Public Shared Function GetRotatedVectorForHexagon(ByVal curCSVHexagon As ClsCSVFeature, AngleToRotate As Double) As PCDLRN.PointData
        ' Assigning to the function name sets the return value, so an exception anywhere below
        ' leaves the result Nothing.
        GetRotatedVectorForHexagon = Nothing
        Try
            Dim curDmisMatrix As PCDLRN.DmisMatrix = CType(New PCDLRN.DmisMatrix, PCDLRN.DmisMatrix)
            Dim SourcePoint1 As PCDLRN.PointData
            Dim SourcePoint2 As PCDLRN.PointData
            Dim SourcePoint3 As PCDLRN.PointData
            Dim TargetPoint1 As PCDLRN.PointData
            SourcePoint1 = CType(New PCDLRN.PointData, PCDLRN.PointData)
            SourcePoint2 = CType(New PCDLRN.PointData, PCDLRN.PointData)
            SourcePoint3 = CType(New PCDLRN.PointData, PCDLRN.PointData)
            TargetPoint1 = CType(New PCDLRN.PointData, PCDLRN.PointData)

            ' The first vector is the feature's I,J,K and the second is I1,J1,K1. X,Y,Z is also
            ' loaded as a triple through IJK and passed as the second argument of SetMatrix.
            SourcePoint1.IJK(curCSVHexagon.I, curCSVHexagon.J, curCSVHexagon.K)
            SourcePoint2.IJK(curCSVHexagon.I1, curCSVHexagon.J1, curCSVHexagon.K1)
            SourcePoint3.IJK(curCSVHexagon.X, curCSVHexagon.Y, curCSVHexagon.Z)
            ' Starts as the unit X direction (1,0,0); only this point is transformed, and it is
            ' returned as the result.
            TargetPoint1.XYZ(1, 0, 0)
            ' Order matters here: the matrix is set from I,J,K and X,Y,Z first, then rotated
            ' toward I1,J1,K1, then by AngleToRotate. TransformDataBack then changes TargetPoint1
            ' in place.
            curDmisMatrix.SetMatrix(SourcePoint1, SourcePoint3)
            curDmisMatrix.RotateToVector(SourcePoint2)
            curDmisMatrix.RotateByAngle(AngleToRotate)
            curDmisMatrix.TransformDataBack(TargetPoint1)
            GetRotatedVectorForHexagon = TargetPoint1

        Catch ex As Exception
            ' On failure the warning is shown and Nothing is returned.
            MessageBox.Show(ex.Message, $"{NameOf(ClsCSVFeature)} - {NameOf(GetRotatedVectorForHexagon)}()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Function


    ''' <summary>
    ''' Appends one LOCATION line per feature, listing each exported tolerance as a label followed
    ''' by upper and lower limits and ending with a semicolon.
    ''' </summary>
    Public Function Write_TGToIPFile(ByRef SW As System.IO.StreamWriter,
                                     Defaults As Class_IPExport_Defaults,
                                     Ref_ID As String) As Boolean Implements ICSVFeature.Write_TGToIPFile

        ' Stays False if an exception is caught. The branch for unsupported settings returns False
        ' directly, without any message.
        Dim blnReturn As Boolean = False

        Try

            ' The output rule depends on Parent.CSVSettings.Firma. The first group of values
            ' filters items by OutputFlag, the single value in the next Case writes every item,
            ' and any other value writes nothing and reports False.
            Select Case Parent.CSVSettings.Firma
                Case CommonEnumerations.ENUM_COMPANIES.SiemensMEDC,
                     CommonEnumerations.ENUM_COMPANIES.LorsavoHHS,
                     CommonEnumerations.ENUM_COMPANIES.Selbetia,
                     CommonEnumerations.ENUM_COMPANIES.Alvolor
                    ' Nothing is written when the group is missing or empty, yet the method still
                    ' returns True.
                    If Me.TG IsNot Nothing AndAlso Me.TG.TolItems IsNot Nothing AndAlso Me.TG.TolItems.Count > 0 Then
                        Dim strWriteLine As String
                        ' Example: LocationDimensionID "L1", name "P1", Ref_ID "R7" and items of
                        ' type 10 (upper 0.5, lower -0.5) and type 13 (upper 0.2, lower -0.1) give
                        ' "LOCATION/L1_P1,R7,X,0.5,-0.5,D,0.2,-0.1;". Upper comes before lower
                        ' here, the reverse of the DMIS writer.
                        strWriteLine = "LOCATION/" & Defaults.LocationDimensionID & "_" & Me.CSVFeatureName & "," & Ref_ID
                        For Each tolItem As CSV_TOL In TG.TolItems
                            ' An item whose OutputFlag is "0" is skipped, except that types 10, 11
                            ' and 12 are still written when IsXYZOutputUnconditioned is set. Items
                            ' with any other flag value are always written.
                            If String.Equals(tolItem.OutputFlag, "0") Then
                                If Parent.CSVSettings.IsXYZOutputUnconditioned Then
                                    Select Case tolItem.Type
                                        Case "10", "11", "12"
                                            'Ganz normal X,Y,Z-Position.  Dieser Feature-Typ ist vom Anwender abgewählt
                                        Case Else
                                            Continue For
                                    End Select
                                Else
                                    Continue For
                                End If
                            End If
                            ' Item types not listed here add nothing to the line, but they do not
                            ' stop the line from being written.
                            Select Case tolItem.Type
                                Case "10"
                                    strWriteLine = strWriteLine & ",X," & tolItem.Upper & "," & tolItem.Lower
                                Case "11"
                                    strWriteLine = strWriteLine & ",Y," & tolItem.Upper & "," & tolItem.Lower
                                Case "12"
                                    strWriteLine = strWriteLine & ",Z," & tolItem.Upper & "," & tolItem.Lower
                                Case "13"
                                    strWriteLine = strWriteLine & ",D," & tolItem.Upper & "," & tolItem.Lower
                                Case "4"
                                    ' Type "4" is written as "D" only for the five listed OBTYPE
                                    ' values, of which 1106 is the one GetImageFromName assigns to
                                    ' IPE_Distance. Every other feature type gets "L".
                                    Select Case Me.PCDFeatureFeatureType
                                        Case CType(648, PCDLRN.OBTYPE),
                                             CType(654, PCDLRN.OBTYPE),
                                             CType(656, PCDLRN.OBTYPE),
                                             CType(657, PCDLRN.OBTYPE),
                                             CType(1106, PCDLRN.OBTYPE)
                                            strWriteLine = strWriteLine & ",D," & tolItem.Upper & "," & tolItem.Lower
                                        Case Else
                                            strWriteLine = strWriteLine & ",L," & tolItem.Upper & "," & tolItem.Lower
                                    End Select

                                Case "2"
                                    strWriteLine = strWriteLine & ",RT," & tolItem.Upper & "," & tolItem.Lower
                            End Select
                        Next
                        ' The semicolon is added once, after all items. Flushing after each
                        ' feature keeps the file current even if a later feature fails.
                        strWriteLine = strWriteLine & ";"
                        SW.WriteLine(strWriteLine)
                        SW.Flush()
                    End If
                Case CommonEnumerations.ENUM_COMPANIES.PrileNix
                    ' Same line format as the branch above, but OutputFlag is never consulted, so
                    ' every item of a listed type is written.
                    If Me.TG IsNot Nothing AndAlso Me.TG.TolItems IsNot Nothing AndAlso Me.TG.TolItems.Count > 0 Then
                        Dim strWriteLine As String
                        strWriteLine = "LOCATION/" & Defaults.LocationDimensionID & "_" & Me.CSVFeatureName & "," & Ref_ID
                        For Each tolItem As CSV_TOL In TG.TolItems
                            Select Case tolItem.Type
                                Case "10"
                                    strWriteLine = strWriteLine & ",X," & tolItem.Upper & "," & tolItem.Lower
                                Case "11"
                                    strWriteLine = strWriteLine & ",Y," & tolItem.Upper & "," & tolItem.Lower
                                Case "12"
                                    strWriteLine = strWriteLine & ",Z," & tolItem.Upper & "," & tolItem.Lower
                                Case "13"
                                    strWriteLine = strWriteLine & ",D," & tolItem.Upper & "," & tolItem.Lower
                                Case "4"
                                    Select Case Me.PCDFeatureFeatureType
                                        Case CType(648, PCDLRN.OBTYPE),
                                             CType(654, PCDLRN.OBTYPE),
                                             CType(656, PCDLRN.OBTYPE),
                                             CType(657, PCDLRN.OBTYPE),
                                             CType(1106, PCDLRN.OBTYPE)
                                            strWriteLine = strWriteLine & ",D," & tolItem.Upper & "," & tolItem.Lower
                                        Case Else
                                            strWriteLine = strWriteLine & ",L," & tolItem.Upper & "," & tolItem.Lower
                                    End Select

                                Case "2"
                                    strWriteLine = strWriteLine & ",RT," & tolItem.Upper & "," & tolItem.Lower
                            End Select
                        Next
                        strWriteLine = strWriteLine & ";"
                        SW.WriteLine(strWriteLine)
                        SW.Flush()
                    End If
                Case Else
                    Return False
            End Select

            blnReturn = True

        Catch ex As Exception
            MessageBox.Show(ex.Message, $"{NameOf(ClsCSVFeature)} - {NameOf(Write_TGToIPFile)}()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return blnReturn
    End Function
    ''' <summary>
    ''' Writes the tolerance group in a DMIS-like form: a blank line, one T(...) definition per
    ''' exported item, another blank line, then a single OUTPUT line referencing every defined
    ''' label.
    ''' </summary>
    Public Function Write_TGToDMISFile(ByRef SW As System.IO.StreamWriter,
                                       ByVal _1 As String) As Boolean Implements ICSVFeature.Write_TGToDMISFile
        Dim blnReturn As Boolean = False
        Dim tolNumber As String
        Dim tolLine As String
        Try
            If Me.TG IsNot Nothing AndAlso Me.TG.TolItems IsNot Nothing AndAlso Me.TG.TolItems.Count > 0 Then
                SW.WriteLine()
                Dim strWriteLine As String = String.Empty
                For Each tolItem As CSV_TOL In TG.TolItems
                    ' Unlike the IP writer, items with OutputFlag "0" are skipped for every type,
                    ' and no setting overrides this.
                    If Not String.Equals(tolItem.OutputFlag, "0") Then
                        tolNumber = String.Empty
                        tolLine = String.Empty  'New Tolerance-Line.  --> PSP#1086
                        Select Case tolItem.Type
                            Case "10"
                                tolLine = "TOL_X_" & Me.CSVFeatureName
                                ' Lower comes before upper here. Example: name P1, type 10 with
                                ' lower -0.5 and upper 0.5 gives "T(TOL_X_P1) = TOL / CORTOL,
                                ' XAXIS, -0.5, 0.5".
                                tolNumber = tolNumber & "T(" & tolLine & ") = TOL / CORTOL, XAXIS, " & tolItem.Lower & ", " & tolItem.Upper
                            Case "11"
                                tolLine = "TOL_Y_" & Me.CSVFeatureName
                                tolNumber = tolNumber & "T(" & tolLine & ") = TOL / CORTOL, YAXIS, " & tolItem.Lower & ", " & tolItem.Upper
                            Case "12"
                                tolLine = "TOL_Z_" & Me.CSVFeatureName
                                tolNumber = tolNumber & "T(" & tolLine & ") = TOL / CORTOL, ZAXIS, " & tolItem.Lower & ", " & tolItem.Upper
                            Case "13"
                                tolLine = "TOL_L_" & Me.CSVFeatureName
                                ' Type 13 uses an L label with WIDTH ... LONG. The non-listed
                                ' branch of type 4 below keeps a D label but writes WIDTH ...
                                ' SHORT.
                                tolNumber = tolNumber & "T(" & tolLine & ") = TOL / WIDTH, " & tolItem.Lower & ", " & tolItem.Upper & ", LONG"
                            Case "4"
                                ' The same five OBTYPE values as in the IP writer select DIAM; all
                                ' other feature types fall to the WIDTH form.
                                Select Case Me.PCDFeatureFeatureType
                                    Case CType(648, PCDLRN.OBTYPE),
                                         CType(654, PCDLRN.OBTYPE),
                                         CType(656, PCDLRN.OBTYPE),
                                         CType(657, PCDLRN.OBTYPE),
                                         CType(1106, PCDLRN.OBTYPE)
                                        tolLine = "TOL_D_" & Me.CSVFeatureName
                                        tolNumber = tolNumber & "T(" & tolLine & ") = TOL / DIAM, " & tolItem.Lower & ", " & tolItem.Upper
                                    Case Else
                                        tolLine = "TOL_D_" & Me.CSVFeatureName
                                        tolNumber = tolNumber & "T(" & tolLine & ") = TOL / WIDTH, " & tolItem.Lower & ", " & tolItem.Upper & ", SHORT"
                                End Select

                            Case "2"
                                tolLine = "TOL_T_" & Me.CSVFeatureName
                                tolNumber = tolNumber & "T(" & tolLine & ") = TOL / PROFP, " & tolItem.Lower & ", " & tolItem.Upper
                            ' Unknown types are skipped before anything is written, so they appear
                            ' neither as a definition nor in the OUTPUT line.
                            Case Else
                                Continue For
                        End Select
                        ' The first written item starts the OUTPUT header; later items only append
                        ' their TA references.
                        If String.IsNullOrEmpty(strWriteLine) Then
                            strWriteLine = "OUTPUT / FA(" & Me.CSVFeatureName & ")"
                        End If
                        SW.WriteLine(tolNumber)
                        ' Example: items of type 10 and type 2 on feature P1 end as "OUTPUT /
                        ' FA(P1), TA(TOL_X_P1), TA(TOL_T_P1)".
                        strWriteLine = strWriteLine & ", TA(" & tolLine & ")"
                    End If
                Next
                SW.WriteLine()
                ' If every item was skipped, strWriteLine is still empty, so an empty line follows
                ' the blank line.
                SW.WriteLine(strWriteLine)
                SW.Flush()
            End If
            ' Also True when there is no tolerance group; False only after a caught exception.
            blnReturn = True
        Catch ex As Exception
            MessageBox.Show(ex.Message, $"{NameOf(ClsCSVFeature)} - {NameOf(Write_TGToDMISFile)}()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return blnReturn
    End Function

    ''' <summary>
    ''' Writes all text items as one COMMENT line tagged with the location ID and the feature name.
    ''' </summary>
    Public Function Write_TXTToIPFile(ByRef SW As System.IO.StreamWriter,
                                      Defaults As Class_IPExport_Defaults
                                      ) As Boolean Implements ICSVFeature.Write_TXTToIPFile

        Dim blnReturn As Boolean = False
        Try
            If Me.TXT IsNot Nothing AndAlso Me.TXT.Items IsNot Nothing AndAlso Me.TXT.Items.Count > 0 Then
                Dim strWriteLine As String
                strWriteLine = "COMMENT/REPT,"
                ' VB strings have no escapes, so the items are joined with the two literal
                ' characters backslash and n. Example: items "A" and "B", LocationDimensionID "L1"
                ' and name "P1" give "COMMENT/REPT,{A\nB}, COMMENT1 L1_P1;".
                strWriteLine = strWriteLine & "{" & String.Join("\n", Me.TXT.Items) & "}, COMMENT1 "
                strWriteLine = strWriteLine & Defaults.LocationDimensionID & "_" & Me.CSVFeatureName & ";"
                SW.WriteLine(strWriteLine)
                SW.Flush()
            End If
            ' Returns True even when there are no text items; False only after a caught exception.
            blnReturn = True
        Catch ex As Exception
            MessageBox.Show(ex.Message, $"{NameOf(ClsCSVFeature)} - {NameOf(Write_TXTToIPFile)}()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return blnReturn
    End Function


End Class
End Namespace
