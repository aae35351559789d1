' Writes one feature into a text stream as DMIS-style lines and offers helpers that derive a
' report vector, an alignment axis list, an alignment comment and auto-move settings for the same
' feature. ExportToCoreView builds a single FEAT line from the feature type, the OPR operation or
' the MST strategy and Normteil data. It then writes lines queued in a list, an optional CONST
' symmetry line, TEXT/OUTFIL lines and the output of Write_TGToDMISFile. The helpers read from
' PCDLRN commands or from the alignment objects the feature holds (RPSAlignmentFeature, AlnAxis,
' OPR). Each function catches its own exceptions, shows them in a message box and returns its
' default value.
Imports System.ComponentModel
Imports System.IO
Imports System.Windows
Imports Common.CommonEnumerations
Imports Common.ProcessIPDFile
Imports Common.ProcessINSFile.clsMELBERENGlobalFunctions
Imports Common.PCDWrapper
Imports Common.ProcessThePPCommands
Imports System.Xml.Serialization
Imports Common.SerializableCommentClasses
Imports Common.Math
Imports Common.Math.SOLLETIX
Imports PCDLRN
Imports System.Windows.Interop
Imports System.Text.Encodings
Imports System.Globalization

Namespace ProcessINSFile
Partial Public Class ClsCSVFeature
    Implements ICloneable, INotifyPropertyChanged, ICSVFeature

    'PML Variables

#Region "Functions"
    ''' <summary>
    ''' Returns True only when every write finished. It returns False on an exception, or when the
    ''' non-Eltavel branch meets an unknown strategy name, in which case nothing is written for this
    ''' feature. An sRMEAS_ID passed in is only used by the RMEAS line.
    ''' </summary>
    Function ExportToCoreView(ByRef SW As StreamWriter, Optional ByVal sRMEAS_ID As String = "") As Boolean
        Dim MethodeName As String = $"{ConstClassName} - {NameOf(ExportToCoreView)}"
        ExportToCoreView = False
        Try
            Dim cBefore As String = String.Empty
            Dim cAfter As String = String.Empty
            ' Flushing first sends output already buffered by earlier features to the stream
            ' before this feature's lines are built.
            SW.Flush()
            ' Lines collected here are written only after the FEAT line and any CONST symmetry
            ' line, so MEAS blocks and parameter comments follow the feature definition.
            Dim After As New List(Of String)

            ' Every branch appends a geometry keyword and values to this prefix. For a feature
            ' named P it starts as "F(P) = FEAT / ".
            Dim sLine As String = $"F({Me.CSVFeatureName}) = FEAT / "

            Dim sMMName As String = Me.GetOriginalMessStrategyName
            ' A caller-supplied id such as B7 becomes ", FA(B7)". Without one, the value stored
            ' under the TELRILIN_MEASURE_REF role is taken as it is, without FA() wrapping, and
            ' may stay empty.
            If Not String.IsNullOrEmpty(sRMEAS_ID) Then
                sRMEAS_ID = $", FA({sRMEAS_ID})"
            Else
                If Me.MST IsNot Nothing Then
                    sRMEAS_ID = Me.MST.FindParamValueByRolename("TELRILIN_MEASURE_REF")
                End If
            End If

            ' Joins the six values in the order X, Y, Z, I, J, K. With 1.5, 2, 0, 0, 0, 1 the
            ' result is "CART, 1.5, 2, 0, 0, 0, 1". The same block is reused in the FEAT line and
            ' in PTMEAS.
            Dim sTemp As String = "CART, " & X & ", " & Y & ", " & Z & ", " & I & ", " & J & ", " & K


            ' The Eltavel branch writes only a blank line and the FEAT line. Every other company
            ' also gets MEAS blocks, parameter comments, TEXT lines and TG output.
            Select Case Me.Parent.CSVSettings.Firma
                Case ENUM_COMPANIES.Eltavel
                    ' Var1 becomes the last field of the CIRCLE and CPARLN lines. An empty value
                    ' is replaced by -99, which is turned into the text "-99".
                    Dim sEltavelFeatCode As String = Me.Var1
                    If String.IsNullOrEmpty(sEltavelFeatCode) Then
                        sEltavelFeatCode = -99
                    End If
                    'Punktmerkmal_V03.061: F(Punktmerkmal) = FEAT/POINT, CART, $
                    'xPos, yPos, zPos, iVec, jVec, kVec
                    'Punktmerkmal_V03.061: F(P) = FEAT/POINT, CART, 123.456, 234.567, 345.678, 0.000, 0.000,  1.000
                    Select Case Me.CSVFeatureType
                        Case "PT"
                            sLine &= "POINT, " & sTemp

                        ' EDGEPT adds I1, J1 and K1 after the CART block, giving nine numbers.
                        Case "BPT"
                            'Punktmerkmal_V03.061: F(Bezugspunktmerkmal) = FEAT/EDGEPT, CART, $
                            'Px, Py, Pz, Ix, Iy, Iz, Vx, Vy, Vz
                            'Punktmerkmal_V03.061: F(B(1)) = FEAT/EDGEPT, CART, 123.456, 234.567, 345.678, 0.000, 0.000, 1.000, 0.000, 1.000, 0.000
                            sLine &= "EDGEPT, " & sTemp & ", " & I1 & ", " & J1 & ", " & K1

                        ' HEX is written exactly like CIR. Orient supplies the word placed between
                        ' CIRCLE and CART.
                        Case "CIR", "HEX"
                            'Punktmerkmal_V03.061: F(Kreismerkmal) = FEAT/CIRCLE, [INNER,OUTER], $
                            'CART, xPos, yPos, zPos, iVec, jVec, kVec, radius
                            'Punktmerkmal_V03.061: F(K(1)) = FEAT/CIRCLE, INNER, CART, 123.456, 234.567, 345.678, 0.000, 0.000, 1.000, 1.000
                            'Punktmerkmal_V03.071: F(Sechskant_(HEX)) = FEAT/CIRCLE, OUTER, CART, $
                            '70.000, 0.000, 0.000, -1.000, 0.000, 0.000, 38.565
                            sLine &= "CIRCLE, " & Me.Orient & ", " & sTemp & ", " & sEltavelFeatCode

                        ' Field order is Orient, Attr1, the CART block, I1, J1, K1, Var2 and then
                        ' the feature code.
                        Case "SLT"
                            'Punktmerkmal_V03.061: F(Schlitzmerkmal) = FEAT/CPARLN, OUTER, $
                            'Typ, CART, xPos, yPos, zPos, iVec, jVec, kVec, rVec, Schlitzbreite
                            'Punktmerkmal_V03.061: F(S(1)) = FEAT/CPARLN, INNER, ROUND, CART, 123.456, $
                            '234.567, 345.678, 0.000, 0.000, 1.000, 1.000, 2.000
                            sLine &= "CPARLN, " & Me.Orient & ", " & Me.Attr1 & ", " & sTemp & ", " & I1 & ", " & J1 & ", " & K1 & ", " & Var2 & ", " & sEltavelFeatCode

                        Case Else
                            'Nur zur Sicherheit.
                            sLine &= Me.CSVFeatureType & ", " & sTemp
                            ' Unknown types are still written, but with a "$$" prefix, the same
                            ' marker the parameter comment lines below use.
                            sLine = "$$ - UNKOWN FEATURE - " & sLine
                    End Select
                    ' A blank line separates this feature from the previous output.
                    SW.WriteLine()
                    SW.WriteLine(sLine)

                Case Else
                    ' OPR must not be Nothing here; otherwise the handler reports the exception
                    ' and the function returns False. Whenever an OperationType is set, the
                    ' geometry is always POINT and the strategy and Normteil logic below is
                    ' skipped.
                    If Me.OPR.OperationType IsNot Nothing Then
                        sLine &= "POINT, " & sTemp
                        Select Case Me.OPR.OperationType

                            ' No MEAS block is queued for SYM. The CONST / POINT line written
                            ' after the FEAT line supplies this point instead.
                            Case "SYM"
                                '"SYM" für Zeile F(Name) = FEAT/POINT, CART, X, Y, Z, I, J, K
                                'plus Symmetriezeile CONST/POINT, F(Name), MIDPT, FA(symfeat1), FA(symfeat2)
                                'soll nicht mit MEAS gemessen werden!
                            Case Else
                                ' With no measure reference, a MEAS line with one point is queued.
                                ' With one, an RMEAS line is queued with the reference text
                                ' appended.
                                If String.IsNullOrEmpty(sRMEAS_ID) Then
                                    'Für die Rückrechnung als Featcode vor Meas unsichtbare Extrapunkt messen:
                                    After.Add("MEAS / POINT, F(" & Me.CSVFeatureName & "), 1")        'add MEAS line for extrapoint
                                Else
                                    'Bei Darstellung der Extrapunkte (z.B. Alignmentdiagramm, oder Rechenpunkte, die fertig gemessen sind oder Anschlagspunkte)
                                    'Darf man die Extrapunkte auch erstellen mit "RMEAS / POINT, FA=F, 1, FA(RMEAS_ID)"
                                    After.Add("RMEAS / POINT, F(" & Me.CSVFeatureName & "), 1" & sRMEAS_ID)
                                End If
                                ' PTMEAS repeats the FEAT line's CART block, so the measured point
                                ' uses the same six values.
                                After.Add("   PTMEAS / " & sTemp)

                                After.Add("ENDMES")

                                ' The strategy's parameter pairs follow ENDMES as "$$ name, value"
                                ' lines.
                                If Me.MST IsNot Nothing Then
                                    For Each pp As oParamPair In Me.MST.ParamPairs
                                        After.Add("$$ " & pp.ParamName & ", " & pp.ParamValue)
                                    Next
                                End If
                        End Select

                    Else
                        'Sonderwurst für 0-Werte der Durchmesser: -99:
                        'Dazu muß sicher gestellt sein, daß in Tg keine 0-Werte stecken
                        If Me.MST IsNot Nothing Then

                            ' Parameter comments are queued before the strategy is checked. An
                            ' unmatched strategy returns False below, and these queued lines are
                            ' then never written.
                            For Each pp As oParamPair In Me.MST.ParamPairs
                                After.Add("$$ " & pp.ParamName & ", " & pp.ParamValue)
                            Next
                            Dim sInput1 As String = Me.Var1
                            If String.IsNullOrEmpty(sInput1) Then
                                ' When MST is Nothing none of this runs, no geometry is appended,
                                ' and the bare "F(name) = FEAT / " prefix is written.
                                sInput1 = -99
                            End If
                            Select Case Me.MST.StrategyName
                                Case "TELRILIN_AA", "TELRILIN_AC"
                                    'T(Punktmerkmal) = POINT, CART, X, Y, Z, I, J, K
                                    sLine &= "POINT, " & sTemp
                                Case "TELRILIN_LA", "TELRILIN_LB", "TELRILIN_LC", "TELRILIN_LD", "TELRILIN_LE", "TELRILIN_LF", "TELRILIN_LG"
                                    cBefore = sLine & "CYLNDR, INNER, " & sTemp & ", " & sInput1 & ", -40,"
                                    cAfter = sLine & "CONE, INNER, " & sTemp & ", " & sInput1 & ", 40,"
                                    ' Without a Normteil, only TELRILIN_LC and TELRILIN_LE take a size from
                                    ' Var1. All other strategies in this group fall back to a
                                    ' plain POINT.
                                    If Me.Normteil Is Nothing Then

                                        Select Case Me.MST.StrategyName
                                            Case "TELRILIN_LC"
                                                sLine &= "SPHERE, INNER, " & sTemp & ", " & sInput1
                                            Case "TELRILIN_LE"
                                                sLine &= "CIRCLE, INNER, " & sTemp & ", " & sInput1
                                            Case Else
                                                sLine &= "POINT, " & sTemp
                                        End Select

                                    Else
                                        ' Normteil.Typ chooses the geometry, and its sizes come
                                        ' from the Normteil. The one exception is GEWINDE, which
                                        ' takes the size from Var1 (or -99). A Typ not listed here
                                        ' leaves the line without geometry.
                                        Select Case Me.Normteil.Typ
                                            Case NORMTEILTYP.UNBEKANNT
                                                sLine &= "POINT, " & sTemp
                                            Case NORMTEILTYP.GEWINDE
                                                sLine &= "CIRCLE, INNER, " & sTemp & ", " & sInput1
                                            Case NORMTEILTYP.GEWINDESTIFT
                                                Dim dH As Double = Me.Normteil.Gewindestift.H
                                                ' Written as D followed by the negated H. With D=8
                                                ' and H=12 this yields "..., 8, -12".
                                                sLine &= "CYLNDR, INNER, " & sTemp & ", " & Me.Normteil.Gewindestift.D & ", " & -dH
                                            Case NORMTEILTYP.KEGEL
                                                ' The cone length is the sum T + H + R. With T=2,
                                                ' H=10, R=1 it is 13, written after D1 and D2 with a
                                                ' positive sign.
                                                Dim dH As Double = Me.Normteil.Kegel.T + Me.Normteil.Kegel.H + Me.Normteil.Kegel.R
                                                sLine &= "CONE, INNER, " & sTemp & ", " & Me.Normteil.Kegel.D1 & ", " &
                                                        Me.Normteil.Kegel.D2 & ", " & dH
                                            Case NORMTEILTYP.KUGEL
                                                sLine &= "SPHERE, INNER, " & sTemp & ", " & Me.Normteil.Kugel.D
                                            Case NORMTEILTYP.ZYLINDER
                                                Dim dH As Double = Me.Normteil.Zylinder.H
                                                sLine &= "CYLNDR, INNER, " & sTemp & ", " & Me.Normteil.Zylinder.D & ", " & -dH
                                        End Select

                                    End If
                                Case "TELRILIN_CA", "TELRILIN_CB", "TELRILIN_CD", "TELRILIN_HA", "TELRILIN_HB", "TELRILIN_HD"
                                    sLine &= "CIRCLE, INNER, " & sTemp & " ," & sInput1

                                Case "TELRILIN_DG", "TELRILIN_DH", "TELRILIN_DI", "TELRILIN_IG", "TELRILIN_IH", "TELRILIN_II"
                                    ' The D/I strategies give a ROUND CPARLN and the E strategies
                                    ' a FLAT one. Both use the same field order as the Eltavel
                                    ' slot line, with sInput1 last.
                                    sLine &= "CPARLN, INNER, ROUND, " & sTemp & ", " & Me.I1 & ", " & Me.J1 & ", " & Me.K1 & ", " & Me.Var2 & ", " & sInput1
                                Case "TELRILIN_EG", "TELRILIN_EH", "TELRILIN_EI"
                                    sLine &= "CPARLN, INNER, FLAT, " & sTemp & ", " & Me.I1 & ", " & Me.J1 & ", " & Me.K1 & ", " & Me.Var2 & ", " & sInput1
                                Case "TELRILIN_GA", "TELRILIN_GB", "TELRILIN_GD"
                                    sLine &= "CIRCLE, INNER, " & sTemp & ", " & sInput1
                                Case Else
                                    ' Leaves without writing anything, so the lines already queued
                                    ' in After are dropped.
                                    Return False
                            End Select
                        End If
                    End If

                    SW.WriteLine()
                    SW.WriteLine(sLine)

                    ' Comparing a Nothing OperationType with "SYM" is False in VB string
                    ' comparison, so the strategy branch never writes this line.
                    If Me.OPR.OperationType = "SYM" Then
                        'neue Zeile schreiben:
                        'CONST / POINT, F(Extremlage_allg._SZ_95), MIDPT, FA(A(9)), FA(A(11))
                        ' = > immer 2 Punkte. die Punkte sind hier "FA"
                        Dim sLineSYM As String = "CONST / POINT, F(" & Me.OPR.Name & "), MIDPT"
                        ' Adds one FA() per feature in execution order. For A(9) and A(11) the
                        ' line is "CONST / POINT, F(name), MIDPT, FA(A(9)), FA(A(11))".
                        For Each feature As ClsCSVFeature In Me.OPR.FeatureInExecutionOrder
                            sLineSYM &= ", FA(" & feature.CSVFeatureName & ")"
                        Next
                        SW.WriteLine(sLineSYM)
                    End If


                    ' Writes the queued MEAS/RMEAS block and parameter comments after the FEAT
                    ' line and any CONST line.
                    For Each s As String In After
                        SW.WriteLine(s)
                    Next
                    SW.Flush()

                    ' Each TXT item is written inside single quotes as one TEXT/OUTFIL line,
                    ' preceded by one blank line for the whole group.
                    If Me.TXT IsNot Nothing Then
                        If Me.TXT.Items IsNot Nothing Then
                            If Me.TXT.Items.Count > 0 Then
                                SW.WriteLine()
                                For Each sItem As String In Me.TXT.Items
                                    Dim ss As String = "TEXT/OUTFIL, '" & sItem & "'"
                                    SW.WriteLine(ss)
                                    SW.Flush()
                                Next
                            End If
                        End If
                    End If

                    ' TG output is always the last part of this feature's export in the
                    ' non-Eltavel branch.
                    Me.Write_TGToDMISFile(SW, Me.CSVFeatureName)
            End Select

            ExportToCoreView = True

        Catch ex As Exception
            ' The return value stays False because it was set before the Try.
            MessageBox.Show(ex.Message, MethodeName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Function


    ''' <summary>
    ''' Returns this instance itself, so interface callers can reach the concrete class.
    ''' </summary>
    Public Function GetCSVFeature() As ClsCSVFeature Implements ICSVFeature.GetCSVFeature
        GetCSVFeature = Nothing
        Try
            GetCSVFeature = Me
        Catch ex As Exception
            MessageBox.Show(ex.Message, NameOf(GetCSVFeature), MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Function

    ''' <summary>
    ''' The comment is built for the passed feature, not for Me. Me only decides which axis object
    ''' builds it: the OPR's AlnAxis when the OPR, its ID and its AlnAxis all exist, otherwise this
    ''' feature's own AlnAxis. Returns an empty string on error.
    ''' </summary>
    Function GetPRSOrESPAlignCommentForFeature(_CSVFeature As ClsCSVFeature) As String
        Dim MethodeName As String = String.Format(CultureInfo.CurrentCulture, "{0} - {1}", ConstClassName, NameOf(GetPRSOrESPAlignCommentForFeature))
        GetPRSOrESPAlignCommentForFeature = String.Empty
        Try
            Dim sReturn As String = String.Empty
            Dim LAxis As New MELBERENAlnAxis
            Dim AlignmentLines As New List(Of String)
            'prüfen ob das CSV_OPR vorhanden ist!
            If Me.OPR IsNot Nothing AndAlso Me.OPR.ID IsNot Nothing AndAlso Me.OPR.AlnAxis IsNot Nothing Then
                LAxis = Me.OPR.AlnAxis
            Else
                LAxis = Me.AlnAxis
            End If
            sReturn = LAxis.CreateFeatureRPSAlignmentComment(_CSVFeature)
            Return sReturn

        Catch ex As Exception
            MessageBox.Show(ex.Message, MethodeName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Function

    ''' <summary>
    ''' Non-feature commands get this feature's unflipped I, J, K. Feature commands get the PCDLRN
    ''' report vector of the actual dataset, with its sign set by the dominant axis so the result
    ''' points a fixed way. On an exception a new default Vektor3 is returned.
    ''' </summary>
    Public Function GetReportVectorFromCommandForLanromex(Cmd As Command) As Vektor3
        GetReportVectorFromCommandForLanromex = New Vektor3
        Try

            Dim vCMD As New Vektor3(IUnflipped, JUnflipped, KUnflipped)
            If Cmd.IsFeature Then
                Dim vCMD2 As New Vektor3
                Dim iCmd As PCDLRN.FeatCmd = Cmd.FeatureCommand
                ' GetVector fills vCMD2's three components in place through its output arguments.
                iCmd.GetVector(FVECTOR_TYPES.FVT_CMDREPORT, FDATA_DATASET.FDATA_DATASET_ACTUAL, vCMD2.I, vCMD2.J, vCMD2.K)

                ' When the feature is forced to its approach direction, the vector is returned as
                ' read, without any sign change.
                If Me.LanromexIDAttributes.IsRTForcedToApproachDirection = True Then
                    'das sind ganz einfach die Cmd.I, Cmd.J und Cmd.K. Ich nehme hier vCMD als vCMD2 so wie geliefert!
                    Return vCMD2

                End If

                'Levelday:
                'Der Levelling Day, an welchem das Merkmal nivelliert wurde, wird ermittelt.
                Select Case CType(Structures.Vektor3.GetPCDLevelAxisForVW(vCMD2, False), ENUM_AXIS_TYPE)
                    Case ENUM_AXIS_TYPE.X_AXIS_TYPE
                        If vCMD2.I >= 0 Then
                            'Die Punkternormale des Levelpunktes wird nach +X orientiert.
                            Return vCMD2

                        Else
                            'Die Punkternormale des Levelpunktes wird nach -X orientiert.
                            Return -vCMD2

                        End If

                    ' Same rule for Y: the result always has J of zero or more.
                    Case ENUM_AXIS_TYPE.Y_AXIS_TYPE
                        If vCMD2.J >= 0 Then
                            'Die Punkternormale des Levelpunktes wird nach +Y orientiert.
                            Return vCMD2

                        Else
                            'Die Punkternormale des Levelpunktes wird nach -Y orientiert.
                            Return -vCMD2

                        End If


                    Case ENUM_AXIS_TYPE.Z_AXIS_TYPE
                        ' Both branches return a vector with K of zero or more. The feature's Y
                        ' decides only when K is exactly 0: Y >= 0 keeps the vector as read, and Y
                        ' < 0 negates it. Example: Y=-200 and K=-0.95 give -K=0.95 >= 0, so the
                        ' negated vector with K=0.95 is returned.
                        Select Case Me.Y >= 0
                            Case True
                                If vCMD2.K >= 0 Then
                                    'Die Punkternormale des Levelpunktes wird nach +Z orientiert.
                                    Return vCMD2

                                Else
                                    'Die Punkternormale des Levelpunktes wird nach -Z orientiert.
                                    Return -vCMD2

                                End If

                            Case False
                                If -vCMD2.K >= 0 Then
                                    'Die Punkternormale des Levelpunktes wird nach +Z orientiert.
                                    Return -vCMD2

                                Else
                                    'Die Punkternormale des Levelpunktes wird nach -Z orientiert.
                                    Return vCMD2

                                End If
                        End Select

                    ' Any other axis result returns the vector unchanged.
                    Case Else
                        'sonstige Richtung
                        Dim iCmdBackup As Vektor3 = vCMD2

                        Return iCmdBackup

                End Select


            Else
                Return vCMD

            End If


        Catch ex As Exception
            MessageBox.Show(ex.Message, "GetReportVectorFromCommandForLanromex()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Function

    ''' <summary>
    ''' Collects the axis letters for this feature in RPSAlignmentFeature.AdjustAxisList. The list
    ''' is returned as an array only for RPS features; every other case returns an empty array.
    ''' </summary>
    Public Function GetEinstellpunktAchsenFromAlignmentCommand() As String()
        GetEinstellpunktAchsenFromAlignmentCommand = Array.Empty(Of String)
        Dim MethodeName As String = String.Format(CultureInfo.CurrentCulture, "{0} - {1}", ConstClassName, NameOf(GetEinstellpunktAchsenFromAlignmentCommand))
        Try
            ' The list is cleared first so that repeated calls do not pile up letters. The
            ' null-conditional skips this when there is no alignment feature.
            RPSAlignmentFeature?.AdjustAxisList.Clear()
            Dim LevelAxis = Structures.Vektor3.GetPCDLevelAxisForVW(New Vektor3(I, J, K), False)
            ' Each set flag among fx, fy and fz adds its letter. These letters stay in the list
            ' even when the method later returns an empty array.
            If RPSAlignmentFeature IsNot Nothing AndAlso (AlnAxis.fx OrElse AlnAxis.fy OrElse AlnAxis.fz) Then
                If AlnAxis.fx Then
                    RPSAlignmentFeature.AdjustAxisList.Add("X")
                End If
                If AlnAxis.fy Then
                    RPSAlignmentFeature.AdjustAxisList.Add("Y")
                End If
                If AlnAxis.fz Then
                    RPSAlignmentFeature.AdjustAxisList.Add("Z")
                End If
            End If
            If IsRPS Then

                ' Without an alignment feature or its WKS alignment there is no alignment command
                ' to read, so an empty array is returned.
                If RPSAlignmentFeature Is Nothing OrElse RPSAlignmentFeature.WKSAlignment Is Nothing Then
                    Return Array.Empty(Of String)
                End If
                Dim AlignCmnd As AlignCmnd = RPSAlignmentFeature.WKSAlignment.Cmd321Align.AlignmentCommand
                ' A level, rotate or origin role each adds the matching iterative axis of the
                ' alignment command. A letter already added from the flags can therefore appear
                ' twice.
                Select Case RPSAlignmentFeature.IsLevelFeature
                    Case o321AlignmentFeature.IS_LEVEL_FEATURE.LEVEL_FEAT1,
                                o321AlignmentFeature.IS_LEVEL_FEATURE.LEVEL_FEAT2,
                                o321AlignmentFeature.IS_LEVEL_FEATURE.LEVEL_FEAT3
                        Select Case AlignCmnd.IterativeLevelAxis
                            Case PAXISTYPE.X_AXIS_TYPE : RPSAlignmentFeature.AdjustAxisList.Add("X")
                            Case PAXISTYPE.Y_AXIS_TYPE : RPSAlignmentFeature.AdjustAxisList.Add("Y")
                            Case PAXISTYPE.Z_AXIS_TYPE : RPSAlignmentFeature.AdjustAxisList.Add("Z")
                        End Select
                End Select
                Select Case RPSAlignmentFeature.IsRotateFeature
                    Case o321AlignmentFeature.IS_ROTATE_FEATURE.ROTATE_FEAT1,
                                o321AlignmentFeature.IS_ROTATE_FEATURE.ROTATE_FEAT2
                        Select Case AlignCmnd.IterativeRotateAxis
                            Case PAXISTYPE.X_AXIS_TYPE : RPSAlignmentFeature.AdjustAxisList.Add("X")
                            Case PAXISTYPE.Y_AXIS_TYPE : RPSAlignmentFeature.AdjustAxisList.Add("Y")
                            Case PAXISTYPE.Z_AXIS_TYPE : RPSAlignmentFeature.AdjustAxisList.Add("Z")
                        End Select
                End Select
                Select Case RPSAlignmentFeature.IsOriginFeature
                    Case o321AlignmentFeature.IS_ORGIN_FEATURE.ORIGIN_FEAT
                        Select Case AlignCmnd.IterativeOriginAxis
                            Case PAXISTYPE.X_AXIS_TYPE : RPSAlignmentFeature.AdjustAxisList.Add("X")
                            Case PAXISTYPE.Y_AXIS_TYPE : RPSAlignmentFeature.AdjustAxisList.Add("Y")
                            Case PAXISTYPE.Z_AXIS_TYPE : RPSAlignmentFeature.AdjustAxisList.Add("Z")
                        End Select
                End Select
                ' Re-orders the list into X, Y, Z order and keeps duplicates. ["Z", "X", "Z"]
                ' becomes ["X", "Z", "Z"]. Letters other than X, Y and Z are dropped.
                Dim LAdjustAxisList As List(Of String) = New List(Of String)
                For Each Axis As String In RPSAlignmentFeature.AdjustAxisList
                    If String.Equals("X", Axis) Then
                        LAdjustAxisList.Add("X")
                    End If
                Next
                For Each Axis As String In RPSAlignmentFeature.AdjustAxisList
                    If String.Equals("Y", Axis) Then
                        LAdjustAxisList.Add("Y")
                    End If
                Next
                For Each Axis As String In RPSAlignmentFeature.AdjustAxisList
                    If String.Equals("Z", Axis) Then
                        LAdjustAxisList.Add("Z")
                    End If
                Next

                ' The sorted list replaces the stored one, so later readers of AdjustAxisList see
                ' the same order as the returned array.
                RPSAlignmentFeature.AdjustAxisList = LAdjustAxisList
                GetEinstellpunktAchsenFromAlignmentCommand = RPSAlignmentFeature.AdjustAxisList.ToArray

            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, MethodeName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

    End Function

    ReadOnly Property Center As SOLLETIX.Point
        Get
            ' A new point is built on every read, so changing the returned point does not change
            ' X, Y or Z.
            Return New SOLLETIX.Point(X, Y, Z)
        End Get
    End Property

    ''' <summary>
    ''' Wraps the command and copies its auto-move settings onto this feature. Returns AutoMoveType,
    ''' or 0 when wrapping or reading fails.
    ''' </summary>
    Function AssignWrappedPOPointCommand(cmd As Command) As ENUM_AUTOMOVE
        AssignWrappedPOPointCommand = 0
        Dim MethodeName As String = $"{ConstClassName} - {NameOf(AssignWrappedPOPointCommand)}"

        Try
            Me.WrappedPOPunkt = New ClsCommandWrapper(cmd, Nothing)
            Me.AutoMoveDistance = Me.WrappedPOPunkt.WFeature.AutoMoveDistance
            Try
                ' A failed read of the second distance is swallowed, leaving the earlier
                ' AutoMoveDistance2 in place. The type is still read and returned.
                Me.AutoMoveDistance2 = Me.WrappedPOPunkt.WFeature.AutoMoveDistance2
            Catch
            End Try
            Me.AutoMoveType = Me.WrappedPOPunkt.WFeature.AutoMoveType
            Return Me.AutoMoveType

        Catch ex As Exception
            MessageBox.Show(ex.Message, MethodeName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Function

#End Region

End Class
End Namespace
