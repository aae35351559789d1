' Writes one measured feature as a text record into an export stream: a FEAT, GENCFEAT or CFEAT
' line is built from the feature's position and vector, then optionally a COMMENT/REPT line, then
' whatever Write_TGToIPFile adds. The record type is chosen in a fixed order: the operation role
' when OPR has an operation type, otherwise the strategy name when MST exists, otherwise the
' numeric feature type for the supported company settings. ExportToIP never lets an exception out;
' it shows a message box and returns False.
Imports System.ComponentModel
Imports System.Xml.Serialization
Imports Common.BasisKlassen
Imports Common.CommonEnumerations
Imports Common.Localization
Imports Common.Math
Imports Common.Math.SOLLETIX
Imports Common.ProcessIPDFile
Imports Common.SerializableCommentClasses
Imports Ixdevik.DMSServiceReference

Namespace ProcessINSFile
Partial Public Class ClsCSVFeature
    Implements ICloneable, INotifyPropertyChanged, ICSVFeature


#Region "Methods"
    ''' <summary>
    ''' Returns True only when the feature line, the optional comment and the Write_TGToIPFile
    ''' output were all written without an exception; a non-empty sRMEAS_ID adds RMEAS references to
    ''' most record types.
    ''' </summary>
    Public Function ExportToIP(ByRef SW As IO.StreamWriter, Defaults As Class_IPExport_Defaults, Optional sRMEAS_ID As String = "") As Boolean
        Dim Success As Boolean = False

        Try
            'let everthing be written to file
            SW.Flush()
            ' Most branches append their shape to this FEAT/ head; the corner plane and corner
            ' point cases replace it entirely.
            Dim sIPFeature As String = "FEAT/"
            Dim tmp As String = String.Empty
            If String.IsNullOrEmpty(sRMEAS_ID) = False Then
                ' With sRMEAS_ID = "5" this becomes ",RMEASX(5),RMEASY(5),RMEASZ(5)", placed just
                ' before the closing semicolon of the record.
                tmp = ",RMEASX(" + sRMEAS_ID + "),RMEASY(" + sRMEAS_ID + "),RMEASZ(" + sRMEAS_ID + ")"
            End If
            Dim IJK As String = $"{I},{J},{K}"
            ' For flagged features the unflipped components are negated as text, so "0.5" becomes
            ' "-0.5" and "-0.5" becomes "0.5" while the original number formatting is kept.
            If IsMarkedForFlipVector Then
                IJK = $"{FlipSign($"{IUnflipped}")},{FlipSign($"{JUnflipped}")},{FlipSign($"{KUnflipped}")}"
            End If

            ' Shared tail of name, position and vector used by most record types; the edge point
            ' and corner point cases build their own field lists.
            Dim sKOMMON As String = $",{CSVFeatureName},{X},{Y},{Z},{IJK}"
            If Me.OPR.OperationType IsNot Nothing Then
                Select Case Me.RoleName
                    ' The approach point is offset from this feature along the vector of the
                    ' TELRILIN_FORM_PT1 pair by the TELRILIN_OFFSET_PROBING_PT value; position
                    ' (10,0,0), vector (0,0,1) and offset 2 give (10,0,2). If several pairs match,
                    ' the last one wins.
                    Case "TELRILIN_CUT_PT"
                        '//Fahrpunkt wegen Regelgeomtrie
                        Dim P1 As New Point
                        Dim V1 As New Vektor3
                        For Each item As oPair In OPR.Pairs
                            If String.Equals(item.RoleName, "TELRILIN_FORM_PT1") Then
                                Dim tmpFeature As ClsCSVFeature = item.CSVFeature
                                V1 = New Vektor3(CDbl(tmpFeature.I), CDbl(tmpFeature.J), CDbl(tmpFeature.K))
                                Dim P0 As New Point(CDbl(Me.X), CDbl(Me.Y), CDbl(Me.Z))
                                ' The offset is read from the strategy of the operation's own
                                ' feature, not from Me.MST, and must convert to Double or CDbl
                                ' throws into the catch.
                                Dim L As Double = CDbl(Me.OPR.CSVFeature.MST.FindParamValueByRolename("TELRILIN_OFFSET_PROBING_PT"))
                                P1 = P0 + (V1 * L)
                            End If
                        Next
                        ' The computed point is rounded to three decimals with invariant culture,
                        ' so no comma can appear as a decimal separator inside the comma-separated
                        ' record.
                        sIPFeature = sIPFeature & $"EDGEPOINT,{CSVFeatureName},{P1.X.ToString("F3", System.Globalization.CultureInfo.InvariantCulture)},{P1.Y.ToString("F3", System.Globalization.CultureInfo.InvariantCulture)},{P1.Z.ToString("F3", System.Globalization.CultureInfo.InvariantCulture)}"
                        ' After the offset vector in five decimals come this feature's own
                        ' unrounded vector and the RMEAS suffix.
                        sIPFeature = sIPFeature & $",{V1.I.ToString("F5", System.Globalization.CultureInfo.InvariantCulture)},{V1.J.ToString("F5", System.Globalization.CultureInfo.InvariantCulture)},{V1.K.ToString("F5", System.Globalization.CultureInfo.InvariantCulture)},{Me.I},{Me.J},{Me.K}{tmp};"
                    Case "TELRILIN_CORNER_PLN"
                        '//Alle Ebenen (z.B. Corner Plane gedreht) werden als generisches Feature geprüft
                        sIPFeature = $"GENCFEAT/PLANE{sKOMMON},1.00000,0.00000,0.00000,0.00000,0.00000,0.00000;"
                    Case "TELRILIN_CORNER_PT"
                        ' The corner point uses sRMEAS_ID directly as its intersection reference
                        ' instead of the RMEAS suffix.
                        sIPFeature = $"CFEAT/POINT,{CSVFeatureName},INTER,{sRMEAS_ID};"
                    Case Else
                        sIPFeature = $"{sIPFeature}POINT{sKOMMON}{tmp};"
                End Select
            Else
                If Me.MST IsNot Nothing Then
                    Select Case MST.StrategyName
                        Case "TELRILIN_AA", "TELRILIN_AC"
                            sIPFeature = $"{sIPFeature}POINT{sKOMMON}{tmp};"
                        Case "TELRILIN_LA", "TELRILIN_LB", "TELRILIN_LC", "TELRILIN_LD", "TELRILIN_LE", "TELRILIN_LF", "TELRILIN_LG"
                            ' Without a standard part the shape follows the strategy name; with
                            ' one, the part type picks cylinder, cone, sphere or circle.
                            If Normteil Is Nothing Then
                                Select Case MST.StrategyName
                                    Case "TELRILIN_LC"
                                        sIPFeature = $"{sIPFeature}SPHERE{sKOMMON},{Var1}{tmp};"
                                    Case "TELRILIN_LE"
                                        sIPFeature = $"{sIPFeature}CIRCLE{sKOMMON},{Var1}{tmp};"
                                    Case Else
                                        sIPFeature = $"{sIPFeature}POINT{sKOMMON}{tmp};"
                                End Select
                            Else
                                Select Case Normteil.Typ
                                    Case NORMTEILTYP.GEWINDESTIFT
                                        Dim t2 As Double = Normteil.Gewindestift.H
                                        ' The H value is written negated as the cylinder's last
                                        ' numeric field.
                                        sIPFeature = $"{sIPFeature}CYLINDER{sKOMMON},{Normteil.Gewindestift.D},{-t2}{tmp};"
                                    Case NORMTEILTYP.KEGEL
                                        ' The cone's height field is the sum of T, H and R of the
                                        ' cone part; 2 + 5 + 1 gives 8.
                                        Dim tmpHeigth As Double = Normteil.Kegel.T + Normteil.Kegel.H + Normteil.Kegel.R
                                        sIPFeature = $"{sIPFeature}CONE{sKOMMON},{Normteil.Kegel.D1},{Normteil.Kegel.D2},{tmpHeigth}{tmp};"
                                    Case NORMTEILTYP.KUGEL
                                        sIPFeature = $"{sIPFeature}SPHERE{sKOMMON},{Normteil.Kugel.D}{tmp};"
                                    Case NORMTEILTYP.ZYLINDER
                                        Dim t3 As Double = Normteil.Zylinder.H
                                        sIPFeature = $"{sIPFeature}CYLINDER{sKOMMON},{Normteil.Zylinder.D},{-t3}{tmp};"
                                    Case NORMTEILTYP.GEWINDE, NORMTEILTYP.UNBEKANNT
                                        sIPFeature = $"{sIPFeature}CIRCLE{sKOMMON},{Var1}{tmp};"
                                End Select
                            End If
                        Case "TELRILIN_CA", "TELRILIN_CB", "TELRILIN_CD", "TELRILIN_HA", "TELRILIN_HB", "TELRILIN_HD"
                            sIPFeature = $"{sIPFeature}CIRCLE{sKOMMON},{Var1}{tmp};"
                        Case "TELRILIN_DG", "TELRILIN_DH", "TELRILIN_DI", "TELRILIN_IG", "TELRILIN_IH", "TELRILIN_II"
                            sIPFeature = $"{sIPFeature}RDSLOT{sKOMMON},{I1},{J1},{K1},{Var1},{Var2}{tmp};"
                        Case "TELRILIN_EG", "TELRILIN_EH", "TELRILIN_EI"
                            sIPFeature = $"{sIPFeature}SQSLOT{sKOMMON},{I1},{J1},{K1},{Var1},{Var2}{tmp};"
                        Case "TELRILIN_GA", "TELRILIN_GB", "TELRILIN_GD"
                            ' The polygon record takes a reference vector from
                            ' GetRotatedVectorForHexagon with 30, formatted to five decimals, and
                            ' a fixed side count of 6.
                            Dim tmpVec As PCDLRN.PointData = GetRotatedVectorForHexagon(Me, 30)
                            sIPFeature = $"{sIPFeature}POLYGON{sKOMMON},"
                            sIPFeature = $"{sIPFeature}{tmpVec.I.ToString("F5", System.Globalization.CultureInfo.InvariantCulture)},{tmpVec.J.ToString("F5", System.Globalization.CultureInfo.InvariantCulture)},{tmpVec.K.ToString("F5", System.Globalization.CultureInfo.InvariantCulture)}"
                            sIPFeature = $"{sIPFeature},{Var1},6{tmp};"
                        Case Else
                            ' Unknown strategies return False before anything is written, so
                            ' neither the comment nor the Write_TGToIPFile output is produced.
                            Return Success
                    End Select
                Else
                    ' Without operation or strategy, only the listed company settings are handled,
                    ' and the shape comes from the numeric feature type; each pair of type values
                    ' maps to the same record.
                    Select Case Parent.CSVSettings.Firma
                        Case ENUM_COMPANIES.IXVIVAN, ENUM_COMPANIES.PSA
                            Select Case Me.PCDFeatureFeatureType
                                Case CType(602, PCDLRN.OBTYPE), CType(640, PCDLRN.OBTYPE)
                                    sIPFeature = $"{sIPFeature}POINT{sKOMMON}{tmp};"
                                Case CType(612, PCDLRN.OBTYPE), CType(648, PCDLRN.OBTYPE)
                                    sIPFeature = $"{sIPFeature}CIRCLE{sKOMMON},{Var1}{tmp};"
                                Case CType(618, PCDLRN.OBTYPE), CType(650, PCDLRN.OBTYPE)
                                    sIPFeature = $"{sIPFeature}RDSLOT{sKOMMON},{I1},{J1},{K1},{Var1},{Var2}{tmp};"
                                Case CType(619, PCDLRN.OBTYPE), CType(651, PCDLRN.OBTYPE)
                                    sIPFeature = $"{sIPFeature}SQSLOT{sKOMMON},{I1},{J1},{K1},{Var1},{Var2}{tmp};"
                                Case CType(621, PCDLRN.OBTYPE), CType(649, PCDLRN.OBTYPE)
                                    sIPFeature = $"{sIPFeature}ELLIPSE{sKOMMON},{I1},{J1},{K1},{Var1},{Var2}{tmp};"
                                Case Else
                                    ' Throwing leads to the catch, so the user sees the type in a
                                    ' message and the method returns False with nothing written
                                    ' for this feature.
                                    Throw New Exception("Not yet supported - " & Me.PCDFeatureFeatureType.ToString)
                            End Select
                        Case Else
                            Throw New Exception("Not yet supported - " & Parent.CSVSettings.Firma.ToString)
                    End Select
                End If
            End If
            'write to file
            SW.WriteLine(sIPFeature)
            'let everthing be written to file
            SW.Flush()

            '//new Comment method
            If Me.TXT IsNot Nothing AndAlso Me.TXT.Items IsNot Nothing AndAlso Me.TXT.Items.Count > 0 Then
                ' Items are joined with the literal two characters backslash and n, not a newline,
                ' so the whole comment stays on one line inside braces; it is tagged with the
                ' default location dimension ID and the feature name, for example LOC_F1.
                Dim IPComment As String = "COMMENT/REPT,"
                IPComment &= "{" & String.Join("\n", Me.TXT.Items) & "}, COMMENT1 "
                IPComment &= Defaults.LocationDimensionID & "_" & CSVFeatureName & ";"
                SW.WriteLine(IPComment)
                'let everthing be written to file
                SW.Flush()
            End If

            ' Runs only after the feature line and its comment were written, so its output follows
            ' them in the stream.
            Write_TGToIPFile(SW, Defaults, CSVFeatureName)

            Success = True
        Catch ex As Exception
            ' Exceptions from any step, including Write_TGToIPFile, end up here; lines already
            ' flushed stay in the stream.
            System.Windows.MessageBox.Show(ex.Message, "ClsCSVFeature - ExportToIP()", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
        End Try

        Return Success
    End Function

    ''' <summary>
    ''' Negates a number's text by removing or adding a leading minus sign, without parsing it.
    ''' </summary>
    Private Shared Function FlipSign(value As String) As String
        If value.StartsWith("-") Then Return value.Substring(1)
        Return "-" & value
    End Function

#End Region

End Class
End Namespace
