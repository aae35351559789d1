' Fills a ClsCSVFeature from one of two sources: a row of imported key/value strings, or an
' inspection-plan element wrapped in IppDmsFeature. Both readers follow the same path. They take a
' type key from the source and set a short type string, an OBTYPE feature type and an image URI
' from it. Then they copy origin and axis values as fixed-decimal strings through
' ConvertToFormattedString. Neither reader rethrows: exceptions are shown in a message box with
' the feature name, and the outcome is reported only through the Boolean result.
' Read_DataFromDictionary needs ImportDictionary and CSVSettings set beforehand, while
' Read_DataFromIppDmsPlan writes to Parent when the element type is unsupported.
Imports System.ComponentModel
Imports Common.Math.SOLLETIX
Imports Common.CommonEnumerations
Imports PCDLRN
Imports System.Text.Json.Serialization
Imports Common.Math
Imports System.Drawing.Imaging
Imports UCSWindowsApp
Imports System.IO
Imports ProcessPPData.ProcessPPData
Imports Common.Resources.Languages
Imports Common.SerializableCommentClasses.PointComment
Imports Common.ProcessINSFile.ProcessINSFile
Imports IppDMSServiceLibraryNS.IppDMSwh

Namespace ProcessINSFile

    Partial Class ClsCSVFeature : Implements ICloneable
        Implements INotifyPropertyChanged
        Implements ICSVFeature


        ''' <summary>
        ''' Fills this feature from one imported row according to the company setting. Returns False
        ''' when there is no row, for types that are not taken over, or on any error, which is shown
        ''' in a message box. Companies other than GM and IXVIVAN read nothing and still return
        ''' True.
        ''' </summary>
        Public Function Read_DataFromDictionary() As Boolean

            ' Stays False unless the whole Try body completes, so any exception, including the one
            ' thrown for an unknown vector type, ends in False after the message box.
            Dim retVal As Boolean = False

            Try

                ' A missing row returns False at once, without a message box.
                If Me.ImportDictionary Is Nothing Then
                    Return False
                End If

                Select Case Me.CSVSettings.Firma


                    Case ENUM_COMPANIES.GM

                        ' The name is upper-cased before the TorlaRia name check, so that check
                        ' sees upper case only.
                        CSVFeatureName = Me.ImportDictionary.Item("Vector Name").ToUpper

                        ' The raw vector type drives the Select below and also appears in the
                        ' exception text for unknown values.
                        Dim typeKey = Me.ImportDictionary("VCT_VECTOR_TYPE")

                        ' A name that fails the TorlaRia check leaves TorlaRiaIDAttributes
                        ' unchanged. Under a debugger, execution pauses so the name can be
                        ' inspected; otherwise reading simply continues.
                        If VerifyIf.IsFeatureWithTorlaRiaName(CSVFeatureName) Then
                            TorlaRiaIDAttributes = New oTorlaRiaIDAttributes(Me)
                        ElseIf Debugger.IsAttached Then
                            Debugger.Break()
                        End If

                        ' Each known vector type maps to a short type string, an OBTYPE and an
                        ' image. For example, "SLOT" gives "SLT", OB_TYPE_RLO_6L and the
                        ' round-slot image. Any other value throws, which rejects the row with a
                        ' message box and False.
                        Select Case typeKey

                            Case "HOLE_STUD_SHEET"

                                CSVFeatureType = "CIR"
                                Me.PCDFeatureFeatureType = PCDLRN.OBTYPE.OB_TYPE_CIR_4V_LIN
                                Me.PCDFeatureBitmapSourceUri = Resources.GlobalImageSourceUriClass.auto_circle_feature

                                ' Var1 takes the hole diameter text unchanged, unlike the
                                ' coordinates, which are reformatted below.
                                Me.Var1 = ImportDictionary.Item("MP_HOLE_SIZE_DIA")


                            Case "SURFACE"

                                CSVFeatureType = "PT"
                                Me.PCDFeatureFeatureType = PCDLRN.OBTYPE.OB_TYPE_PT
                                Me.PCDFeatureBitmapSourceUri = Resources.GlobalImageSourceUriClass.auto_vector_feature

                            Case "SLOT"

                                CSVFeatureType = "SLT"
                                Me.PCDFeatureFeatureType = PCDLRN.OBTYPE.OB_TYPE_RLO_6L
                                Me.PCDFeatureBitmapSourceUri = Resources.GlobalImageSourceUriClass.auto_roundslot_feature

                                Me.Var1 = ImportDictionary.Item("MP_SLOT_SIZE_MIN_DIA")
                                Me.Var2 = ImportDictionary.Item("MP_SLOT_SIZE_MAJOR_DIA")

                            Case "SLOT_SHEET"

                                ' An empty MP_SQR_HOLE value makes the slot round ("LLO",
                                ' OB_TYPE_RLO_6L). Any text there makes it rectangular ("RLO",
                                ' OB_TYPE_RHO_5L). Both kinds then take the same two size columns.
                                If String.IsNullOrEmpty(ImportDictionary.Item("MP_SQR_HOLE")) Then
                                    CSVFeatureType = "LLO"
                                    Me.PCDFeatureFeatureType = PCDLRN.OBTYPE.OB_TYPE_RLO_6L
                                    Me.PCDFeatureBitmapSourceUri = Resources.GlobalImageSourceUriClass.auto_roundslot_feature
                                Else
                                    CSVFeatureType = "RLO"
                                    Me.PCDFeatureFeatureType = PCDLRN.OBTYPE.OB_TYPE_RHO_5L
                                    Me.PCDFeatureBitmapSourceUri = Resources.GlobalImageSourceUriClass.auto_squareslot_feature
                                End If

                                Me.Var1 = ImportDictionary.Item("MP_SLOT_SIZE_MIN_DIA")
                                Me.Var2 = ImportDictionary.Item("MP_SLOT_SIZE_MAJOR_DIA")

                            Case "SURFACE_SHEET"
                                CSVFeatureType = "PT"
                                Me.PCDFeatureFeatureType = PCDLRN.OBTYPE.OB_TYPE_PT
                                Me.PCDFeatureBitmapSourceUri = Resources.GlobalImageSourceUriClass.auto_vector_feature

                            ' Trim and hem rows (with or without the "WL " prefix) produce
                            ' identical edge-point settings.
                            Case "WL TRIM", "TRIM"
                                CSVFeatureType = "BPT"
                                Me.PCDFeatureFeatureType = PCDLRN.OBTYPE.OB_TYPE_BPT
                                Me.PCDFeatureBitmapSourceUri = Resources.GlobalImageSourceUriClass.auto_edge_feature

                            Case "HEM", "WL HEM"
                                CSVFeatureType = "BPT"
                                Me.PCDFeatureFeatureType = PCDLRN.OBTYPE.OB_TYPE_BPT
                                Me.PCDFeatureBitmapSourceUri = Resources.GlobalImageSourceUriClass.auto_edge_feature

                            Case Else
                                Throw New Exception("Not yet supported VCT_VECTOR_TYPE: " & typeKey)

                        End Select

                        ' Positions are formatted with Place 3 and direction components with Place
                        ' 7, whatever the vector type.
                        X = ConvertToFormattedString(ImportDictionary("X"), Place:=3)
                        Y = ConvertToFormattedString(ImportDictionary("Y"), Place:=3)
                        Z = ConvertToFormattedString(ImportDictionary("Z"), Place:=3)

                        I = ConvertToFormattedString(ImportDictionary("I"), Place:=7)
                        J = ConvertToFormattedString(ImportDictionary("J"), Place:=7)
                        K = ConvertToFormattedString(ImportDictionary("K"), Place:=7)

                        ' The row's second direction columns I2/J2/K2 feed the I1/J1/K1
                        ' properties.
                        I1 = ConvertToFormattedString(ImportDictionary("I2"), Place:=7)
                        J1 = ConvertToFormattedString(ImportDictionary("J2"), Place:=7)
                        K1 = ConvertToFormattedString(ImportDictionary("K2"), Place:=7)

                        ' Runs only in this branch, after the type and coordinates are in place.
                        Me.InitializeERuleDimensions()

                    Case ENUM_COMPANIES.IXVIVAN
                        CSVFeatureName = Me.ImportDictionary.Item("IPE.Name").ToUpper
                        ' Falls back to the upper-cased key when the mixed-case column is absent,
                        ' so both header spellings are accepted.
                        Dim _key As String = "IPE.Type"
                        If Not ImportDictionary.ContainsKey(_key) Then
                            _key = _key.ToUpper
                        End If
                        Dim CSVFeatureTyp = ImportDictionary.Item(_key)
                        ' An unsupported type is only traced here; reading continues, and the type
                        ' Select below decides what happens.
                        If Not VerifyIf.IsSupportedFeatureForIXVIVAN(CSVFeatureTyp) Then
                            Trace.WriteLine($"Not yet supported IPE.Type : {CSVFeatureTyp} - {Me.CSVFeatureName}")
                        End If
                        ' Created before the type dispatch, so even rows that later return False
                        ' keep these attributes.
                        Me.IXVIVANAttributes = New ClsIXVIVANAttributes(Me)

                        Select Case CSVFeatureTyp
                            Case "FPT", "KPT" '' Feature PoinT, Kippenpunkt 
                                ' The raw type ("FPT" or "KPT") is kept as the type string; both
                                ' become plain vector points.
                                CSVFeatureType = CSVFeatureTyp
                                PCDFeatureFeatureType = OBTYPE.OB_TYPE_PT
                                PCDFeatureBitmapSourceUri = Resources.GlobalImageSourceUriClass.auto_vector_feature
                            Case "LLO" '' Rundloch Langloch - The second characteristic is the radius of the hole
                                CSVFeatureType = "LLO"
                                PCDFeatureFeatureType = OBTYPE.OB_TYPE_RLO_6L
                                PCDFeatureBitmapSourceUri = Resources.GlobalImageSourceUriClass.auto_roundslot_feature
                            Case "RLO" '' Rechteck Loch
                                CSVFeatureType = "RLO"
                                PCDFeatureFeatureType = OBTYPE.OB_TYPE_RHO_5L
                                PCDFeatureBitmapSourceUri = Resources.GlobalImageSourceUriClass.auto_squareslot_feature
                            Case "KRE"
                                CSVFeatureType = "KRE"
                                Me.PCDFeatureFeatureType = PCDLRN.OBTYPE.OB_TYPE_CIR_4V_LIN
                                Me.PCDFeatureBitmapSourceUri = Resources.GlobalImageSourceUriClass.auto_circle_feature
                            Case "BPT" '' break point 
                                CSVFeatureType = CSVFeatureTyp
                                Me.PCDFeatureFeatureType = PCDLRN.OBTYPE.OB_TYPE_BPT
                                Me.PCDFeatureBitmapSourceUri = Resources.GlobalImageSourceUriClass.auto_edge_feature
                            Case "SPT" '' striked point
                                Me.CSVFeatureType = "SPT"
                                Me.PCDFeatureFeatureType = PCDLRN.OBTYPE.OB_TYPE_CON
                                Me.PCDFeatureBitmapSourceUri = Resources.GlobalImageSourceUriClass.const_point
                            Case "SYP" '' symmetry point
                                ' Stored as "SYM", but the Selects below test the raw
                                ' CSVFeatureTyp, so "SYP" still matches there.
                                Me.CSVFeatureType = "SYM"
                                Me.PCDFeatureFeatureType = PCDLRN.OBTYPE.OB_TYPE_SYP
                                Me.IsSymmetriepunktFeature = True
                                Me.PCDFeatureBitmapSourceUri = Resources.GlobalImageSourceUriClass.dimension_symmetry
                            Case "ABS" ''Distance
                                Me.CSVFeatureType = "DIST"
                                Me.PCDFeatureFeatureType = PCDLRN.OBTYPE.OB_TYPE_ABS
                                ' Distance features also set IsSymmetriepunktFeature, the same
                                ' flag as symmetry points.
                                Me.IsSymmetriepunktFeature = True
                                Me.PCDFeatureBitmapSourceUri = Resources.GlobalImageSourceUriClass.dimension_distance

                            Case "FRM" '' profile
                                Me.CSVFeatureType = "FRM"
                                Me.PCDFeatureFeatureType = PCDLRN.OBTYPE.OB_TYPE_ANZ
                                Me.PCDFeatureBitmapSourceUri = Resources.GlobalImageSourceUriClass.dimension_profile

                            Case "WIN"
                                Me.CSVFeatureType = CSVFeatureTyp
                                ' These types record their type string and return False before any
                                ' coordinates, axes or comment are read.
                                Return False
                            Case "PLN", "KD"
                                Me.CSVFeatureType = CSVFeatureTyp
                                Return False
                            Case Else
                                ' An unknown type leaves the type fields as they were, but still
                                ' goes through the reads below and can return True.
                                Trace.WriteLine("Class ClsCSVFeature - Read_DataFromDictionary() - unknown FeatureType: " & CSVFeatureTyp)
                        End Select

                        '' get X, Y, Z depending on the Feature type

                        Select Case CSVFeatureTyp

                            ' "FUG" reaches this point through Case Else above, so it gets an
                            ' origin even without a type mapping. ABS takes its X/Y/Z from its
                            ' characteristics further down instead.
                            Case "BPT", "FPT", "KPT", "KRE", "LLO", "PLN", "RLO", "SYP", "SPT", "FUG"

                                Me.X = ConvertToFormattedString(ImportDictionary, "IPE.Origin.X", 5)

                                Me.Y = ConvertToFormattedString(ImportDictionary, "IPE.Origin.Y", 5)

                                Me.Z = ConvertToFormattedString(ImportDictionary, "IPE.Origin.Z", 5)

                            Case "WIN"

                            Case "ABS"

                        End Select



                        '' get I, J, K depending on the Feature type

                        Select Case CSVFeatureTyp
                            ' SPT, SYP, ABS and FRM are not listed, so they keep whatever I/J/K
                            ' they already had.
                            Case "BPT", "FPT", "KRE", "LLO", "PLN", "RLO", "WIN", "KPT"


                                Me.I = ConvertToFormattedString(ImportDictionary, "IPE.MainAxis.X", 5)
                                Me.J = ConvertToFormattedString(ImportDictionary, "IPE.MainAxis.Y", 5)
                                Me.K = ConvertToFormattedString(ImportDictionary, "IPE.MainAxis.Z", 5)

                        End Select

                        If CSVFeatureTyp = "BPT" OrElse CSVFeatureTyp = "LLO" OrElse CSVFeatureTyp = "RLO" OrElse CSVFeatureTyp = "WIN" OrElse CSVFeatureTyp = "KPT" Then

                            ' The additional axis fills I1/J1/K1 only for the edge, slot and KPT
                            ' types tested above.
                            Me.I1 = ConvertToFormattedString(ImportDictionary, "IPE.AdditionalAxis.1", 5)
                            Me.J1 = ConvertToFormattedString(ImportDictionary, "IPE.AdditionalAxis.2", 5)
                            Me.K1 = ConvertToFormattedString(ImportDictionary, "IPE.AdditionalAxis.3", 5)

                        End If
                        If CSVFeatureTyp = "KRE" OrElse CSVFeatureTyp = "LLO" OrElse CSVFeatureTyp = "RLO" Then
                            ' The first characteristic is the diameter-like size for circles and
                            ' slots. Only slots also take a second characteristic.
                            Me.Var1 = ConvertToFormattedString(ImportDictionary, "IPE.Characteristic.1", 5)
                        End If

                        If CSVFeatureTyp = "LLO" OrElse CSVFeatureTyp = "RLO" Then

                            Me.Var2 = ConvertToFormattedString(ImportDictionary, "IPE.Characteristic.2", 5)
                        End If

                        If CSVFeatureTyp = "ABS" Then
                            ' Characteristics 1–3 and 4–6 act as two points, and X/Y/Z become
                            ' their absolute per-axis differences. For example, 10, 20, 30 and 4,
                            ' 25, 30 give X = 6, Y = 5 and Z = 0, each formatted with Place 5.
                            Dim _1 As Double = ConvertToDouble(ImportDictionary, "IPE.Characteristic.1")
                            Dim _2 As Double = ConvertToDouble(ImportDictionary, "IPE.Characteristic.2")
                            Dim _3 As Double = ConvertToDouble(ImportDictionary, "IPE.Characteristic.3")
                            Dim _4 As Double = ConvertToDouble(ImportDictionary, "IPE.Characteristic.4")
                            Dim _5 As Double = ConvertToDouble(ImportDictionary, "IPE.Characteristic.5")
                            Dim _6 As Double = ConvertToDouble(ImportDictionary, "IPE.Characteristic.6")
                            Me.X = ConvertToFormattedString(System.Math.Abs(_1 - _4).ToString, Place:=5)
                            Me.Y = ConvertToFormattedString(System.Math.Abs(_2 - _5).ToString, Place:=5)
                            Me.Z = ConvertToFormattedString(System.Math.Abs(_3 - _6).ToString, Place:=5)
                        End If
                        Dim _Comment As String = Nothing
                        If ImportDictionary.TryGetValue("IPE.Comment.Text", _Comment) Then
                            ' TXT is created only when it is Nothing, so repeated reads append
                            ' comments rather than replace them.
                            Me.TXT = If(Me.TXT, New CSV_TXT)
                            Me.TXT.Items.Add(_Comment)
                        End If
                End Select
                retVal = True

            Catch ex As Exception
                ' The text shows whatever CSVFeatureName held when the error occurred, which may
                ' be empty if the failure came before the name was read.
                System.Windows.MessageBox.Show(ex.Message & vbNewLine & vbNewLine & CSVFeatureName, "Class ClsCSVFeature - Read_DataFromDictionary()", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Exclamation)

            End Try

            Return retVal

        End Function


        ''' <summary>
        ''' Encodes the WPF image as BMP into memory, loads a GDI+ bitmap from that stream, then
        ''' copies it into a new Bitmap. GDI+ needs the source stream to stay open for the bitmap's
        ''' lifetime, and both Using blocks dispose theirs, so the copy is what keeps the result
        ''' usable.
        ''' </summary>
        Private Shared Function BitmapImage2Bitmap(bitmapImage As System.Windows.Media.Imaging.BitmapImage) As System.Drawing.Bitmap

            Using outStream = New System.IO.MemoryStream()
                Dim enc = New System.Windows.Media.Imaging.BmpBitmapEncoder()
                enc.Frames.Add(System.Windows.Media.Imaging.BitmapFrame.Create(bitmapImage))
                enc.Save(outStream)

                Using streamBitmap = New System.Drawing.Bitmap(outStream)
                    Return New System.Drawing.Bitmap(streamBitmap)
                End Using
            End Using
        End Function

        ''' <summary>
        ''' fills the properties of this feature to be used for a list view for ipp plan and fills the properties of this feature to be used for ipp plan
        ''' </summary>
        Public Function Read_DataFromIppDmsPlan(ByVal _IppFeature As IppDMSServiceLibraryNS.IppDmsNS.IPE,
                                                ByVal _1 As IppDMSServiceLibraryNS.IppDmsNS.InspectionPlan) As Boolean

            Dim retVal As Boolean = False

            ' Serves as the message-box caption in the Catch below.
            Dim CommonLoggingSource As String = String.Format("{0} - {1}", ConstClassName, "Read_DataFromIppDmsPlan")

            Try

                ' The wrapper's Type is read once; its Name drives both the support check and the
                ' image lookup.
                Me.IppDmsFeature = New IppDmsFeature(_IppFeature)

                Dim t As Type = Me.IppDmsFeature.Type

                ' With IPESingle present, Use_Left prefixes "L" and otherwise Use_Right prefixes
                ' "R", so "H12" becomes "LH12" or "RH12". Use_Left wins when both are set, and
                ' without IPESingle the plain name stays.
                If Me.IppDmsFeature.name IsNot Nothing Then
                    Me.CSVFeatureName = Me.IppDmsFeature.name

                    If Me.IppDmsFeature.IPESingle IsNot Nothing Then
                        If Me.IppDmsFeature.IPESingle.Use_Left Then
                            Me.CSVFeatureName = $"L{Me.IppDmsFeature.name}"
                        ElseIf Me.IppDmsFeature.IPESingle.Use_Right Then
                            Me.CSVFeatureName = $"R{Me.IppDmsFeature.name}"
                        Else
                            Me.CSVFeatureName = Me.IppDmsFeature.name
                        End If
                    End If
                End If

                ' An empty name or ID stops at a breakpoint for inspection, then reading
                ' continues.
                If String.IsNullOrEmpty(CSVFeatureName) Then
                    Debugger.Break()
                End If
                If String.IsNullOrEmpty(ID) Then
                    Debugger.Break()
                End If

                '' create a status
                If Not VerifyIf.IsSupportedFeatureForIppDms(t.Name) Then
                    ' An unsupported type is only recorded as an error status on Parent; the
                    ' feature is still read and can return True.
                    Dim msg As String = $"This IPE feature type is not supported : {t.Name}"
                    Me.Parent.StatusFeatures.Add(New ClsStatusFeature(Me, ENUM_STATUS.STATUS_ERROR, ENUM_STATUS_TYPE.STATUS_UNSUPPORTED_IPEFEATURETYPE, msg, ""))
                End If
                ' Sets this feature's image from the element type name.
                GetImageFromName(t.Name, Me)

                ' Only geometric elements get a position; for others X/Y/Z and I/J/K keep their
                ' earlier values. The origin uses 5 places and the axis uses 7.
                If Me.IppDmsFeature.IPEGeometric IsNot Nothing Then

                    X = ConvertToFormattedString(Me.IppDmsFeature.IPEGeometric.Origin.x.ToString(), 5)
                    Y = ConvertToFormattedString(Me.IppDmsFeature.IPEGeometric.Origin.y.ToString(), 5)
                    Z = ConvertToFormattedString(Me.IppDmsFeature.IPEGeometric.Origin.z.ToString(), 5)

                    ' The axis is read only when the element is also a point with a MainAxis.
                    If Me.IppDmsFeature.IPEPoint IsNot Nothing AndAlso Me.IppDmsFeature.IPEPoint.MainAxis IsNot Nothing Then
                        I = ConvertToFormattedString(Me.IppDmsFeature.IPEPoint.MainAxis.x.ToString(), 7)
                        J = ConvertToFormattedString(Me.IppDmsFeature.IPEPoint.MainAxis.y.ToString(), 7)
                        K = ConvertToFormattedString(Me.IppDmsFeature.IPEPoint.MainAxis.z.ToString(), 7)
                    End If

                    ' This flag is only ever set here, never cleared, so a feature read twice
                    ' keeps an earlier True.
                    If Me.IppDmsFeature.IPEGeometric.MoveByMaterialThickness Then
                        Me.IsMarkedForFlipVector = True
                    End If

                End If
                retVal = True

            Catch ex As Exception

                ' Uses the Error icon, where the dictionary reader uses Exclamation, and the
                ' feature name as known at the time of failure.
                System.Windows.MessageBox.Show($"{ex.Message}{Environment.NewLine}{Environment.NewLine}{Me.CSVFeatureName}",
                        CommonLoggingSource,
                        System.Windows.MessageBoxButton.OK,
                        System.Windows.MessageBoxImage.Error)


            End Try

            ' False only when an exception was caught; unsupported types still return True.
            Return retVal

        End Function

    End Class

End Namespace
