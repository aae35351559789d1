' Wraps one point-type measurement feature and moves its data between PCDLRN commands, CSV
' features and CSV export lines. Write_VWPointFeature inserts a new command and hands it to
' Update_VWPointFeature, which writes the feature info and toolkit values and then recomputes the
' command. Read_FromCommand_VWPointFeature goes the other way and refills Feature, RMeas,
' SliceCADPlane and WrappedCmd from the command's toolkit data. Convert_ToCSVFeature turns that
' read state into a CSV feature and can also build a separate slice plane feature. It is also the
' only place here that fills RMeas.IDExport, which the first Write_ToCSVFile overload writes out.
' The methods that work with commands or files catch exceptions, show a warning box and return
' False, Nothing or an empty string.
Imports Common.PCDWrapper
Imports System.Globalization
Imports System.IO
Imports System.Runtime.CompilerServices
Imports System.Text.RegularExpressions
Imports System.Windows
Imports PCDLRN

Namespace ProcessINSFile

    Partial Public Class VW_Point
        Inherits ClsVWFeatureBase
        Implements IVWFeature

        ''' <summary>
        ''' Set only by Create_FromCSVFeature. When it is present, Update_VWPointFeature takes the
        ''' section cut plane from it instead of from its CSVFeature argument.
        ''' </summary>
        Private _CSVFeature As ClsCSVFeature
        ''' <summary>
        ''' Replaced by the settings given to a constructor. Create_FromCSVFeature copies it back
        ''' into the shared ClsVWFeature.CSVSettings.
        ''' </summary>
        Private _CSVSettings As New oCSVSettings
        Private _WrappedCmd As ClsCommandWrapper

        Private _IsSymmetrical As Boolean

        Private _Layer As String

        ''' <summary>
        ''' Holds the ID, the write case and the relative-measure data. The ID and WriteCase
        ''' properties read and write through to whichever object is current here.
        ''' </summary>
        Protected _Feature As New ClsVWFeature
        Protected _RMeas As New oRMEAS
        <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1051:DoNotDeclareVisibleInstanceFields")>
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _IndexInPP As Integer
        ''' <summary>
        ''' Filled from the SliceCAD toolkit values by Read_FromCommand_VWPointFeature, then
        ''' formatted into the slice plane feature by Convert_ToCSVFeature.
        ''' </summary>
        Protected _SliceCADPlane As New Math.SOLLETIX.Plane
        Protected _SliceCADPlaneID As String = String.Empty
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _SliceCADPlaneCSVFeature As ClsCSVFeature


        ''' <summary>
        ''' Splits a reference such as "FEAT[REF]" into {"FEAT", "REF", ""}. Convert_ToCSVFeature
        ''' keeps the middle part only when exactly three pieces come back.
        ''' </summary>
        Private Shared ReadOnly s_splitChars() As Char = New Char() {"["c, "]"c}


        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' ClsVWFeature.CSVSettings is shared, so building any instance this way changes the
        ''' settings seen by every ClsVWFeature. The parameterless constructor leaves them
        ''' untouched.
        ''' </summary>
        Public Sub New(VWFeature As ClsVWFeature, CSVSettings As oCSVSettings)
            MyBase.New()
            _Feature = VWFeature
            _CSVSettings = CSVSettings
            ClsVWFeature.CSVSettings = CSVSettings
        End Sub

        Public Sub New(CSVSettings As oCSVSettings)
            MyBase.New()
            _CSVSettings = CSVSettings
            ClsVWFeature.CSVSettings = CSVSettings
        End Sub

        ''' <summary>
        ''' Refilled with a new wrapper on every Read_FromCommand_VWPointFeature and passed on to
        ''' the CSV feature in Convert_ToCSVFeature. Update_VWPointFeature uses it as the alignment
        ''' command for a new feature that has none.
        ''' </summary>
        Public Property WrappedCmd As ClsCommandWrapper
            Get
                Return _WrappedCmd
            End Get
            Set(value As ClsCommandWrapper)
                _WrappedCmd = value
            End Set
        End Property

        Public Property IsSymmetrical As Boolean Implements IVWFeature.IsSymmetrical
            Get
                Return _IsSymmetrical
            End Get
            Set(value As Boolean)
                _IsSymmetrical = value
            End Set
        End Property

        Public Property Layer As String Implements IVWFeature.Layer
            Get
                Return _Layer
            End Get
            Set(value As String)
                _Layer = value
            End Set
        End Property

        ''' <summary>
        ''' ID has no storage of its own: it reads and writes the current Feature. Assigning a new
        ''' Feature therefore changes the ID, and an ID set before that assignment is lost.
        ''' </summary>
        Public Property [ID] As String Implements IVWFeature.ID
            Get
                Return _Feature.ID
            End Get

            Set(value As String)
                _Feature.ID = value
            End Set
        End Property

        Public Property WriteCase As ClsVWFeature.ENUM_WRITECASE Implements IVWFeature.WriteCase
            Get
                Return _Feature.WriteCase
            End Get
            Set(value As ClsVWFeature.ENUM_WRITECASE)
                _Feature.WriteCase = value
            End Set
        End Property

        Public Property Feature As ClsVWFeature
            Get
                Return _Feature
            End Get
            Set(value As ClsVWFeature)
                _Feature = value
            End Set
        End Property

        Public Property RMeas As oRMEAS Implements IVWFeature.RMeas
            Get
                Return _RMeas
            End Get
            Set(value As oRMEAS)
                _RMeas = value
            End Set
        End Property

        Public Property IndexInPP As Integer Implements IVWFeature.IndexInPP
            Get
                Return _IndexInPP
            End Get
            Set(value As Integer)
                _IndexInPP = value
            End Set
        End Property

        Public Property SliceCADPlane As Math.SOLLETIX.Plane
            Get
                Return _SliceCADPlane
            End Get
            Set(value As Math.SOLLETIX.Plane)
                _SliceCADPlane = value
            End Set
        End Property

        ''' <summary>
        ''' The setter mirrors the value into the current Feature. A Feature assigned later does not
        ''' receive it.
        ''' </summary>
        Public Property SliceCADPlaneID As String Implements IVWFeature.SliceCADPlaneID
            Get
                Return _SliceCADPlaneID
            End Get
            Set(value As String)
                _SliceCADPlaneID = value
                Feature.SliceCADPlaneID = value
            End Set
        End Property

        Public Property SliceCADPlaneCSVFeature As ClsCSVFeature Implements IVWFeature.SliceCADPlaneCSVFeature
            Get
                Return _SliceCADPlaneCSVFeature
            End Get
            Set(value As ClsCSVFeature)
                _SliceCADPlaneCSVFeature = value
                Feature.SliceCADPlaneCSVFeature = value
            End Set
        End Property


        ''' <summary>
        ''' Writes the feature info and toolkit values into an existing command and recomputes it.
        ''' CSVFeature must not be Nothing, because its SectionCutPlane and ParentCSV_SET are read
        ''' directly. Any failure, including a False from Write_VWFeature, is shown as a warning and
        ''' yields False.
        ''' </summary>
        Public Function Update_VWPointFeature(ByRef cmd As PCDLRN.Command,
                                              ByVal sVWMP As String,
                                              ByRef CSVFeature As ClsCSVFeature) As Boolean
            Update_VWPointFeature = False

            Try
                ' Only a newly created feature without an alignment command falls back to
                ' WrappedCmd. One that is already set, for example by Write_VWPointFeature, is
                ' kept.
                If WriteCase = ClsVWFeature.ENUM_WRITECASE.NEW_CREATED_FEATURE AndAlso Feature.wCommandToFindAlignment Is Nothing Then
                    Feature.wCommandToFindAlignment = WrappedCmd
                End If

                ' The command ID is made to match Feature.ID before the feature info is written
                ' into the command.
                If Not String.Equals(cmd.ID, Feature.ID) Then
                    cmd.ID = Feature.ID
                End If

                ' Schreibe Feature-Info
                If Not Feature.Write_VWFeature("", cmd, CSVFeature) Then
                    Throw New Exception("Can't write VWMP for " & Feature.ID)
                End If

                Select Case sVWMP
                    Case "VWAC"
                        cmd.PutToolkitData(False, "ShankMeaurementByOffset")
                End Select

                ' The stored CSV feature takes priority. If it exists but has no SectionCutPlane,
                ' the argument is not consulted and no SliceCAD data is written.
                ' VWMP_FEATURE_AUTOMATION_UPDATE is written only in this branch: False for new
                ' features, True otherwise.
                If _CSVFeature IsNot Nothing Then
                    If Not _CSVFeature.SectionCutPlane Is Nothing Then
                        cmd.PutToolkitData(_CSVFeature.SectionCutPlane.X, "SliceCAD_Coord.X")
                        cmd.PutToolkitData(_CSVFeature.SectionCutPlane.Y, "SliceCAD_Coord.Y")
                        cmd.PutToolkitData(_CSVFeature.SectionCutPlane.Z, "SliceCAD_Coord.Z")
                        cmd.PutToolkitData(_CSVFeature.SectionCutPlane.I, "SliceCAD_Vector.X")
                        cmd.PutToolkitData(_CSVFeature.SectionCutPlane.J, "SliceCAD_Vector.Y")
                        cmd.PutToolkitData(_CSVFeature.SectionCutPlane.K, "SliceCAD_Vector.Z")
                        cmd.PutToolkitData(True, "SliceCAD_Valid")
                        If WriteCase = ClsVWFeature.ENUM_WRITECASE.NEW_CREATED_FEATURE Then
                            cmd.PutToolkitData(False, "VWMP_FEATURE_AUTOMATION_UPDATE")
                        Else
                            cmd.PutToolkitData(True, "VWMP_FEATURE_AUTOMATION_UPDATE")
                        End If
                    End If
                ElseIf Not CSVFeature.SectionCutPlane Is Nothing Then
                    cmd.PutToolkitData(CSVFeature.SectionCutPlane.X, "SliceCAD_Coord.X")
                    cmd.PutToolkitData(CSVFeature.SectionCutPlane.Y, "SliceCAD_Coord.Y")
                    cmd.PutToolkitData(CSVFeature.SectionCutPlane.Z, "SliceCAD_Coord.Z")
                    cmd.PutToolkitData(CSVFeature.SectionCutPlane.I, "SliceCAD_Vector.X")
                    cmd.PutToolkitData(CSVFeature.SectionCutPlane.J, "SliceCAD_Vector.Y")
                    cmd.PutToolkitData(CSVFeature.SectionCutPlane.K, "SliceCAD_Vector.Z")
                    cmd.PutToolkitData(True, "SliceCAD_Valid")
                End If

                ' The parent set ID is stored under the toolkit key "SET" only when the CSV
                ' feature has a parent set.
                If CSVFeature.ParentCSV_SET IsNot Nothing Then
                    cmd.PutToolkitData(CSVFeature.ParentCSV_SET.ID, "SET")
                End If

                ' The command is recomputed and redrawn only after every toolkit value has been
                ' written.
                cmd.Compute()
                cmd.ReDraw()

                Return True

            Catch ex As Exception
                MessageBox.Show(ex.Message, "Update_VWPointFeature", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

        End Function ' Update_VWPointFeature

        ''' <summary>
        ''' Rewrites each command that references this feature; the commands are looked up by unique
        ''' ID from Feature.PCDCommandsWithReferences in cmd's command list. Returns True whenever
        ''' cmd has a parent list, even when CSVFeature is Nothing and nothing changes. References
        ''' that can no longer be found are skipped.
        ''' </summary>
        Public Function Write_VWPointUpdateReferences(ByRef cmd As PCDLRN.Command, ByRef CSVFeature As ClsCSVFeature) As Boolean

            Write_VWPointUpdateReferences = False

            Try


                Dim locCmds As PCDLRN.Commands = cmd.Parent
                If Not locCmds Is Nothing Then

                    If Not CSVFeature Is Nothing Then
                        ' Update References
                        For Each Ref As oRefID In Feature.PCDCommandsWithReferences

                            ' Stays NOTDEFINED when the command is missing or no arm flag is set.
                            ' The flags are tested in the order master, slave, both, and the first
                            ' one that is set wins.
                            Dim ARMAssignment As ENUM_ARMASSIGNMENT = ENUM_ARMASSIGNMENT.NOTDEFINED
                            Dim refCmd As PCDLRN.Command = locCmds.FindByUniqueID(Ref.UID.Hi, Ref.UID.Lo)
                            If Not refCmd Is Nothing Then
                                If refCmd.MasterArm Then
                                    ARMAssignment = ENUM_ARMASSIGNMENT.ARM1
                                ElseIf refCmd.SlaveArm Then
                                    ARMAssignment = ENUM_ARMASSIGNMENT.ARM2
                                ElseIf refCmd.BothArms Then
                                    ARMAssignment = ENUM_ARMASSIGNMENT.BOTHARMS
                                End If
                            End If

                            ' For an ID of "P1", the new reference text is "P1.ITEM[P1]".
                            Dim sRef As String = Me.ID & ".ITEM[" & Me.ID & "]"
                            If Not refCmd Is Nothing Then
                                ' A dimension block is not retargeted. Its quality criterion is
                                ' recorded into CSVFeature, and then the whole block from start
                                ' location to end location is deleted.
                                If refCmd.Type = PCDLRN.OBTYPE.DIMENSION_START_LOCATION Then
                                    refCmd.Prev()
                                    CSVFeature.Schreibe_QualitätsKriteriumFürCSVFeature(refCmd, ARMAssignment, Ref.CmdID)
                                    ' Each pass finds the start command again by its unique ID and
                                    ' steps one command forward, so it removes whatever now
                                    ' follows the start. The loop ends after it removes the end
                                    ' location, and then the start itself is removed.
                                    Do
                                        refCmd = locCmds.FindByUniqueID(Ref.UID.Hi, Ref.UID.Lo)
                                        refCmd.Next()
                                        If refCmd.Type = PCDLRN.OBTYPE.DIMENSION_END_LOCATION Then
                                            refCmd.Remove()
                                            Exit Do
                                        Else
                                            refCmd.Remove()
                                        End If
                                    Loop
                                    refCmd = locCmds.FindByUniqueID(Ref.UID.Hi, Ref.UID.Lo)
                                    refCmd.Remove()
                                Else
                                    ' Both the displayed text and the expression of the
                                    ' referencing field are set, using the field type and index
                                    ' stored with the reference.
                                    refCmd.PutText(sRef, Ref.FieldType, Ref.Index)
                                    refCmd.SetExpression(sRef, Ref.FieldType, Ref.Index)
                                End If
                            End If

                        Next

                    End If

                    Write_VWPointUpdateReferences = True
                End If

            Catch ex As Exception
                MessageBox.Show(ex.Message, "VW_Point - Write_VWPointUpdateReferences()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try 'Write_VWPointUpdateReferences

        End Function
        ''' <summary>
        ''' Inserts a new command by the inherited creation GUID and fills it through
        ''' Update_VWPointFeature. Because cmd is ByRef, on success the caller's variable points at
        ''' the new command rather than the one passed in.
        ''' </summary>
        Public Function Write_VWPointFeature(ByRef cmd As PCDLRN.Command,
                                             ByVal sVWMP As String,
                                             Optional ByRef CSVFeature As ClsCSVFeature = Nothing) As Boolean

            Write_VWPointFeature = False

            Try

                ' The wrapper is built from the command as it was passed in, before cmd is
                ' replaced. Setting it on Feature also stops Update_VWPointFeature from falling
                ' back to WrappedCmd.
                wCommandToFindAlignment = New ClsCommandWrapper(cmd, Nothing)

                Feature.wCommandToFindAlignment = wCommandToFindAlignment

                ' Without a CSV feature, a blank one marked as changed is created. Because the
                ' parameter is ByRef, that new object is handed back to the caller.
                If CSVFeature Is Nothing Then
                    CSVFeature = New ClsCSVFeature
                    CSVFeature.SetIsChangeStatus()
                End If

                Dim sVWMP_Base As String = String.Empty

                ' Any other sVWMP leaves the base name empty, so the VWMP toolkit value is
                ' XMLPostFix alone.
                Select Case sVWMP
                    Case "VWAA", "TELRILIN_AA"
                        sVWMP_Base = "VWAA"
                    Case "VWAC", "TELRILIN_AC"
                        sVWMP_Base = "VWAC"

                End Select

                Dim locCmds As PCDLRN.Commands = cmd.Parent
                If Not locCmds Is Nothing Then
                    ' If AddByCreationGuid returns Nothing, the method returns False without a
                    ' warning.
                    cmd = locCmds.AddByCreationGuid(m_sCreationGUID, True)
                    If cmd Is Nothing Then
                        Return False
                    End If

                    cmd.PutToolkitData(sVWMP_Base & CSVFeature.XMLPostFix, "VWMP")

                    ' The original sVWMP is passed on, not the base name. So "TELRILIN_AC" does not get
                    ' the ShankMeaurementByOffset flag that "VWAC" gets.
                    If Update_VWPointFeature(cmd, sVWMP, CSVFeature) Then
                        Return True
                    End If

                End If
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Write_VWPointFeature", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try 'Write_VWPointFeature
        End Function

        ''' <summary>
        ''' Builds the MST parameter text for one point and hands it, together with fixed default
        ''' parameters, to ClsVWFeature.Write_ToCSVFile. The type comes from MP: "VWAA" gives "AA"
        ''' and "VWAC" gives "AC". An MP shorter than four characters throws, which is reported as a
        ''' warning and returns False.
        ''' </summary>
        Public Shared Function Write_ToCSVFile(ByRef locCSVWriter As StreamWriter, ByVal VWAA As VW_Point, ByRef iTG As Integer, ByRef iMST As Integer, ByVal CSVSettings As oCSVSettings) As Boolean
            Write_ToCSVFile = False
            Try
                Dim TELRILIN_DefaultParams As New oAllDefaults_TELRILIN
                ' The offset written by this overload is always "0.000", whatever the feature's
                ' own distance is.
                TELRILIN_DefaultParams.AA.TELRILIN_OFFSET_PROBING_PT_AA = "0.000"

                Dim VWMP_Type As String = VWAA.MP.Substring(2, 2)
                Dim sTELRILIN As String = String.Empty
                Dim TELRILIN_Param As AA = Nothing
                Dim sTELRILIN_Params As String = ""

                Select Case VWMP_Type
                    Case "AA"
                        sTELRILIN = "TELRILIN_AA"
                        TELRILIN_Param = TELRILIN_DefaultParams.AA
                        ' The number after MST<n> counts the fields that follow. Example with iMST
                        ' = 7: "MST,MST7,3,TELRILIN_AA,TELRILIN_OFFSET_PROBING_PT_AA,0.000". Adding the
                        ' measure reference raises the count to 5.
                        sTELRILIN_Params = "MST,MST" & iMST & ",3," & sTELRILIN & ",TELRILIN_OFFSET_PROBING_PT_AA," & TELRILIN_Param.TELRILIN_OFFSET_PROBING_PT_AA
                        If VWAA.RMeas IsNot Nothing Then
                            If Not String.IsNullOrEmpty(VWAA.RMeas.IDExport) Then
                                sTELRILIN_Params = "MST,MST" & iMST & ",5," & sTELRILIN & _
                            ",TELRILIN_OFFSET_PROBING_PT_AA," & TELRILIN_Param.TELRILIN_OFFSET_PROBING_PT_AA & ",TELRILIN_MEASURE_REF," & VWAA.RMeas.IDExport
                            End If
                        End If

                    Case "AC"
                        sTELRILIN = "TELRILIN_AC"
                        ' Example with iMST = 4 and IDExport "REF":
                        ' "MST,MST4,3,TELRILIN_AC,TELRILIN_MEASURE_REF,REF".
                        sTELRILIN_Params = "MST,MST" & iMST & ",1,TELRILIN_AC"
                        If VWAA.RMeas IsNot Nothing Then
                            If Not String.IsNullOrEmpty(VWAA.RMeas.IDExport) Then
                                sTELRILIN_Params = "MST,MST" & iMST & ",3,TELRILIN_AC,TELRILIN_MEASURE_REF," & VWAA.RMeas.IDExport
                            End If
                        End If

                End Select

                ' The counter is ByRef and goes up for every call that gets this far, including
                ' types that leave sTELRILIN_Params empty.
                iMST += 1
                ' iTG is passed on by reference, so any change the shared writer makes to it
                ' reaches the caller.
                ClsVWFeature.Write_ToCSVFile(locCSVWriter, VWAA.Feature, TELRILIN_DefaultParams, iTG, CSVSettings, sTELRILIN_Params, Nothing)
                Write_ToCSVFile = True

            Catch ex As Exception
                MessageBox.Show(ex.Message, "VW_Point - Write_ToCSVFile()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try ' Write_ToCSVFile 
        End Function

        ''' <summary>
        ''' Produces the same lines as the other overload, but uses defaults supplied by the caller.
        ''' It also reads the reference from VWAA.Feature.RMeas rather than VWAA.RMeas.
        ''' </summary>
        Public Shared Function Write_ToCSVFile(ByRef locCSVWriter As StreamWriter, TELRILIN_DefaultParams As oAllDefaults_TELRILIN, ByVal VWAA As VW_Point, ByRef iTG As Integer, ByRef iMST As Integer, ByVal CSVSettings As oCSVSettings) As Boolean
            Write_ToCSVFile = False
            Try

                ' This overload takes the type from characters 13–14 of the feature ID, so the ID
                ' must be at least 14 characters long. Only "AA" sets TELRILIN_Param; "AC" is
                ' written as in the overload above.
                Dim sTELRILIN_Type As String = VWAA.Feature.ID.Substring(12, 2)
                Dim sTELRILIN As String = String.Empty
                Dim TELRILIN_Param As AA = Nothing
                Dim sTELRILIN_Params As String = ""

                Select Case sTELRILIN_Type
                    Case "AA"
                        sTELRILIN = "TELRILIN_AA"
                        TELRILIN_Param = TELRILIN_DefaultParams.AA
                    Case "AC"
                        sTELRILIN_Params = "MST,MST" & iMST & ",1,TELRILIN_AC"
                        ' The reference is added when RMeas.ID is non-empty; the value written is
                        ' RMeas.IDExport.
                        If VWAA.Feature.RMeas IsNot Nothing AndAlso Not String.IsNullOrEmpty(VWAA.Feature.RMeas.ID) Then
                            sTELRILIN_Params = "MST,MST" & iMST & ",3,TELRILIN_AC,TELRILIN_MEASURE_REF," & VWAA.Feature.RMeas.IDExport
                        End If
                End Select
                ' Only the "AA" case reaches this block. For example, with iMST = 2 and an offset
                ' of "0.000", the text is
                ' "MST,MST2,3,TELRILIN_AA,TELRILIN_OFFSET_PROBING_PT_AA,0.000".
                If TELRILIN_Param IsNot Nothing Then
                    sTELRILIN_Params = "MST,MST" & iMST & ",3," & sTELRILIN & ",TELRILIN_OFFSET_PROBING_PT_AA," & TELRILIN_Param.TELRILIN_OFFSET_PROBING_PT_AA
                    If VWAA.Feature.RMeas IsNot Nothing Then
                        If Not String.IsNullOrEmpty(VWAA.Feature.RMeas.ID) Then
                            sTELRILIN_Params = "MST,MST" & iMST & ",5," & sTELRILIN & _
                                ",TELRILIN_OFFSET_PROBING_PT_AA," & TELRILIN_Param.TELRILIN_OFFSET_PROBING_PT_AA & ",TELRILIN_MEASURE_REF," & VWAA.Feature.RMeas.IDExport
                        End If
                    End If
                End If

                iMST += 1
                ClsVWFeature.Write_ToCSVFile(locCSVWriter, VWAA.Feature, TELRILIN_DefaultParams, iTG, CSVSettings, sTELRILIN_Params, Nothing)
                Write_ToCSVFile = True

            Catch ex As Exception
                MessageBox.Show(ex.Message, "VW_Point - Write_ToCSVFile()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try ' Write_ToCSVFile 
        End Function

        ''' <summary>
        ''' Reads the whole command first, so Feature, RMeas, SliceCADPlane and WrappedCmd are
        ''' replaced as a side effect. Returns an empty string when no text contains "RPS_" in any
        ''' letter case, or when the check throws.
        ''' </summary>
        Public Function ReadTheRPSComment(cmd As PCDLRN.Command) As String

            Dim ID As String = String.Format(CultureInfo.CurrentCulture, "{0} - {1}", NameOf(VW_Point), NameOf(ReadTheRPSComment))
            ReadTheRPSComment = String.Empty
            ' Full Read als Basis
            Try
                Read_FromCommand_VWPointFeature(cmd, Nothing)
                ' Prüfungsreihenfolge T1, dann T2, dann T3
                If Not String.IsNullOrEmpty(Feature.T1) AndAlso Feature.T1.Contains("RPS_", StringComparison.OrdinalIgnoreCase) Then
                    ReadTheRPSComment = Feature.T1
                ElseIf Not String.IsNullOrEmpty(Feature.T2) AndAlso Feature.T2.Contains("RPS_", StringComparison.OrdinalIgnoreCase) Then
                    ReadTheRPSComment = Feature.T2
                ElseIf Not String.IsNullOrEmpty(Feature.T3) AndAlso Feature.T3.Contains("RPS_", StringComparison.OrdinalIgnoreCase) Then
                    ReadTheRPSComment = Feature.T3
                End If
            Catch ex As Exception
                MessageBox.Show(ex.Message, ID, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Function

        ''' <summary>
        ''' Rebuilds this point from the command's toolkit data. The optional feature is passed to
        ''' Read_VWFeature for comparison. If any read throws, a warning is shown and the method
        ''' returns False.
        ''' </summary>
        Public Function Read_FromCommand_VWPointFeature(cmd As PCDLRN.Command, Optional VWFeatureToCompare As ClsVWFeature = Nothing) As Boolean

            Read_FromCommand_VWPointFeature = False

            Try

                WrappedCmd = New ClsCommandWrapper(cmd, Nothing)

                ' Feature must be replaced before ID is set below, because ID writes into
                ' whichever Feature is current.
                Feature = ClsVWFeature.Read_VWFeature("", cmd, Me, VWFeatureToCompare, False)

                Me.ID = cmd.ID
                MP = CStr(cmd.GetToolkitData("VWMP"))
                SetID = CStr(cmd.GetToolkitData("Set"))

                RMeas.ID = CStr(cmd.GetToolkitData("RELATIVEMEASUREFEATURE"))
                RMeas.IDX = CStr(cmd.GetToolkitData("RELATIVEMEASUREFEATUREX"))
                RMeas.IDY = CStr(cmd.GetToolkitData("RELATIVEMEASUREFEATUREY"))
                RMeas.IDZ = CStr(cmd.GetToolkitData("RELATIVEMEASUREFEATUREZ"))
                RMeas.Type = CType(cmd.GetToolkitData("RMEASTYPE"), oRMEAS.RMEAS_TYPE)

                ' Each toolkit string is parsed by Read_DoubleValueFromTKCommand into the plane
                ' held by this point.
                SliceCADPlane.X = ClsVWFeature.Read_DoubleValueFromTKCommand(CStr(cmd.GetToolkitData("SliceCAD_Coord.X")))
                SliceCADPlane.Y = ClsVWFeature.Read_DoubleValueFromTKCommand(CStr(cmd.GetToolkitData("SliceCAD_Coord.Y")))
                SliceCADPlane.Z = ClsVWFeature.Read_DoubleValueFromTKCommand(CStr(cmd.GetToolkitData("SliceCAD_Coord.Z")))
                SliceCADPlane.I = ClsVWFeature.Read_DoubleValueFromTKCommand(CStr(cmd.GetToolkitData("SliceCAD_Vector.X")))
                SliceCADPlane.J = ClsVWFeature.Read_DoubleValueFromTKCommand(CStr(cmd.GetToolkitData("SliceCAD_Vector.Y")))
                SliceCADPlane.K = ClsVWFeature.Read_DoubleValueFromTKCommand(CStr(cmd.GetToolkitData("SliceCAD_Vector.Z")))


                ' Copies the relative-measure IDs and type into the freshly read Feature, so
                ' Feature.RMeas matches what was read into this point's RMeas.
                Feature.RMeas.ID = RMeas.ID
                Feature.RMeas.IDX = RMeas.IDX
                Feature.RMeas.IDY = RMeas.IDY
                Feature.RMeas.IDZ = RMeas.IDZ

                Feature.RMeas.Type = RMeas.Type

                Read_FromCommand_VWPointFeature = True

            Catch ex As Exception
                MessageBox.Show(ex.Message, "Read_FromCommand_VWPointFeature", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try 'Read_FromCommand_VWPointFeature
        End Function

        ''' <summary>
        ''' Builds the CSV feature for this point from the state left by
        ''' Read_FromCommand_VWPointFeature, adds its MST parameters and fills RMeas.IDExport. If a
        ''' step after the base conversion throws, the warning is shown and the partly filled
        ''' feature is returned.
        ''' </summary>
        Public Function Convert_ToCSVFeature(Parent As Object,
                                             Optional ByRef _PlaneCnt As Integer = -1) As ClsCSVFeature


            Convert_ToCSVFeature = Nothing

            Try
                Convert_ToCSVFeature = Feature.Convert_ToCSVFeature(Parent, -1)
                Convert_ToCSVFeature.WrappedCmd = WrappedCmd

                Dim locCSV_MST As New oCSV_MST
                Select Case MP
                    Case "VWAA"
                        ' The format "{0,6:0.000}" right-aligns to a width of six, so a distance
                        ' of 1.5 becomes " 1.500".
                        locCSV_MST.ParamPairs.Add(New oParamPair("TELRILIN_OFFSET_PROBING_PT_AA", String.Format("{0,6:0.000}", Feature.Distance)))
                    Case "VWAC"
                        ' The slice plane feature is built only when the caller passes a counter;
                        ' the default of -1 skips it. The counter is ByRef, so plane numbering
                        ' continues across calls.
                        If _PlaneCnt <> -1 Then
                            Dim VWPCmp As Match = ProcessThePPCommands.SharedRegex.SharedCompiledRegex.RegexVW.Match(Me.ID)
                            Dim sZone As String = Me.ID
                            If VWPCmp.Success Then
                                ' The zone is characters two to five of the ID. For example, zone
                                ' "ABCD" with the counter raised from 6 to 7 gives
                                ' "EABCD0007_____". Coordinates get three decimals and vector
                                ' parts seven, and the layer is "1" for Symmetrical features, else
                                ' "0".
                                _PlaneCnt += 1
                                sZone = Me.ID.Substring(1, 4)
                                Dim locPlaneCSVF As New ClsCSVFeature With
                                        {
                                            .CSVFeatureName = "E" & sZone & _PlaneCnt.ToString.PadLeft(4, "0"c) & "_____",
                                            .X = SliceCADPlane.X.ToString("F3"),
                                            .Y = SliceCADPlane.Y.ToString("F3"),
                                            .Z = SliceCADPlane.Z.ToString("F3"),
                                            .I = SliceCADPlane.I.ToString("F7"),
                                            .J = SliceCADPlane.J.ToString("F7"),
                                            .K = SliceCADPlane.K.ToString("F7"),
                                            .PCDFeatureBitmapSourceUri = Resources.GlobalImageSourceUriClass.auto_plane_feature,
                                            .Thick = String.Empty,
                                            .Layer = If(Symmetrical, "1", "0")
                                        }
                                ' The property setter also stores the plane feature on Feature.
                                SliceCADPlaneCSVFeature = locPlaneCSVF
                            End If
                        End If

                End Select

                Convert_ToCSVFeature.ParentCSV_SET.ID = SetID

                ' For RMEAS_MULTI the last non-empty of IDX, IDY and IDZ wins, so IDX "a" with IDZ
                ' "c" exports "c". Any other type keeps the IDExport value already present.
                If RMeas.Type = oRMEAS.RMEAS_TYPE.RMEAS_SINGLE Then
                    RMeas.IDExport = RMeas.ID
                ElseIf RMeas.Type = oRMEAS.RMEAS_TYPE.RMEAS_MULTI Then
                    If Not String.IsNullOrEmpty(RMeas.IDX) Then
                        RMeas.IDExport = RMeas.IDX
                    End If
                    If Not String.IsNullOrEmpty(RMeas.IDY) Then
                        RMeas.IDExport = RMeas.IDY
                    End If
                    If Not String.IsNullOrEmpty(RMeas.IDZ) Then
                        RMeas.IDExport = RMeas.IDZ
                    End If
                End If

                If Not String.IsNullOrEmpty(RMeas.IDExport) Then

                    ' A reference like "FEAT[REF]" splits into three pieces and is reduced to
                    ' "REF". Text without brackets gives a single piece and is kept whole.
                    Dim Arr() As String = RMeas.IDExport.Split(s_splitChars)

                    If Arr.Length = 3 Then
                        RMeas.IDExport = Arr(1)
                    End If

                    ' A string value ignores the "0.000" part of the format but is still
                    ' right-aligned to six characters, so "REF" is written as "   REF".
                    locCSV_MST.ParamPairs.Add(New oParamPair("TELRILIN_MEASURE_REF", String.Format("{0,6:0.000}", RMeas.IDExport)))
                End If

                Convert_ToCSVFeature.MST = locCSV_MST

                ' This icon is set last, so it replaces any icon the base conversion assigned.
                Convert_ToCSVFeature.PCDFeatureBitmapSourceUri = Resources.GlobalImageSourceUriClass.auto_vector_feature

            Catch ex As Exception
                MessageBox.Show(ex.Message, "Convert_ToCSVFeature", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try 'Convert_ToCSVFeature
        End Function

        ''' <summary>
        ''' Remembers the CSV feature for Update_VWPointFeature and replaces Feature with the
        ''' converted one. Feature becomes Nothing if that result is not a ClsVWFeature. Returns
        ''' this same instance.
        ''' </summary>
        Public Function Create_FromCSVFeature(CSVFeature As ClsCSVFeature) As IVWFeature Implements IVWFeature.Create_FromCSVFeature
            _CSVFeature = CSVFeature
            Feature = TryCast(Feature.Create_FromCSVFeature(CSVFeature), ClsVWFeature)
            ClsVWFeature.CSVSettings = _CSVSettings
            Return Me
        End Function

        Public Overrides Function ToString() As String
            Return Me.ID
        End Function
    End Class

End Namespace
