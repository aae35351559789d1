Imports System.Collections.ObjectModel
Imports System.Threading
Imports System.Windows
Imports Common.BasisKlassen
Imports Common.CommonEnumerations
Imports Common.Localization
Imports Common.Math
Imports Common.SerializableCommentClasses

Namespace ProcessINSFile

  Partial Public Class ClsCSVFeatures
    Inherits ObservableCollection(Of ClsCSVFeature)


#Region "Constants"
#End Region

#Region "Fields"


#End Region

#Region " Q U A R Y : Verify Methods"
    ''' <summary>
    ''' Returns True only when no step failed and no feature already exists in the program.
    ''' </summary>
    Public Function Verify_All(ByVal i_cmds As PCDLRN.Commands, ByVal _Operation As ENUM_OPERATION, Optional progress As IProgress(Of ClsStatusBarInfo) = Nothing, Optional cancellationToken As CancellationToken = Nothing) As Boolean

      Dim Answer As Boolean = False
      Dim strLogMessage As String = $"{ConstClassName} - {NameOf(Verify_All)}"
      Dim lstFeaturesToBeWritten As List(Of ICSVFeature)
      Dim lstOfAllFeaturesAndOPR As ICSVFeatures
      Try
        ' StatusFeatures is cleared here and filled by all later steps, so it holds only this
        ' run's findings.
        StatusFeatures.Clear()
        ' S T A R T   U P 
        Trace.WriteLine(strLogMessage)

        ' C O L L E C T   A L L   F E A T U R E S  T H A T   S H O U L D  B E   W R I T T E N 
        lstFeaturesToBeWritten = New List(Of ICSVFeature)
        lstOfAllFeaturesAndOPR = New ICSVFeatures
        For Each element As ICSVFeature In AllCSVFeaturesAndOperationsInExecutionOrder
          If element.IsMarkedForWriteIt Then
            lstFeaturesToBeWritten.Add(element)
          End If

          ' ONLY_OVERWRITE_ROLENAMES examines only elements marked for writing; every other
          ' operation examines all elements.
          Select Case _Operation
            Case ENUM_OPERATION.ONLY_CREATE_POINTLIST, ENUM_OPERATION.ONLY_CREATE_PP,
                 ENUM_OPERATION.ONLY_OVERWRITE_MST
              lstOfAllFeaturesAndOPR.Add(element)

            Case ENUM_OPERATION.ONLY_OVERWRITE_ROLENAMES
              If element.IsMarkedForWriteIt Then
                lstOfAllFeaturesAndOPR.Add(element)
              End If
            Case Else
              lstOfAllFeaturesAndOPR.Add(element)
          End Select
        Next

        Dim progressData As New ClsStatusBarInfo
        Trace.WriteLine($"{strLogMessage} - Step 1")
        ' V E R I F Y   C R E A T I O N   C L A U S E    O F   A L L  C S V  F E A T U R E  C O N C E R N I N G  H A S   S U P P O R T E D   T Y P E 
        progressData.IsIndeterminate = False
        progressData.PGBMaximum = lstOfAllFeaturesAndOPR.Count
        progressData.Text = "Analyzing supported Features and Operations ... "
        progressData.Visibility = Visibility.Visible
        progressData.HasAllDefined = True
        Dim iCount As Integer = 0
        ' This loop changes IsMarkedForWriteIt as it goes. A feature in an operation's execution
        ' order is marked when no command of that name exists in i_cmds. The check at the feature
        ' branch below sees that mark only if the feature comes after its operation in the list.
        For Each element As Object In lstOfAllFeaturesAndOPR
          cancellationToken.ThrowIfCancellationRequested()
          iCount += 1
          progressData.Value = iCount
          progress?.Report(progressData)
          ' I S   F E A T U R E   S U P P O R T E D ?
          Dim _opr As CSV_OPR = TryCast(element, CSV_OPR)
          If _opr IsNot Nothing Then
            If Not _opr.IsFeatureSupported Then
              StatusFeatures.Add(New ClsStatusFeature(_opr.CSVFeature, ENUM_STATUS.STATUS_WARNING, ENUM_STATUS_TYPE.STATUS_TYPENOTYETSUPPORTED, _opr.OperationType, ""))
            End If
          End If

          If _opr IsNot Nothing Then
            ' F O R   A L L   O P E R A T I O N S ! ! !
            If _opr.IsMarkedForWriteIt Then

              ' Check if the feature in Execution Order have to be reeingetragen again!

              For Each _featureInExecutionOrder As ClsCSVFeature In _opr.FeatureInExecutionOrder
                If i_cmds.Item(_featureInExecutionOrder.CSVFeatureName) Is Nothing Then
                  _featureInExecutionOrder.IsMarkedForWriteIt = True
                End If
              Next
            End If
          End If

          Dim _feature As ClsCSVFeature = TryCast(element, ClsCSVFeature)
          If _feature IsNot Nothing Then
            If _feature.IsMarkedForWriteIt AndAlso Not _feature.IsFeatureSupported Then
              StatusFeatures.Add(New ClsStatusFeature(_feature, ENUM_STATUS.STATUS_WARNING, ENUM_STATUS_TYPE.STATUS_TYPENOTYETSUPPORTED, _feature.CSVFeatureType, ""))
            End If
          End If
        Next

        Trace.WriteLine($"{strLogMessage} - Step 2")
        ' V E R I F Y   T H A T  A L L E  F E A T U R E S   I N   C S V   F I L E  E X I S T S O N C E   O N L Y
        cancellationToken.ThrowIfCancellationRequested()
        ' bStop only collects failures, so every step still runs and all problems reach
        ' StatusFeatures in one pass.
        Dim bStop As Boolean = False
        Select Case _Operation
          ' Duplicate names are checked only when creating a point list.
          Case ENUM_OPERATION.ONLY_CREATE_POINTLIST
            If Not Verify_ThatFeaturesInCSVFileExistsOnlyOnce(progress, cancellationToken) Then
              bStop = True
            End If
        End Select

        Trace.WriteLine($"{strLogMessage} - Step 3")
        cancellationToken.ThrowIfCancellationRequested()
        If Not Verify_ThatAllNormteileArePresentNew(lstOfAllFeaturesAndOPR, False, progress, cancellationToken) Then
          bStop = True
        End If

        Trace.WriteLine($"{strLogMessage} - Step 4")
        cancellationToken.ThrowIfCancellationRequested()
        If Not Verify_ThatFeaturesThatWereMarkedToMirrorDidntExists(progress, cancellationToken) Then
          bStop = True
        End If

        ' V E R I F Y   T H A T  A L L  F E A T U R E S   I N   O P R    A R E   D E F I N E D   C O M P L E T E L Y
        Trace.WriteLine($"{strLogMessage} - Step 5")
        cancellationToken.ThrowIfCancellationRequested()
        If Not Verify_ThatAllOPRAreDefinedCompletely(i_cmds, _Operation, lstOfAllFeaturesAndOPR, progress, cancellationToken) Then
          bStop = True
        End If

        Trace.WriteLine($"{strLogMessage} - Step 6")
        cancellationToken.ThrowIfCancellationRequested()
        If Not Verify_ThatAllDimensionOperationsHaveSupportedERule(progress, cancellationToken) Then
          bStop = True
        End If

        Trace.WriteLine($"{strLogMessage} - Step 7")
        cancellationToken.ThrowIfCancellationRequested()
        ' Entries added to FeaturesThatExistsAlreadyInPP by step 5 make the whole check fail, even
        ' when every earlier step passed.
        If FeaturesThatExistsAlreadyInPP.Count > 0 Then
          bStop = True
        End If

        If Not bStop Then
          Answer = True
        End If
        Trace.WriteLine($"{strLogMessage} - All Done")
      Catch ex As OperationCanceledException
        Trace.WriteLine($"{strLogMessage} - cancelled by user")
        Throw

      Catch ex As Exception
        MessageBox.Show(ex.Message, strLogMessage, MessageBoxButton.OK, MessageBoxImage.Warning)
      End Try
      Return Answer
    End Function

    ''' <summary>
    ''' Checks every operation's feature names against the features of this collection only, not
    ''' against operations.
    ''' </summary>
    Public Overloads Function Verify_ThatAllOPRAreDefinedCompletely(Optional progress As IProgress(Of ClsStatusBarInfo) = Nothing, Optional cancellationToken As CancellationToken = Nothing) As Boolean

      Dim Answer As Boolean = False
      Dim strLogMessage As String = $"{ConstClassName} - {NameOf(Verify_ThatAllOPRAreDefinedCompletely)}"
      Dim element As ICSVFeature = Nothing
      Try
        IncompleteOPRCommands.Clear()
        MissingReferenceFeaturesInOPRCommands.Clear()
        Dim iCount As Integer = 0
        Dim _ClsStatusBarInfo As New ClsStatusBarInfo With {
          .HasAllDefined = True,
          .PGBMaximum = AllCSVFeaturesAndOperationsInExecutionOrder.Count,
          .IsIndeterminate = False,
          .Text = Localize.Activity.Activity_VerifyThatAllOperationsAreDefinedCompletely
        }
        If progress IsNot Nothing Then progress.Report(_ClsStatusBarInfo)


        Dim lstOfAllFeatures As List(Of ClsCSVFeature) = Me.ToList()

        _ClsStatusBarInfo.PGBMaximum = AllCSVFeaturesAndOperationsInExecutionOrder.Count

        For Each element In AllCSVFeaturesAndOperationsInExecutionOrder
          iCount += 1
          _ClsStatusBarInfo.Value = iCount
          If progress IsNot Nothing Then progress.Report(_ClsStatusBarInfo)
          '
          ' W A S   A B B R U C H   B U T T O N   P R E S S E D  ?
          '
          If cancellationToken.IsCancellationRequested Then
            Answer = False
            Exit Try
          End If
          ' I S   I T   A N   O P R   ?
          '
          Dim element_OPR As CSV_OPR = TryCast(element, CSV_OPR)
          If element_OPR IsNot Nothing Then
            ' F E H L T   E I N E   A N G A B E ?
            Dim bMissingReferenceFeature As Boolean = False
            For Each elementFeatureName As String In element_OPR.Features
              Dim element_ClsCSVFeature As ClsCSVFeature = FindCSVFeatureByName(elementFeatureName, lstOfAllFeatures)
              If element_ClsCSVFeature Is Nothing Then ' F E H L T   E I N E   A N G A B E ?
                ' Missing names are appended to whatever IDs already hold, joined by ", ", e.g.
                ' "P1, P2".
                If element_OPR.MissingReferenceFeatures.IDs = "" Then
                  element_OPR.MissingReferenceFeatures.IDs = elementFeatureName
                Else
                  element_OPR.MissingReferenceFeatures.IDs &= ", " & elementFeatureName
                End If
                bMissingReferenceFeature = True

              End If
            Next
            ' The section cut plane check runs for every operation that has a cut plane, whether
            ' references are missing or not.
            If element_OPR.CSVFeature IsNot Nothing AndAlso element_OPR.CSVFeature.SectionCutPlane IsNot Nothing Then
              Verify_ThatAllPointsLayInSectionCutPlane(element_OPR.CSVFeature.SectionCutPlane, element_OPR.FeatureInExecutionOrder, StreamWriter_DistancesToSectionCutPlanes)
            End If
            '
            ' F E H L T   E I N E   A N G A B E ?
            '
            If bMissingReferenceFeature Then
              IncompleteOPRCommands.Add(element_OPR)
              MissingReferenceFeaturesInOPRCommands.Add(element_OPR)
              bMissingReferenceFeature = False
              ' A placeholder feature named after the operation is created so the status entry has
              ' a feature to show.
              If element_OPR.CSVFeature Is Nothing Then
                element_OPR.CSVFeature = New ClsCSVFeature(Me) With {
                  .CSVFeatureName = element_OPR.Name
                }
              End If
              StatusFeatures.Add(New ClsStatusFeature(element_OPR.CSVFeature, ENUM_STATUS.STATUS_ERROR, ENUM_STATUS_TYPE.STATUS_REFERENCEFEATURE_MISSING, element_OPR.MissingReferenceFeatures.IDs, ""))
            End If
          End If
        Next
        Trace.WriteLine($"{strLogMessage} : {_ClsStatusBarInfo.Message}")
        ' True is returned whenever the loop completes. Missing references show up only in the
        ' lists and in StatusFeatures.
        Answer = True
      Catch ex As Exception
        Dim strError As String = ex.Message

        If element IsNot Nothing Then
          strError = $"{strError}{Environment.NewLine}{Environment.NewLine}{element.ID} (1)"
        End If
        MessageBox.Show(strError, strLogMessage, MessageBoxButton.OK, MessageBoxImage.Warning)
      End Try
      Return Answer
    End Function


    Public Overloads Function Verify_ThatAllOPRAreDefinedCompletely(ByVal cmds As PCDLRN.Commands, ByVal _Operation As ENUM_OPERATION, ByVal _ICSVFeatureToExamine As ICSVFeatures, Optional progress As IProgress(Of ClsStatusBarInfo) = Nothing, Optional cancellationToken As CancellationToken = Nothing) As Boolean

      Dim Answer As Boolean = False
      Dim strLogMessage As String = $"{ConstClassName} - {NameOf(Verify_ThatAllOPRAreDefinedCompletely)}"
      Dim element As ICSVFeature = Nothing
      Try
        ' For this operation and this CSVSettings.Firma value the check is skipped and passes.
        If _Operation = ENUM_OPERATION.ONLY_OVERWRITE_ROLENAMES AndAlso CSVSettings.Firma = ENUM_COMPANIES.OPEL Then
          Answer = True
          Exit Try
        End If

        Dim _AllNormteilsAreOK As Boolean = True
        IncompleteOPRCommands.Clear()
        MissingReferenceFeaturesInOPRCommands.Clear()
        ' N U R   I N   > ClsCSVFeature < ,   1) C U T P L A N E ,  2)  P O I N T   O N   C U T P L A N E  W R I T T E N 
        Dim lstOfAllWrittenFeatureNames As New HashSet(Of ClsCSVFeature)
        Dim _ClsStatusBarInfo As New ClsStatusBarInfo With {
          .IsIndeterminate = False,
          .PGBMaximum = _ICSVFeatureToExamine.Count,
          .HasAllDefined = True,
          .Text = Localize.Activity.Activity_VerifyThatAllOperationsAreDefinedCompletely
        }


        Dim iCount As Integer = 0

        For Each element In _ICSVFeatureToExamine
          iCount += 1

          '
          ' W A S   A B B R U C H   B U T T O N   P R E S S E D  ?
          '
          If cancellationToken.IsCancellationRequested Then
            Answer = False
            Exit Try
          End If
          '
          ' I S   I T   A N   O P R   ?
          '

          _ClsStatusBarInfo.ID_FeatOrPR = element.ID
          _ClsStatusBarInfo.Value = iCount
          If progress IsNot Nothing Then progress.Report(_ClsStatusBarInfo)

          Dim element_OPR As CSV_OPR = TryCast(element, CSV_OPR)

          If element_OPR IsNot Nothing Then
            ' IDs are reset per operation so only references missing in this run are listed.
            element_OPR.MissingReferenceFeatures.IDs = String.Empty
            If cmds IsNot Nothing AndAlso cmds.Item(element_OPR.Name) IsNot Nothing Then
              element_OPR.IsWrittenAlready = True
            End If

            ' The mandatory rolename check applies to every operation. TELRILIN_EDGE operations get no
            ' reference lookup below.
            If element_OPR.Missing_TELRILIN_Rolenames.Count > 0 AndAlso element_OPR.OperationType <> "TELRILIN_EDGE" Then
              StatusFeatures.Add(New ClsStatusFeature(element_OPR.CSVFeature, ENUM_STATUS.STATUS_ERROR, ENUM_STATUS_TYPE.STATUS_MANDATORYROLENANE_MISSING, "", ""))
              _AllNormteilsAreOK = False
            End If

            Select Case element_OPR.OperationType
              Case "TELRILIN_EDGE"
                If element_OPR.Missing_TELRILIN_Rolenames.Count > 0 Then
                  StatusFeatures.Add(New ClsStatusFeature(element_OPR.CSVFeature, ENUM_STATUS.STATUS_ERROR, ENUM_STATUS_TYPE.STATUS_MANDATORYROLENANE_MISSING, "", ""))
                  _AllNormteilsAreOK = False
                End If

              Case Else
                Dim bMissingReferenceFeature As Boolean = False
                '
                ' G E H E   A L L E   F E A T U R E S   S T R I N G S   D U R C H 
                For Each elementFeatureName As String In element_OPR.Features
                  ' Hole das FeaturesCSV mit der entsprechender Namen und
                  Dim element_featureOrOPR As ICSVFeature = FindCSVFeatureOrOPRByName(elementFeatureName, allCSVFeatureCommands)

                  '
                  ' W U R D E   S C H O N   G E S C H R I E B E N   U N D   B E F I N D E T   S I C H   S C H O N   I N   P P   O D E R 
                  If element_featureOrOPR IsNot Nothing Then
                    Dim element_OPR_FromMissingReferenceFeatureName As CSV_OPR = TryCast(element_featureOrOPR, CSV_OPR)
                    If element_OPR_FromMissingReferenceFeatureName IsNot Nothing Then
                      ' W U R D E   S C H O N   G E S C H R I E B E N   U N D   B E F I N D E T   S I C H   S C H O N   I N   P P   O D E R 
                      '
                      If cmds Is Nothing OrElse cmds.Item(element_OPR_FromMissingReferenceFeatureName.Name) Is Nothing Then
                        '
                        ' N E I N ,  D A S   F E A T U R E   W U R D E   N O C H   N I C H T   G E S C H R I E B E N  !
                        ' A L S O   D A S   F E A T U R E   W U R D E   A U C H   N I C H T   M A R K I E R T   Z U M  S C H R E I B E N
                        ' D A N N   S O   A B E R   J E Z T   S C H R I E B E N ! !
                        ' D E N N   D A S   F E A T U R E  W I R D  G e m e s s e n "
                        '
                        If element_OPR.IsMarkedForWriteIt Then
                          '
                          ' A L L E N   F E A T U R E S   D E S   P A I R S   M A R K I E R N   W I R   A L S   S C H R E I B U N G   W I R D   E R W A R T E T
                          element_OPR_FromMissingReferenceFeatureName.IsMarkedForWriteIt = True
                          element_OPR_FromMissingReferenceFeatureName.CSVFeature.IsMarkedForWriteIt = True
                          If element_OPR_FromMissingReferenceFeatureName.OperationType = "TELRILIN_EDGE" Then
                            For Each element_pair As oPair In element_OPR_FromMissingReferenceFeatureName.Pairs
                              element_pair.CSVFeature.IsMarkedForWriteIt = True
                            Next
                          End If
                        End If
                      Else
                        ' E S   W U R D E   G E S C H R I E B E N ,  S C H A U   N A C H   O B   A U C H   I M   M E M O R Y  
                        ' J A ,   F E A T U R E   S O L L   A B E R   E I N E   B O H R U N G  S E I N   U N D   M U S S   8.0 ein
                        If Not element_OPR.IsHoleWithHitsFromCSVFiles Then

                          If element_OPR_FromMissingReferenceFeatureName.IsMarkedForWriteIt Then
                            If lstOfAllWrittenFeatureNames.Add(element_OPR_FromMissingReferenceFeatureName.CSVFeature) Then
                              FeaturesThatExistsAlreadyInPP.Add(element_OPR_FromMissingReferenceFeatureName.CSVFeature)
                            End If
                          End If
                          element_OPR_FromMissingReferenceFeatureName.IsAlreadyPresentInPP = True

                          element_OPR_FromMissingReferenceFeatureName.IsWrittenAlready = True
                        End If
                      End If
                    End If

                    Dim element_Feature As ClsCSVFeature = TryCast(element_featureOrOPR, ClsCSVFeature)
                    If element_Feature IsNot Nothing Then
                      '
                      ' W U R D E   S C H O N   G E S C H R I E B E N   U N D   B E F I N D E T   S I C H   S C H O N   I N   P P   O D E R 
                      If cmds Is Nothing OrElse cmds.Item(element_Feature.CSVFeatureName) Is Nothing Then
                        '
                        ' N E I N ,  D A S   F E A T U R E   W U R D E   N O C H   N I C H T   G E S C H R I E B E N  !
                        ' A L S O   D A S   F E A T U R E   W U R D E   A U C H   N I C H T   M A R K I E R T   Z U M  S C H R E I B E N
                        ' D A N N   S O   A B E R   J E Z T   S C H R I E B E N ! !
                        ' D E N N   D A S   F E A T U R E  W I R D  G e m e s s e n "
                        '
                        If element_Feature.IsMeasuredAsFeatureInsideAContourPoint Then
                          Dim indexPosOfOPR As Integer = AllCSVFeaturesAndOperationsInExecutionOrder.IndexOf(element_Feature.OPR)
                          If indexPosOfOPR <> -1 Then
                            Dim element_OPROfCSVFeature As CSV_OPR = DirectCast(AllCSVFeaturesAndOperationsInExecutionOrder(indexPosOfOPR), CSV_OPR)
                            Select Case element_OPROfCSVFeature.OperationType
                              Case "TELRILIN_HOLE"
                                ' D A S   F E A T U R E   G E H Ö R T   Z U   E I N E R   B O H R U N G ,   N I C H T   Z U    E I N E R   L A M E L L E !
                                If Not element_Feature.IsMarkedForWriteIt Then
                                  If element_OPR.IsMarkedForWriteIt Then
                                    element_Feature.IsMarkedForWriteIt = True
                                  End If
                                End If

                              Case Else
                                If Not element_OPROfCSVFeature.IsMarkedForWriteIt Then
                                  element_OPROfCSVFeature.IsMarkedForWriteIt = True
                                End If
                            End Select

                          End If

                        Else
                          If Not element_Feature.IsMarkedForWriteIt Then
                            If element_OPR.IsMarkedForWriteIt Then
                              element_Feature.IsMarkedForWriteIt = element_OPR.IsMarkedForWriteIt
                            End If
                          End If
                        End If
                      Else
                        ' E S   W U R D E   G E S C H R I E B E N ,  S C H A U   N A C H   O B   A U C H   I M   M E M O R Y  
                        ' J A ,   F E A T U R E   S O L L   A B E R   E I N E   B O H R U N G  S E I N   U N D   M U S S   8.0 ein
                        If Not element_OPR.IsHoleWithHitsFromCSVFiles Then

                          If element_Feature.IsMarkedForWriteIt Then
                            If lstOfAllWrittenFeatureNames.Add(element_Feature) Then
                              FeaturesThatExistsAlreadyInPP.Add(element_Feature)
                            End If
                          End If
                          element_Feature.IsAlreadyPresentInPP = True

                          element_Feature.IsWrittenAlready = True
                        End If
                      End If
                    End If
                  Else

                    If element_OPR.OperationType = "TELRILIN_HOLE" AndAlso FindCSVFeatureOrOPRByName(elementFeatureName, AllCSVFeaturesAndOperationsInExecutionOrder) IsNot Nothing Then
                      ' N I C H T S
                    Else
                      If element_OPR.MissingReferenceFeatures.IDs = "" Then
                        element_OPR.MissingReferenceFeatures.IDs = elementFeatureName
                      Else
                        element_OPR.MissingReferenceFeatures.IDs &= ", " & elementFeatureName
                      End If
                      bMissingReferenceFeature = True
                    End If

                  End If
                Next

                '
                ' F E H L T   E I N E   A N G A B E ?
                '
                If bMissingReferenceFeature Then
                  MissingReferenceFeaturesInOPRCommands.Add(element_OPR)
                  If element_OPR.CSVFeature Is Nothing Then
                    element_OPR.CSVFeature = New ClsCSVFeature(Me) With {
                      .CSVFeatureName = element_OPR.Name
                    }
                  End If
                  ' The CSV input line is passed along so the faulty line can be located.
                  StatusFeatures.Add(New ClsStatusFeature(element_OPR.CSVFeature, ENUM_STATUS.STATUS_ERROR, ENUM_STATUS_TYPE.STATUS_REFERENCEFEATURE_MISSING, element_OPR.MissingReferenceFeatures.IDs, element_OPR.CSVInputLine))
                End If
            End Select
          End If
        Next
        ' Passes only when no reference is missing and no mandatory rolename was missing.
        If IncompleteOPRCommands.Count = 0 AndAlso MissingReferenceFeaturesInOPRCommands.Count = 0 Then
          Answer = _AllNormteilsAreOK
        End If
      Catch ex As Exception
        Dim strError As String = ex.Message

        If element IsNot Nothing Then
          strError = $"{strError}{Environment.NewLine}{Environment.NewLine}{element.ID} (2)"
        End If
        MessageBox.Show(strError, strLogMessage, MessageBoxButton.OK, MessageBoxImage.Warning)
        Answer = False
      End Try
      Return Answer
    End Function

    Public Function Verify_ThatAllMSTForTELRILINAreDefinedCompletely(ByVal Cmds As PCDLRN.Commands, ByVal _Operation As ENUM_OPERATION, ByRef _ICSVFeatureToExamine As ICSVFeatures, Optional progress As IProgress(Of ClsStatusBarInfo) = Nothing, Optional cancellationToken As CancellationToken = Nothing) As Boolean

      Dim element As ICSVFeature = Nothing
      Dim strErrorID As String = String.Empty
      Dim Answer As Boolean = False
      Try
        ' The lists are cleared before the company check, so they are empty even when the check is
        ' skipped.
        IncompleteMSTCommands.Clear()
        MissingReferenceFeatures.Clear()
        FeaturesThatExistsAlreadyInPP.Clear()
        ' Only these CSVSettings.Firma values are checked. Any other value passes without
        ' examining anything.
        Select Case CSVSettings.Firma
          Case ENUM_COMPANIES.UNKOWN, ENUM_COMPANIES.OPEL, ENUM_COMPANIES.VW
          ' N I C H T S !
          Case Else
            Answer = True
            Exit Try
        End Select
        Dim _ClsStatusBarInfo As New ClsStatusBarInfo With {
          .IsIndeterminate = False,
          .PGBMaximum = _ICSVFeatureToExamine.Count,
          .HasAllDefined = True,
          .Text = Localize.Activity.Activity_VerifyThatAllMSTStatementsAreDefinedCompletely
        }


        Dim iCount As Integer = 0

        For Each element In _ICSVFeatureToExamine
          iCount += 1
          _ClsStatusBarInfo.Value = iCount
          If progress IsNot Nothing Then progress.Report(_ClsStatusBarInfo)


          ' "TELRILIN_MEASURE, I D , ,  M E S S S T R A T E G Y   N A M E  , P A R A M T E R   1  ,    P A R A M T E R Z W S C H E N R A U M   0 ,  P A R A M E T E R   2 , ,  PARAMETERZWISCHENRAUM XXX    (MELDELEITUNG ID, - , 0 (KEINE WIEDERHOLUNG), 0 (ALLE PUNKTE), , , N O R M - ID, , ,
          ' )
          Dim _feature As ClsCSVFeature = Nothing
          ' Matching is done on the exact runtime type name. Any other type, including a subclass
          ' of CSV_OPR or ClsCSVFeature, leaves _feature Nothing and is skipped.
          Select Case element.GetType.Name
            Case NameOf(CSV_OPR)
              _feature = DirectCast(element, CSV_OPR).CSVFeature
            Case NameOf(ClsCSVFeature)
              _feature = DirectCast(element, ClsCSVFeature)
            Case Else
          End Select

          If _feature IsNot Nothing Then
            ' IsAlreadyPresentInPP is refreshed only when Cmds is given; otherwise the earlier
            ' value stands.
            If Cmds IsNot Nothing Then
              If Cmds.Item(_feature.CSVFeatureName) IsNot Nothing Then
                _feature.IsAlreadyPresentInPP = True
              Else
                _feature.IsAlreadyPresentInPP = False
              End If
            End If

            _feature.MissingReferenceFeatures.IDs = ""
            ' Only features that are to be written and are not yet in the program get their
            ' measuring strategy checked.
            If Not _feature.IsAlreadyPresentInPP AndAlso _feature.IsMarkedForWriteIt Then
              Dim mst As oCSV_MST = _feature.MST
              If mst IsNot Nothing Then
                Dim countOfMessParameters As Integer = 0
                ' M Ä S S S T R A T E G I E   P A R A M E T E R ( S )
                Dim CSVInputLine As String() = mst.CSVInputLine.Split(CType(",", Char))
                Dim CounterCheck As Boolean = False
                For Each element_Str As String In CSVInputLine
                  If CounterCheck Then
                    Dim originalMessStrategyName = _feature.GetOriginalMessStrategyName()
                    If _feature.Normteil IsNot Nothing AndAlso Not String.IsNullOrEmpty(_feature.Normteil.ID) Then
                      countOfMessParameters += 1
                    Else
                      If _feature.Normteil Is Nothing Then
                        If originalMessStrategyName = "TELRILIN_LE" OrElse originalMessStrategyName = "TELRILIN_LC" Then
                          countOfMessParameters += 1
                        End If
                      Else
                        If String.IsNullOrEmpty(_feature.Normteil.ID) AndAlso (originalMessStrategyName = "TELRILIN_LE" OrElse originalMessStrategyName = "TELRILIN_LC") Then
                          countOfMessParameters += 1
                        End If
                      End If
                    End If
                  Else
                    If element_Str <> String.Empty Then
                      countOfMessParameters += 1
                      If String.Equals(element_Str, "TELRILIN_STANDARDPART") Then
                        CounterCheck = True
                      Else
                        CounterCheck = False
                      End If
                    End If
                  End If
                Next
                ' mess strategy name is obtained from the first item of CSV input data line e.g. TELRILIN_ZZ , TELRILIN_MM, TELRILIN_MP, TELRILIN_SO etc. There may corresponding parameters for each mess strategy name
                ' In case of Referencing or Zero Set, we need to find corresponding command from Cmds (PCDLRN.Command) else throws error
                '  Else throw warning about parameter(s)
                Dim diffOfParamInMSTDefAndCSVLine As Integer = countOfMessParameters - 3
                Select Case mst.StrategyName
                  Case "TELRILIN_ZZ"
                    ' TELRILIN_ZZ needs exactly 3 parameters. The first parameter value names the
                    ' reference feature.
                    If mst.NumberOfParameters <> 3 Then
                      IncompleteMSTCommands.Add(mst)
                      Dim strError As String = $"{Localize.Message.MsgMismatchInNumbersOfMSTParameters_Text1} {mst.MSTName}"
                      strError &= $" {Localize.Message.MsgMismatchInNumbersOfMSTParameters_Text2} {(mst.IndexOfLineInCSVFile + 1)}"
                      strError &= $": {vbNewLine}{mst.CSVInputLine}"
                      StatusFeatures.Add(New ClsStatusFeature(_feature, ENUM_STATUS.STATUS_WARNING, ENUM_STATUS_TYPE.STATUS_MST_MISSINGPARAMETER, strError, ""))
                    Else
                      _feature.TELRILIN_ZZ = New TELRILIN_ZZ With {
                        .TELRILIN_MEASURE_REF = mst.ParamPairs(0).ParamValue
                      }
                      ' V E R I F Y   B E Z U G S P U N K T   R E Z E P T
                      i_IDToFind = _feature.TELRILIN_ZZ.TELRILIN_MEASURE_REF

                      If Cmds IsNot Nothing Then
                        ' A TELRILIN_ZZ reference found among the CSV features or operations is marked
                        ' for writing when the program lacks it. It counts as missing only when it
                        ' is neither in the CSV data nor in the program. Without Cmds this check
                        ' does not run.
                        Dim elementFound As ICSVFeature = FindCSVFeatureOrOPRByName(CStr(_feature.TELRILIN_ZZ.TELRILIN_MEASURE_REF), AllCSVFeaturesAndOperationsInExecutionOrder)
                        If elementFound IsNot Nothing Then
                          If Cmds.Item(elementFound.ID) Is Nothing Then
                            elementFound.IsMarkedForWriteIt = True
                          End If
                        ElseIf Cmds.Item(CStr(_feature.TELRILIN_ZZ.TELRILIN_MEASURE_REF)) Is Nothing Then
                          ' D A S    F E A T U R E   I S T   N I C H T    I N M   P P    V O R H A N D E N 
                          _feature.MissingReferenceFeatures.IDs = CStr(_feature.TELRILIN_ZZ.TELRILIN_MEASURE_REF)
                          _feature.MissingReferenceFeatures.StrategyName = "TELRILIN_ZZ"
                          MissingReferenceFeatures.Add(_feature)
                        End If
                      End If

                    End If
                  Case Else
                    Dim messStrategyName = _feature.GetMessStrategyName  ' mess strategy name is obtained from the first item of CSV input data line e.g. TELRILIN_ZZ , TELRILIN_MM, TELRILIN_MP, TELRILIN_SO etc. There may corresponding parameters for each mess strategy name
                    If Cmds IsNot Nothing Then
                      If Cmds.Item(_feature.CSVFeatureName) IsNot Nothing Then
                        _feature.IsAlreadyPresentInPP = True
                        ' IndexOf keeps a feature from being listed twice.
                        If FeaturesThatExistsAlreadyInPP.IndexOf(_feature) = -1 Then
                          FeaturesThatExistsAlreadyInPP.Add(_feature)
                        End If
                      End If

                    End If
                    If diffOfParamInMSTDefAndCSVLine <> mst.NumberOfParameters Then
                      IncompleteMSTCommands.Add(mst)
                      Dim strError As String = $"{Localize.Message.MsgMismatchInNumbersOfMSTParameters_Text1} {mst.MSTName}"
                      strError &= $" {Localize.Message.MsgMismatchInNumbersOfMSTParameters_Text2} {(mst.IndexOfLineInCSVFile + 1)}"
                      strError &= $": {vbNewLine}{mst.CSVInputLine}"
                      StatusFeatures.Add(New ClsStatusFeature(_feature, ENUM_STATUS.STATUS_WARNING, ENUM_STATUS_TYPE.STATUS_MST_MISSINGPARAMETER, strError, ""))
                    End If

                End Select
              End If
            End If
          End If
        Next
        If IncompleteMSTCommands.Count = 0 AndAlso MissingReferenceFeatures.Count = 0 Then
          Answer = True
        End If
        Answer = IncompleteMSTCommands.Count = 0 AndAlso (MissingReferenceFeatures.Count = 0)

      Catch ex As Exception
        ' On any exception the ID of the element being examined is appended to the message and
        ' False is returned.
        If element IsNot Nothing Then
          strErrorID &= vbNewLine & vbNewLine & element.ID
        End If
        MessageBox.Show(ex.Message & strErrorID, NameOf(Verify_ThatAllMSTForTELRILINAreDefinedCompletely), MessageBoxButton.OK, MessageBoxImage.Warning)

      End Try
      Return Answer
    End Function

#End Region

  End Class

End Namespace
