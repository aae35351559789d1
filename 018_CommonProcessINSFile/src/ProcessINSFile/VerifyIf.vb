' Answers yes-or-no questions about PCDLRN part program commands, CSV features and type code
' strings, almost entirely through shared functions that return Boolean. Most of them wrap their
' work in Try, show a warning dialog on any exception and return their default, usually False. The
' code-list checks are plain, exact, case-sensitive Select Case matches. Name checks all go
' through IsFeatureWithSpecificName, which accepts a regex match only at position 0, and the two
' presence checks look commands up through TryGetCommandSafe, which turns a failed Item call into
' Nothing. Several functions also write flags back into the features they inspect or move a
' command list's insertion point, so calling them can change what later calls see.
Imports System.Text
Imports System.Windows
Imports PCDLRN
Imports Common.CommonEnumerations
Imports Common.PCDWrapper


Namespace ProcessINSFile
Public Class VerifyIf
#Region "Local Attributes"
    ''' <summary>
    ''' Forms the first part of the dialog caption in the functions that build their caption through
    ''' String.Format, interpolation or a local sSub; the other captions carry fixed text.
    ''' </summary>
    Private Const ConstClassName As String = "VerifyIf"
    ''' <summary>
    ''' Alignment IDs that IsCommandWrittenInRPSAlignment accepts. The whole ID must match, with
    ''' case ignored, so wks_reference matches the second entry while WKS_HRPS matches neither.
    ''' </summary>
    Private Shared ReadOnly PPSAlignmentNames As String() = New String() {"WKS_", "WKS_REFERENCE"}
#End Region
    ''' <summary>
    ''' Reads the alignment the wrapped command was written in and tests it against
    ''' PPSAlignmentNames with an ordinal, case-insensitive comparison. Example: WKS_ and wks_ both
    ''' return True, WKS_HRPS returns False.
    ''' </summary>
    Public Shared Function IsCommandWrittenInRPSAlignment(wCmd As ClsCommandWrapper) As Boolean
        ' Nothing yields False. This function has no Try, so an exception from AlignmentID reaches
        ' the caller instead of ending in a dialog.
        If wCmd Is Nothing Then
            Return False
        End If
        Dim sAlignmentID As String = wCmd.AlignmentID
        Return PPSAlignmentNames.Contains(sAlignmentID, StringComparer.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Treats a vector as valid when its Vektor3 copy has a length other than exactly 0.0. No
    ''' tolerance is applied, so (0, 0, 1E-12) still passes. Any exception shows a warning dialog
    ''' and yields False.
    ''' </summary>
    Public Shared Function IsValidVector3D(_Vector3D As IppDMSServiceLibraryNS.IppDmsNS.Vector3D) As Boolean
        Dim blnIsValidVector3D As Boolean = False
        Try
            Dim vektor As Common.Math.SOLLETIX.Vektor3 = New Common.Math.SOLLETIX.Vektor3(_Vector3D.x, _Vector3D.y, _Vector3D.z)
            If vektor.Lenght = 0.0 Then
                Return False
            End If
            blnIsValidVector3D = True
        Catch ex As Exception
            MessageBox.Show(ex.Message, String.Format("{0} - {1}", ConstClassName, NameOf(IsValidVector3D)), MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return blnIsValidVector3D
    End Function

    ''' <summary>
    ''' Checks an ESF feature command by its VWMP toolkit string: only PCD_CM_ESFEATURE commands
    ''' whose string starts with the fixed two-letter prefix pass. StartsWith without a comparison
    ''' argument uses the current culture. The next function performs the same test with an ordinal
    ''' comparison and also accepts wrapper objects.
    ''' </summary>
    Public Shared Function IsESFMatchCadSupported(Cmd As PCDLRN.ICommand) As Boolean
        Dim blnIsESFMatchCadSupported = False
        Try
            If Cmd Is Nothing = False Then
                If Cmd.Type = PCDLRN.OBTYPE.PCD_CM_ESFEATURE Then

                    ' The toolkit object is cast to String. A Nothing value makes the StartsWith
                    ' call throw, which ends in the warning dialog and a False result.
                    Dim VWMP = CType(Cmd.GetToolkitData("VWMP"), String)

                    If VWMP.StartsWith("VW") Then
                        blnIsESFMatchCadSupported = True
                    End If
                End If

            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "ConstClassName - IsESFMatchCadSupported", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return blnIsESFMatchCadSupported
    End Function
    ''' <summary>
    ''' Decides in two stages. A ClsCommandWrapper answers through its own IsESF flag without any
    ''' toolkit data being read. A plain PCDLRN.Command passes only when it is of type
    ''' PCD_CM_ESFEATURE and its VWMP string starts with the two-letter prefix under ordinal
    ''' comparison. An object of neither type returns False.
    ''' </summary>
    Public Shared Function IsESFeatureForVW(ICmd As PCDLRN.ICommand) As Boolean
        If ICmd Is Nothing Then Return False

        Try
            ' --- Wrapper-Command abfangen ---
            Dim cmdWrapper = TryCast(ICmd, ClsCommandWrapper)
            If Not cmdWrapper Is Nothing Then
                ' The wrapper's flag is used as it is; the toolkit data of its command is not
                ' checked again here.
                Return cmdWrapper.IsESF
            End If

            ' --- echtes PCD-Command ---
            Dim cmd = TryCast(ICmd, PCDLRN.Command)
            If cmd IsNot Nothing Then
                ' Typ 32000: enthält VWMP-ToolkitData
                If cmd.Type = PCDLRN.OBTYPE.PCD_CM_ESFEATURE Then
                    Dim vwmp As String = CStr(cmd.GetToolkitData("VWMP"))
                    ' The IsNullOrEmpty guard keeps a command without a VWMP entry on the False
                    ' path instead of throwing. The ordinal comparison makes the prefix test
                    ' case-sensitive and independent of culture.
                    If Not String.IsNullOrEmpty(vwmp) AndAlso vwmp.StartsWith("VW", StringComparison.Ordinal) Then
                        Return True
                    End If
                End If
            End If

            ' --- Fallback: kein Toolkit-Eintrag gefunden ---
            Return False
        Catch ex As Exception
            MessageBox.Show(ex.Message, $"{ConstClassName} - IsESFeatureForVW", MessageBoxButton.OK, MessageBoxImage.Warning)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Evaluates PROBEDATA("TDIAM") in the context of the given command and reports a laser probe
    ''' when the numeric result is exactly 0.0. Any nonzero value, such as 3.0, returns False. A
    ''' Nothing command writes a trace line and returns False.
    ''' </summary>
    Public Shared Function IsLaserProbeActive(Cmd As PCDLRN.ICommand) As Boolean
        Dim blnIsLaserProbeActive = False
        Try
            If Cmd Is Nothing = True Then
                Trace.WriteLine("VerifyIf - IsLaserProbeActive()  Cmd Is Nothing")
                Return False
            End If
            ' SolveExpression runs against Cmd, so the value reflects the probe in effect at that
            ' command's place in the program.
            Dim tmpDouble As Double = Cmd.SolveExpression("PROBEDATA(""TDIAM"")").DoubleValue
            If tmpDouble = 0.0 Then
                blnIsLaserProbeActive = True
                ' Exit Try leaves the block at once, so the Trace.Flush below runs only on the
                ' non-laser path.
                Exit Try
            End If
            Trace.Flush()

        Catch ex As Exception
            MessageBox.Show(ex.Message, "ConstClassName - IsLaserProbeActive", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return blnIsLaserProbeActive
    End Function
    ''' <summary>
    ''' Converts the command type to an integer and accepts the closed range 270 to 282. Both ends
    ''' are included, so 270 and 282 pass while 269 and 283 do not.
    ''' </summary>
    Public Shared Function IsLaserFeature(Cmd As PCDLRN.ICommand) As Boolean

        Dim blnLaserFeature As Boolean = False
        Try
            If Cmd Is Nothing = True Then
                Return False
            End If
            Select Case CInt(Cmd.Type)
                ' DL_FEATURE & ESF_FEATURE
                ' "ESF supports most DLF features. In addition, you can change the measuring technique."
                Case 270 To 282
                    blnLaserFeature = True
            End Select

        Catch ex As Exception
            MessageBox.Show(ex.Message, "ConstClassName - IsLaserFeature", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return blnLaserFeature
    End Function
    ''' <summary>
    ''' Tests for a COP command by creating one. Add inserts a PCD_CM_CSV_COP command, its name is
    ''' read into sCopID, the command is removed again, and the list is then searched for a command
    ''' with that ID. sCopID is written even when the result is False. A failing Add returns False
    ''' without a dialog.
    ''' </summary>
    Public Shared Function IsCopCommandPresent(Cmd As PCDLRN.ICommand, ByRef sCopID As String) As Boolean
        Dim blnIsCopCommandPresent As Boolean = False
        Try
            If Cmd Is Nothing = True Then
                Return False
            End If

            'Prüfen, ob in der PartProgram ein COP Command aktuell vorhanden ist.
            Dim CmdsWorkops As PCDLRN.Commands = Cmd.Parent

            Dim clsCMD As ClsCommandWrapper = New ClsCommandWrapper(CType(Cmd, PCDLRN.Command), Nothing)
            Dim COPCmd As PCDLRN.Command = Nothing

            Try
                ' The new command exists only so that the name it receives can be read; it is
                ' removed again two steps later.
                COPCmd = CmdsWorkops.Add(PCDLRN.OBTYPE.PCD_CM_CSV_COP, True)


            Catch ex As Exception

                Return False

            End Try
            sCopID = COPCmd.GetText(ENUM_FIELD_TYPES.PCD_FT_NAME, 0)
            ' Removing the command before the lookup keeps it from being found by the Item call
            ' below.
            COPCmd.Remove()
            ' Puts the insertion point back to just after the inspected command, so later Add
            ' calls on this list insert there and not where the COP command was placed.
            CmdsWorkops.InsertionPointAfter(CType(Cmd, PCDLRN.Command))
            ' A non-Nothing result means that some command in the list already carries the ID read
            ' from the removed COP command.
            If Not CmdsWorkops.Item(sCopID) Is Nothing Then
                blnIsCopCommandPresent = True
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, "ConstClassName - IsCopCommandPresent", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return blnIsCopCommandPresent
    End Function
    ''' <summary>
    ''' Delegates to IsFeatureWithSpecificName with the shared compiled regex, so the command ID
    ''' must match the pattern from its first character. A Nothing command or an empty ID gives
    ''' False.
    ''' </summary>
    Public Shared Function IsFeatureWithVWName(Cmd As PCDLRN.ICommand) As Boolean
        Dim blnIsFeatureWithVWName As Boolean = False
        Try
            blnIsFeatureWithVWName = VerifyIf.IsFeatureWithSpecificName(Cmd, Common.ProcessThePPCommands.SharedRegex.SharedCompiledRegex.RegexVWFeatureOderHilfspunkt)

        Catch ex As Exception
            MessageBox.Show(ex.Message, $"{ConstClassName} - {NameOf(IsFeatureWithVWName)}",
                            MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return blnIsFeatureWithVWName

    End Function

    ''' <summary>
    ''' String overload of the same check. The ID itself is matched against the shared regex, and
    ''' the match must begin at index 0.
    ''' </summary>
    Public Shared Function IsFeatureWithVWName(sID As String) As Boolean
        Dim blnIsFeatureWithVWName As Boolean = False
        Try
            blnIsFeatureWithVWName = VerifyIf.IsFeatureWithSpecificName(sID, Common.ProcessThePPCommands.SharedRegex.SharedCompiledRegex.RegexVWFeatureOderHilfspunkt)

        Catch ex As Exception
            MessageBox.Show(ex.Message, $"{ConstClassName} - {NameOf(IsFeatureWithVWName)}",
                            MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return blnIsFeatureWithVWName

    End Function
#Region "Zentrale Methoden"

#End Region
    ''' <summary>
    ''' Every feature type counts as exported with XYZ coordinates except the four listed codes. The
    ''' comparison is exact and case-sensitive, so dist or Nothing still returns True.
    ''' </summary>
    Public Shared Function IsXYZExportFeature(sFeatureType As String) As Boolean
        Dim blnIsXYZExportFeature As Boolean = True
        Try
            Select Case sFeatureType
                Case "DIST", "SYM", "FRM", "SPT"
                    blnIsXYZExportFeature = False
            End Select
        Catch ex As Exception
            MessageBox.Show(ex.Message, "ConstClassName - IsXYZExportFeature", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return blnIsXYZExportFeature

    End Function
    ''' <summary>
    ''' Regex name check with its own shared pattern. As in the other name checks, the match must
    ''' start at the first character of the command ID.
    ''' </summary>
    Public Shared Function IsFeatureWithLanromexName(Cmd As PCDLRN.ICommand) As Boolean
        Dim blnIsFeatureWithLanromexName As Boolean = False
        Try
            blnIsFeatureWithLanromexName = VerifyIf.IsFeatureWithSpecificName(Cmd, Common.ProcessThePPCommands.SharedRegex.SharedCompiledRegex.RegexLanromexFeature)

        Catch ex As Exception
            MessageBox.Show(ex.Message, "ConstClassName - IsFeatureWithLanromexName", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return blnIsFeatureWithLanromexName

    End Function
    ''' <summary>
    ''' String form of the same check. IsLanromexTracefieldCmd applies it to each word of a trace
    ''' field text.
    ''' </summary>
    Public Shared Function IsFeatureWithLanromexName(sID As String) As Boolean
        Dim blnIsFeatureWithLanromexName As Boolean = False
        Try
            blnIsFeatureWithLanromexName = VerifyIf.IsFeatureWithSpecificName(sID, Common.ProcessThePPCommands.SharedRegex.SharedCompiledRegex.RegexLanromexFeature)

        Catch ex As Exception
            MessageBox.Show(ex.Message, "ConstClassName - IsFeatureWithLanromexName()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return blnIsFeatureWithLanromexName

    End Function

    ''' <summary>
    ''' Looks for the feature under four candidate names, first in the active part program and then
    ''' in every other open one. A hit outside the active program sets IsPresentButNotInActivePP on
    ''' csvFeature before True is returned. A hit in the active program leaves that flag as it was.
    ''' Example: for the name P1 the candidates are P1, P1_PO, P1_PO_N and _P1.
    ''' </summary>
    Public Shared Function IsFeaturePresentInPP(Cmds As PCDLRN.Commands, csvFeature As ClsCSVFeature) As Boolean
        Try
            ' csvFeature is read before the Nothing checks, so a Nothing feature throws here and
            ' ends in the dialog with False.
            Dim sFeatureName As String = csvFeature.CSVFeatureName
            If Cmds Is Nothing OrElse String.IsNullOrEmpty(sFeatureName) Then
                Return False
            End If

            ' PO-mögliche CSVFeatureNamen inkl. aktuellem Namen
            Dim candidates As String() = New String() {
            sFeatureName,
            sFeatureName & "_PO",
            sFeatureName & "_PO_N",
            "_" & sFeatureName
        }

            ' ActivePartProgram ermitteln (Kette: Commands -> PartProgram -> PartPrograms -> Application)
            Dim pps As PCDLRN.PartPrograms = Cmds.Parent.Parent
            ' With no part program open there is nothing to search, so False is returned before
            ' the application object is touched.
            If pps Is Nothing OrElse pps.Count = 0 Then
                Return False
            End If

            Dim activePP As PCDLRN.PartProgram = Nothing
            ' A failure to reach the application or its active program is tolerated. activePP then
            ' stays Nothing, and the loop below searches every part program instead.
            Try
                Dim app = pps.Parent ' = PCDLRN.Application
                If app IsNot Nothing Then
                    activePP = app.ActivePartProgram
                End If
            Catch
                ' ignorieren, wir machen Fallback weiter unten
            End Try

            ' ===== 1) Zuerst: Am Start nur im aktiven PartProgram gezielt prüfen (O(n_active))
            If activePP IsNot Nothing Then
                Dim activeCmds As PCDLRN.Commands = activePP.Commands
                ' Any stops at the first candidate that TryGetCommandSafe resolves, so the
                ' candidates are tried in the order listed, and a missing name only costs a caught
                ' lookup.
                If candidates.Any(Function(cid) TryGetCommandSafe(activeCmds, cid) IsNot Nothing) Then
                    Return True
                End If
            End If

            ' ===== 2) Dann: Falls nicht gefunden, die übrigen PartPrograms prüfen und das aktive überspringen
            For i As Integer = 1 To pps.Count
                ' Items are read by index from 1 to Count, matching the loop bounds.
                Dim pp As PCDLRN.PartProgram = pps.Item(i)
                If activePP IsNot Nothing AndAlso ReferenceEquals(pp, activePP) Then
                    Continue For ' aktives PPSerie bereits geprüft
                End If

                Dim ppCmds As PCDLRN.Commands = pp.Commands
                If candidates.Any(Function(cid) TryGetCommandSafe(ppCmds, cid) IsNot Nothing) Then
                    ' The flag lets callers tell this case apart from a hit in the active program,
                    ' where True is returned without setting it.
                    csvFeature.IsPresentButNotInActivePP = True
                    Return True
                End If
            Next

            Return False
        Catch ex As Exception
            MessageBox.Show(ex.Message, $"{ConstClassName} - {NameOf(IsFeaturePresentInPP)}",
                        MessageBoxButton.OK, MessageBoxImage.Warning)
            Return False
        End Try
    End Function

    ' Kleine Helfer (bereits liegend ok):

    Private Shared Function TryGetCommandSafe(ByVal cmds As PCDLRN.Commands, ByVal id As String) As PCDLRN.Command
        ' Returns Nothing for a missing list or an empty ID, and also when Item throws. Callers
        ' therefore test the result for Nothing instead of catching. Every lookup in
        ' IsFeaturePresentInPP and IsFeaturePresentInActivePP goes through here.
        If cmds Is Nothing OrElse String.IsNullOrEmpty(id) Then Return Nothing
        Try
            Return cmds.Item(id) ' wirft wenn nicht vorhanden
        Catch
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Gibt es dieses Feature in der AktiveArbeitsfolge?...
    ''' Im MOS TkmKopf DimOrt bei TkmBohrungen ..2D wird als Featureresult _PO_N reingeschrieben und kein _PO
    ''' Dann ist einfach auf _PO_N anstatt _PO prüfen.
    ''' </summary>
    ''' <param name="_Cmds"></param>
    ''' <param name="sID"></param>
    ''' <param name="cmdFeature"></param>
    ''' <returns></returns>
    Public Shared Function IsFeaturePresentInActivePP(_Firma As ENUM_COMPANIES,
                                                        _Cmds As PCDLRN.Commands,
                                                        sID As String,
                                                        Optional ByRef cmdFeature As PCDLRN.Command = Nothing) As Boolean
        ' Tries up to three names in order: sID itself, then the PO point ID that
        ' GiveMe.PO_PointIDBasedOnCompanyName builds for the company with its last argument False,
        ' then the same call with True. The first command found is stored in cmdFeature and True
        ' is returned. When none is found, cmdFeature keeps whatever the caller passed in.
        Dim sSub As String = $"{ConstClassName} - {NameOf(IsFeaturePresentInActivePP)}"

        Try
            ' A missing list or an empty ID returns False at once, without touching cmdFeature.
            If _Cmds Is Nothing OrElse String.IsNullOrEmpty(sID) Then
                Return False
            End If

            ' 1) Direkter Treffer?
            Dim c1 As PCDLRN.Command = TryGetCommandSafe(_Cmds, sID)
            ' The derived names are only tried when the earlier lookups found nothing, so a direct
            ' hit on sID always wins.
            If c1 Is Nothing Then
                ' 2) FeatureResults prüfen (sortierter Satz!)
                c1 = TryGetCommandSafe(_Cmds,
                               GiveMe.PO_PointIDBasedOnCompanyName(_Firma,
                                                                   sID,
                                                                   False))
                If c1 Is Nothing Then
                    ' 3) Spezialfall _PO_N prüfen (nur wenn wirklich benötigt)
                    c1 = TryGetCommandSafe(_Cmds, GiveMe.PO_PointIDBasedOnCompanyName(_Firma, sID, True))
                End If
            End If

            If c1 IsNot Nothing Then
                cmdFeature = c1
                Return True
            End If

            Return False
        Catch ex As Exception
            MessageBox.Show(ex.Message, sSub, MessageBoxButton.OK, MessageBoxImage.Warning)
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Decides whether the PO point of a feature lies beside the RPS alignment, and records its
    ''' findings on the feature: IsNebenRPS, IsEinstellpunkt, WrappedPOPunkt and the axis flags of
    ''' AlnAxis. It first places the point by its index between WKS_HRPS and WKS_HRPS_CHK, then
    ''' parses the point's type text for an RPS or ESP marker and its flag list. CSV_OPR operations,
    ''' and features without a PO point, return False.
    ''' </summary>
    Public Shared Function IsPOPunktNebenRPS(ByRef _ICSVFeature As ICSVFeature, Cmds As PCDLRN.Commands) As Boolean
        ' The caption reads _ICSVFeature.ID before the Try, so a Nothing feature throws to the
        ' caller instead of ending in the dialog.
        Dim sSub As String = String.Format(System.Globalization.CultureInfo.CurrentCulture, "{0} - {1} ({2})", ConstClassName, "IsPOPunktNebenRPS", _ICSVFeature.ID)
        ' Only returned after an exception, so every failure inside the Try yields False.
        Dim IsNebenRPS As Boolean = False

        Try
            If TypeOf _ICSVFeature Is CSV_OPR Then
                Return False
            End If

            ' With evaluates _ICSVFeature once. If the argument is replaced further down, the
            ' block keeps working on the original object while the caller's ByRef variable
            ' receives the new one.
            With _ICSVFeature
                'Falls Sie PO-Punkt aus der Arbeitsfolge auslesen.
                Dim eFirma As ENUM_COMPANIES
                ' Without its CSV feature the company stays at the enum's default value, and that
                ' value is then used for the PO point lookup.
                If Not .GetCSVFeature Is Nothing Then
                    eFirma = .GetCSVFeature.CSVSettings.Firma
                End If
                ' The wrapper found is stored on the feature, so later code can use WrappedPOPunkt
                ' without searching again. A failed lookup stores Nothing and returns False.
                .WrappedPOPunkt = Common.PCDWrapper.SharedClasses.ClsGiveMe.VectorPointCommandFromPP(Cmds, .ID, eFirma)
                If .WrappedPOPunkt Is Nothing Then
                    Return False
                End If
                Dim Cmd As PCDLRN.Command
                Cmd = .WrappedPOPunkt.Command

                'Se il feature è inserito con funzione CA
                Dim o = CType(_ICSVFeature, ClsCSVFeature)
                ' CType throws for any ICSVFeature that is not a ClsCSVFeature, which ends in the
                ' dialog with False. For a feature measured inside a contour point, the caller's
                ' variable is switched to the alignment feature of its OPR.
                If o.IsMeasuredAsFeatureInsideAContourPoint Then
                    _ICSVFeature = o.OPR.GetCSVFeatureForAlignment
                End If

                'Featurepunkt ist wahrscheinlich hinter dem RPSAligment hinzugefügt worden.
                'Ist die Position dieselbe wie im RPS Alignment?
                Dim iIndex_HRPS = -1
                Dim iIndex_HRPS_CHK = -1
                Dim iIndexOfPOPunktInPP = -1
                ' Both alignment commands must exist before any index is taken. If either is
                ' missing, all three indices stay -1, and the range test below fails because -1 is
                ' not greater than -1.
                Dim cmdWKS_HRPS As PCDLRN.Command = Cmds.Item("WKS_HRPS")
                Dim cmdWKS_HRPS_CHK As PCDLRN.Command = Cmds.Item("WKS_HRPS_CHK")
                If Not cmdWKS_HRPS Is Nothing AndAlso Not cmdWKS_HRPS_CHK Is Nothing Then
                    Try
                        iIndexOfPOPunktInPP = Cmds.IndexOf(.WrappedPOPunkt.Command)
                        iIndex_HRPS = Cmds.IndexOf(cmdWKS_HRPS)
                        iIndex_HRPS_CHK = Cmds.IndexOf(cmdWKS_HRPS_CHK)
                    Catch ex As Exception
                        System.Diagnostics.Debugger.Break()
                    End Try
                End If
                'Wenn RPSFeature nebenRPS gehört
                If iIndexOfPOPunktInPP > iIndex_HRPS AndAlso iIndexOfPOPunktInPP < iIndex_HRPS_CHK Then
                    .IsNebenRPS = True
                    'Könnte dann als Rotatorstatus eingesetzt sein:
                    If .AlnAxis.ReadRPSInformationsFromCommentLines(.TXT) Then
                        Return True
                    End If
                End If

                'Z.B. LS-POINT 9020
                Dim strPointType = Cmd.GetText(ENUM_FIELD_TYPES.PCD_FT_TYPETEXT, 0)

                ' A type text containing ESP marks an adjustment point. That flag also opens the
                ' parsing below without an RPS marker, and it keeps the lower-case axis flags from
                ' setting IsNebenRPS.
                If strPointType.Contains("ESP") Then
                    .IsEinstellpunkt = True
                End If
                If strPointType.Contains("RPS") OrElse .IsEinstellpunkt Then
                    ' Only the first space-separated token is parsed further. Its round brackets
                    ' become underscores, an opening square bracket becomes an underscore, a
                    ' closing one is dropped, one pass collapses double underscores, and the
                    ' result is split on underscores. Example: A_1001[Fx|fy] becomes A_1001_Fx|fy
                    ' and then the parts A, 1001 and Fx|fy.
                    Dim strs1 As String() = strPointType.Split(" ")
                    'Bei Einstellpunkt wahr wahrscheinlich kein RPS String vorhanden.
                    If strs1.Length > 0 Then
                        'LS-POINT [8007] [UNUSED[ADJ|RPS|REF]|CON|T|(0|1)] [HD] [IIN] [(Last assignment)] (Point 116)
                        Dim strs2 As String() = strs1(0).Replace("(", "_").Replace(")", "_").Replace("[", "_").Replace("]", "").Replace("__", "_").Split("_")

                        'Finden sie nebenRPSFeature in 3D Kreismaße?
                        Dim strFeatureTypes = strs2(strs2.Length - 1).Split("|")
                        ' The last part holds the pipe-separated flags. A three-part result also
                        ' carries the feature number in its middle part. In the example above,
                        ' Fx|fy gives the flags Fx and fy, and 1001 becomes sRPSFeatureNummer.
                        Select Case strs2.Length
                            Case 3 'LS-POINT 1001 [ADJ|RPS|REF|CON|T|(1|3)] IIN (105014) (Point 3)
                                .AlnAxis.sRPSFeatureNummer = strs2(1)
                                Try
                                    ' A number that is not an integer throws here and is
                                    ' swallowed, which leaves only sRPSFeatureNummer set. Values
                                    ' from 21 up to 49 set IsNebenRPSFeatureInSymmetriepunkt.
                                    ' Neither 1001 from the example nor 50 does.
                                    Dim iRPSFeatureNummer As Integer = CType(.AlnAxis.sRPSFeatureNummer, Integer)
                                    If iRPSFeatureNummer >= 21 AndAlso iRPSFeatureNummer < 50 Then
                                        .AlnAxis.IsNebenRPSFeatureInSymmetriepunkt = True
                                    End If
                                Catch ex As Exception
                                End Try

                        End Select

                        ' Upper-case flags mark the point as an RPS feature for that axis.
                        ' Lower-case flags set the matching lower-case axis and mark the point as
                        ' beside the RPS alignment unless it is an adjustment point. Matching is
                        ' case-sensitive, so FX or a flag with a trailing space sets nothing. For
                        ' Fx|fy the result is IsRPSFeature and X, then IsNebenRPS and fy.
                        For j = 0 To strFeatureTypes.Length - 1
                            Select Case strFeatureTypes(j)
                                Case "Fx"
                                    .AlnAxis.IsRPSFeature = True
                                    .AlnAxis.X = True
                                Case "Fy"
                                    .AlnAxis.IsRPSFeature = True
                                    .AlnAxis.Y = True
                                Case "Fz"
                                    .AlnAxis.IsRPSFeature = True
                                    .AlnAxis.Z = True

                                Case "fx"
                                    If Not .IsEinstellpunkt Then
                                        .IsNebenRPS = True
                                    End If
                                    .AlnAxis.fx = True
                                Case "fy"
                                    If Not .IsEinstellpunkt Then
                                        .IsNebenRPS = True
                                    End If
                                    .AlnAxis.fy = True
                                Case "fz"
                                    If Not .IsEinstellpunkt Then
                                        .IsNebenRPS = True
                                    End If

                                    .AlnAxis.fz = True
                            End Select
                        Next
                    End If
                End If

                ' Nothing in this function resets IsNebenRPS to False, so a value set on the
                ' feature before the call is returned unchanged when nothing new is found.
                Return .IsNebenRPS
            End With
        Catch ex As Exception
            MessageBox.Show(ex.Message, sSub, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return IsNebenRPS
    End Function
#Region "Named Automatic variables"
    ''' <summary>
    ''' Looks up the feature's PO point in the program and, if there is one, classifies it. An
    ''' EINSTELLPUNKT operation only sets IsEinstellpunkt and returns False. Any other operation
    ''' runs IsPOPunktNebenRPS and, when that returns True, also checks whether the point sits in
    ''' the WKS alignment loop. Without a PO point nothing is changed and the result is False.
    ''' </summary>
    Public Shared Function IsFeatureNebenRPSOrEinstellpunkt(ByRef _CSVFeature As ClsCSVFeature, Cmds As PCDLRN.Commands) As Boolean
        Dim blnIsRPSHilfspunkt As Boolean = False
        Try

            Dim cmdFeature As PCDLRN.Command = Nothing
            Dim POPunkt As PCDWrapper.ClsCommandWrapper = Common.PCDWrapper.SharedClasses.ClsGiveMe.VectorPointCommandFromPP(Cmds, _CSVFeature.CSVFeatureName, _CSVFeature.CSVSettings.Firma)
            If Not POPunkt Is Nothing Then
                cmdFeature = CType(POPunkt.Command, PCDLRN.Command)
                'DIese Funktion soll nur RPSHilfspunkt prüfen

                Select Case _CSVFeature.Operation
                    Case ENUM_OPERATION.EINSTELLPUNKT
                        _CSVFeature.IsEinstellpunkt = True
                    Case Else
                        ' _CSVFeature is passed ByRef, so IsPOPunktNebenRPS may leave a different
                        ' feature in the variable. The flags set after this call land on whatever
                        ' object the variable then holds.
                        _CSVFeature.IsNebenRPS = VerifyIf.IsPOPunktNebenRPS(_CSVFeature, Cmds)

                        If _CSVFeature.IsNebenRPS Then
                            ' IsFeatureInAlignmentLoop moves the insertion point of the command
                            ' list to just after the PO point, as a side effect.
                            _CSVFeature.IsNebenRPSInWKSAlignmentLoop = VerifyIf.IsFeatureInAlignmentLoop(cmdFeature, "WKS")
                            blnIsRPSHilfspunkt = _CSVFeature.IsNebenRPS
                        End If
                End Select
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, "ConstClassName - IsFeatureNebenRPSOrEinstellpunkt", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return blnIsRPSHilfspunkt

    End Function

    ''' <summary>
    ''' Die Features können mit dieselben Namen in der PP vorhanden sein, die Konfigurationen im WKS Alignment unterschrieden
    ''' </summary>
    ''' <param name="_CSVFeature"></param>
    ''' <param name="_Cmds"></param>
    ''' <returns></returns>
    Public Shared Function IsRPSAusrichtelement(ByRef _CSVFeature As ClsCSVFeature, _Cmds As PCDLRN.Commands) As ClsCSVFeature
        ' Marks the feature as RPS when its PO point's command ID is found among
        ' FeaturesIn321Alignment of the feature's Iterat321Alignment, and stores that alignment
        ' entry in RPSAlignmentFeature. Otherwise IsRPS is set to False. The same feature object
        ' is returned, or Nothing when an exception ends in the dialog.
        Dim RPSAusrichtElem As ClsCSVFeature = Nothing
        'Name des Elementes vergleichen


        Dim sSub As String = String.Format("{0} - {1}", ConstClassName, NameOf(IsRPSAusrichtelement))
        Try
            Dim _321Alignment As Cls321Alignment = _CSVFeature.Iterat321Alignment
            Dim ausrichtElement As o321AlignmentFeature = Nothing
            Dim c As PCDLRN.ICommand = Common.PCDWrapper.SharedClasses.ClsGiveMe.VectorPointCommandFromPP(_Cmds, _CSVFeature.CSVFeatureName, _CSVFeature.CSVSettings.Firma)
            ' Both the 321 alignment and the PO point must exist before the search. If either is
            ' missing, ausrichtElement stays Nothing and the feature is marked as not RPS.
            If Not _321Alignment Is Nothing AndAlso Not c Is Nothing Then
                'Element aus dem 321 Aligment löschen und aufrufen?
                ausrichtElement = _321Alignment.FindFeatureIn321AlignmentByName(c.ID, _321Alignment.FeaturesIn321Alignment)
            End If

            If Not ausrichtElement Is Nothing Then
                _CSVFeature.IsRPS = True
                _CSVFeature.RPSAlignmentFeature = ausrichtElement
                ' When the setting for fixture adjustment during the main alignment loop is on,
                ' the alignment entry is also flagged as commented in the RPS alignment.
                If _CSVFeature.CSVSettings.IsAskedForFixtureAdjustmentDuringMainAlignmentLoop Then

                    _CSVFeature.RPSAlignmentFeature.IsCommentInRPSAlignment = True
                End If
            Else
                _CSVFeature.IsRPS = False ' Für Optische Punkte der Ark 12
            End If

            RPSAusrichtElem = _CSVFeature
        Catch ex As Exception
            MessageBox.Show(ex.Message, sSub, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return RPSAusrichtElem

    End Function
    ''' <summary>
    ''' Places the insertion point just after Cmd and reads the command list's current alignment at
    ''' that place. The result is True when that alignment's ID equals sAlignemntID exactly, with
    ''' case, or equals WKS_, and False for any other ID. The insertion point stays where this call
    ''' put it.
    ''' </summary>
    Public Shared Function IsFeatureInAlignmentLoop(Cmd As PCDLRN.Command,
                                                    sAlignemntID As String) As Boolean
        Dim blnIsFeatureInAlignmentLoop As Boolean = False
        Try
            ' Parent is read without a check, so a Nothing command ends in the dialog with False.
            Dim CmdsWorkops As PCDLRN.Commands = Cmd.Parent


            Dim oPP As PCDLRN.PartProgram = CmdsWorkops.Parent
            Dim RPSCmd As PCDLRN.Command

            CmdsWorkops.InsertionPointAfter(Cmd)
            RPSCmd = CmdsWorkops.CurrentAlignment
            ' Example: called with WKS while the current alignment is WKS_, this test fails on the
            ' trailing underscore, and the next one returns True.
            If String.Equals(RPSCmd.ID, sAlignemntID) = True Then
                Return True
            End If
            If String.Equals(RPSCmd.ID, "WKS_") = True Then
                'Wir geben mal zu, dass alle HRPS WKS Einstellelemente sind.
                Return True
            End If


        Catch ex As Exception
            MessageBox.Show(ex.Message, "ConstClassName - IsFeatureInAlignmentLoop", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return blnIsFeatureInAlignmentLoop

    End Function

#End Region

    ''' <summary>
    ''' Same start-anchored regex check as the other name functions, with its own shared pattern.
    ''' </summary>
    Public Shared Function IsFeatureWithDaimlerName(Cmd As PCDLRN.ICommand) As Boolean
        Dim blnIsFeatureWithDaimlerName As Boolean = False
        Try
            blnIsFeatureWithDaimlerName = VerifyIf.IsFeatureWithSpecificName(Cmd, Common.ProcessThePPCommands.SharedRegex.SharedCompiledRegex.RegexDaimlerFeature)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "ConstClassName - IsFeatureWithDaimlerName", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return blnIsFeatureWithDaimlerName
    End Function
    ''' <summary>
    ''' String overload. A Nothing ID makes Regex.Match throw inside IsFeatureWithSpecificName,
    ''' which shows its own dialog and returns False.
    ''' </summary>
    Public Shared Function IsFeatureWithDaimlerName(sID As String) As Boolean
        Dim blnIsFeatureWithDaimlerName As Boolean = False
        Try
            blnIsFeatureWithDaimlerName = VerifyIf.IsFeatureWithSpecificName(sID, Common.ProcessThePPCommands.SharedRegex.SharedCompiledRegex.RegexDaimlerFeature)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "VerifyIf - IsFeatureWithDaimlerName(ByVal sID As String)",
                            MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return blnIsFeatureWithDaimlerName
    End Function
#Region "Zentrale Hilfsfunktion"
    ''' <summary>
    ''' Regex name check on the command ID. The command overload rejects a Nothing command or an
    ''' empty ID before any matching.
    ''' </summary>
    Public Shared Function IsFeatureWithTorlaRiaName(Cmd As PCDLRN.ICommand) As Boolean
        Dim blnIsFeatureWithTorlaRiaName As Boolean = False
        Try
            blnIsFeatureWithTorlaRiaName = VerifyIf.IsFeatureWithSpecificName(Cmd, Common.ProcessThePPCommands.SharedRegex.SharedCompiledRegex.RegexTorlaRiaFeature)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "ConstClassName - IsFeatureWithTorlaRiaName", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return blnIsFeatureWithTorlaRiaName
    End Function
    ''' <summary>
    ''' String overload of the same pattern check, anchored at the first character.
    ''' </summary>
    Public Shared Function IsFeatureWithTorlaRiaName(sID As String) As Boolean
        Dim blnIsFeatureWithTorlaRiaName As Boolean = False
        Try
            blnIsFeatureWithTorlaRiaName = VerifyIf.IsFeatureWithSpecificName(sID, Common.ProcessThePPCommands.SharedRegex.SharedCompiledRegex.RegexTorlaRiaFeature)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "ConstClassName - IsFeatureWithTorlaRiaName", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return blnIsFeatureWithTorlaRiaName
    End Function
    ''' <summary>
    ''' Command overload with its own shared pattern. As with the others, only the command ID is
    ''' examined.
    ''' </summary>
    Public Shared Function IsFeatureWithIXVIVANName(Cmd As PCDLRN.ICommand) As Boolean
        Dim blnIsFeatureWithIXVIVANName As Boolean = False
        Try
            blnIsFeatureWithIXVIVANName = VerifyIf.IsFeatureWithSpecificName(Cmd, Common.ProcessThePPCommands.SharedRegex.SharedCompiledRegex.RegexIXVIVANFeature)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "ConstClassName - IsFeatureWithIXVIVANName", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return blnIsFeatureWithIXVIVANName
    End Function
    ''' <summary>
    ''' String overload with the same anchored pattern.
    ''' </summary>
    Public Shared Function IsFeatureWithIXVIVANName(sID As String) As Boolean
        Dim blnIsFeatureWithIXVIVANName As Boolean = False
        Try
            blnIsFeatureWithIXVIVANName = VerifyIf.IsFeatureWithSpecificName(sID, Common.ProcessThePPCommands.SharedRegex.SharedCompiledRegex.RegexIXVIVANFeature)
        Catch ex As Exception
            MessageBox.Show(ex.Message, $"{ConstClassName} - {blnIsFeatureWithIXVIVANName}(ID)", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return blnIsFeatureWithIXVIVANName
    End Function
    ''' <summary>
    ''' Central command overload. A Nothing command or an empty ID returns False before any
    ''' matching; otherwise the ID goes to the string overload.
    ''' </summary>
    Public Shared Function IsFeatureWithSpecificName(Cmd As PCDLRN.ICommand,
                                                     regex As System.Text.RegularExpressions.Regex) As Boolean
        Dim blnIsFeatureWithSpecificName As Boolean = False
        Try
            If Cmd Is Nothing OrElse String.IsNullOrEmpty(Cmd.ID) Then Return False
            blnIsFeatureWithSpecificName = IsFeatureWithSpecificName(Cmd.ID, regex)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "ConstClassName - IsFeatureWithSpecificName", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return blnIsFeatureWithSpecificName
    End Function
    ''' <summary>
    ''' A match counts only if it starts at index 0, so the pattern must begin at the first
    ''' character but may end anywhere. Example: a pattern for AB accepts AB12 and rejects 12AB,
    ''' because Match finds AB at index 2 there.
    ''' </summary>
    Public Shared Function IsFeatureWithSpecificName(sID As String, regex As System.Text.RegularExpressions.Regex) As Boolean
        Dim blnIsFeatureWithSpecificName As Boolean = False
        Try
            Dim regM As System.Text.RegularExpressions.Match = regex.Match(sID)

            If regM.Success AndAlso regM.Index = 0 Then
                blnIsFeatureWithSpecificName = True
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, "ConstClassName - IsFeatureWithSpecificName", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return blnIsFeatureWithSpecificName

    End Function
#End Region
    ''' <summary>
    ''' Searches for a distance dimension for the feature by joining an optional label indicator,
    ''' each dimension prefix from the shared list and the feature name, in list order. The first
    ''' command found stays in cmdDistance and the result is True. When none is found, cmdDistance
    ''' holds the result of the last lookup.
    ''' </summary>
    Public Shared Function IsDistanceDimensionWithIXVIVANNamePresentInPP(Cmds As PCDLRN.Commands, CSVFeature As ClsCSVFeature, ByRef cmdDistance As PCDLRN.Command) As Boolean
        Dim blnIsFeatureWithSpecificName = False
        Try

            Dim preFeatureName As String = String.Empty
            ' The label indicator is prefixed only for the IXVIVAN setting. For other companies the
            ' lookup uses the dimension prefix alone.
            Select Case CSVFeature.CSVSettings.Firma
                Case ENUM_COMPANIES.IXVIVAN
                    preFeatureName = Common.ProcessThePPCommands.SharedPattern.SharedStrings.IXVIVANIppFeatureLabelIndicator
            End Select
            For Each DimensionString As String In Common.ProcessThePPCommands.SharedPattern.SharedStrings.IXVIVANIppDimensionPrefix
                ' If Item throws for a missing name, the loop stops at that point and the
                ' exception ends in the dialog with False.
                cmdDistance = Cmds.Item(preFeatureName & DimensionString & CSVFeature.CSVFeatureName)
                If Not cmdDistance Is Nothing Then
                    blnIsFeatureWithSpecificName = True
                    Exit Try
                End If


            Next

        Catch ex As Exception
            MessageBox.Show(ex.Message, "ConstClassName - IsDistanceDimensionWithIXVIVANNamePresentInPP", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return blnIsFeatureWithSpecificName
    End Function

    ''' <summary>
    ''' Accepts only trace field commands whose text array entry 0 contains QDAS_FLAG. The text is
    ''' split on single spaces, and the first word that passes the regex name check defined above is
    ''' returned in FeatureID with True. Otherwise FeatureID is left unchanged and the result is
    ''' False.
    ''' </summary>
    Public Shared Function IsLanromexTracefieldCmd(cmdTraceField As PCDLRN.ICommand, ByRef FeatureID As String) As Boolean
        Dim blnIsLanromexTracefieldCmd As Boolean = False
        Try
            ' cmdTraceField is used without a Nothing check, so a Nothing command ends in the
            ' dialog with False.
            If cmdTraceField.IsTraceField = False Then
                Return False
            End If
            Dim str As String = cmdTraceField.GetText(ENUM_FIELD_TYPES.PCD_FT_TEXTSTRINGARRAY, 0)
            If str.Contains("QDAS_FLAG") = False Then
                Return False
            End If
            Dim strs As String() = str.Split(" ")
            ' Words are checked from left to right, so when two words match, the first one is
            ' returned.
            For i = 0 To strs.Length - 1
                If IsFeatureWithLanromexName(strs(i)) Then
                    FeatureID = strs(i)
                    Return True
                End If
            Next

        Catch ex As Exception
            MessageBox.Show(ex.Message, "ConstClassName - IsLanromexTracefieldCmd", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return blnIsLanromexTracefieldCmd
    End Function

    ''' <summary>
    ''' Validates an axis letter against a fixed list. An unlisted value is thrown as an exception,
    ''' caught here, shown in a warning dialog and answered with False, so each unsupported call
    ''' opens a dialog. RT is the only two-letter entry, and matching is case-sensitive.
    ''' </summary>
    Public Shared Function IsPCDAxisLetter(sType As String) As Boolean
        Dim blnIsPCDAxisLetter As Boolean = False
        Try

            Select Case sType

                Case "X", "Y", "Z", "D", "L", "W", "M", "A", "S", "T", "RT"

                    blnIsPCDAxisLetter = True
                Case Else
                    Throw New Exception("Not supported AxisLetter : " & sType)
            End Select

        Catch ex As Exception
            MessageBox.Show(ex.Message, "ConstClassName - IsPCDAxisLetter", MessageBoxButton.OK, MessageBoxImage.Warning)

        End Try

        Return blnIsPCDAxisLetter
    End Function

    ''' <summary>
    ''' Accepts six fixed object type values. Any other type returns False without a dialog.
    ''' </summary>
    Public Shared Function IsPCDSlotFeature(intFeatType As PCDLRN.OBTYPE) As Boolean
        Dim blnIsPCDSlotFeature As Boolean = False
        Try

            Select Case CInt(intFeatType)
                ' Flächenformelement
                Case 273, 278, 618, 619, 650, 651

                    blnIsPCDSlotFeature = True

            End Select

        Catch ex As Exception
            MessageBox.Show(ex.Message, "ConstClassName - IsPCDSlotFeature", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return blnIsPCDSlotFeature
    End Function
    ''' <summary>
    ''' Only X, Y and Z pass. Any other value, including a lower-case x, is thrown, caught and shown
    ''' as a warning before False is returned.
    ''' </summary>
    Public Shared Function IsSupportedPARCase(sType As String) As Boolean
        Dim blnIsSupportedPARCase As Boolean = False
        Try

            Select Case sType

                Case "X", "Y", "Z"

                    blnIsSupportedPARCase = True
                Case Else
                    Throw New Exception("Not supported PAR Case  : " & sType)
            End Select

        Catch ex As Exception
            MessageBox.Show(ex.Message, "ConstClassName - IsSupportedPARCase", MessageBoxButton.OK, MessageBoxImage.Warning)

        End Try

        Return blnIsSupportedPARCase
    End Function

    ''' <summary>
    ''' Decides by the VWMP code of a feature or operation. Codes in the first list pass for any
    ''' ICSVFeature. AC, LC and LD need a ClsCSVFeature, so for anything else, such as an operation,
    ''' they return False. Unlisted codes return False.
    ''' </summary>
    Public Shared Function IsMessPrinzipSupportedAsLaserFeature(FeatureOrOperation As ICSVFeature) As Boolean
        Dim blnIsLaserFeature As Boolean = False
        Try

            Dim NorralorFeature As ClsCSVFeature = TryCast(FeatureOrOperation, ClsCSVFeature)
            ' Alle wichtigen Fälle schön verteilt
            Select Case FeatureOrOperation.VWMP
                ' -------------------------------------------------------------------------
                '  1. Alle Punkttypen, die ESFTaktil-Äquivalent sind
                ' -------------------------------------------------------------------------
                Case "AA", "CA", "CB", "DG", "DH", "EG", "EH", "GA", "GB",
                         "HA", "IG", "BA", "BD", "BF", "BH", "BK", "BM", "BN", "BP",
                         "VA", "VC"
                    blnIsLaserFeature = True

                Case "AC"
                    ' For AC the write mode is rebuilt on the feature before AvailableESFOptical
                    ' is read, so this check changes IsWrittenAs as a side effect. The result is
                    ' True only when the optical option is marked.
                    If NorralorFeature IsNot Nothing Then
                        NorralorFeature.IsWrittenAs = New ClsWriteMode(NorralorFeature, Nothing)
                        If NorralorFeature.AvailableESFOptical.IsMarkedOptical Then
                            blnIsLaserFeature = True
                        End If
                    End If

                    'Für Exportiert nach ... Namen prüfen.
                Case "LC", "LD"
                    ' LC and LD pass without a standard part, or when the standard part's type
                    ' converts to 0, 3 or 4. Type 2, for example, returns False.
                    If NorralorFeature IsNot Nothing Then
                        If NorralorFeature.Normteil Is Nothing Then
                            blnIsLaserFeature = True
                        Else
                            Select Case CInt(NorralorFeature.Normteil.Typ)
                                Case 0, 3, 4
                                    blnIsLaserFeature = True

                            End Select
                        End If
                    End If
            End Select
        Catch ex As Exception
            MessageBox.Show(ex.Message, "ConstClassName - IsMessPrinzipSupportedAsLaserFeature", MessageBoxButton.OK, MessageBoxImage.Warning)

        End Try
        Return blnIsLaserFeature
    End Function

    'Alle ESF Punkte, für welche Constrained Set erfordert ist.
    Public Shared Function IsMessPrinzipSupportedAsESFFeature(sType As String) As Boolean
        ' Exact, case-sensitive lookup of a bare two-letter code. Prefixed forms such as
        ' TELRILIN_AA are not stripped here and return False. The list includes the L codes but
        ' not BD, VA or VC, which the laser check above accepts.
        Dim blnIsESFFeature As Boolean = False
        Try

            Select Case sType

                    ' -------------------------------------------------------------------------
                    '  1. Alle Punkttypen, die ESFTaktil-Äquivalent sind
                    ' -------------------------------------------------------------------------
                Case "AA", "AC", "BA", "BF", "BH", "BK", "BM", "BN", "BP",
                     "CA", "DG", "EG", "GA", "HA", "IG",
                     "CB", "DH", "EH", "GB", "HB", "IH",
                     "CD", "DI", "EI", "GD", "HD", "II",
                     "LA", "LB", "LC", "LD", "LE", "LF", "LG"

                    blnIsESFFeature = True

            End Select

        Catch ex As Exception
            MessageBox.Show(ex.Message, "ConstClassName - IsMessPrinzipSupportedAsESFFeature", MessageBoxButton.OK, MessageBoxImage.Warning)

        End Try
        Return blnIsESFFeature

    End Function

    'TELRILIN
    Public Shared Function IsMessPrinzipSupportedAsTaktileSpaghettiCodedFeature(sType As String) As Boolean
        ' Accepts the same codes as the ESF check plus BD, HM, ZZ, CO, seven V codes and six K
        ' codes. The comment below explains how a TELRILIN_ prefix is handled.
        Dim blnIsMessPrinzipSupportedAsTaktileSpaghettiCodedFeature As Boolean = False
        Try
            Dim sSCType As String = sType
            ' Only a leading TELRILIN_ is stripped: TELRILIN_AA becomes AA and passes, while VWAA stays as
            ' it is and fails. A Nothing type throws here and ends in the dialog.
            If sSCType.StartsWith("TELRILIN_") Then
                ' Once the prefix test has passed, Replace drops every occurrence, so
                ' TELRILIN_TELRILIN_AA also becomes AA.
                sSCType = sType.Replace("TELRILIN_", "")
            End If

            Select Case sSCType


                    '-------------------------------------------------------------------------
                    '  Übliche Punkttypen, die aber in ESF-Nomatch / KP-Nomatch landen
                    '-------------------------------------------------------------------------
                Case "AA", "AC", "BA", "BD", "BF", "BK", "BH", "BM", "BN", "BP",
                     "CA", "DG", "EG", "GA", "HA", "IG",
                     "CB", "DH", "EH", "GB", "HB", "IH",
                     "CD", "DI", "EI", "GD", "HD", "II",
                     "LA", "LB", "LC", "LD", "LE", "LF", "LG",
                     "HM", "ZZ",
                     "VA", "VB", "VC", "VE", "VH", "VK", "VP",
                     "CO", "CK", "DK", "EK", "GK", "HK", "IK"

                    blnIsMessPrinzipSupportedAsTaktileSpaghettiCodedFeature = True


            End Select
        Catch ex As Exception
            MessageBox.Show(ex.Message, "ConstClassName - IsMessPrinzipSupportedAsTaktileSpaghettiCodedFeature", MessageBoxButton.OK, MessageBoxImage.Warning)

        End Try
        Return blnIsMessPrinzipSupportedAsTaktileSpaghettiCodedFeature
    End Function

    'IppDMSOberflächenpunkt
    Public Shared Function IsSupportedFeatureForDAIMLER(sType As String) As Boolean
        ' Accepts four short feature type codes. Matching is exact and case-sensitive, so pt or
        ' Nothing returns False.
        Dim blnIsSupportedFeatureForDaimler As Boolean = False
        Try

            Select Case sType
                    'Bei Daimler machen wir Taktil aus dem ESF-Punkt.
                Case "PT", "CIR", "SLT", "BPT"
                    blnIsSupportedFeatureForDaimler = True

            End Select

        Catch ex As Exception
            MessageBox.Show(ex.Message, "ConstClassName - IsSupportedFeatureForDAIMLER", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return blnIsSupportedFeatureForDaimler
    End Function

    ''' <summary>
    ''' String overload that accepts three of the four codes of the previous check; BPT is not among
    ''' them.
    ''' </summary>
    Public Shared Function IsSupportedFeatureForGM(sType As String) As Boolean
        Dim blnIsSupportedFeatureForGM As Boolean = False
        Try

            Select Case sType

                Case "PT", "CIR", "SLT"

                    blnIsSupportedFeatureForGM = True

            End Select

        Catch ex As Exception
            MessageBox.Show(ex.Message, "ConstClassName - IsSupportedFeatureForGM", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return blnIsSupportedFeatureForGM
    End Function
    ''' <summary>
    ''' Type overload. It accepts the ranges 602 to 604 and 640 to 642, plus 612, 618, 619, 648, 650
    ''' and 651. The values 618, 619, 650 and 651 are also accepted by IsPCDSlotFeature.
    ''' </summary>
    Public Shared Function IsSupportedFeatureForGM(PcdObtype As PCDLRN.OBTYPE) As Boolean
        Dim blnIsSupportedFeatureForGM As Boolean = False
        Try

            Select Case CInt(PcdObtype)

                    'Geometrische Grundelemente
                Case 602 To 604, 612, 618, 619,
                    640 To 642, 648, 650, 651
                    blnIsSupportedFeatureForGM = True

            End Select

        Catch ex As Exception
            MessageBox.Show(ex.Message, "VerifyIf - IsSupportedFeatureForGM()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return blnIsSupportedFeatureForGM
    End Function
    ''' <summary>
    ''' Returns True for the codes in the four accepting groups, and False for KD and for every
    ''' unlisted code. The separate KD case only states the default False explicitly.
    ''' </summary>
    Public Shared Function IsSupportedFeatureForIXVIVAN(sType As String) As Boolean
        Dim blnIsSupportedFeatureForIXVIVAN As Boolean = False
        Try

            Select Case sType
                    'Unterstütze Punkt
                Case "FPT", "LLO", "RLO", "WIN", "KRE"
                    blnIsSupportedFeatureForIXVIVAN = True

                Case "BPT", "SYP", "CIR", "PT", "SLT", "KPT"
                    blnIsSupportedFeatureForIXVIVAN = True
                    'Weiterauswerten in 1764: Form Ortsdimensionierung in X/Y  und Ø-Form
                Case "ABS", "DIST", "PLN", "FRM", "SPT"
                    blnIsSupportedFeatureForIXVIVAN = True
                Case "SYM"
                    blnIsSupportedFeatureForIXVIVAN = True 'Syymmetrie, daraus mache in PCDImport den Location Dimension Axis Feature
                Case "KD"
                    blnIsSupportedFeatureForIXVIVAN = False

            End Select

        Catch ex As Exception
            MessageBox.Show(ex.Message, "ConstClassName - IsSupportedFeatureForIXVIVAN", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return blnIsSupportedFeatureForIXVIVAN
    End Function
    Public Shared Function IsSupportedFeatureForNORRALOR(_CSVFeature As ClsCSVFeature) As Boolean
        Dim blnIsSupportedFeatureForNORRALOR As Boolean = False
        Try
            ' Only NorralorAttributes is read. A Nothing _CSVFeature throws on that read and ends
            ' in the dialog with False.
            If _CSVFeature.NorralorAttributes Is Nothing Then
                Return False
            End If
            ' EwiFeatureName values 1 to 4 pass, plus MESSBARETIEFLOCHBOHRUNG. A feature without
            ' NORRALOR attributes returns False.
            Select Case CInt(_CSVFeature.NorralorAttributes.EwiFeatureName)
                    'Unterstützte Punkte
                Case 1 To 4,
                            CInt(oNORRALORAttributes.ENUM_EWI_FEATURE_NAME.MESSBARETIEFLOCHBOHRUNG)
                    blnIsSupportedFeatureForNORRALOR = True

            End Select

        Catch ex As Exception
            MessageBox.Show(ex.Message, "ConstClassName - IsSupportedFeatureForNORRALOR", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return blnIsSupportedFeatureForNORRALOR
    End Function

#Region "IppDMS"

    ''' <summary>
    ''' Unterstützung prüfen
    ''' </summary>
    Public Shared Function IsSupportedIppDMS(sType As String) As Boolean
        ' IPE_Plane, IPE_Line and IPE_Angle return at once, the eight other accepted names set the
        ' flag, and IPE_Group or any unknown name returns False. Compared with
        ' IsSupportedFeatureForIppDms, this check rejects IPE_Group, IPE_Distance, IPE_EdgePoint
        ' and IPE_Generic.
        Dim blnIsSupportedIppDMS As Boolean = False
        Try
            Select Case sType
                Case "IPE_Plane"
                    Return True
                    'Unterstützte Punkt
                Case "IPE_RoundHole", "IPE_RectangularHole", "IPE_SurfacePoint", "IPE_OblongHole", "IPE_CutPoint", "IPE_Form", "IPE_HighestPoint"
                    blnIsSupportedIppDMS = True
                    'Unterstützte Messprinzipes
                Case "IPE_Line"
                    Return True
                    'Unterstützte Messprinzipes
                Case "IPE_Angle"
                    Return True
                    'Unterstützte Punkt
                Case "IPE_Group"
                    blnIsSupportedIppDMS = False
                Case "IPE_SymmetricPoint"
                    blnIsSupportedIppDMS = True
            End Select
        Catch ex As Exception
            MessageBox.Show(ex.Message, "ConstClassName - IsSupportedIppDMS", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return blnIsSupportedIppDMS
    End Function

    ''' <summary>
    ''' Unterstützung prüfen
    ''' </summary>
    Public Shared Function IsSupportedFeatureForIppDms(sType As String) As Boolean
        ' Accepts 15 IPE_ names. The Case Else only restates the default False.
        Dim blnIsSupportedFeatureForIppDms As Boolean = False
        Try
            Select Case sType
                    'Unterstützte Punkt
                Case "IPE_SurfacePoint", "IPE_Group", "IPE_RoundHole", "IPE_SymmetricPoint", "IPE_Distance", "IPE_CutPoint", "IPE_Plane", "IPE_Angle", "IPE_RectangularHole", "IPE_OblongHole", "IPE_EdgePoint", "IPE_Line", "IPE_Form", "IPE_Generic", "IPE_HighestPoint"
                    blnIsSupportedFeatureForIppDms = True
                Case Else
                    blnIsSupportedFeatureForIppDms = False
            End Select
        Catch ex As Exception
            MessageBox.Show(ex.Message, "ConstClassName - IsSupportedFeatureForIppDms", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return blnIsSupportedFeatureForIppDms
    End Function

#End Region
    Public Shared Function IsVWPoint(sType As String) As Boolean

        ' Accepts the AA and AC codes in their bare form, their TELRILIN_ form and their
        ' four-letter prefixed form: six strings in all.
        Dim blnIsVWPoint As Boolean = False
        Try

            ' Alle wichtigen Punkte finden
            Select Case sType

                    ' -------------------------------------------------------------------------
                    '  1. Alle Punkttypen, die ESFTaktil-Äquivalent sind
                    ' -------------------------------------------------------------------------
                Case "VWAA", "VWAC", "TELRILIN_AA", "TELRILIN_AC", "AA", "AC"
                    blnIsVWPoint = True

            End Select

        Catch ex As Exception
            MessageBox.Show(ex.Message, "ConstClassName - IsVWPoint", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return blnIsVWPoint
    End Function


    ''' <summary>
    ''' Das zweite Element sollte immer A-Achse ausser:
    ''' 3D-Koordinatensystem:     Sittelinien, Grundachsen
    ''' Hilfspunkte (bei Überbestimmung) TELRILIN_321P
    ''' </summary>
    Public Shared Function IsVA(sFeatureIDOderMessprinzip As String) As Boolean
        ' Two whole-string literals pass at once and skip the position test. Their comparison is
        ' ordinal and case-sensitive, so telrilin_va falls through to the position test.
        Dim blnIsVA As Boolean = False
        Try


            If String.Equals("TELRILIN_VA", sFeatureIDOderMessprinzip) OrElse
                    String.Equals("VWVA", sFeatureIDOderMessprinzip) Then
                blnIsVA = True
                Exit Try
            End If

            ' Characters 12 and 13 are compared only for IDs of 14 or more characters. A bare
            ' two-character VA returns False, while TELRILIN_VA and VWVA are accepted above.
            If sFeatureIDOderMessprinzip.Length < 14 Then Exit Try


            ' Substring(12, 2) reads the 13th and 14th characters. Example: ABCDEFGHIJKLVA gives
            ' VA and returns True, and ABCDEFGHIJKLVAX also returns True, because characters after
            ' that position are ignored.
            Dim substring = sFeatureIDOderMessprinzip.Substring(12, 2)

            If substring = "VA" Then
                blnIsVA = True
            End If


        Catch ex As Exception
            MessageBox.Show(ex.Message, "ConstClassName - IsVA", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return blnIsVA
    End Function
    Public Shared Function IsVC(sFeatureID As String) As Boolean

        ' Same position test as IsVA, but without the literal shortcuts: True only when an ID of
        ' at least 14 characters has VC at characters 12 and 13. A bare VC code returns False, and
        ' a Nothing ID throws on Length and ends in the dialog.
        Dim blnIsVC As Boolean = False
        Try
            'Siehe 314
            'Jeweils am Zweiten Platz, nach dem ersten Punkt:
            If sFeatureID.Length < 14 Then
                Exit Try
            End If
            Dim substring = sFeatureID.Substring(12, 2)

            If substring = "VC" Then
                blnIsVC = True
            End If


        Catch ex As Exception
            MessageBox.Show(ex.Message, "ConstClassName - IsVC", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return blnIsVC
    End Function
    Public Shared Function IsVCBetweenSymmetricalFeatures(oprVC As CSV_OPR, allCSVFeatures As ClsCSVFeatures) As Boolean

        ' True only when the operation has exactly two features, both are found in allCSVFeatures,
        ' they share X and Z, and their Y values are nonzero and add up to zero. Example: (100,
        ' 250, 30) and (100, -250, 30) pass, while (100, 250, 30) and (100, -249.9, 30) fail, and
        ' so does (100, 0, 30) paired with itself.
        Dim blnIsVCBetweenSymmetricalFeatures As Boolean = False
        Try
            'Wir können Kontur erkennen und während dem Durchwandern unterschiedliche Bohrungstypen erkennen.
            'Eine Kontur wird als z.B.: Breite * Höhe mit einer eigenen ID hinzugefügt.
            'An der Ende vom Agglomerationsprozess werden Kopfdaten bei längliche/rechteckige Geometrien berücksichtigt:
            'TTimRoundSlot1/VW/TIM/ISR/1/KD[B_1_1](25)
            'Check if VC points are inside a symmetrical Aut FC Point
            If oprVC.Features.Count <> 2 Then Return False
            Dim firstFeature As ClsCSVFeature = allCSVFeatures.Find(oprVC.Features(0))
            Dim secondFeature As ClsCSVFeature = allCSVFeatures.Find(oprVC.Features(1))
            If firstFeature Is Nothing OrElse secondFeature Is Nothing Then
                Return False
            End If
            ' All comparisons are exact double comparisons with no tolerance, so values that
            ' differ only in their last digit fail.
            Dim p1 = New Common.Math.SOLLETIX.Point(CDbl(firstFeature.X), CDbl(firstFeature.Y), CDbl(firstFeature.Z))
            Dim p2 = New Common.Math.SOLLETIX.Point(CDbl(secondFeature.X), CDbl(secondFeature.Y), CDbl(secondFeature.Z))
            If p1.X = p2.X AndAlso
             p1.Z = p2.Z AndAlso
             p1.Y <> 0 AndAlso
             p2.Y <> 0 AndAlso
             p1.Y + p2.Y = 0 Then
                Return True
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "ConstClassName - IsVCBetweenSymmetricalFeatures", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return blnIsVCBetweenSymmetricalFeatures
    End Function


    Public Shared Function IsZZ(sFeatureID As String) As Boolean
        ' Same position test as IsVC, looking for ZZ at characters 12 and 13.
        Dim blnIsZZ As Boolean = False

        Try

            'Jeweils am Zweiten Platz, nach dem ersten Punkt:
            If sFeatureID.Length < 14 Then
                Exit Try
            End If
            Dim substring = sFeatureID.Substring(12, 2)

            If substring = "ZZ" Then
                blnIsZZ = True
            End If


        Catch ex As Exception
            MessageBox.Show(ex.Message, "ConstClassName - IsZZ", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return blnIsZZ
    End Function
    Public Shared Function IsZZFeatureOnCenterline(csvFeatureZZ As ClsCSVFeature, allCSVFeatures As ClsCSVFeatures) As Boolean
        ' Follows the TELRILIN_MEASURE_REF role to the referenced feature and returns True only
        ' when that feature's Y converts to exactly 0. Example: a referenced feature at (500, 0,
        ' 20) returns True, and one at (500, 0.001, 20) returns False.
        Dim blnIsZZFeatureOnCenterline As Boolean = False

        Try

            'Jeweils am Zweiten Platz, nach dem ersten Punkt:
            If csvFeatureZZ.MST Is Nothing Then
                Return False
            End If
            ' The reference comes from the TELRILIN_MEASURE_REF role of the MST data. Without that role
            ' or a resolvable name, the result is False.
            Dim oP As oParamPair = csvFeatureZZ.MST.FindParamPairByRolename(oCSV_MST.ENUM_ROLE.TELRILIN_MEASURE_REF)
            If oP Is Nothing = False Then
                Dim FeatureName As String = oP.ParamValue
                If String.IsNullOrEmpty(FeatureName) Then
                    Return False
                End If
                Dim csvFeature As ClsCSVFeature = allCSVFeatures.Find(FeatureName)
                If csvFeature Is Nothing Then
                    Return False
                End If

                Dim p1 = New Common.Math.SOLLETIX.Point(CDbl(csvFeature.X), CDbl(csvFeature.Y), CDbl(csvFeature.Z))
                If p1.Y = 0 Then
                    Return True
                End If
            End If
            Return False

        Catch ex As Exception
            MessageBox.Show(ex.Message, "ConstClassName - IsZZFeatureOnCenterline", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return blnIsZZFeatureOnCenterline
    End Function
    Public Shared Function IsVWHoleOrSlot(sType As String) As Boolean
        Dim blnIsVWHoleOrSlot As Boolean = False
        Try
            If VerifyIf.IsVWHoleOnFirstRow(sType) OrElse
             VerifyIf.IsVWHoleOnSecondRow(sType) OrElse
             VerifyIf.IsVWHoleOnThirdRow(sType) Then
                blnIsVWHoleOrSlot = True

            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "ConstClassName - IsVWHoleOrSlot", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return blnIsVWHoleOrSlot
    End Function
    Public Shared Function IsVWHole(sType As String) As Boolean
        ' Accepts the C and H families in their A, B and D variants, each in the four-letter
        ' prefixed and the TELRILIN_ form: twelve strings.
        Dim blnIsVWHole As Boolean = False
        Try

            ' Alle wichtigen Punkte finden
            Select Case sType

                '-------------------------------------------------------------------------
                '  1. Rundbolzen/-hülsen/-buchsen
                '-------------------------------------------------------------------------
                Case "VWCA", "VWCB", "VWCD",
                             "VWHA", "VWHB", "VWHD",
                             "TELRILIN_CA", "TELRILIN_CB", "TELRILIN_CD",
                             "TELRILIN_HA", "TELRILIN_HB", "TELRILIN_HD"
                    blnIsVWHole = True
            End Select
        Catch ex As Exception
            MessageBox.Show(ex.Message, "ConstClassName - IsVWHole", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return blnIsVWHole
    End Function

    Public Shared Function IsVWContourPoint(sType As String) As Boolean
        Dim blnIsVWContourPoint As Boolean = False
        Try


            ' Kontur punkte. Dies wird intern in eine Kette umgewandelt:
            If sType IsNot Nothing Then
                ' Three forms are accepted: a VWB or TELRILIN_B prefix, an ID of exactly 14 characters
                ' with B at character 12, or a two-character code starting with B. Longer IDs are
                ' not checked at character 12.
                If sType.StartsWith("VWB") OrElse
                sType.StartsWith("TELRILIN_B") Then
                    blnIsVWContourPoint = True
                ElseIf sType.Length = 14 Then
                    ' Example: ABCDEFGHIJKLBX has 14 characters, and Substring(12, 2) yields BX,
                    ' so it counts as a contour point.
                    If sType.Substring(12, 2).StartsWith("B"c) Then
                        blnIsVWContourPoint = True
                    End If
                ElseIf sType.Length = 2 AndAlso sType.StartsWith("B"c) Then
                    blnIsVWContourPoint = True
                End If
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, "ConstClassName - IsVWContourPoint", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return blnIsVWContourPoint
    End Function


    Public Shared Function IsPCDHutmutterMessung(ByVal cmd As PCDLRN.Command) As Boolean
        ' Checks whether a command refers by name to a start command and an end command: the names
        ' at field index 1 and 2 are looked up in the command's own list. The result is True only
        ' when the first is PCD_CM_HUTMUTTERSTART and the second is PCD_CM_HUTMUTTERENDE. A
        ' swapped order or a name that is not found gives False.
        Dim blnIsVCBetweenSymmetricalFeatures As Boolean = False
        Try
            If cmd Is Nothing Then
                Return False
            End If


            Dim cmds = cmd.Parent

            Dim ID1 As String = cmd.GetText(PCDLRN.ENUM_FIELD_TYPES.PCD_FT_NAME, 1)
            Dim ID2 As String = cmd.GetText(PCDLRN.ENUM_FIELD_TYPES.PCD_FT_NAME, 2)

            Dim cmd1 As PCDLRN.Command = cmds.Item(ID1)
            Dim cmd2 As PCDLRN.Command = cmds.Item(ID2)
            If cmd1 Is Nothing OrElse cmd2 Is Nothing Then
                Return False
            End If

            Dim bHMStart As Boolean = False
            Dim bHMEnd As Boolean = False
            Select Case cmd1.Type
                Case PCDLRN.OBTYPE.PCD_CM_HUTMUTTERSTART
                    bHMStart = True
            End Select
            Select Case cmd2.Type
                Case PCDLRN.OBTYPE.PCD_CM_HUTMUTTERENDE
                    bHMEnd = True
            End Select

            If bHMStart AndAlso bHMEnd Then
                Return True
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "ConstClassName - IsPCDHutmutterMessung", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return blnIsVCBetweenSymmetricalFeatures
    End Function

#Region "Slot"


    Public Shared Function IsVWSlot(sType As String) As Boolean
        Dim blnIsVWSlot As Boolean = False
        Try

            ' Alle wichtigen Punkte finden
            Select Case sType
                Case "VWDG", "VWDH", "VWDI",
                             "VWEG", "VWEH", "VWEI",
                             "VWIG", "VWIH", "VWII",
                             "TELRILIN_DG", "TELRILIN_DH", "TELRILIN_DI",
                             "TELRILIN_EG", "TELRILIN_EH", "TELRILIN_EI",
                             "TELRILIN_IG", "TELRILIN_IH", "TELRILIN_II"
                    blnIsVWSlot = True
            End Select

        Catch ex As Exception
            MessageBox.Show(ex.Message, "ConstClassName - IsVWSlot", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return blnIsVWSlot
    End Function
    Public Shared Function IsVWRoundSlot(sType As String) As Boolean
        Dim blnIsRoundSlot As Boolean = False
        Try

            Select Case sType
                Case "VWDG", "VWDH", "VWDI",
                             "VWIG", "VWIH", "VWII",
                             "TELRILIN_DG", "TELRILIN_DH", "TELRILIN_DI",
                             "TELRILIN_IG", "TELRILIN_IH", "TELRILIN_II"
                    blnIsRoundSlot = True
            End Select

        Catch ex As Exception
            MessageBox.Show(ex.Message, "ConstClassName - IsVWRoundSlot", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return blnIsRoundSlot
    End Function
    Public Shared Function IsVWSquareSlot(sType As String) As Boolean
        Dim blnIsVWSquareSlot As Boolean = False
        Try
            Select Case sType

                Case "VWEG", "VWEH", "VWEI", "TELRILIN_EG", "TELRILIN_EH", "TELRILIN_EI"
                    blnIsVWSquareSlot = True
            End Select

        Catch ex As Exception
            MessageBox.Show(ex.Message, "ConstClassName - IsVWSquareSlot", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return blnIsVWSquareSlot
    End Function

    Public Shared Function IsVWPolygon(sType As String) As Boolean
        ' The G family with A, B and D variants, in the four-letter and the TELRILIN_ form.
        Dim blnIsVWPolygon As Boolean = False
        Try

            Select Case sType
                Case "VWGA", "VWGB", "VWGD", "TELRILIN_GA", "TELRILIN_GB", "TELRILIN_GD"
                    blnIsVWPolygon = True
            End Select

        Catch ex As Exception
            MessageBox.Show(ex.Message, "ConstClassName - IsVWPolygon", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return blnIsVWPolygon
    End Function

    Public Shared Function IsVWHoleOnFirstRow(sType As String) As Boolean
        Dim blnIsVWHoleOnFirstRow As Boolean = False
        Try

            ' Codes ending in A or G, matched as exact, case-sensitive strings.
            Select Case sType

                Case "VWCA", "VWDG", "VWEG", "VWGA", "VWHA", "VWIG",
                             "TELRILIN_CA", "TELRILIN_DG", "TELRILIN_EG", "TELRILIN_GA", "TELRILIN_HA", "TELRILIN_IG"
                    blnIsVWHoleOnFirstRow = True

            End Select

        Catch ex As Exception
            MessageBox.Show(ex.Message, "ConstClassName - IsVWHoleOnFirstRow", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return blnIsVWHoleOnFirstRow
    End Function
    Public Shared Function IsVWHoleOnSecondRow(sType As String) As Boolean
        Dim blnIsVWHoleOnSecondRow As Boolean = False
        Try

            ' Codes ending in B or H, in the same two forms as the first row.
            Select Case sType
                Case "VWCB", "VWDH", "VWEH", "VWGB", "VWHB", "VWIH",
                             "TELRILIN_CB", "TELRILIN_DH", "TELRILIN_EH", "TELRILIN_GB", "TELRILIN_HB", "TELRILIN_IH"
                    blnIsVWHoleOnSecondRow = True

            End Select

        Catch ex As Exception
            MessageBox.Show(ex.Message, "ConstClassName - IsVWHoleOnSecondRow", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return blnIsVWHoleOnSecondRow
    End Function
    Public Shared Function IsVWHoleOnThirdRow(sType As String) As Boolean
        Dim blnIsVWHoleOnThirdRow As Boolean = False
        Try
            'Neu 3 Spalte dazugefügt am 30.08.2016
            Select Case sType
                ' The K codes are listed only in their TELRILIN_ form.
                Case "VWCD", "VWDI", "VWEI", "VWGD", "VWHD", "VWII",
                             "TELRILIN_CD", "TELRILIN_DI", "TELRILIN_EI", "TELRILIN_GD", "TELRILIN_HD", "TELRILIN_HI", "TELRILIN_II",
                             "TELRILIN_CK", "TELRILIN_DK", "TELRILIN_EK", "TELRILIN_GK", "TELRILIN_HK", "TELRILIN_IK"
                    blnIsVWHoleOnThirdRow = True

            End Select

        Catch ex As Exception
            MessageBox.Show(ex.Message, "ConstClassName - IsVWHoleOnThirdRow", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return blnIsVWHoleOnThirdRow
    End Function
    Public Shared Function IsVWStandardpart(sType As String) As Boolean
        ' The L codes LA to LG in both forms, plus TELRILIN_HM, which has no four-letter
        ' counterpart in this list.
        Dim blnIsVWStandardpart As Boolean = False
        Try

            Select Case sType
                    'Standardteil/-part

                Case "VWLA", "VWLB", "VWLC", "VWLD", "VWLE", "VWLF", "VWLG", "TELRILIN_LA", "TELRILIN_LB", "TELRILIN_LC", "TELRILIN_LD", "TELRILIN_LE", "TELRILIN_LF", "TELRILIN_LG", "TELRILIN_HM"
                    blnIsVWStandardpart = True

            End Select

        Catch ex As Exception
            MessageBox.Show(ex.Message, "ConstClassName - IsVWStandardpart", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return blnIsVWStandardpart
    End Function
    Public Shared Function IsPCDLocationDimensionAxis(ObType As PCDLRN.OBTYPE) As Boolean
        ' Accepts the closed range 1002 to 1017, so both 1002 and 1017 pass while 1018 does not.
        Dim blnIsPCDLocationDimensionAxis As Boolean = False
        Try

            Select Case CInt(ObType)
                Case 1002 To 1017
                    blnIsPCDLocationDimensionAxis = True

            End Select

        Catch ex As Exception
            MessageBox.Show(ex.Message, "ConstClassName - IsPCDLocationDimensionAxis", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return blnIsPCDLocationDimensionAxis
    End Function
#End Region

End Class
End Namespace
