' Works out how a CSV feature is measured and what it is called in the part program. Strategy
' names come from the feature's own strategy, from the strategy of the contour operation it is
' measured on, from company settings, or from its standard-part type, which also sets EnumVWMP.
' The ID lookups search the part-program commands by feature name, then by that name with "_PO"
' appended, or by the contour operation's name. They append ".ITEM[name]" when the matched command
' is a toolkit command with VWMP data. The parameter getters scan MST.ParamPairs for a fixed name,
' and the reference-measurement check chains GetTELRILIN_MEASURE_REF into
' Get_RMEASIDFromPartProgram. Most methods catch exceptions, show a warning box and return
' whatever result was set before the failure.
Option Explicit On
Option Strict On

Imports System.Diagnostics.CodeAnalysis
Imports System.Windows
Imports Common.Common.Math
Imports Common.CommonEnumerations
Imports Common.CommonEnumerations.CommonEnumerations
Imports Common.PCDWrapper
Imports Common.ProcessINSFile.ProcessINSFile.clsTELRILIN

Namespace ProcessINSFile

    Partial Public Class ClsCSVFeature

        ''' <summary>
        ''' Sets every IsChangeOn flag to True. The result is never set to True, so the function
        ''' returns False in every case. If an assignment raises an exception, a warning is shown
        ''' and the flags after it stay as they were.
        ''' </summary>
        Public Function SetIsChangeStatus() As Boolean
            SetIsChangeStatus = False
            Try
                IsChangeOn_ID = True

                IsChangeOn_X = True
                IsChangeOn_Y = True
                IsChangeOn_Z = True
                IsChangeOn_I = True
                IsChangeOn_J = True
                IsChangeOn_K = True
                IsChangeOn_I1 = True
                IsChangeOn_J1 = True
                IsChangeOn_K1 = True
                IsChangeOn_I2 = True
                IsChangeOn_J2 = True
                IsChangeOn_K2 = True

                IsChangeOn_UpTolItem_1 = True
                IsChangeOn_UpTolItem_2 = True
                IsChangeOn_UpTolItem_3 = True
                IsChangeOn_UpTolItem_4 = True
                IsChangeOn_UpTolItem_5 = True

                IsChangeOn_LoTolItem_1 = True
                IsChangeOn_LoTolItem_2 = True
                IsChangeOn_LoTolItem_3 = True
                IsChangeOn_LoTolItem_4 = True
                IsChangeOn_LoTolItem_5 = True

                IsChangeOn_T1 = True
                IsChangeOn_T2 = True
                IsChangeOn_T3 = True

                IsChangeOn_VAR1 = True
                IsChangeOn_VAR2 = True
                IsChangeOn_Thick = True
                IsChangeOn_Rad = True

                IsChangeOn_Normteil = True
                IsChangeOn_Skip = True

            Catch ex As Exception
                MessageBox.Show(ex.Message, NameOf(SetIsChangeStatus), MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Function

        Public Function GetMessStrategyName() As String
            ' This functon is used to GET or DETERMINE the measurement strategy of the current CSV feature object.
            GetMessStrategyName = Nothing

            ' Select Case True runs only the first case whose condition holds. A feature's own
            ' strategy wins over the contour's, and the company rule applies only when neither
            ' exists. If no case matches, or the company rule meets a name that is not 14
            ' characters long on a type other than PLN, the result stays Nothing.
            Select Case True
                Case MST IsNot Nothing
                    ' This measurement strategy related to the measurement method of the current CSV feature.
                    GetMessStrategyName = MST.StrategyName
                Case IsMeasuredAsFeatureInsideAContourPoint AndAlso OPR?.CSVFeature?.MST IsNot Nothing
                    ' This measurement strategy belongs to the measurement method used to measure the contour on which the current CSV feature is located.
                    GetMessStrategyName = OPR.CSVFeature.MST.StrategyName
                Case CSVSettings.Firma = ENUM_COMPANIES.Chrysler OrElse
                        CSVSettings.Firma = ENUM_COMPANIES.telrilin OrElse
                        CSVSettings.Firma = ENUM_COMPANIES.telrilinValvivia
                    ' The name must be exactly 14 characters, and its last two become the suffix.
                    ' For example, a 14-character name ending in "LA" gives "TELRILIN_LA".
                    If Me.CSVFeatureName.Length = 14 Then
                        GetMessStrategyName = "TELRILIN_" & CSVFeatureName.Substring(12, 2)
                    ElseIf String.Equals(CSVFeatureType, "PLN") Then
                        ' A PLN feature whose name is not 14 characters long gets a fixed name
                        ' with underscores in place of a two-character suffix.
                        GetMessStrategyName = "TELRILIN___"
                    End If
            End Select
        End Function

        ''' <summary>
        ''' Runs the same first two lookups as GetMessStrategyName, with two differences: there is
        ''' no contour-point check, so any OPR whose feature has a strategy is used, and there is no
        ''' company fallback. When neither strategy exists, the function's implicit result, Nothing,
        ''' is returned.
        ''' </summary>
        Public Function GetMessStrategyNameFromCSVFeatureOrOPR() As String
            Try
                Select Case True
                    Case MST IsNot Nothing
                        GetMessStrategyNameFromCSVFeatureOrOPR = MST.StrategyName
                    Case OPR?.CSVFeature?.MST IsNot Nothing
                        GetMessStrategyNameFromCSVFeatureOrOPR = OPR.CSVFeature.MST.StrategyName
                End Select
            Catch ex As Exception
                MessageBox.Show(ex.Message, NameOf(GetMessStrategyNameFromCSVFeatureOrOPR) & "()", MessageBoxButton.OK, MessageBoxImage.Warning)

            End Try
        End Function

        Public Function Get_MessStrategyFromStandardPart() As String
            ' ist beim Erstellen der neuen MEs, zb DK entstanden
            ' Mit dem Normteiltyp werde ich die messtrategy überschreiben, ev doch lieber aus der csv nehmen

            If MST Is Nothing Then
                ' Without a strategy there is nothing to override, so empty is returned and
                ' EnumVWMP is left untouched.
                Get_MessStrategyFromStandardPart = String.Empty
                Exit Function
            Else
                ' The strategy's own name is the default result, and the standard-part type below
                ' may replace it.
                Get_MessStrategyFromStandardPart = MST.StrategyName
            End If

            Try
                If Normteil IsNot Nothing Then

                    ' Each handled type overwrites both the name and EnumVWMP, and the two-letter
                    ' suffix of the name matches the enum member set with it. MST_PARAMETER and
                    ' any unlisted type keep the strategy's name and the current EnumVWMP.
                    Select Case Normteil.Typ
                        Case NORMTEILTYP.MST_PARAMETER
                        Case NORMTEILTYP.GEWINDE
                            Get_MessStrategyFromStandardPart = "TELRILIN_LE"
                            EnumVWMP = ENUM_VWMP.LE
                        Case NORMTEILTYP.KUGEL
                            Get_MessStrategyFromStandardPart = "TELRILIN_LC"
                            EnumVWMP = ENUM_VWMP.LC
                        Case NORMTEILTYP.KEGEL
                            'TELRILIN 102249G  DMS daten wahrscheinlich zu DA und H angeben bei 240
                            If Normteil.Kegel.IsMeasureBasePlane OrElse Normteil.Kegel.DA > 0 Then '; 240 oder 220 leer
                                ' A cone measured with its base plane, or one with a positive DA,
                                ' gets LA. For example, DA = 0 with the base-plane flag off falls
                                ' through to LF.
                                Get_MessStrategyFromStandardPart = "TELRILIN_LA"
                                EnumVWMP = ENUM_VWMP.LA
                            Else
                                Get_MessStrategyFromStandardPart = "TELRILIN_LF"
                                EnumVWMP = ENUM_VWMP.LF
                            End If

                        Case NORMTEILTYP.GEWINDESTIFT
                            Get_MessStrategyFromStandardPart = "TELRILIN_LD"
                            EnumVWMP = ENUM_VWMP.LD
                        Case NORMTEILTYP.ZYLINDER
                            ' Cylinders split on the base-plane flag alone: LB when it is set, LG
                            ' when it is not.
                            If Normteil.Zylinder.IsMeasureBasePlane Then
                                Get_MessStrategyFromStandardPart = "TELRILIN_LB"
                                EnumVWMP = ENUM_VWMP.LB
                            Else
                                Get_MessStrategyFromStandardPart = "TELRILIN_LG"
                                EnumVWMP = ENUM_VWMP.LG
                            End If

                        Case NORMTEILTYP.HUTMUTTER
                            Get_MessStrategyFromStandardPart = "TELRILIN_HM"
                            EnumVWMP = ENUM_VWMP.HM 'nur beim DMS?? dh ohne HU Abstand
                    End Select
                End If
            Catch ex As Exception
                MessageBox.Show(ex.Message, NameOf(Get_MessStrategyFromStandardPart) & "()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

        End Function

        ''' <summary>
        ''' Derives a standard-part length from the dimensions of its type.
        ''' </summary>
        Public Function Get_NormteilLänge() As Double
            If MST Is Nothing Then
                ' Assigning Nothing to a Double stores 0. A missing strategy, a thread part, a
                ' missing standard part and an unlisted type therefore all return 0.
                Get_NormteilLänge = Nothing
                Exit Function
            Else
                Get_NormteilLänge = 0
            End If

            Try
                If Normteil IsNot Nothing Then

                    Select Case Normteil.Typ

                        Case NORMTEILTYP.GEWINDE
                            Get_NormteilLänge = 0
                        Case NORMTEILTYP.KUGEL
                            ' A ball's length is its D plus its T, so D = 10 and T = 2 give 12.
                            ' Cones, set screws, cylinders and cap nuts use their H.
                            Get_NormteilLänge = Normteil.Kugel.D + Normteil.Kugel.T
                        Case NORMTEILTYP.KEGEL
                            Get_NormteilLänge = Normteil.Kegel.H
                        Case NORMTEILTYP.GEWINDESTIFT
                            Get_NormteilLänge = Normteil.Gewindestift.H
                        Case NORMTEILTYP.ZYLINDER
                            Get_NormteilLänge = Normteil.Zylinder.H
                        Case NORMTEILTYP.HUTMUTTER
                            Get_NormteilLänge = Normteil.Hutmutter.H
                    End Select
                End If
            Catch ex As Exception
                MessageBox.Show(ex.Message, NameOf(Get_NormteilLänge) & "()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

        End Function

        ''' <summary>
        ''' Without a strategy this returns MP unchanged, which may be Nothing. With a strategy it
        ''' prefers the fourth comma-separated field of the source CSV line. Only when that line is
        ''' absent does it build "TELRILIN_" &amp; MP.
        ''' </summary>
        Public Function GetOriginalMessStrategyName() As String
            Dim heading() As String
            GetOriginalMessStrategyName = String.Empty
            Try
                If MST IsNot Nothing Then
                    heading = Nothing
                    If MST.CSVInputLine IsNot Nothing Then
                        ' Splitting on commas gives zero-based fields, so index 3 is the fourth
                        ' field. A line with fewer than four fields makes heading(3) raise an
                        ' exception, which the handler reports while the result stays empty.
                        heading = MST.CSVInputLine.Split(","c)
                        If heading(3) IsNot Nothing Then
                            GetOriginalMessStrategyName = heading(3)
                        End If
                    ElseIf MP IsNot Nothing AndAlso Not String.IsNullOrEmpty(MP) Then

                        GetOriginalMessStrategyName = "TELRILIN_" & MP
                    End If

                Else
                    GetOriginalMessStrategyName = MP
                End If
            Catch ex As Exception
                ' Errors here go to the trace output as well as to the message box.
                Trace.WriteLine("GetOriginalMessStrategyName - " & ex.Message)
                MessageBox.Show(ex.Message, "GetOriginalMessStrategyName", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

        End Function

        ''' <summary>
        ''' Returns the ID of the command named after this feature, trying the name with "_PO"
        ''' appended when the plain name yields no command. If neither yields a command, the empty
        ''' default is returned.
        ''' </summary>
        Public Function Get_CurrentIDFromPartProgram(ByVal Cmds As PCDLRN.Commands) As String
            Dim cmd As PCDLRN.Command
            Get_CurrentIDFromPartProgram = String.Empty
            Try
                If Cmds Is Nothing Then Throw New Exception("Get_CurrentIDFromPartProgram() - Cmds is Nothing")

                cmd = Cmds.Item(CSVFeatureName)
                If cmd Is Nothing Then
                    cmd = Cmds.Item(CSVFeatureName & "_PO")
                End If
                If cmd IsNot Nothing Then
                    Dim temp As String
                    Get_CurrentIDFromPartProgram = cmd.ID

                    temp = CType(cmd.GetToolkitData("VWMP"), String)
                    ' A toolkit command whose VWMP data is non-empty addresses this feature as one
                    ' of its items. For example, command ID "CMD1" and feature "P1" give
                    ' "CMD1.ITEM[P1]".
                    If cmd.IsToolkitCommand AndAlso Not String.IsNullOrEmpty(CType(cmd.GetToolkitData("VWMP"), String)) Then
                        Get_CurrentIDFromPartProgram = cmd.ID & ".ITEM[" & CSVFeatureName & "]"
                    End If

                End If
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Class ClsCSVFeature - Get_CurrentIDFromPartProgram()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Function

        ''' <summary>
        ''' Returns Nothing when no TELRILIN_MEASURE_REF value exists at all. Returns "&lt;Current
        ''' Alignment&gt;" when the value is empty, the referenced feature is unknown, no command
        ''' matches, or an error occurs.
        ''' </summary>
        Public Function Get_RMEASIDFromPartProgram(ByVal Cmds As PCDLRN.Commands) As String
            Dim DefaultReturn As String = "<Current Alignment>"
            Dim sFNC As String = $"{ConstClassName} - Get_RMEASIDFromPartProgram"

            Try
                If Cmds Is Nothing Then
                    Throw New Exception("Class ClsCSVFeature - Get_RMEASIDFromPartProgram(): Cmds is Nothing for" & Me.CSVFeatureName)
                End If
                ' Nothing and an empty value lead to different results. Nothing means the
                ' reference parameter does not exist, while empty means it exists with no value.
                Dim IDNAME = GetTELRILIN_MEASURE_REF()
                If IDNAME Is Nothing Then
                    Return Nothing
                End If
                Dim _ID As String = IDNAME
                If String.IsNullOrEmpty(IDNAME) Then
                    Return DefaultReturn
                End If
                Dim allCSVFeaturesAndOperationsInExecutionOrder = Parent.AllCSVFeaturesAndOperationsInExecutionOrder
                ' The reference must name a CSV feature known to the parent. That feature's OPR is
                ' needed below for the contour fallback.
                Dim anRMEAS As ClsCSVFeature = Parent.FindCSVFeatureByName(IDNAME)

                If anRMEAS Is Nothing Then
                    Return DefaultReturn
                End If
                ' The search order for the command is: the reference name, then the name with
                ' "_PO", then the reference feature's OPR name, then that name with "_PO". _ID
                ' records the first candidate found and stays IDNAME when none matches.
                Dim cmd = Cmds.Item(IDNAME)

                If cmd Is Nothing Then
                    cmd = Cmds.Item(IDNAME & "_PO")
                    If cmd Is Nothing Then
                        If anRMEAS.OPR IsNot Nothing Then
                            Dim oprName = anRMEAS.OPR.Name
                            cmd = Cmds.Item(oprName)
                            If cmd Is Nothing Then
                                oprName = oprName & "_PO"
                                cmd = Cmds.Item(oprName)
                                If cmd IsNot Nothing Then
                                    _ID = oprName
                                End If
                            Else
                                _ID = oprName
                            End If
                        End If
                    Else
                        _ID = IDNAME & "_PO"
                    End If
                End If

                ' The command is fetched again by _ID, so whichever candidate won is the one
                ' inspected. If none matched, IDNAME is looked up again, no command comes back,
                ' and the default is returned.
                cmd = Cmds.Item(_ID)

                If cmd Is Nothing Then
                    Return DefaultReturn
                Else
                    Dim temp As String
                    temp = CType(cmd.GetToolkitData("VWMP"), String)
                    ' For example, a reference feature P1 found only through its contour OPR as a
                    ' toolkit command "C1_PO" with VWMP data gives "C1_PO.ITEM[P1]".
                    If cmd.IsToolkitCommand AndAlso Not String.IsNullOrEmpty(CType(cmd.GetToolkitData("VWMP"), String)) Then
                        Return _ID & ".ITEM[" & anRMEAS.CSVFeatureName & "]"
                    Else
                        Return _ID
                    End If
                End If
            Catch ex As Exception
                MessageBox.Show($"{ex.Message}{Environment.NewLine}{Environment.NewLine}at : {Me.CSVFeatureName}", sFNC, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            ' This is reached only after an exception, because every path through the Try block
            ' returns.
            Return DefaultReturn
        End Function

        ''' <summary>
        ''' Reports whether this feature's own strategy asks for a reference measurement and, if it
        ''' does, passes the resolved ID back through _outRmeasID. The ID is looked up in the
        ''' class's own Cmds and may be Nothing, the alignment text or a command ID. The argument is
        ''' left unchanged whenever the result is False.
        ''' </summary>
        Public Function IsRMEASMeasurmentRequested(ByRef _outRmeasID As String) As Boolean

            IsRMEASMeasurmentRequested = False

            Dim sFNC As String = $"{ConstClassName} - {NameOf(IsRMEASMeasurmentRequested)}"

            Try

                ' Only this feature's own strategy is checked, not the contour features that
                ' GetTELRILIN_MEASURE_REF also searches. Two parameters with this name make
                ' SingleOrDefault throw, and so does a missing strategy. Either way the message is
                ' shown and the result stays False.
                If (MST.ParamPairs.Where(Function(x) String.Equals(x.ParamName, "TELRILIN_MEASURE_REF")).SingleOrDefault()) IsNot Nothing Then
                    _outRmeasID = Get_RMEASIDFromPartProgram(Me.Cmds)
                    IsRMEASMeasurmentRequested = True
                End If

            Catch ex As Exception
                MessageBox.Show($"{ex.Message}{Environment.NewLine}{Environment.NewLine}at : {Me.CSVFeatureName}", sFNC, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Function

        ''' <summary>
        ''' Unlike Get_CurrentIDFromPartProgram, this method tries no "_PO" variant. When no command
        ''' matches, it returns the candidate name instead of an empty string.
        ''' </summary>
        Public Function Get_IDFromPartProgram(ByVal Cmds As PCDLRN.Commands) As String
            Dim _ID As String
            Get_IDFromPartProgram = String.Empty
            Try
                If Cmds Is Nothing Then Throw New Exception("Class ClsCSVFeature - Get_RMEASIDFromPartProgram(): Cmds is Nothing for" & Me.CSVFeatureName)

                Dim messStrategy As String = Me.GetMessStrategyName

                _ID = Me.CSVFeatureName
                ' A feature measured inside a contour point is looked up under its contour
                ' operation's name instead of its own.
                If IsMeasuredAsFeatureInsideAContourPoint Then
                    _ID = Me.OPR.Name
                End If

                Dim cmd = Cmds.Item(_ID)
                If cmd Is Nothing Then
                    Return _ID
                End If

                Dim temp As String
                temp = CType(cmd.GetToolkitData("VWMP"), String)
                ' A toolkit command with VWMP data addresses this feature as an item, so OPR "C1"
                ' and feature "P1" give "C1.ITEM[P1]". After an exception the empty default is
                ' returned.
                If cmd.IsToolkitCommand AndAlso Not String.IsNullOrEmpty(CType(cmd.GetToolkitData("VWMP"), String)) Then
                    Return _ID & ".ITEM[" & Me.CSVFeatureName & "]"
                Else
                    Return _ID
                End If

            Catch ex As Exception
                MessageBox.Show(ex.Message, "Class ClsCSVFeature - Get_IDFromPartProgram() at " & Me.CSVFeatureName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Function

        ''' <summary>
        ''' Reads the parameter TELRILIN_OFFSET_PROBING_PT. Like the other getters, it returns the first
        ''' match, or Nothing when there is no strategy or no such parameter.
        ''' </summary>
        Public Function GetTELRILIN_OFFSET_PROBING() As String
            GetTELRILIN_OFFSET_PROBING = Nothing
            If MST IsNot Nothing Then
                For Each aParam As oParamPair In MST.ParamPairs
                    If aParam.ParamName = "TELRILIN_OFFSET_PROBING_PT" Then
                        Return aParam.ParamValue
                    End If
                Next
            End If

        End Function

        ''' <summary>
        ''' Scans the strategy's parameters for TELRILIN_PROBE_BALL_RADIUS in the same way and
        ''' returns the value as raw text, without parsing it as a number.
        ''' </summary>
        Public Function GetTELRILIN_PROBE_BALL_RADIUS() As String
            GetTELRILIN_PROBE_BALL_RADIUS = Nothing
            If MST IsNot Nothing Then
                For Each aParam As oParamPair In MST.ParamPairs
                    If aParam.ParamName = "TELRILIN_PROBE_BALL_RADIUS" Then
                        Return aParam.ParamValue
                    End If
                Next
            End If

        End Function

        ''' <summary>
        ''' Returns the first TELRILIN_DIST_PLANE_PT value as text, or Nothing when there is no
        ''' strategy or no such parameter.
        ''' </summary>
        Public Function GetTELRILIN_DIST_PLANE_PT() As String
            GetTELRILIN_DIST_PLANE_PT = Nothing
            If MST IsNot Nothing Then
                For Each aParam As oParamPair In MST.ParamPairs
                    If aParam.ParamName = "TELRILIN_DIST_PLANE_PT" Then
                        Return aParam.ParamValue
                    End If
                Next
            End If

        End Function

        ''' <summary>
        ''' Returns the first TELRILIN_DIAMETER value as text, or Nothing when there is no strategy
        ''' or no such parameter.
        ''' </summary>
        Public Function GetTELRILIN_DIAMETER() As String
            GetTELRILIN_DIAMETER = Nothing
            If MST IsNot Nothing Then
                For Each aParam As oParamPair In MST.ParamPairs
                    If aParam.ParamName = "TELRILIN_DIAMETER" Then
                        Return aParam.ParamValue
                    End If
                Next
            End If

        End Function

        ''' <summary>
        ''' Reads the value that SetTELRILIN_STANDARDPART writes, returning the first match or
        ''' Nothing.
        ''' </summary>
        Public Function GetTELRILIN_STANDARDPART() As String
            GetTELRILIN_STANDARDPART = Nothing
            If MST IsNot Nothing Then
                For Each aParam As oParamPair In MST.ParamPairs
                    If aParam.ParamName = "TELRILIN_STANDARDPART" Then
                        Return aParam.ParamValue
                    End If
                Next
            End If

        End Function

        ''' <summary>
        ''' Looks in this feature's own strategy first. Only if that finds nothing, and the feature
        ''' is measured inside a contour point, are the contour's features searched.
        ''' </summary>
        Public Function GetTELRILIN_MEASURE_REF() As String
            GetTELRILIN_MEASURE_REF = Nothing

            If MST IsNot Nothing Then
                For Each aParam As oParamPair In MST.ParamPairs
                    If aParam.ParamName = "TELRILIN_MEASURE_REF" Then
                        Return aParam.ParamValue
                    End If
                Next
            End If

            ' in case the CSVFeature is called by an OPR, we must look at the CSVFeatues measured on the OPR
            If IsMeasuredAsFeatureInsideAContourPoint AndAlso OPR IsNot Nothing Then
                ' The first feature in execution order that carries the parameter decides the
                ' value, even when a later feature holds a different one.
                For Each aCSVFeature As ClsCSVFeature In OPR.FeatureInExecutionOrder
                    If aCSVFeature.MST IsNot Nothing Then
                        For Each aParam As oParamPair In aCSVFeature.MST.ParamPairs
                            If aParam.ParamName = "TELRILIN_MEASURE_REF" Then
                                Return aParam.ParamValue
                            End If
                        Next

                    End If
                Next
            End If

        End Function

        ''' <summary>
        ''' Updates the first TELRILIN_STANDARDPART parameter and returns True. When no such
        ''' parameter exists, a new pair is appended and the result stays False. False therefore
        ''' means either that a pair was added or that there is no strategy, in which case nothing
        ''' is stored.
        ''' </summary>
        Public Function SetTELRILIN_STANDARDPART(Value As String) As Boolean
            SetTELRILIN_STANDARDPART = False

            If MST IsNot Nothing Then
                For Each aParam As oParamPair In MST.ParamPairs
                    If aParam.ParamName = "TELRILIN_STANDARDPART" Then
                        aParam.ParamValue = Value
                        Return True
                    End If
                Next
                ' The append happens only after the scan found no match, so this method never
                ' creates a second parameter with this name.
                MST.ParamPairs.Add(New oParamPair("TELRILIN_STANDARDPART", Value))
            End If

        End Function

    End Class

End Namespace
