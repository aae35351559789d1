' Builds and keeps, for one ClsVWFeature, categorized wrapper lists over the PCDLRN commands that
' belong to that feature. The constructor creates the empty category lists, links itself into the
' feature and stores the grouped command list. ExecuteFillWork must run after the constructor: it
' walks those groups and sorts each one, by its first command, into a feature, alignment or move
' wrapper, appending each to CM_VWFeatureCommands in order. GetPCDCommandsOfFeature finds the
' feature's block in the full program between its _S and _E marker commands, and RefreshPP redraws
' that block. ChangeManager_VWFeatureCommands is the ordered wrapper list; RefreshVWFeature walks
' it to check and repair each alignment's references to its predecessor and to restore feature and
' move nominals. The working methods show any exception in a message box instead of rethrowing it.
Imports System.ComponentModel
Imports System.Windows
Imports Common.CommonEnumerations
Imports Common.ProcessThePPCommands.ProcessThePPCommands
Imports Common.Resources
Imports Common.CommonExtensionMethods

Namespace ProcessINSFile
    ''' <summary>
    ''' Enthällt alle Reference-Objekte eines Vwfeature die aus der PCD-Datei eingelesen worden sind. Die Befehle werden kategorisiert.
    ''' Wird nur einmalig einem ClsVWFeature (aus der Linkliste ginline ) angehängt ClsVWFeature.CM_VWFeatureInPCD.
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()> Public Class ChangeManager_VWFeatureInPCD
        Inherits Object
        Private i_AsyncWorker As BackgroundWorker
        ''' <summary>
        ''' Grouped PCD commands passed to the constructor. Each group is one PCDCommandClass, and
        ''' ExecuteFillWork turns each non-empty group into at most one wrapper.
        ''' </summary>
        Private i_ListOfVWFeatureCommands As PCDCommandsClass
        ''' <summary>
        ''' The owning feature. Its ID is the base for the _S and _E marker IDs that
        ''' GetPCDCommandsOfFeature searches for.
        ''' </summary>
        Private _VWFeature As ClsVWFeature
        <DebuggerBrowsable(DebuggerBrowsableState.Never)> _
        Protected _CM_RotateOffset_AlignCmds As ChangeManager_RotateOffset_AlignCmds
        <DebuggerBrowsable(DebuggerBrowsableState.Never)> _
        Protected _CM_TransOffset_AlignCmds_Kontourpoint As ChangeManager_TransOffset_AlignCmds
        <DebuggerBrowsable(DebuggerBrowsableState.Never)> _
        Protected _CM_VWFeatureCommands As ChangeManager_VWFeatureCommands
        <DebuggerBrowsable(DebuggerBrowsableState.Never)> _
        Protected _CM_TransOffset_AlignCmds As ChangeManager_TransOffset_AlignCmds
        <DebuggerBrowsable(DebuggerBrowsableState.Never)> _
        Protected _CM_AlignCmds As ChangeManager_AlignCmds
        <DebuggerBrowsable(DebuggerBrowsableState.Never)> _
        Protected _CM_FeatCmds As ChangeManager_FeatCmds
        <DebuggerBrowsable(DebuggerBrowsableState.Never)> _
        Protected _CM_TraceFieldCmds As ChangeManager_TraceFieldCmds
        <DebuggerBrowsable(DebuggerBrowsableState.Never)> _
        Protected _CM_DimCmds As ChangeManager_DimCmds
        ''' <summary>
        ''' Full command list of the part program. GetPCDCommandsOfFeature searches it by index for
        ''' the feature's block.
        ''' </summary>
        Private _CM_PPCmds As PCDCommandClass
        <DebuggerBrowsable(DebuggerBrowsableState.Never)> _
        Protected _CM_FidesComment As ChangeManager_CommentCmdClass
        <DebuggerBrowsable(DebuggerBrowsableState.Never)> _
        Protected _CM_IXVIVANIppFeatureComment As ChangeManager_CommentCmdClass
        <DebuggerBrowsable(DebuggerBrowsableState.Never)> _
        Protected _CM_IXVIVANIppFeatureLabel As ChangeManager_FlowCmdClass
        <DebuggerBrowsable(DebuggerBrowsableState.Never)> _
        Protected _PCDCurrentCommand As PCDLRN.Command

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Initialisieren aller Attribute, initialisiert die Verkettung im Vwfeature.
        ''' Teilweiser Aufbau der Hierarchie.
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New(ByRef curVWFeature As ClsVWFeature, ByRef _PCDPPCmds As PCDCommandClass,
                       ListOfAllVWFeatureCommands As PCDCommandsClass)
            ' The order of steps matters. The category lists are built first so that
            ' ExecuteFillWork can add to them. The command list is stored last, so an exception
            ' anywhere above leaves it Nothing, and a later fill only reports an error.
            Try
                Me.VWFeature = curVWFeature
                Me.CM_PPCmds = _PCDPPCmds
                ' Each category list receives this manager as its owner. CM_VWFeatureCommands
                ' later holds every wrapper in fill order.
                Me._CM_VWFeatureCommands = New ChangeManager_VWFeatureCommands(CType(Me, ChangeManager_VWFeatureInPCD))
                Me._CM_FeatCmds = New ChangeManager_FeatCmds(CType(Me, ChangeManager_VWFeatureInPCD))
                Me._CM_AlignCmds = New ChangeManager_AlignCmds(CType(Me, ChangeManager_VWFeatureInPCD))
                Me._CM_DimCmds = New ChangeManager_DimCmds(CType(Me, ChangeManager_VWFeatureInPCD))
                Me._CM_TraceFieldCmds = New ChangeManager_TraceFieldCmds(CType(Me, ChangeManager_VWFeatureInPCD))
                ' A Fides comment wrapper is created only when at least one Fides line was found.
                ' Otherwise CM_FidesComment stays Nothing, and callers must check it.
                If ListOfAllVWFeatureCommands.ListOfFidesLines.Count > 0 Then
                    Me._CM_FidesComment = New ChangeManager_CommentCmdClass(ListOfAllVWFeatureCommands.FidesComment, CType(Me, ChangeManager_VWFeatureInPCD))
                End If
                ' The label wrapper exists only when the command list carries a label command.
                If ListOfAllVWFeatureCommands.IXVIVANIppFeatureLabel IsNot Nothing Then
                    Me._CM_IXVIVANIppFeatureLabel = New ChangeManager_FlowCmdClass(ListOfAllVWFeatureCommands.IXVIVANIppFeatureLabel, CType(Me, ChangeManager_VWFeatureInPCD))
                End If
                ' Needs more than one comment. With zero or exactly one comment,
                ' CM_IXVIVANIppFeatureComment stays Nothing.
                If ListOfAllVWFeatureCommands.ListOfIXVIVANIppFeatureComments.Count > 1 Then
                    Me._CM_IXVIVANIppFeatureComment = New ChangeManager_CommentCmdClass(ListOfAllVWFeatureCommands.IXVIVANIppFeatureComment, CType(Me, ChangeManager_VWFeatureInPCD))
                End If
                ' hier alle Attribute setzen
                curVWFeature.CM_VWFeatureInPCD = Me
                ' The feature has just been linked back to this manager through CM_VWFeatureInPCD.
                ' ExecuteFillWork reads the group list from this field.
                Me.i_ListOfVWFeatureCommands = ListOfAllVWFeatureCommands
            Catch ex As Exception
                ' A failure is only shown. The object still exists afterwards and may be only
                ' partly initialised.
                MessageBox.Show(ex.Message, "ChangeManager_VWFeatureInPCD  - Sub New()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
        End Sub

        Public Property VWFeature() As ClsVWFeature
            Get
                Return Me._VWFeature
            End Get
            Set(value As ClsVWFeature)
                Me._VWFeature = value
            End Set
        End Property

        Public Property CM_RotateOffset_AlignCmds() As ChangeManager_RotateOffset_AlignCmds
            Get
                Return Me._CM_RotateOffset_AlignCmds
            End Get
            Set(value As ChangeManager_RotateOffset_AlignCmds)
                Me._CM_RotateOffset_AlignCmds = value
            End Set
        End Property

        Public Property CM_TransOffset_AlignCmds_Kontourpoint() As ChangeManager_TransOffset_AlignCmds
            Get
                Return Me._CM_TransOffset_AlignCmds_Kontourpoint
            End Get
            Set(value As ChangeManager_TransOffset_AlignCmds)
                Me._CM_TransOffset_AlignCmds_Kontourpoint = value
            End Set
        End Property

        Public Property CM_VWFeatureCommands() As ChangeManager_VWFeatureCommands
            Get
                Return Me._CM_VWFeatureCommands
            End Get
            Set(value As ChangeManager_VWFeatureCommands)
                Me._CM_VWFeatureCommands = value
            End Set
        End Property

        Public Property CM_TransOffset_AlignCmds() As ChangeManager_TransOffset_AlignCmds
            Get
                Return Me._CM_TransOffset_AlignCmds
            End Get
            Set(value As ChangeManager_TransOffset_AlignCmds)
                Me._CM_TransOffset_AlignCmds = value
            End Set
        End Property

        Public Property CM_AlignCmds() As ChangeManager_AlignCmds
            Get
                Return Me._CM_AlignCmds
            End Get
            Set(value As ChangeManager_AlignCmds)
                Me._CM_AlignCmds = value
            End Set
        End Property

        Public Property CM_FeatCmds() As ChangeManager_FeatCmds
            Get
                Return Me._CM_FeatCmds
            End Get
            Set(value As ChangeManager_FeatCmds)
                Me._CM_FeatCmds = value
            End Set
        End Property

        Public Property CM_TraceFieldCmds() As ChangeManager_TraceFieldCmds
            Get
                Return Me._CM_TraceFieldCmds
            End Get
            Set(value As ChangeManager_TraceFieldCmds)
                Me._CM_TraceFieldCmds = value
            End Set
        End Property

        Public Property CM_DimCmds() As ChangeManager_DimCmds
            Get
                Return Me._CM_DimCmds
            End Get
            Set(value As ChangeManager_DimCmds)
                Me._CM_DimCmds = value
            End Set
        End Property

        Public Property CM_PPCmds() As PCDCommandClass
            Get
                Return Me._CM_PPCmds
            End Get
            Set(value As PCDCommandClass)
                Me._CM_PPCmds = value
            End Set
        End Property

        ''' <summary>
        ''' Nothing unless Fides lines existed when the constructor ran.
        ''' </summary>
        Public Property CM_FidesComment() As ChangeManager_CommentCmdClass
            Get
                Return Me._CM_FidesComment
            End Get
            Set(value As ChangeManager_CommentCmdClass)
                Me._CM_FidesComment = value
            End Set
        End Property

        Public Property CM_IXVIVANIppFeatureComment() As ChangeManager_CommentCmdClass
            Get
                Return Me._CM_IXVIVANIppFeatureComment
            End Get
            Set(value As ChangeManager_CommentCmdClass)
                Me._CM_IXVIVANIppFeatureComment = value
            End Set
        End Property

        ''' <summary>
        ''' Nothing when no label command was supplied to the constructor.
        ''' </summary>
        Public Property CM_IXVIVANIppFeatureLabel() As ChangeManager_FlowCmdClass
            Get
                Return Me._CM_IXVIVANIppFeatureLabel
            End Get
            Set(value As ChangeManager_FlowCmdClass)
                Me._CM_IXVIVANIppFeatureLabel = value
            End Set
        End Property


        Public Property PCDCurrentCommand() As PCDLRN.Command
            Get
                Return Me._PCDCurrentCommand
            End Get
            Set(value As PCDLRN.Command)
                Me._PCDCurrentCommand = value
            End Set
        End Property

        ''' <summary>
        ''' Gibt die PCD-Commandos einer Vwfeaturegruppe zurück.
        ''' Suche rauf: ..._E
        ''' Suche runter: ..._S
        ''' </summary>
        ''' <remarks></remarks>
        Public Function GetPCDCommandsOfFeature() As PCDCommandClass
            ' The value -1 marks a marker that was not found. Both markers must be found for a
            ' result.
            Dim i_up As Integer = -1
            Dim i_down As Integer = -1
            Dim iStartPos As Integer
            Dim iEndPos As Integer
            Try
                ' The block is bounded by the command whose ID is the feature ID plus _S before it
                ' and the one with the feature ID plus _E after it. The command found by feature
                ' ID lies between them.
                Dim sID_up As String = VWFeature.ID & "_E"
                Dim sID_down As String = VWFeature.ID & "_S"
                Dim PCDVWFeatureCmds As New PCDCommandClass
                ' This command is the starting point for both scans. If it is not found, the
                ' method returns Nothing.
                Dim cmd As PCDLRN.Command = CM_PPCmds.FindByFeatureID(VWFeature.ID)
                If Not cmd Is Nothing Then
                    ' Forward scan for the _E marker. It starts at the feature command itself,
                    ' covers at most 201 positions and stops at the end of the list.
                    For iStartPos = Me.CM_PPCmds.IndexOf(cmd) To Me.CM_PPCmds.IndexOf(cmd) + 200
                        If iStartPos > CM_PPCmds.Count - 1 Then
                            Exit For
                        End If
                        If String.Equals(Me.CM_PPCmds(iStartPos).ID, sID_up) Then
                            i_up = iStartPos
                            Exit For
                        End If
                    Next
                    ' Backward scan for the _S marker over at most 201 positions. It stops on
                    ' reaching index 0 without comparing that entry.
                    For iEndPos = Me.CM_PPCmds.IndexOf(cmd) To Me.CM_PPCmds.IndexOf(cmd) - 200 Step -1
                        If iEndPos = 0 Then
                            Exit For
                        End If
                        If String.Equals(Me.CM_PPCmds(iEndPos).ID, sID_down) Then
                            i_down = iEndPos
                            Exit For
                        End If
                    Next
                    ' Example: with the feature command at 50, _S found at 48 and _E at 55, the
                    ' result is the eight commands 48 to 55 inclusive, markers included. If either
                    ' marker is missing, the result is Nothing rather than a partial block.
                    If i_up >= 0 AndAlso i_down >= 0 Then
                        For i = i_down To i_up
                            PCDVWFeatureCmds.Add(Me.CM_PPCmds(i))
                        Next
                    Else
                        Return Nothing
                    End If
                    Return PCDVWFeatureCmds
                Else
                    Return Nothing
                End If
            Catch ex As Exception
                ' After the dialog, control falls through to the final Return Nothing.
                MessageBox.Show(ex.Message, "ChangeManager_VWFeatureInPCD  - GetPCDCommandsOfFeature()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
            Return Nothing
        End Function

        ''' <summary>
        ''' Gibt FALSE wenn irgendein PCD-Kommando nicht gelesen werden kann
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function RefreshPP() As Boolean
            Dim bIsOK As Boolean = False
            Dim cmd As PCDLRN.Command
            Try
                ' If the block is not found, GetPCDCommandsOfFeature returns Nothing, iterating it
                ' throws, and the method returns False after the dialog. A failure on one command
                ' stops the remaining redraws.
                For Each cmd In GetPCDCommandsOfFeature()
                    cmd.ReDraw()
                Next
                bIsOK = True
            Catch ex As Exception
                MessageBox.Show(ex.Message, "ChangeManager_VWFeatureInPCD  - RefreshPP()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
            Return bIsOK

        End Function


        ''' <summary>
        ''' Nach einem Nominal-Empfang wird das Messobjekt nichtmehr richntig visualisiert.
        ''' Muss periodisch überprüft werden.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function RefreshDimensions() As Boolean
            Dim bIsOK As Boolean = False
            Dim iDimcmd As ChangeManager_DimCmd
            Dim cmd As PCDLRN.Command

            Try
                ' Redraws every axis command of every dimension wrapper in CM_DimCmds. The first
                ' exception stops both loops and gives False.
                For Each iDimcmd In CM_DimCmds
                    For Each cmd In iDimcmd.DimensionAxis
                        cmd.ReDraw()
                    Next

                Next
                bIsOK = True
            Catch ex As Exception
                MessageBox.Show(ex.Message, "ChangeManager_VWFeatureInPCD  - RefreshDimensions()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
            Return bIsOK
        End Function

        ''' <summary>
        ''' Liest Nominalwerte vonIppDMS-Objekten
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function ReadNominals() As Boolean
            Dim curCmd As PCDCommandClass
            Dim bIsOK As Boolean = False
            Dim FeatCMD As ChangeManager_FeatCmd
            Dim algnCMD As ChangeManager_AlignCmd
            Dim moveCMD As ChangeManager_Move
            Try
                ' Each wrapper is tested against the three types. A feature reads its nominals, a
                ' move reads its nominals and an alignment reads its alignment; entries matching
                ' none of these are passed over. An exception ends the pass with False and leaves
                ' later wrappers unread.
                For Each curCmd In Me.CM_VWFeatureCommands
                    FeatCMD = TryCast(curCmd, ChangeManager_FeatCmd)
                    algnCMD = TryCast(curCmd, ChangeManager_AlignCmd)
                    moveCMD = TryCast(curCmd, ChangeManager_Move)
                    If FeatCMD IsNot Nothing Then
                        FeatCMD.ReadNominals()
                    End If
                    If moveCMD IsNot Nothing Then
                        moveCMD.ReadNominals()
                    End If
                    If algnCMD IsNot Nothing Then
                        algnCMD.ReadAlignment()
                    End If
                Next
                bIsOK = True
            Catch ex As Exception
                MessageBox.Show(ex.Message, "ChangeManager_VWFeatureInPCD  - ReadNominals()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
            Return bIsOK
        End Function

        ''' <summary>
        ''' Runs the fill directly on the calling thread and returns only when it has finished. It
        ''' does not start i_AsyncWorker.
        ''' </summary>
        Public Sub FillVWFeatureInPCD_FromBackgroundWorker()
            Try
                ExecuteFillWork()
            Catch ex As Exception
                MessageBox.Show(ex.Message, "ChangeManager_VWFeatureInPCD - FillVWFeatureInPCD_FromBackgroundWorker()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
        End Sub

        ''' <summary>
        ''' Hauptfunktion zur Befüllung ced Dokumentes mit PCD-Kommandos
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub ExecuteFillWork()
            ' Needs the group list stored by the constructor. Each group is classified by its
            ' first command only. The order of CM_VWFeatureCommands follows the order of the
            ' groups, and RefreshVWFeature and FindLastRotAlgnID depend on that order.
            Dim cmd As PCDCommandClass
            Dim cmd_ele As PCDLRN.Command
            Try
                For Each cmd In i_ListOfVWFeatureCommands
                    ' Empty groups are skipped, so cmd(0) below always exists.
                    If cmd.Count < 1 Then
                        Continue For
                    End If
                    If cmd.Count = 0 Then
                        MessageBox.Show("i_ListOfVWFeatureCommands.Count = 0", "ChangeManager_VWFeatureInPCD  - ExecuteFillWork()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                    End If
                    cmd_ele = cmd(0)
                    ' Feature groups go into both CM_FeatCmds and CM_VWFeatureCommands with no
                    ' duplicate check, so running the fill a second time adds them again.
                    If cmd_ele.IsFeature Then
                        Dim new_Cmd As ChangeManager_FeatCmd = New ChangeManager_FeatCmd(cmd, CType(Me, ChangeManager_VWFeatureInPCD), Me._CM_FeatCmds)
                        Me._CM_FeatCmds.Add(new_Cmd)
                        Me._CM_VWFeatureCommands.Add(CType(new_Cmd, IChangeManagerCommand))

                    ElseIf cmd_ele.IsAlignment Then
                        Dim new_Cmd As ChangeManager_AlignCmd = New ChangeManager_AlignCmd(cmd, CType(Me, ChangeManager_VWFeatureInPCD), Me._CM_AlignCmds)
                        ' Alignments are added to each list only when IndexOf, which compares with
                        ' the wrapper's Equals, does not already find them there.
                        If Me._CM_AlignCmds.IndexOf(new_Cmd) = -1 Then
                            Me._CM_AlignCmds.Add(new_Cmd)
                        End If
                        If Me._CM_VWFeatureCommands.IndexOf(CType(new_Cmd, IChangeManagerCommand)) = -1 Then
                            Me._CM_VWFeatureCommands.Add(CType(new_Cmd, IChangeManagerCommand))
                        End If
                    ElseIf cmd_ele.IsMove Then
                        ' Moves go only into CM_VWFeatureCommands; there is no separate move list.
                        Dim new_Cmd As ChangeManager_Move = New ChangeManager_Move(cmd, CType(Me, ChangeManager_VWFeatureInPCD))
                        Me._CM_VWFeatureCommands.Add(CType(new_Cmd, IChangeManagerCommand))

                    Else
                        ' Other command types are reported by their type value and not stored.
                        ' They then take no part in later refresh or read passes.
                        MessageBox.Show("Not yet supported: " & CStr(cmd_ele.Type), "ChangeManager_VWFeatureInPCD - ExecuteFillWork()", MessageBoxButton.OK, MessageBoxImage.Exclamation)

                    End If
                Next
            Catch ex As Exception
                ' An exception stops the fill, and wrappers already added stay in the lists.
                MessageBox.Show(ex.Message, "ChangeManager_VWFeatureInPCD - ExecuteFillWork()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try

        End Sub

        ''' <summary>
        ''' Setzt auf Basis der im Backgroundworker abgearbeiteten Befehle die Verknüpfungsliste im VWFeature.
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Private Sub bwAsync_DoWork(ByVal sender As System.Object, _
                                   ByVal e As System.ComponentModel.DoWorkEventArgs)

            ' Body for a BackgroundWorker DoWork event. It performs the same fill as the
            ' synchronous entry point.
            ExecuteFillWork()
        End Sub

        Private Sub bwAsync_RunWorkerCompleted(ByVal sender As Object, _
                                        ByVal e As RunWorkerCompletedEventArgs)
            Try
                ' Shows any error the worker reported; the cancelled case takes no action.
                If e.Error IsNot Nothing Then
                    MessageBox.Show(e.Error.Message)
                ElseIf e.Cancelled Then
                End If
            Catch ex As Exception
                MessageBox.Show(ex.Message, "bwAsync_RunWorkerCompleted()", MessageBoxButton.OK, MessageBoxImage.Error)

            End Try


        End Sub

        Private Sub bwAsync_ProgressChanged(ByVal sender As Object, _
                                            ByVal e As ProgressChangedEventArgs)
            ' Perform any work needed when hte ProgressChanged event is fired.
            ' This will be on the main thread and can interact with the UI
        End Sub

    End Class

    ''' <summary>
    ''' Ordered list of all wrappers for one feature, in the order ExecuteFillWork added them. The
    ''' alignment checks rely on this order and on the order of each alignment's own CM_AlignCmds
    ''' list.
    ''' </summary>
    Public Class ChangeManager_VWFeatureCommands
        Inherits List(Of IChangeManagerCommand)
        ''' <summary>
        ''' Localized use-active-alignment text. It is fetched from the first alignment processed
        ''' and then reused for every later comparison made by this list.
        ''' </summary>
        Private sUseActiveAlignment As String = String.Empty
        ''' <summary>
        ''' Starts as IsNotSupported until a caller sets UpdateCase.
        ''' </summary>
        Protected _UpdateCase As ENUM_UPDATE_CASE = ENUM_UPDATE_CASE.IsNotSupported

        Public Property UpdateCase() As ENUM_UPDATE_CASE
            Get
                Return Me._UpdateCase
            End Get
            Set(value As ENUM_UPDATE_CASE)
                Me._UpdateCase = value
            End Set
        End Property

        ''' <summary>
        ''' The owner argument is accepted but not stored.
        ''' </summary>
        Public Sub New(ByRef _ChangeManager_VWFeatureInPCD As ChangeManager_VWFeatureInPCD)
        End Sub


        ''' <summary>
        ''' Prüft die Alignmentverkettung aller Alignments und korrigiert diese bei Vorhandensein eines Arbeitskopie-Aligments.
        ''' Erreichte Funktionen:
        ''' 1. Suche alle IPPMS-Befehle in Alignmentbefehlen und bereinigt die Bezüge bei X,Y,Z-Translationcmds
        ''' </summary>
        ''' <returns> </returns>
        ''' <remarks></remarks>
        Public Function RefreshVWFeature() As Boolean
            Dim bIsOK As Boolean = False
            ' Reset for every command, so the chain check below only runs for an alignment whose
            ' own predecessor was found in this pass.
            Dim FirstOffAlgnCmd As ChangeManager_AlignCmd = Nothing
            Try

                For Each cmd As IChangeManagerCommand In Me

                    ' Each entry is tested as alignment, feature and move, and every branch whose
                    ' cast succeeds runs.
                    Dim AlignCmd As ChangeManager_AlignCmd = TryCast(cmd, ChangeManager_AlignCmd)
                    FirstOffAlgnCmd = Nothing
                    Dim FeatCmd As ChangeManager_FeatCmd = TryCast(cmd, ChangeManager_FeatCmd)
                    Dim MoveCmd As ChangeManager_Move = TryCast(cmd, ChangeManager_Move)
                    If AlignCmd IsNot Nothing Then

                        ' Vergleiche 1.Referenzobjekt mit Arbeitskopie-Objekt
                        Dim StartALIGN As PCDLRN.Command = AlignCmd.START_ALIGN 'für readability <- fast immer wieder gebraucht
                        ' Reads the current second reference from the type-3 field at index 2 of
                        ' the start command, so the comparisons below use what the program holds
                        ' now.
                        AlignCmd.SecondRefID = StartALIGN.GetText(CType(3, PCDLRN.ENUM_FIELD_TYPES), 2)

                        Dim algns As ChangeManager_AlignCmds = AlignCmd.CM_AlignCmds
                        ' Position inside this alignment's own category list. The entry before it
                        ' there is the alignment it is checked against.
                        Dim ix_curAlgn As Integer = CInt(AlignCmd.CM_AlignCmds.IndexOf(AlignCmd))

                        Dim startCommand As PCDLRN.Command = AlignCmd(0)


                        ' The text is looked up only while the field is still empty, then cached
                        ' for later alignments.
                        If String.IsNullOrEmpty(sUseActiveAlignment) Then
                            sUseActiveAlignment = ExpressionPCD.UseActiveAlignmentLocalized(startCommand)
                        End If

                        'Cursor auf Startcommand setzen
                        Dim maincmds As PCDLRN.Commands = startCommand.Parent()
                        ' Moves the program's insertion point to just after the start command, so
                        ' that CurrentAlignment reflects the alignment in effect at that point.
                        maincmds.InsertionPointAfter(startCommand)
                        Dim cmd_curr_ID As String = maincmds.CurrentAlignment.ID
                        ' AlignmentTypes vorbereitet für ProcessINS
                        Select Case AlignCmd.AlignmentType
                            Case ENUM_ALGN_TYPE.IS_ONE_ROTOFFSET, _
                                 ENUM_ALGN_TYPE.IS_ONE_TRANS, _
                                 ENUM_ALGN_TYPE.IS_ONE_TRANSOFFSET, _
                                 ENUM_ALGN_TYPE.HAS_TRANS_ALIGNMENT, _
                                 ENUM_ALGN_TYPE.IS_LEVEL_FEATURE_AND_ONE_ORIGIN, _
                                 ENUM_ALGN_TYPE.IS_ONE_LEVEL_FEATURE
                                ' The first alignment in the category list, at index 0, has no
                                ' predecessor and is neither checked nor repaired. Example: with
                                ' alignments A and B, B at index 1 is OK when its second reference
                                ' equals the ID of A's first command and its first reference
                                ' equals the cached use-active text. Otherwise both fields are
                                ' rewritten, the command is redrawn and SecondRefID is read back.
                                If ix_curAlgn > 0 Then
                                    FirstOffAlgnCmd = algns.Item(ix_curAlgn - 1)
                                    If String.Equals(FirstOffAlgnCmd(0).ID, AlignCmd.SecondRefID) AndAlso _
                                       String.Equals(sUseActiveAlignment, AlignCmd.FirstRefID) Then
                                        'OK
                                        Exit Select
                                    Else
                                        'NOK
                                        ' reparieren in PCD
                                        StartALIGN.PutText(sUseActiveAlignment, CType(3, PCDLRN.ENUM_FIELD_TYPES), 1)
                                        ' With the write above, field 1 now holds the use-active
                                        ' text and field 2 the predecessor's ID. The redraw
                                        ' applies the change, and SecondRefID is read back so the
                                        ' check below sees the stored value.
                                        StartALIGN.PutText(FirstOffAlgnCmd.ID, CType(3, PCDLRN.ENUM_FIELD_TYPES), 2)
                                        StartALIGN.ReDraw()
                                        AlignCmd.SecondRefID = StartALIGN.GetText(CType(3, PCDLRN.ENUM_FIELD_TYPES), 2)

                                    End If

                                End If
                                Exit Select
                            ' Nominal shift alignments are neither compared nor repaired, and the
                            ' chain check below does not run for them.
                            Case ENUM_ALGN_TYPE.IS_NOMINAL_SHIFT
                                Exit Select

                            Case Else
                                ' Unhandled types are only reported. The redraw below still
                                ' runs.
                                MessageBox.Show("Not yet supported AlignmentType: " & AlignCmd.AlignmentType.ToString, "ChangeManager_AlignCmds - RefreshVWFeature()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                        End Select

                        'Prüfe Verkettung und Warnungen bei Verkettungsfehlern
                        If FirstOffAlgnCmd IsNot Nothing Then
                            ' Runs only when a predecessor was taken above. It repeats the same
                            ' two comparisons after any repair and only warns if they still fail,
                            ' changing nothing.
                            Dim sALIGN As PCDLRN.Command = FirstOffAlgnCmd.START_ALIGN

                            If String.Equals(FirstOffAlgnCmd(0).ID, AlignCmd.SecondRefID) AndAlso _
                               String.Equals(sUseActiveAlignment, AlignCmd.FirstRefID) Then
                                'OK
                            Else
                                'NOK

                                MessageBox.Show("Error in Alignmentchain: " & AlignCmd.AlignmentType.ToString &
                                                vbNewLine & vbNewLine &
                                                "Alignment ID = " & AlignCmd.ID & vbNewLine &
                                                "        REF_ID 1 :" & AlignCmd.FirstRefID & vbNewLine &
                                                "        REF_ID 1 :" & AlignCmd.SecondRefID & vbNewLine &
                                                "    PREV ALGN ID :" & FirstOffAlgnCmd.ID & vbNewLine &
                                                vbNewLine &
                                                "Error should have been fixed.",
                                                "ChangeManager_AlignCmds - RefreshVWFeature()", MessageBoxButton.OK, MessageBoxImage.Information)

                            End If

                        End If

                        ' jetzt den Befehl auch selbst setzen
                        AlignCmd(0).ReDraw()

                    End If
                    ' Features and moves write their stored nominals back. An exception in any
                    ' wrapper ends the whole pass with False.
                    If FeatCmd IsNot Nothing Then
                        FeatCmd.RestoreNominals()
                    End If
                    If MoveCmd IsNot Nothing Then
                        MoveCmd.RestoreNominals()
                    End If
                Next
                bIsOK = True
            Catch ex As Exception
                MessageBox.Show(ex.Message, "ChangeManager_VWFeatureCommands - RefreshVWFeature()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try

            Return bIsOK
        End Function

        ''' <summary>
        ''' Returns the first alignment wrapper whose start command ID equals the given ID in an
        ''' exact, case-sensitive comparison. Returns Nothing when none matches or when an error is
        ''' shown.
        ''' </summary>
        Public Function FindAlgnCmdByID(ByVal sAlignmentID As String) As ChangeManager_AlignCmd
            Dim r As ChangeManager_AlignCmd = Nothing
            Try

                For Each cmd As IChangeManagerCommand In Me

                    Dim AlgnCmd As ChangeManager_AlignCmd = TryCast(cmd, ChangeManager_AlignCmd)
                    If AlgnCmd IsNot Nothing Then
                        If String.Equals(sAlignmentID, AlgnCmd.START_ALIGN.ID) Then
                            r = CType(cmd, ChangeManager_AlignCmd)
                            Exit For
                        End If
                    End If

                Next
            Catch ex As Exception
                MessageBox.Show(ex.Message, "ChangeManager_AlignCmds - FindByAlignmentID()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
            Return r
        End Function


        ''' <summary>
        ''' Scans the list from the start. Once a nominal-shift alignment has been seen, each later
        ''' single rotation-offset alignment overwrites the result, so the last one wins, and the
        ''' first non-alignment entry ends the scan. Example: shift S, rotation R1, rotation R2,
        ''' feature F, rotation R3 returns R2's ID. A list that starts with a feature, or that has
        ''' no rotation offset after a shift, returns Nothing.
        ''' </summary>
        Public Function FindLastRotAlgnID() As String
            Dim sID As String = Nothing
            Try
                Dim r As Boolean = False
                For Each cmd As IChangeManagerCommand In Me
                    Dim AlgnCmd As ChangeManager_AlignCmd = TryCast(cmd, ChangeManager_AlignCmd)

                    If AlgnCmd IsNot Nothing Then
                        ' The flag is tested before this entry's own type is checked, so a shift
                        ' only affects the entries after it. Once set, the flag stays set.
                        If r Then
                            Select Case AlgnCmd.AlignmentType
                                Case ENUM_ALGN_TYPE.IS_ONE_ROTOFFSET
                                    sID = AlgnCmd.ID
                                Case Else
                            End Select
                        End If
                        Select Case AlgnCmd.AlignmentType
                            Case ENUM_ALGN_TYPE.IS_NOMINAL_SHIFT
                                r = True
                            Case Else
                        End Select
                    Else
                        r = False
                        Return sID
                    End If
                Next
            Catch ex As Exception
                MessageBox.Show(ex.Message, "ChangeManager_AlignCmds - FindLastRotAlgnID()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
            Return sID
        End Function

    End Class


End Namespace
