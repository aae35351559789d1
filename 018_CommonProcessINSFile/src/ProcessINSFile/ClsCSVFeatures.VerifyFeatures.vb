' Runs consistency checks over the collection's CSV features and operations before they are
' written or measured. Most checks walk AllCSVFeaturesAndOperationsInExecutionOrder, pick the
' branch by the runtime type name (CSV_OPR or ClsCSVFeature), and append each finding to
' StatusFeatures, which none of these methods clear, so findings pile up across calls. Each check
' reports progress through an optional IProgress and returns False as soon as cancellation is
' requested. The standard part check compares required parts against available ones and gathers
' features with missing parameters in MissingParametersForStandartPart. Two shared helpers stand
' apart: one looks up distance commands in a part program by name and tolerance type, and one
' measures how far points lie from a section plane and logs them to a StreamWriter.
Imports System.Collections.ObjectModel
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Windows
Imports Common.BasisKlassen
Imports Common.BasisKlassen.ClsStatusBarInfo
Imports Common.Localization.CSVConverterView.ViewModel
Imports Common.Math.Rotation
Imports Common.Math.SOLLETIX
Imports Common.Math.SOLLETIX.Structures
Imports Common.PCDWrapper
Imports Microsoft.Win32
Imports PCDLRN

Namespace ProcessINSFile

    Partial Public Class ClsCSVFeatures : Inherits ObservableCollection(Of ClsCSVFeature)

#Region "Properties"

#Region "Constants"

#End Region ' Constants

#End Region ' Properties

#Region "Fields"

#End Region ' Fields

#Region "Checks"

#Region "Verify features helpers"

        ''' <summary>
        ''' Flags every feature or operation that is marked for writing and also marked as a mirror
        ''' whose target already exists in the CSV list. Returns True only when nothing was flagged.
        ''' For an operation, the warning is recorded against its CSVFeature rather than against the
        ''' operation itself.
        ''' </summary>
        Public Function Verify_ThatFeaturesThatWereMarkedToMirrorDidntExists(
                  Optional ByVal progress As IProgress(Of ClsStatusBarInfo) = Nothing,
                  Optional cancellationToken As System.Threading.CancellationToken = Nothing) As Boolean

            ' The function value starts as False, so an exception caught below makes the call
            ' return False. Cancellation also returns False, even when nothing has been flagged
            ' yet.
            Verify_ThatFeaturesThatWereMarkedToMirrorDidntExists = False

            Dim IsError As Boolean = False
            ' Used as the caption of the error dialog in the Catch block.
            Dim METHODE_NAME As String = $"{ConstClassName} - {NameOf(Verify_ThatFeaturesThatWereMarkedToMirrorDidntExists)}"

            Try
                ' PGBMaximum is the item count and Value runs from 1 to that count, so the bar
                ' reaches its maximum on the last item.
                Dim pgb_Status As New ClsStatusBarInfo With {
                    .PGBMaximum = Me.AllCSVFeaturesAndOperationsInExecutionOrder.Count,
                    .HasAllDefined = True
                    }
                Dim i_Count As Integer = 0
                For Each CurrentCSVFeatureOrOperation As ICSVFeature In Me.AllCSVFeaturesAndOperationsInExecutionOrder
                    i_Count += 1
                    pgb_Status.Value = i_Count
                    pgb_Status.ID_FeatOrPR = CurrentCSVFeatureOrOperation.ID
                    progress?.Report(pgb_Status)
                    ' Cancellation is checked after progress is reported, so the current item is
                    ' reported but not examined.
                    If cancellationToken.IsCancellationRequested Then Return False

                    ' Matching uses the exact runtime type name, so any type named differently
                    ' from CSV_OPR or ClsCSVFeature falls through both cases and is skipped.
                    Select Case CurrentCSVFeatureOrOperation.GetType.Name
                        Case NameOf(CSV_OPR)
                            Dim opr As CSV_OPR = CType(CurrentCSVFeatureOrOperation, CSV_OPR)
                            ' The status is only a warning, but the match still sets IsError, so
                            ' the method returns False.
                            If opr.IsMarkedForWriteIt AndAlso opr.IsMarkedForMirrorButExistsAlreadyInCSVList = True Then
                                IsError = True
                                Me.StatusFeatures.Add(New ClsStatusFeature(opr.CSVFeature, ENUM_STATUS.STATUS_WARNING, ENUM_STATUS_TYPE.STATUS_MARKEDFORMIRROR_BUTISINCSVLISTALREADY))
                            End If

                        Case NameOf(ClsCSVFeature)
                            Dim cf As ClsCSVFeature = CType(CurrentCSVFeatureOrOperation, ClsCSVFeature)
                            If cf.IsMarkedForWriteIt AndAlso cf.IsMarkedForMirrorButExistsAlreadyInCSVList = True Then
                                IsError = True
                                Me.StatusFeatures.Add(New ClsStatusFeature(cf, ENUM_STATUS.STATUS_WARNING, ENUM_STATUS_TYPE.STATUS_MARKEDFORMIRROR_BUTISINCSVLISTALREADY))
                            End If
                    End Select
                Next

                ' True means no item met both conditions during this call. Entries added to
                ' StatusFeatures by earlier calls do not affect the result.
                If IsError = False Then
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                MessageBox.Show(ex.Message, METHODE_NAME, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Function

        ''' <summary>
        ''' Verifies that the CSV-Feature doesn't exists already in CSV-FeatureList. It is also checked that the Feature doesn't exists inside the CSV-Operation.
        ''' Example 5: 
        ''' added CSV-Line GROUP;V01;V01_1;PI;PROJ;V01;V01_1;
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks>There is one Difference to the Verification when READ_CSV_FUER_CMM from the File is executed.
        ''' if AllCSVFeaturesAndOperationsInExecutionOrder includes 2 times TELRILIN_POSSQUARE then also IsPresentInCSVMoreThanOnce gets only set to True for the last one of these TELRILIN_POSSQUARE. Because the first TELRILIN_POSSQUARE gets ignored as duplicate during READ_CSV_FUER_CMM.</remarks>
        Public Function Verify_ThatFeaturesInCSVFileExistsOnlyOnce(
                        Optional ByVal progress As IProgress(Of ClsStatusBarInfo) = Nothing,
                        Optional cancellationToken As System.Threading.CancellationToken = Nothing) As Boolean

            ' Starting at False means an exception or a cancellation returns False.
            Verify_ThatFeaturesInCSVFileExistsOnlyOnce = False

            Dim IsError As Boolean = False
            Dim METHODE_NAME As String = $"{ConstClassName} - {NameOf(Verify_ThatFeaturesInCSVFileExistsOnlyOnce)}"

            Try
                ' IPPDMSFeaturesInOrder keeps the first feature seen under each name, and any
                ' later feature whose name FindCSVFeatureByName finds there counts as a repeat.
                ' UsedCSVOperations records operation instances, so the same operation object
                ' appearing twice is caught separately from repeated member names.
                Dim IPPDMSFeaturesInOrder As New ICSVFeatures
                Dim UsedCSVOperations As New List(Of CSV_OPR)
                Dim pgb_Status As New ClsStatusBarInfo With {
                    .PGBMaximum = Me.AllCSVFeaturesAndOperationsInExecutionOrder.Count,
                    .HasAllDefined = True,
                    .Message = METHODE_NAME
                    }
                For Each CurrentCSVFeatureOrOperation As ICSVFeature In Me.AllCSVFeaturesAndOperationsInExecutionOrder
                    ' IndexOf gives the zero-based position, so Value runs from 0 to count-1 here,
                    ' unlike the 1-based counters in the other checks.
                    Dim Index As Integer = Me.AllCSVFeaturesAndOperationsInExecutionOrder.IndexOf(CurrentCSVFeatureOrOperation)
                    pgb_Status.ID_FeatOrPR = CurrentCSVFeatureOrOperation.ID
                    pgb_Status.Value = Index
                    progress?.Report(pgb_Status)
                    If cancellationToken.IsCancellationRequested Then Return False

                    Select Case CurrentCSVFeatureOrOperation.GetType.Name
                        Case NameOf(CSV_OPR)
                            Dim opr As CSV_OPR = CType(CurrentCSVFeatureOrOperation, CSV_OPR)

                            ' The double negative means this branch runs when the operation
                            ' instance has not been seen yet. A second occurrence of the same
                            ' instance goes to the Else branch at the bottom.
                            If Not UsedCSVOperations.IndexOf(opr) <> -1 Then
                                UsedCSVOperations.Add(opr)
                                ' Operations of the listed types skip the name check entirely, so
                                ' their member features are neither recorded nor compared. Only
                                ' operations of other types, such as TELRILIN_POS, have each
                                ' feature in FeatureInExecutionOrder compared by name.
                                Select Case opr.OperationType
                                    Case "SYM",
                                     "DIST",
                                     "PLN",
                                     "PITCH3",
                                     "PITCH4",
                                     "TELRILIN_DIST_PT_PLN",
                                     "TELRILIN_REF",
                                     "TELRILIN_PROFILE",
                                     "TELRILIN_DIST_PT_2PT",
                                     "TELRILIN_DIST_PT_3PT",
                                     "TELRILIN_POS_SQUARE",
                                     "FRM",
                                     "CUT",
                                     "PROJ"
                                    Case Else
                                        ' Members are compared against everything recorded so far,
                                        ' including standalone features and members of earlier
                                        ' operations. Example: an operation with points P1 and P2
                                        ' records both names, and a later standalone feature P1 is
                                        ' flagged in the ClsCSVFeature case.
                                        For Each MeasFeature As ClsCSVFeature In opr.FeatureInExecutionOrder
                                            'MeasFeature contains all Features of one Operation, 
                                            'we search for TELRILIN_POS and compare every Point of TELRILIN_POS with IPPDMSFeaturesInOrder, 
                                            'if already inside found it must be present more than once
                                            If FindCSVFeatureByName(MeasFeature.CSVFeatureName, IPPDMSFeaturesInOrder) Is Nothing Then
                                                'no we can add the first TELRILIN_POS
                                                IPPDMSFeaturesInOrder.Add(MeasFeature)
                                            Else
                                                'if we are adding the same POSITION/DISTANCE twice because its used in a LeftsideOperation and in a RightSideOperation
                                                If opr.IsLeftSideFeature = True And MeasFeature.IsRightSideFeature = True Then
                                                    ' A repeat where a left-side operation holds a
                                                    ' right-side feature gets an error entry but does
                                                    ' not set IsError or IsPresentInCSVMoreThanOnce. It
                                                    ' therefore does not change the return value.
                                                    Me.StatusFeatures.Add(New ClsStatusFeature(opr, MeasFeature, ENUM_STATUS.STATUS_ERROR, ENUM_STATUS_TYPE.STATUS_RIGHTSIDECSVFEATURE_USEDINSIDE_LEFTSIDEOPERATION))
                                                ElseIf opr.IsRightSideFeature = True And MeasFeature.IsLeftSideFeature = True Then
                                                    ' The mirrored case: a right-side operation holding
                                                    ' a left-side feature is reported the same way and
                                                    ' also leaves the return value alone.
                                                    Me.StatusFeatures.Add(New ClsStatusFeature(opr, MeasFeature, ENUM_STATUS.STATUS_ERROR, ENUM_STATUS_TYPE.STATUS_LEFTSIDECSVFEATURE_USEDINSIDE_RIGHTSIDEOPERATION))
                                                Else
                                                    ' Only a repeat with no left/right mismatch counts
                                                    ' toward the return value and marks the member as
                                                    ' present more than once.
                                                    IsError = True
                                                    MeasFeature.IsPresentInCSVMoreThanOnce = True
                                                    Me.StatusFeatures.Add(New ClsStatusFeature(MeasFeature, ENUM_STATUS.STATUS_ERROR, ENUM_STATUS_TYPE.STATUS_FEATURE_EXISTS_MORE_THAN_ONCE))
                                                End If
                                            End If
                                        Next
                                End Select
                            Else
                                ' A repeated operation instance is flagged on the operation, and
                                ' its members are not compared a second time.
                                IsError = True
                                opr.IsPresentInCSVMoreThanOnce = True
                                Me.StatusFeatures.Add(New ClsStatusFeature(opr.CSVFeature, ENUM_STATUS.STATUS_ERROR, ENUM_STATUS_TYPE.STATUS_FEATURE_EXISTS_MORE_THAN_ONCE))
                            End If
                        Case NameOf(ClsCSVFeature)
                            Dim cf As ClsCSVFeature = CType(CurrentCSVFeatureOrOperation, ClsCSVFeature)
                            ' Features whose IppDmsFeature type is named IPE_Group are skipped
                            ' completely, neither recorded nor flagged. A feature without an
                            ' IppDmsFeature still goes through the name check.
                            If cf.IppDmsFeature IsNot Nothing Then
                                Select Case cf.IppDmsFeature.Type.Name
                                    Case "IPE_Group"
                                        Continue For
                                End Select
                            End If

                            'search for TELRILIN_POS
                            If FindCSVFeatureByName(cf.CSVFeatureName, IPPDMSFeaturesInOrder) Is Nothing Then
                                ' The first feature under a name is kept and later ones are
                                ' flagged. Example: in the order V01, X1, V01, only the second V01
                                ' gets IsPresentInCSVMoreThanOnce, which matches the last-one
                                ' behaviour described in the remarks.
                                IPPDMSFeaturesInOrder.Add(cf)
                            Else
                                IsError = True
                                cf.IsPresentInCSVMoreThanOnce = True
                                Me.StatusFeatures.Add(New ClsStatusFeature(cf, ENUM_STATUS.STATUS_ERROR, ENUM_STATUS_TYPE.STATUS_FEATURE_EXISTS_MORE_THAN_ONCE))
                            End If
                    End Select
                Next

                If IsError = False Then
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                MessageBox.Show(ex.Message, METHODE_NAME, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Function

        ''' <summary>
        ''' The Examine() checks if for all Group-Features the existence of standard normteil is given in PROP_TELRILIN_STANDARDPART.
        ''' If there is no Standartpart existing for one of the Group Features the User will get a MessageBox and the Measproc will stopped.
        ''' </summary>
        ''' <param name="_ICSVFeatureToExamine"></param>
        ''' <returns>3rd Version: By choice 2 meas feature different measproc also is a command (KOM or FORM GROUP)</returns>
        Public Function Verify_ThatAllNormteileArePresentNew(ByVal _ICSVFeatureToExamine As ICSVFeatures, Optional ByVal IsShowMessageBox As Boolean = True, Optional ByVal progress As IProgress(Of ClsStatusBarInfo) = Nothing, Optional cancellationToken As System.Threading.CancellationToken = Nothing) As Boolean

            ' Used as the caption of the error dialog in the Catch block.
            Dim METHODE_NAME As String = $"{ConstClassName} - {NameOf(Verify_ThatAllNormteileArePresentNew)}"
            Verify_ThatAllNormteileArePresentNew = False

            Try
                Verify_ThatAllNormteileArePresentNew = True
                ' Clearing first means the missing-parameter list, and therefore the result,
                ' reflects only this call.
                Me.MissingParametersForStandartPart.Clear()
                ' The required parts are recomputed and replace the property on every call, before
                ' they are matched against VorhandeneNormteile.
                Me.BenoetigteNormteile = Me.Get_BenoetigteNormTeileNeu

                ' Required and available parts are matched by ID, and the first available part
                ' with the same ID ends the inner loop.
                For Each _BenoetigtesNormteil As Normteil In Me.BenoetigteNormteile
                    For Each _VorhandenesNormteil As Normteil In Me.VorhandeneNormteile
                        If _BenoetigtesNormteil.ID = _VorhandenesNormteil.ID Then
                            Dim FuerCSVFeature As String = _BenoetigtesNormteil.FuerCSVFeature
                            _BenoetigtesNormteil = CType(_VorhandenesNormteil.Clone(), Normteil)
                            _BenoetigtesNormteil.FuerCSVFeature = FuerCSVFeature ' das fuers CSV-Feature zuweisen 
                            Exit For
                        End If
                    Next
                Next

                ' Per-feature checks run only when at least one standard part is required.
                ' Otherwise the list cleared above stays empty and the method returns True.
                If Me.BenoetigteNormteile.Count > 0 Then
                    Verify_ThatAllNormteileArePresentNew = False

                    'überprufen, ob zu allen CSVFeaturen ein Normteil existiert
                    'wenn ja, überprüfen, ob alle nötigen Parameter im NT vorhanden sind

                    Dim pgb_Status As New ClsStatusBarInfo With {
                        .PGBMaximum = _ICSVFeatureToExamine.Count,
                        .HasAllDefined = True,
                        .Message = METHODE_NAME
                        }

                    ' Cancellation is checked before each item. Progress is reported only for
                    ' ClsCSVFeature items, so operations in the list advance nothing on the bar.
                    For Each _CSVFeature As ICSVFeature In _ICSVFeatureToExamine
                        If cancellationToken.IsCancellationRequested Then Return False
                        pgb_Status.ID_FeatOrPR = _CSVFeature.ID

                        Select Case _CSVFeature.GetType.Name
                            Case NameOf(ClsCSVFeature)

                                Dim CSVFeature As ClsCSVFeature = CType(_CSVFeature, ClsCSVFeature)
                                Dim Index As Integer = _ICSVFeatureToExamine.IndexOf(_CSVFeature)
                                pgb_Status.Value = Index
                                progress?.Report(pgb_Status)

                                Dim StandardPart As String = CSVFeature.GetTELRILIN_STANDARDPART
                                ' Nothing means the feature has no TELRILIN_STANDARDPART; an empty
                                ' value is handled separately below.
                                If StandardPart IsNot Nothing Then
                                    Dim ExtCirclePresent As Boolean = CSVFeature.IsMarkedForWriteIt
                                    ' Features without MST get no standard part check at all, even
                                    ' when TELRILIN_STANDARDPART is set.
                                    If CSVFeature.MST Is Nothing Then
                                        'do nothing, because when TELRILIN_STANDARDPART is defined manually and not by Parameter
                                    Else
                                        ' An empty standard part value is accepted as a message
                                        ' when the feature is measurable from its MST parameters,
                                        ' and is otherwise an error that also sets
                                        ' IsNormteilMissing.
                                        If String.IsNullOrEmpty(StandardPart) Then
                                            If CSVFeature.IsMeasureableFromMSTParameters Then
                                                Me.StatusFeatures.Add(New ClsStatusFeature(CSVFeature, ENUM_STATUS.STATUS_MESSAGE, ENUM_STATUS_TYPE.STATUS_STANDARTPART_DEFINED_BY_MST_PARAMETER, "Standartpart defined by MST parameters"))
                                            Else
                                                Me.StatusFeatures.Add(New ClsStatusFeature(CSVFeature, ENUM_STATUS.STATUS_ERROR, ENUM_STATUS_TYPE.STATUS_STANDARTPART_MISSING, "Standartpart is missing"))
                                                CSVFeature.IsNormteilMissing = True
                                            End If
                                        End If

                                        ' With no available parts, every feature that has MST and
                                        ' a standard part value gets a missing error.
                                        ' IsFeatureAlreadyInList prevents a second entry when the
                                        ' empty-value branch above has already added one.
                                        If Me.VorhandeneNormteile.Count = 0 Then
                                            If Not Me.StatusFeatures.IsFeatureAlreadyInList(CSVFeature, ENUM_STATUS.STATUS_ERROR, ENUM_STATUS_TYPE.STATUS_STANDARTPART_MISSING) Then
                                                Me.StatusFeatures.Add(New ClsStatusFeature(CSVFeature, ENUM_STATUS.STATUS_ERROR, ENUM_STATUS_TYPE.STATUS_STANDARTPART_MISSING, "Standartpart is missing"))
                                            End If
                                        End If

                                        ' The feature's standard part ID is looked up linearly
                                        ' among the available parts. On a match, the part is
                                        ' attached to the feature and the parameter checks run,
                                        ' and Exit For stops after the first match. A non-empty ID
                                        ' that matches no available part adds no status entry
                                        ' here.
                                        For Each NormTeil As Normteil In Me.VorhandeneNormteile
                                            If NormTeil.ID = StandardPart Then
                                                CSVFeature.IsNormteilMissing = False
                                                CSVFeature.Normteil = NormTeil
                                                ' Only arrMsg(0) is filled. It collects the dialog
                                                ' text that is shown when parameters are missing.
                                                Dim arrMsg(3) As String
                                                Dim bShowMissingParameters As Boolean = False
                                                Select Case Me.CSVSettings.SelectedLanguage
                                                    Case ENUM_LANGUAGE.LANG_DE
                                                    Case ENUM_LANGUAGE.LANG_EN
                                                End Select

                                                ' The message opens with localized fragments naming
                                                ' the feature and the part ID. The cases below then
                                                ' append one indented line per missing parameter,
                                                ' and the closing request is added after them.
                                                arrMsg(0) = String.Concat(Me.Localize.Message.MsgParameterMissingfor, " ")
                                                arrMsg(0) = String.Concat(arrMsg(0), CSVFeature.CSVFeatureName, " ")
                                                arrMsg(0) = String.Concat(arrMsg(0), Me.Localize.Message.MsgToMeasureStandardpart, " ", CSVFeature.Normteil.ID, ".", vbNewLine, vbNewLine)
                                                arrMsg(0) = String.Concat(arrMsg(0), Me.Localize.Message.MsgTheseParametersAreMissing, ":", vbNewLine, vbNewLine)

                                                ' Only KUGEL and GEWINDE parts have parameter
                                                ' checks. For any other part type
                                                ' bShowMissingParameters stays False, and the
                                                ' feature is accepted once its ID matches.
                                                Select Case CSVFeature.Normteil.Typ
                                                    Case NORMTEILTYP.KUGEL
                                                        ' For a sphere part, VAR1 is reported missing only
                                                        ' when the feature's Var1 is empty and the part's
                                                        ' Kugel.D is 0.0. Example: Var1 "" with D 0.0 lists
                                                        ' VAR1, while Var1 "" with D 12.0 lists nothing.
                                                        If CSVFeature.Var1 = String.Empty Then
                                                            If CSVFeature.Normteil.Kugel.D = 0.0 Then
                                                                'wenn bei Normteil-Spekularkugel und Kodierung-Einstellung M nichts eingegeben wurde und Parameter VAR1 nicht existiert
                                                                bShowMissingParameters = True
                                                                arrMsg(0) = String.Concat(arrMsg(0), "      VAR1", vbNewLine)
                                                                CSVFeature.Normteil.MissingParameter.Add("VAR1")
                                                            End If
                                                            'wenn Parameter VAR1 == string.Empty, dann ist es eine Kugel. Es muss nicht überprüft werden, ob Parameter VAR1 vorhanden ist
                                                        End If

                                                    Case NORMTEILTYP.GEWINDE
                                                        ' For a thread point, Var1 is cleared first and then
                                                        ' taken from TELRILIN_DIAMETER, so an earlier Var1 value
                                                        ' is dropped and stays empty when the diameter is
                                                        ' missing. A circle must bring VAR1 itself; other
                                                        ' feature types get no Var1 check.
                                                        If CSVFeature.CSVFeatureType = "PT" Then
                                                            'dem Normteilparameter Var1 wird der Wert aus TELRILIN_DIAMETER zugewiesen
                                                            CSVFeature.Var1 = String.Empty
                                                            ' Nothing from GetTELRILIN_DIAMETER means the
                                                            ' parameter is absent. When it is present, its value
                                                            ' becomes Var1.
                                                            If CSVFeature.GetTELRILIN_DIAMETER Is Nothing Then
                                                                bShowMissingParameters = True
                                                                arrMsg(0) = String.Concat(arrMsg(0), "      TELRILIN_DIAMETER", vbNewLine)
                                                                CSVFeature.Normteil.MissingParameter.Add("TELRILIN_DIAMETER")
                                                            Else
                                                                CSVFeature.Var1 = CSVFeature.GetTELRILIN_DIAMETER
                                                            End If

                                                        ElseIf CSVFeature.CSVFeatureType = "CIR" Then
                                                            If CSVFeature.Var1 = String.Empty Then
                                                                bShowMissingParameters = True
                                                                arrMsg(0) = String.Concat(arrMsg(0), "      VAR1", vbNewLine)
                                                                CSVFeature.Normteil.MissingParameter.Add("VAR1")
                                                            End If
                                                        End If

                                                        ' Every thread feature needs TELRILIN_DIST_PLANE_PT and
                                                        ' TELRILIN_OFFSET_PROBING, independent of the Var1 checks
                                                        ' above.
                                                        If CSVFeature.GetTELRILIN_DIST_PLANE_PT Is Nothing Then
                                                            ' Each missing parameter is added both to the dialog
                                                            ' text and to the part's MissingParameter list, so
                                                            ' the two stay in step.
                                                            bShowMissingParameters = True
                                                            arrMsg(0) = String.Concat(arrMsg(0), "      TELRILIN_DIST_PLANE_PT", vbNewLine)
                                                            CSVFeature.Normteil.MissingParameter.Add("TELRILIN_DIST_PLANE_PT")
                                                        End If

                                                        If CSVFeature.GetTELRILIN_OFFSET_PROBING Is Nothing Then
                                                            bShowMissingParameters = True
                                                            arrMsg(0) = String.Concat(arrMsg(0), "      TELRILIN_OFFSET_PROBING", vbNewLine)
                                                            CSVFeature.Normteil.MissingParameter.Add("TELRILIN_OFFSET_PROBING")
                                                        End If
                                                End Select

                                                ' The closing request is appended whether or not any
                                                ' parameter was listed. It only matters when the
                                                ' dialog is shown.
                                                arrMsg(0) = String.Concat(arrMsg(0), vbNewLine, Me.Localize.Message.MsgPleaseAddParameterOrSelectAnotherStandardpart)

                                                ' A feature with missing parameters gets one
                                                ' deduplicated status entry and joins
                                                ' MissingParametersForStandartPart. With
                                                ' IsShowMessageBox set, the first such feature shows
                                                ' the dialog and ends the method with False, so
                                                ' later features are not examined. Without it, all
                                                ' features are processed and the final count decides
                                                ' the result.
                                                If bShowMissingParameters Then
                                                    If Not Me.StatusFeatures.IsFeatureAlreadyInList(CSVFeature, ENUM_STATUS.STATUS_ERROR, ENUM_STATUS_TYPE.STATUS_STANDARTPART_MISSES_PARAMETER) Then
                                                        Me.StatusFeatures.Add(New ClsStatusFeature(CSVFeature, ENUM_STATUS.STATUS_ERROR, ENUM_STATUS_TYPE.STATUS_STANDARTPART_MISSES_PARAMETER))
                                                    End If

                                                    'fill with parameters that are missing for Standardpart
                                                    Me.MissingParametersForStandartPart.Add(CSVFeature)

                                                    If IsShowMessageBox Then
                                                        MessageBox.Show(arrMsg(0), $"TELRILIN_STANDARDPART {CSVFeature.Normteil.ID}", MessageBoxButton.OK, MessageBoxImage.Error)
                                                        Return False
                                                    End If
                                                End If
                                                If Me.MissingParametersForStandartPart.Count = 0 Then
                                                    Verify_ThatAllNormteileArePresentNew = True
                                                End If
                                                Exit For
                                            End If
                                        Next
                                    End If
                                End If
                        End Select
                    Next
                End If

                ' The result depends only on the missing-parameter list. Missing or empty standard
                ' part errors recorded above do not make it False on their own.
                If Me.MissingParametersForStandartPart.Count = 0 Then
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                ' After an exception the function returns False and the message is shown as a
                ' warning.
                Verify_ThatAllNormteileArePresentNew = False
                MessageBox.Show(ex.Message, METHODE_NAME, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Function


        ''' <summary>
        ''' Records every operation marked for writing whose Name matches the shared
        ''' s_RegexPatternVW pattern. Each match goes to StatusFeatures as an unsupported dimension
        ''' axis and to DimensionCommandsWithUnsupportedERules. Plain features are never examined.
        ''' </summary>
        Public Function Verify_ThatAllDimensionOperationsHaveSupportedERule(
                  Optional ByVal progress As IProgress(Of ClsStatusBarInfo) = Nothing,
                  Optional cancellationToken As System.Threading.CancellationToken = Nothing) As Boolean

            ' Starting at True means the result stays True unless a match is found. Cancellation
            ' still returns False.
            Verify_ThatAllDimensionOperationsHaveSupportedERule = True

            Dim METHODE_NAME As String = $"{ConstClassName} - {NameOf(Verify_ThatAllDimensionOperationsHaveSupportedERule)}"

            Try
                ' Clearing first means the list holds only the operations found in this call,
                ' while StatusFeatures keeps adding entries.
                Me.DimensionCommandsWithUnsupportedERules.Clear()

                Dim pgb_Status As New ClsStatusBarInfo With {
                    .IsIndeterminate = False,
                    .PGBMaximum = Me.AllCSVFeaturesAndOperationsInExecutionOrder.Count,
                    .Text = Me.Localize.Activity.VerifyThatDISTStatementsAreComplete,
                    .HasAllDefined = True,
                    .ValueMode = ENUM_MODE_PROGRESSBAR.CALCULATE_BY_VALUE
                    }
                Dim i_Count As Integer = 0
                For Each CurrentCSVFeatureOrOperation As ICSVFeature In Me.AllCSVFeaturesAndOperationsInExecutionOrder
                    i_Count += 1
                    ' Value counts from 1 up to PGBMaximum, the number of items in execution
                    ' order.
                    pgb_Status.Value = i_Count
                    pgb_Status.ID_FeatOrPR = CurrentCSVFeatureOrOperation.ID
                    progress?.Report(pgb_Status)
                    If cancellationToken.IsCancellationRequested Then Return False

                    Select Case CurrentCSVFeatureOrOperation.GetType.Name
                        Case NameOf(CSV_OPR)
                            Dim opr As CSV_OPR = CType(CurrentCSVFeatureOrOperation, CSV_OPR)
                            ' AndAlso skips the regex test for operations that are not marked for
                            ' writing.
                            If opr.IsMarkedForWriteIt AndAlso s_RegexPatternVW.IsMatch(opr.Name) Then
                                Me.StatusFeatures.Add(New ClsStatusFeature(opr.CSVFeature, ENUM_STATUS.STATUS_ERROR, ENUM_STATUS_TYPE.STATUS_UNSUPPORTED_DIMENSIONAXIS))
                                Me.DimensionCommandsWithUnsupportedERules.Add(opr)
                                Verify_ThatAllDimensionOperationsHaveSupportedERule = False
                            End If
                    End Select
                Next

                Return Verify_ThatAllDimensionOperationsHaveSupportedERule
            Catch ex As Exception
                ' After an exception the function returns False.
                Verify_ThatAllDimensionOperationsHaveSupportedERule = False
                MessageBox.Show(ex.Message, METHODE_NAME, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Function

#End Region ' Verify features helpers

#Region "Pitch helpers"

        ''' <summary>
        ''' Looks up the distance commands of an operation by name in the part program's Commands.
        ''' It stores a ClsUID for each command found in a fresh UidCollection and marks the
        ''' matching tolerance as present. Returns True when at least one of the four lookups
        ''' succeeded, and False when the operation has no CSVFeature or tolerance group.
        ''' </summary>
        Public Shared Function Verify_IfCorrectDistanceCommandsExistsInPP(ByVal i_cmds As Commands, ByRef curOPR As CSV_OPR) As Boolean

            Dim METHODE_NAME As String = $"{ConstClassName} - {NameOf(Verify_IfCorrectDistanceCommandsExistsInPP)}"
            Verify_IfCorrectDistanceCommandsExistsInPP = False

            Try
                If curOPR.CSVFeature Is Nothing = False AndAlso curOPR.CSVFeature.TG Is Nothing = False Then
                    Dim IsDistanceCommandXExisting As Boolean = False
                    Dim IsDistanceCommandYExisting As Boolean = False
                    Dim IsDistanceCommandZExisting As Boolean = False
                    Dim IsDistanceCommandDExisting As Boolean = False
                    ' The collection is replaced before the name checks, so even the early return
                    ' below leaves the operation with an empty UidCollection.
                    curOPR.UidCollection = New ClsUIDs
                    If curOPR.Name.Length = 6 Then
                        'if only TELRILIN_POS() is written without axis e.G.: TELRILIN_POS(V01) then return
                        Return False
                    End If
                    Dim xyzName As String = String.Empty
                    ' The twelfth character (index 11) decides the naming. If it is X, Y, Z or L,
                    ' the name already carries the axis and all four lookups use it unchanged.
                    ' Otherwise X, Y, Z and D are appended. Example: a 7-character name P1_DIST
                    ' has no twelfth character, so the lookups are P1_DISTX, P1_DISTY, P1_DISTZ
                    ' and P1_DISTD.
                    If curOPR.Name.Length >= 12 Then
                        xyzName = curOPR.Name.Substring(11, 1)
                    End If
                    Dim nameCommandX As String
                    Dim nameCommandY As String
                    Dim nameCommandZ As String
                    Dim nameCommandD As String
                    If xyzName = "X" OrElse xyzName = "Y" OrElse xyzName = "Z" OrElse xyzName = "L" Then
                        nameCommandX = curOPR.Name
                        nameCommandY = curOPR.Name
                        nameCommandZ = curOPR.Name
                        nameCommandD = curOPR.Name
                    Else
                        nameCommandX = curOPR.Name + "X"
                        nameCommandY = curOPR.Name + "Y"
                        nameCommandZ = curOPR.Name + "Z"
                        nameCommandD = curOPR.Name + "D"
                    End If
                    ' Only tolerances with OutputFlag set are matched. Type code 10 maps to the X
                    ' name, 11 to Y, 12 to Z and 4 to D, and every other code is ignored.
                    For Each curTol As CSV_TOL In curOPR.CSVFeature.TG.TolItems()
                        Dim cmd As Command = Nothing
                        If curTol.OutputFlag = True Then
                            Select Case curTol.Type
                                Case "10"
                                    ' A Nothing result leaves the tolerance unmarked and the axis
                                    ' flag False. Each found command adds one UID, so two
                                    ' tolerances resolving to the same name add that command
                                    ' twice.
                                    cmd = i_cmds.Item(nameCommandX)
                                    If cmd Is Nothing = False Then
                                        curOPR.UidCollection.Add(New ClsUID(cmd))
                                        curTol.IsPresentInPP = True
                                        IsDistanceCommandXExisting = True
                                    End If
                                Case "11"
                                    cmd = i_cmds.Item(nameCommandY)
                                    If cmd Is Nothing = False Then
                                        curOPR.UidCollection.Add(New ClsUID(cmd))
                                        curTol.IsPresentInPP = True
                                        IsDistanceCommandYExisting = True
                                    End If
                                Case "12"
                                    cmd = i_cmds.Item(nameCommandZ)
                                    If cmd Is Nothing = False Then
                                        curOPR.UidCollection.Add(New ClsUID(cmd))
                                        curTol.IsPresentInPP = True
                                        IsDistanceCommandZExisting = True
                                    End If
                                Case "4"
                                    cmd = i_cmds.Item(nameCommandD)
                                    If cmd Is Nothing = False Then
                                        curOPR.UidCollection.Add(New ClsUID(cmd))
                                        curTol.IsPresentInPP = True
                                        IsDistanceCommandDExisting = True
                                    End If
                            End Select
                        End If
                    Next

                    ' One found command is enough for True. A partial set, for example only X
                    ' present, still passes.
                    If IsDistanceCommandXExisting = True OrElse IsDistanceCommandYExisting = True OrElse IsDistanceCommandZExisting = True OrElse IsDistanceCommandDExisting = True Then
                        Verify_IfCorrectDistanceCommandsExistsInPP = True
                    End If
                End If
            Catch ex As Exception
                ' An exception shows a warning and keeps the result False, because True is only
                ' assigned after the loop completes.
                MessageBox.Show(ex.Message, METHODE_NAME, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Function

#End Region ' Pitch helpers

#Region "Plane helpers"

        ''' <summary>
        ''' Check if
        ''' </summary>
        ''' <param name="Plane">
        ''' is plane
        ''' </param>
        ''' <param name="FeaturesInExecutionOrder">
        ''' lies in one plane
        ''' </param>
        ''' <param name="SW">
        ''' </param>
        ''' <remarks></remarks>
        Public Shared Function Verify_ThatAllPointsLayInSectionCutPlane(ByVal Plane As ClsCSVFeature, ByVal FeaturesInExecutionOrder As CollectionOfCSVFeature, ByVal SW As StreamWriter) As Boolean

            ' Builds a plane from the plane feature's XYZ point and IJK normal, then compares each
            ' feature's point distance to it with a 0.005 tolerance in coordinate units. Points
            ' within the tolerance are logged to SW, and points outside it are only traced and
            ' make the result False.
            Verify_ThatAllPointsLayInSectionCutPlane = False
            Const tolerance As Double = 0.005

            Try
                Dim po_1 As New Global.Common.Math.SOLLETIX.Point(ToDouble(Plane.X), ToDouble(Plane.Y), ToDouble(Plane.Z))
                Dim ve_i As New Vektor3(ToDouble(Plane.I), ToDouble(Plane.J), ToDouble(Plane.K))
                Dim pl_Section As New Global.Common.Math.SOLLETIX.Plane(po_1, ve_i, "")
                ' The result is True once the plane is built, and a point outside the tolerance
                ' makes it False; an exception leaves the result False.
                Verify_ThatAllPointsLayInSectionCutPlane = True

                ' The loop does not stop at the first point outside the plane. Remaining points
                ' are still checked, and those within the tolerance are still logged.
                For Each CSVF As ClsCSVFeature In FeaturesInExecutionOrder
                    Dim po_2 As New Global.Common.Math.SOLLETIX.Point(ToDouble(CSVF.X), ToDouble(CSVF.Y), ToDouble(CSVF.Z))
                    Dim dDistance As Double = Point3.DistancePointPlane(po_2, pl_Section)

                    If dDistance > tolerance Then
                        Trace.WriteLine("Point doesn't lay in SectionCutPlane")
                        Verify_ThatAllPointsLayInSectionCutPlane = False
                    Else
                        ' Each log line is the feature name padded to 24, a comma, the plane ID
                        ' padded to 16, a comma, and the distance with five decimals right-aligned
                        ' in 10 characters. Example: 0.0012 becomes "   0.00120".
                        Dim sDist As String = dDistance.ToString("F5")
                        sDist = sDist.PadLeft(10, " "c)
                        Dim sData As String = CSVF.CSVFeatureName.PadRight(24) & "," & Plane.ID.PadRight(16) & "," & sDist
                        ' Passing Nothing for SW runs the check without logging.
                        If SW IsNot Nothing Then
                            SW.WriteLine(sData)
                            ' Flushing after each line keeps every written line in the stream even
                            ' if a later point throws.
                            SW.Flush()
                        End If
                    End If
                Next

            Catch ex As Exception
                ' Any exception, for example while building the plane or converting coordinates,
                ' returns False after showing the message.
                Verify_ThatAllPointsLayInSectionCutPlane = False
                MessageBox.Show(ex.Message, "ClsCSVFeatures - Verify_ThatAllPointsLayInSectionCutPlane", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Function

#End Region ' Plane helpers

#End Region ' Checks

    End Class

End Namespace
