' Maps one VWGA-type hole feature between a PCDLRN command's toolkit data, an editable CSV feature
' row and an MST line of the CSV export. Read_VWGAFeature and Read_FromCommand_VWHoleFeature pull
' diameters and vectors from the command and copy them into the shared Feature object.
' Create_FromCSVFeature goes the other way and fills the same properties from a CSV row.
' Write_VWGAFeature inserts a new command by creation GUID, tags it with a VWMP value and then
' calls Update_VWHoleFeature to write the values back and recompute. Write_ToCSVFile turns the
' object into an MST line and hands it to ClsVWFeature for output. Each read, write and convert
' method catches its exceptions, shows them in a message box and does not rethrow.
Imports System.Windows
Imports Common.PCDWrapper
Imports PCDLRN
Imports Common.BasisKlassen
Imports Common.CommonEnumerations
Imports Common.ProcessIPDFile.ProcessIPDFile
Imports Common.SerializableCommentClasses

Namespace ProcessINSFile
''' <summary>
''' Adds an inner and an outer diameter plus axis and plane vectors to VW_HOLE. The hole parameters
''' it sets (spacers, depths, search mode, stamped checks, thickness) are members inherited from the
''' base.
''' </summary>
Public Class VW_GA
    Inherits VW_HOLE

    ''' <summary>
    ''' CSVSettings goes to VW_HOLE. Create_FromCSVFeature later copies Me.CSVSettings into the
    ''' shared ClsVWFeature.CSVSettings.
    ''' </summary>
    Public Sub New(CSVSettings As oCSVSettings)
        MyBase.New(CSVSettings)

    End Sub

    ''' <summary>
    ''' Wrapper around the command last passed to Read_VWGAFeature, which is the only method here
    ''' that sets it. Update_VWHoleFeature hands it to Feature as the alignment-search command for
    ''' newly created features, and Convert_ToCSVFeature copies it onto the CSV row.
    ''' </summary>
    Private _WrappedCmd As ClsCommandWrapper
    Public Property WrappedCmd As ClsCommandWrapper
        Get
            Return _WrappedCmd
        End Get
        Set(value As ClsCommandWrapper)
            _WrappedCmd = value
        End Set
    End Property

#Region "VWGA Public Properties"

    ''' <summary>
    ''' Overloads hides a base member of the same name. XML serialization stores this one under the
    ''' element MyCreationGUID, and both read methods fill it from the command's CreationGUID
    ''' toolkit entry.
    ''' </summary>
    <System.Xml.Serialization.XmlElement(ElementName:="MyCreationGUID")>
    Public Overloads Property CreationGUID As String

    ''' <summary>
    ''' Create_FromCSVFeature sets the theoretical and measured axis from the same I1/J1/K1 of the
    ''' row. Only a read from a command can give them different values.
    ''' </summary>
    Public Overloads Property TheoAxisVector As New oIJK

    Public Overloads Property MeasAxisVector As New oIJK

    ''' <summary>
    ''' Plane vectors come from I2/J2/K2 of a CSV row, or from the PinVector toolkit keys in
    ''' Read_FromCommand_VWHoleFeature. Read_VWGAFeature leaves them untouched.
    ''' </summary>
    Public Overloads Property TheoPlaneVector As New oIJK

    Public Overloads Property MeasPlaneVector As New oIJK

    ''' <summary>
    ''' TheoDiameter corresponds to Var1 and TheoOuterDiameter to Var2, both in Feature and in the
    ''' CSV row. The measured diameters are written to the command alongside them but are not copied
    ''' into Feature.
    ''' </summary>
    <Xml.Serialization.XmlElement(ElementName:="TheoDiameter")>
    Public Overloads Property TheoDiameter As Double

    <Xml.Serialization.XmlElement(ElementName:="MeasDiameter")>
    Public Overloads Property MeasDiameter As Double

    <Xml.Serialization.XmlElement(ElementName:="TheoOuterDiameter")>
    Public Overloads Property TheoOuterDiameter As Double

    <Xml.Serialization.XmlElement(ElementName:="MeasOuterDiameter")>
    Public Overloads Property MeasOuterDiameter As Double
#End Region

#Region "VWGA Read Methods"
    ''' <summary>
    ''' Fills the object with the data from a VW command with VWMP "VWGA"
    ''' </summary>
    ''' <param name="cmd"></param>
    ''' <param name="VWFeatureToCompare"></param>
    ''' <returns></returns>
    Public Function Read_VWGAFeature(ByVal cmd As Command, Optional ByVal VWFeatureToCompare As ClsVWFeature = Nothing) As Boolean

        Dim bReturn As Boolean = False
        Dim tmpID, tmpUniqueID As Integer

        Try

            ' The wrapper is built first, so WrappedCmd refers to this command even if a later
            ' toolkit read throws.
            WrappedCmd = New ClsCommandWrapper(cmd, Nothing)

            With cmd

                Me.ID = .ID
                Me.CreationGUID = .GetToolkitData("CreationGUID")

                ' GetUniqueID returns both halves through ByRef arguments, and they are stored as
                ' the Hi and Lo parts of UID.
                .GetUniqueID(tmpID, tmpUniqueID)
                Me.UID.Hi = tmpID
                Me.UID.Lo = tmpUniqueID

                ' VWMP holds the tag written by Write_VWGAFeature, such as VWGA followed by the
                ' CSV post-fix. Write_ToCSVFile later takes the two characters at index 2 of it.
                Me.MP = .GetToolkitData("VWMP")

                ' The generic feature data is read before the specific fields, so the assignments
                ' into Me.Feature further down land on the object created here. VWFeatureToCompare
                ' is passed through unchanged.
                Me.Feature = ClsVWFeature.Read_VWFeature("",
                                                         cmd,
                                                         Me,
                                                         VWFeatureToCompare:=VWFeatureToCompare)

                ' Numeric entries go through Read_DoubleValueFromTKCommand. The RMeas IDs,
                ' thickness, distance and spacer values below are assigned without it.
                Me.TheoDiameter = Read_DoubleValueFromTKCommand(.GetToolkitData("TheoDiameter"))
                Me.MeasDiameter = Read_DoubleValueFromTKCommand(.GetToolkitData("MeasDiameter"))

                Me.TheoOuterDiameter = Read_DoubleValueFromTKCommand(.GetToolkitData("TheoOuterDiameter"))
                Me.MeasOuterDiameter = Read_DoubleValueFromTKCommand(.GetToolkitData("MeasOuterDiameter"))

                Me.TheoAxisVector.I = Read_DoubleValueFromTKCommand(.GetToolkitData("TheoAxisVector.X"))
                Me.TheoAxisVector.J = Read_DoubleValueFromTKCommand(.GetToolkitData("TheoAxisVector.Y"))
                Me.TheoAxisVector.K = Read_DoubleValueFromTKCommand(.GetToolkitData("TheoAxisVector.Z"))

                Me.MeasAxisVector.I = Read_DoubleValueFromTKCommand(.GetToolkitData("MeasAxisVector.X"))
                Me.MeasAxisVector.J = Read_DoubleValueFromTKCommand(.GetToolkitData("MeasAxisVector.Y"))
                Me.MeasAxisVector.K = Read_DoubleValueFromTKCommand(.GetToolkitData("MeasAxisVector.Z"))

                Me.RMeas.IDX = .GetToolkitData("RmeasFeatureXUI")
                Me.RMeas.IDY = .GetToolkitData("RmeasFeatureYUI")
                Me.RMeas.IDZ = .GetToolkitData("RmeasFeatureZUI")

                Me.ActlThickness = .GetToolkitData("ActlThickness")
                Me.ThicknessToggle = .GetToolkitData("ThicknessToggle")

                ' HOLE_Search is stored as a number and cast to the ENUM_SUCHLAUF member with that
                ' value. For example, 1 becomes the member whose value is 1.
                Me.HOLE_Search = CType(Read_DoubleValueFromTKCommand(.GetToolkitData("HOLE_Search")), oCSVSettings.ENUM_SUCHLAUF)

                Me.HOLE_CheckStamped = Read_BooleanValueFromTKCommand(.GetToolkitData("HOLE_CheckStamped"))
                Me.HOLE_CheckDistanceStamped = Read_DoubleValueFromTKCommand(.GetToolkitData("HOLE_CheckDistanceStamped"))
                Me.HOLE_ShowErrorMessageIfNotStamped = Read_BooleanValueFromTKCommand(.GetToolkitData("HOLE_ShowErrorMessageIfNotStamped"))

                Me.SafeDistance = .GetToolkitData("SafeDistance")
                Me.LongDepth = .GetToolkitData("LongDepth")
                Me.ShortDepth = .GetToolkitData("ShortDepth")
                Me.LongSpacer = .GetToolkitData("LongSpacer")
                Me.ShortSpacer = .GetToolkitData("ShortSpacer")

                ' Feature receives the diameters as Var1/Var2 and the thickness settings, so code
                ' that works on Feature alone sees the values read here.
                Me.Feature.Var1 = Me.TheoDiameter
                Me.Feature.Var2 = Me.TheoOuterDiameter

                Me.Feature.ActlThickness = Me.ActlThickness
                Me.Feature.ThicknessToggle = Me.ThicknessToggle

                ' ShortDepth and ShortSpacer become the TELRILIN probing offset and plane
                ' distance. LongDepth, LongSpacer and SafeDistance have no counterpart in Feature.
                Me.Feature.TELRILIN_OFFSET_PROBING_PT = Me.ShortDepth
                Me.Feature.TELRILIN_DIST_PLANE_PT = Me.ShortSpacer

            End With


            bReturn = True

        Catch ex As Exception
            ' On any failure the method shows the message and returns False. Fields assigned
            ' before the failing line keep their new values.
            System.Windows.MessageBox.Show(ex.Message,
                                           "VW_GA - Read_VWGAFeature()",
                                           MessageBoxButton.OK,
                                           MessageBoxImage.Exclamation)
        End Try

        Return bReturn

    End Function

    ''' <summary>
    ''' Actualize a VWGA-Feature writes V1 and V2 on the PCD side
    ''' </summary>
    ''' <param name="cmd"></param>
    ''' <param name="CSVFeature"></param>
    ''' <returns></returns>
    Public Overrides Function Update_VWHoleFeature(ByRef cmd As Command, ByRef CSVFeature As ClsCSVFeature) As Boolean

        Dim bReturn As Boolean = False

        Try
            ' When WriteCase is NEW_CREATED_FEATURE, this replaces the alignment wrapper that
            ' Write_VWGAFeature assigned to Feature just before calling here. For other write
            ' cases, Feature keeps the wrapper it already had.
            If WriteCase = ENUM_WRITECASE.NEW_CREATED_FEATURE Then
                Feature.wCommandToFindAlignment = WrappedCmd
            End If

            ' The base writes the common hole data first, and its result is not checked.
            MyBase.Update_VWHoleFeature(cmd, CSVFeature)

            Dim tmpMessStrategyName As String = CSVFeature.GetMessStrategyName

            ' Each diameter pair is written only when its change flag is set, and the flag is
            ' cleared afterwards. A second call with the same CSVFeature therefore writes nothing
            ' for that pair unless the flag is set again.
            If CSVFeature.IsChangeOn_VAR1 Then
                cmd.PutToolkitData(Me.TheoDiameter, "TheoDiameter")
                cmd.PutToolkitData(Me.MeasDiameter, "MeasDiameter")
                CSVFeature.IsChangeOn_VAR1 = False
            End If

            If CSVFeature.IsChangeOn_VAR2 Then
                cmd.PutToolkitData(Me.TheoOuterDiameter, "TheoOuterDiameter")
                cmd.PutToolkitData(Me.MeasOuterDiameter, "MeasOuterDiameter")
                CSVFeature.IsChangeOn_VAR2 = False
            End If

            ' Compute and ReDraw run after all toolkit writes, so the command reflects the new
            ' values before Feature.Write_ACTL runs.
            cmd.Compute()
            cmd.ReDraw()

            Feature.Write_ACTL(cmd)

            bReturn = True

        Catch ex As Exception
            System.Windows.MessageBox.Show(ex.Message,
                                    "Update_VWHoleFeature",
                                    MessageBoxButton.OK,
                                    MessageBoxImage.Exclamation)
        End Try

        Return bReturn

    End Function

#End Region

#Region "VWGA Write Methods"
    ''' <summary>
    ''' Uses a fresh ClsCSVFeature, so the strategy name comes from that default object. The other
    ''' overload decides whether that name is one of the three supported ones.
    ''' </summary>
    Public Function Write_VWGAFeature(ByRef cmd As Command) As Boolean

        Dim bReturn As Boolean = False
        Try
            bReturn = Write_VWGAFeature(cmd, New ClsCSVFeature)

        Catch ex As Exception
            System.Windows.MessageBox.Show(ex.Message,
                                           "Write_VWGAFeature()",
                                           MessageBoxButton.OK,
                                           MessageBoxImage.Exclamation)
        End Try

        Return bReturn

    End Function

    ''' <summary>
    ''' Write a new VWGA-feature to the PCD
    ''' </summary>
    ''' <param name="cmd"></param>
    ''' <returns></returns>
    Public Function Write_VWGAFeature(ByRef cmd As Command, ByRef CSVFeature As ClsCSVFeature) As Boolean

        Dim bReturn As Boolean = False

        Try

            ' The alignment wrapper is built from the command passed in, before cmd is replaced by
            ' the newly added command below.
            wCommandToFindAlignment = New ClsCommandWrapper(cmd, Nothing)
            Feature.wCommandToFindAlignment = wCommandToFindAlignment

            ' The parent collection is taken now because cmd itself is reassigned further down.
            Dim cmds As Commands = cmd.Parent

            Dim StartTime As System.DateTime = DateTime.Now


            Dim tmpMessStrategyName As String = CSVFeature.GetMessStrategyName
            Select Case tmpMessStrategyName

                Case "TELRILIN_GA", "TELRILIN_GB", "TELRILIN_GD"
                    ' AddByCreationGuid inserts a command using m_sCreationGUID. Since cmd is
                    ' ByRef, the caller's variable also ends up referring to the result.
                    cmd = cmds.AddByCreationGuid(m_sCreationGUID, True)

                Case Else
                    ' Any other strategy name stops the write with a message and False, before
                    ' anything is added.
                    System.Windows.MessageBox.Show(" Write_VWGAFeature - Not supported MessStrategie: " & tmpMessStrategyName)
                    Return False

            End Select


            ' A missing new command returns False without a message.
            If cmd Is Nothing Then
                Return False
            End If

            With cmd

                ' For example, "TELRILIN_GB" becomes "VWGB" followed by XMLPostFix. Write_ToCSVFile
                ' recovers "GB" from this value.
                Select Case tmpMessStrategyName
                    Case "TELRILIN_GA"
                        .PutToolkitData("VWGA" & CSVSettings.XMLPostFix, "VWMP")
                    Case "TELRILIN_GB"
                        .PutToolkitData("VWGB" & CSVSettings.XMLPostFix, "VWMP")
                    Case "TELRILIN_GD"
                        .PutToolkitData("VWGD" & CSVSettings.XMLPostFix, "VWMP")
                End Select

                ' SetIsChangeStatus runs before Update_VWHoleFeature, which writes each diameter
                ' pair only when its IsChangeOn flag is set.
                CSVFeature.SetIsChangeStatus()

                If Update_VWHoleFeature(cmd, CSVFeature) Then

                    ' Timing covers the insertion and the update. The trace shows whole seconds
                    ' padded to two digits and milliseconds to three, so 1.5 s appears as 01.500
                    ' and 12.034 s as 12.034.
                    Dim EndTime As System.DateTime = DateTime.Now
                    Dim ProcessingTime As TimeSpan = (New TimeSpan(EndTime.Ticks - StartTime.Ticks))

                    System.Diagnostics.Trace.WriteLine("Write_VWGAFeature - VWGA " & .ID & ": " & CLng(System.Math.Floor(ProcessingTime.TotalSeconds)).ToString.PadLeft(2, "0"c) & "." & ProcessingTime.Milliseconds.ToString.PadLeft(3, "0"c))

                    bReturn = True

                End If

            End With

        Catch ex As Exception
            System.Windows.MessageBox.Show(ex.Message,
                                           "Write_VWGAFeature()",
                                           MessageBoxButton.OK,
                                           MessageBoxImage.Exclamation)
        End Try

        Return bReturn

    End Function
#End Region

    ''' <summary>
    ''' Builds a CSV row from Feature, then overrides the name and Var1/Var2 with this object's ID
    ''' and theoretical diameters. The diameters use three decimals in the current culture, so 8.5
    ''' becomes 8.500. The method returns Nothing if anything throws.
    ''' </summary>
    Public Overloads Function Convert_ToCSVFeature() As ClsCSVFeature

        Dim oCSVF As ClsCSVFeature = Nothing

        Try
            With New ClsCSVFeature

                Dim tmpCSVF As ClsCSVFeature = Feature.Convert_ToCSVFeature(Me,
                                                                            -1)

                ' The row gets this object's WrappedCmd, which is set by Read_VWGAFeature.
                tmpCSVF.WrappedCmd = Me.WrappedCmd

                tmpCSVF.CSVFeatureName = Me.ID
                tmpCSVF.Var1 = String.Format("{0,0:0.000}", Me.TheoDiameter)
                tmpCSVF.Var2 = String.Format("{0,0:0.000}", Me.TheoOuterDiameter)

                tmpCSVF.PCDFeatureBitmapSourceUri = Common.Resources.GlobalImageSourceUriClass.auto_polygon_feature

                oCSVF = tmpCSVF

            End With

        Catch ex As Exception
            System.Windows.MessageBox.Show(ex.Message & vbCrLf & vbCrLf & ID,
                                           "Convert_ToCSVFeature",
                                           MessageBoxButton.OK,
                                           MessageBoxImage.Exclamation)
        End Try

        Return oCSVF

    End Function

    ''' <summary>
    ''' Fills this object from a CSV row and always returns Me. On an exception, properties set
    ''' before the failing line keep their new values.
    ''' </summary>
    Public Overloads Function Create_FromCSVFeature(CSVFeature As ClsCSVFeature) As IVWFeature

        Try

            MyBase.Create_FromCSVFeature(CSVFeature)

            ' ClsVWFeature.CSVSettings is accessed through the type and is therefore Shared, so
            ' this assignment affects every ClsVWFeature, not just this object's Feature.
            ClsVWFeature.CSVSettings = Me.CSVSettings

            Me.ShortSpacer = CSVFeature.GetTELRILIN_DIST_PLANE_PT
            Me.ShortDepth = CSVFeature.GetTELRILIN_OFFSET_PROBING()
            ' The long values are derived: LongSpacer is ShortSpacer + 2, so a plane distance of 3
            ' gives 5. LongDepth and SafeDistance are fixed at 3.5 and 10.
            Me.LongSpacer = Me.ShortSpacer + 2
            Me.LongDepth = 3.5
            Me.SafeDistance = 10

            Me.TheoAxisVector = New oIJK(CSVFeature.I1,
                                       CSVFeature.J1,
                                       CSVFeature.K1)

            ' The measured vectors and diameters start as separate objects holding the same values
            ' as the theoretical ones from the row.
            Me.MeasAxisVector = New oIJK(CSVFeature.I1,
                                       CSVFeature.J1,
                                       CSVFeature.K1)

            Me.TheoPlaneVector = New oIJK(CSVFeature.I2,
                                        CSVFeature.J2,
                                        CSVFeature.K2)

            Me.MeasPlaneVector = New oIJK(CSVFeature.I2,
                                        CSVFeature.J2,
                                        CSVFeature.K2)

            ' Var1 and Var2 are converted implicitly to Double. Text that cannot be read as a
            ' number throws here, and the remaining assignments are skipped.
            Me.TheoDiameter = CSVFeature.Var1
            Me.MeasDiameter = CSVFeature.Var1
            Me.TheoOuterDiameter = CSVFeature.Var2
            Me.MeasOuterDiameter = CSVFeature.Var2

        Catch ex As Exception
            System.Windows.MessageBox.Show(ex.Message & vbCrLf & vbCrLf & ID,
                          "Convert_ToCSVFeature",
                          MessageBoxButton.OK,
                          MessageBoxImage.Exclamation)
        End Try

        Return Me

    End Function

    ''' <summary>
    ''' The base reads the common data first and its result is not checked. This class's diameters
    ''' and vectors are then read from the same command.
    ''' </summary>
    Public Overrides Function Read_FromCommand_VWHoleFeature(cmd As Command, ByRef Parent As IVWFeature, Optional ByVal VWFeatureToCompare As ClsVWFeature = Nothing) As Boolean
        Dim bReturn As Boolean = False

        Try

            MyBase.Read_FromCommand_VWHoleFeature(cmd, Parent, VWFeatureToCompare)

            CreationGUID = cmd.GetToolkitData("CreationGUID")

            TheoDiameter = Read_DoubleValueFromTKCommand(cmd.GetToolkitData("TheoDiameter"))
            MeasDiameter = Read_DoubleValueFromTKCommand(cmd.GetToolkitData("MeasDiameter"))

            TheoOuterDiameter = Read_DoubleValueFromTKCommand(cmd.GetToolkitData("TheoOuterDiameter"))
            MeasOuterDiameter = Read_DoubleValueFromTKCommand(cmd.GetToolkitData("MeasOuterDiameter"))

            TheoAxisVector.I = Read_DoubleValueFromTKCommand(cmd.GetToolkitData("TheoAxisVector.X"))
            MeasAxisVector.I = Read_DoubleValueFromTKCommand(cmd.GetToolkitData("MeasAxisVector.X"))

            TheoAxisVector.J = Read_DoubleValueFromTKCommand(cmd.GetToolkitData("TheoAxisVector.Y"))
            MeasAxisVector.J = Read_DoubleValueFromTKCommand(cmd.GetToolkitData("MeasAxisVector.Y"))

            TheoAxisVector.K = Read_DoubleValueFromTKCommand(cmd.GetToolkitData("TheoAxisVector.Z"))
            MeasAxisVector.K = Read_DoubleValueFromTKCommand(cmd.GetToolkitData("MeasAxisVector.Z"))

            ' In the toolkit data, the plane vectors are stored under the TheoPinVector and
            ' MeasPinVector keys, not under a PlaneVector name.
            TheoPlaneVector.I = Read_DoubleValueFromTKCommand(cmd.GetToolkitData("TheoPinVector.X"))
            MeasPlaneVector.I = Read_DoubleValueFromTKCommand(cmd.GetToolkitData("MeasPinVector.X"))

            TheoPlaneVector.J = Read_DoubleValueFromTKCommand(cmd.GetToolkitData("TheoPinVector.Y"))
            MeasPlaneVector.J = Read_DoubleValueFromTKCommand(cmd.GetToolkitData("MeasPinVector.Y"))

            TheoPlaneVector.K = Read_DoubleValueFromTKCommand(cmd.GetToolkitData("TheoPinVector.Z"))
            MeasPlaneVector.K = Read_DoubleValueFromTKCommand(cmd.GetToolkitData("MeasPinVector.Z"))

            ' Feature receives the theoretical axis as its slot vector and the diameters as
            ' Var1/Var2, the same Var1/Var2 mapping that Read_VWGAFeature uses.
            Feature.SlotVectorTheo = TheoAxisVector
            Feature.Var1 = TheoDiameter
            Feature.Var2 = TheoOuterDiameter

            bReturn = True

            bReturn = True

        Catch ex As Exception
            System.Windows.MessageBox.Show(ex.Message,
                                           "VW_GA - Read_FromCommand_VWHoleFeature()",
                                           MessageBoxButton.OK,
                                           MessageBoxImage.Exclamation)
        End Try

        Return bReturn

    End Function

    ''' <summary>
    ''' Uses a new default TELRILIN parameter set with IsT1WrittenToTheCSVFile set to True and
    ''' delegates to the other overload. iTG and iMST are ByRef, so the caller's counters advance.
    ''' </summary>
    Public Shared Function Write_ToCSVFile(ByRef locCSVWriter As System.IO.StreamWriter, VWGA As VW_GA, ByRef iTG As Integer, ByRef iMST As Integer, CSVSettings As oCSVSettings) As Boolean

        Dim bReturn As Boolean = False

        Try
            Dim TELRILIN_DefaultParams As New oAllDefaults_TELRILIN
            TELRILIN_DefaultParams.IsT1WrittenToTheCSVFile = True

            bReturn = Write_ToCSVFile(locCSVWriter, TELRILIN_DefaultParams, VWGA, iTG, iMST, CSVSettings)

        Catch ex As Exception
            System.Windows.MessageBox.Show(ex.Message,
                                           "VW_GA - Write_ToCSVFile(1)",
                                           MessageBoxButton.OK,
                                           MessageBoxImage.Exclamation)
        End Try

        Return bReturn

    End Function

    ''' <summary>
    ''' Builds the MST line for this feature and passes it, together with Feature, to
    ''' ClsVWFeature.Write_ToCSVFile. The probing offset and plane distance in the line come from
    ''' the GA entry of TELRILIN_DefaultParams, not from this object's ShortDepth or ShortSpacer.
    ''' </summary>
    Public Shared Function Write_ToCSVFile(ByRef locCSVWriter As System.IO.StreamWriter, TELRILIN_DefaultParams As oAllDefaults_TELRILIN, VWGA As VW_GA, ByRef iTG As Integer, ByRef iMST As Integer, CSVSettings As oCSVSettings) As Boolean

        Dim bReturn As Boolean = False

        Try

            Dim GA As DG = TELRILIN_DefaultParams.GA
            ' MP must be at least four characters long. For VWGB plus post-fix this yields GB,
            ' giving the strategy TELRILIN_GB. A shorter or missing MP throws, and the method
            ' returns False.
            Dim stmp As String = VWGA.MP.Substring(2, 2)

            'BB -- 07-10-2022 
            Dim sTheLine As String = "MST,MST" & iMST & ",5,TELRILIN_" & stmp & ",TELRILIN_OFFSET_PROBING_PT," & GA.TELRILIN_OFFSET_PROBING_PT & ",TELRILIN_DIST_PLANE_PT," & GA.TELRILIN_DIST_PLANE_PT

            ' The count after the MST number is the number of fields that follow. It is 5 for the
            ' strategy plus two name/value pairs, and 7 when TELRILIN_MEASURE_REF and its ID are
            ' appended.
            If VWGA.Feature.RMeas IsNot Nothing Then
                'Add the TELRILIN_MEASURE_REF Parameter
                If Not String.IsNullOrEmpty(VWGA.Feature.RMeas.ID) Then
                    ' The reference ID is taken from Feature.RMeas. With iMST = 4, MP starting
                    ' VWGA and RMeas ID R1, the line reads
                    ' MST,MST4,7,TELRILIN_GA,TELRILIN_OFFSET_PROBING_PT,offset,TELRILIN_DIST_PLANE_PT,distance,TELRILIN_MEASURE_REF,R1.
                    sTheLine = "MST,MST" & iMST & ",7,TELRILIN_" & stmp & ",TELRILIN_OFFSET_PROBING_PT," & GA.TELRILIN_OFFSET_PROBING_PT & ",TELRILIN_DIST_PLANE_PT," & GA.TELRILIN_DIST_PLANE_PT & ",TELRILIN_MEASURE_REF," & VWGA.Feature.RMeas.ID
                End If
            End If

            ' iMST is advanced before the line is written, so each call uses up one MST number
            ' even if the write below fails.
            iMST += 1
            'EB -- 07-10-2022

            ClsVWFeature.Write_ToCSVFile(locCSVWriter,
                                         VWGA.Feature,
                                         TELRILIN_DefaultParams,
                                         iTG,
                                         CSVSettings,
                                         sTheLine,
                                         Nothing)

            ' True only means no exception occurred, since the call above has its result
            ' discarded.
            bReturn = True

        Catch ex As Exception
            System.Windows.MessageBox.Show(ex.Message,
                                           "VW_GA - Write_ToCSVFile(2)",
                                           MessageBoxButton.OK,
                                           MessageBoxImage.Exclamation)
        End Try

        Return bReturn

    End Function

End Class
End Namespace
