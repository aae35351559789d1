' Moves the values of a hole feature that has a width, a length, an axis vector and a plane vector
' between three places: a PCD command's toolkit data, this object's properties, and the inner
' Feature used for CSV output. Read_VWDGFeature and Read_FromCommand_VWHoleFeature fill the
' properties from a command and then copy width, length and depth settings into Feature.
' Create_FromCSVFeature fills the properties from a CSV row. Write_VWDGFeature then adds a command
' by creation GUID, tags it with the strategy letters and calls Update_VWHoleFeature to push
' changed values back. Write_ToCSVFile builds the MST line and hands the feature to ClsVWFeature
' for the rest. Errors are shown in a message box and become a False or Nothing result instead of
' an exception.
Imports System.Windows
Imports System.Xml.Serialization
Imports Common.BasisKlassen
Imports Common.CommonEnumerations
Imports Common.PCDWrapper

Namespace ProcessINSFile
''' <summary>
''' Width reuses the base's SmallestDimension, while length, the four vectors and CreationGUID exist
''' only here.
''' </summary>
Public Class VW_DG
    Inherits VW_HOLE

    ''' <summary>
    ''' Backing store for TheoWidth; in this class it is written only through that property's
    ''' setter, which keeps the base's SmallestDimension equal to it.
    ''' </summary>
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _TheoWidth As Double

#Region "Public ctor"
    ''' <summary>
    ''' Only passes the CSV settings to the base; all feature values keep their defaults until a
    ''' read or create method runs.
    ''' </summary>
    Public Sub New(CSVSettings As oCSVSettings)
        MyBase.New(CSVSettings)
    End Sub
#End Region

#Region "Public Properties"

    ''' <summary>
    ''' Set by Read_VWDGFeature; Update_VWHoleFeature hands it to Feature for finding the alignment,
    ''' and Convert_ToCSVFeature attaches it to the CSV feature it produces.
    ''' </summary>
    Public Property WrappedCmd As ClsCommandWrapper

#End Region


#Region "Retrieved from TKCommand"
    ''' <summary>
    ''' Filled from the command's toolkit key CreationGUID by both read methods.
    ''' </summary>
    <XmlElement(elementname:="MyCreationGUID")>
    Public Property CreationGUID As String
#End Region

    ''' <summary>
    ''' Create_FromCSVFeature builds this and MeasAxisVector from the same I1, J1, K1 values, while
    ''' the read methods fill each from its own toolkit keys.
    ''' </summary>
    Public Property TheoAxisVector As New oIJK

    Public Property MeasAxisVector As New oIJK

    ''' <summary>
    ''' Comes from the CSV's second vector (I2, J2, K2) or, when reading a command, from the
    ''' TheoPinVector keys; Read_VWDGFeature leaves both plane vectors as they are.
    ''' </summary>
    Public Property TheoPlaneVector As New oIJK

    Public Property MeasPlaneVector As New oIJK

#Region "TheoLength"
    ''' <summary>
    ''' Goes to Feature.Var2 when reading, and is written back under the key TheoLength only when
    ''' the CSV feature flags a VAR2 change.
    ''' </summary>
    <XmlElement(elementname:="TheoLength")>
    Public Property TheoLength As Double
#End Region

#Region "MeasLength"
    <XmlElement(elementname:="MeasLength")>
    Public Property MeasLength As Double
#End Region

#Region "TheoWidth"
    ''' <summary>
    ''' Kept in the toolkit data under the diameter keys TheoDiameter and MeasDiameter, and copied
    ''' into Feature.Var1 when reading.
    ''' </summary>
    <XmlElement(elementname:="TheoWidth")>
    Public Overloads Property TheoWidth As Double
        Get
            Return Me._TheoWidth
        End Get
        Set
            ' Any assignment, from a CSV row or a command, also updates the base's
            ' SmallestDimension.
            MyBase.SmallestDimension = Value
            Me._TheoWidth = Value
        End Set
    End Property
#End Region

#Region "MeasWidth"
    ''' <summary>
    ''' In this class it is never copied into Feature; it only travels to MeasDiameter together with
    ''' TheoWidth on a VAR1 change.
    ''' </summary>
    <XmlElement(elementname:="MeasWidth")>
    Public Property MeasWidth As Double
#End Region


#Region "Read VW_DG Feature from Command"
    ''' <summary>
    ''' Reads an existing command in a fixed order: identity first (ID, creation GUID, both halves
    ''' of the unique ID), then the inner Feature, then the toolkit values, and last copies width,
    ''' length, thickness and the short depth and spacer into Feature. Values are assigned straight
    ''' from GetToolkitData, except DistanceFromCorner, which goes through
    ''' Read_DoubleValueFromTKCommand. Returns True only if no step throws; an exception stops
    ''' reading at that step and shows its message.
    ''' </summary>
    Public Function Read_VWDGFeature(cmd As PCDLRN.Command,
                                     Optional VWFeatureToCompare As ClsVWFeature = Nothing) As Boolean
        Dim bRetVal = False
        Dim lUIDLo As Integer
        Dim lUIDHi As Integer

        Try
            ' Kept so that a later update can give Feature this command for finding the alignment.
            WrappedCmd = New ClsCommandWrapper(cmd, Nothing)

            ID = cmd.ID 'Has to be set before _Feature is created, because when reading the VWFeature ID is needed
            CreationGUID = cmd.GetToolkitData("CreationGUID")
            ' GetUniqueID fills the high and low halves through its arguments; they are copied
            ' into UID separately.
            cmd.GetUniqueID(lUIDHi, lUIDLo)
            UID.Hi = lUIDHi
            UID.Lo = lUIDLo

            Feature = ClsVWFeature.Read_VWFeature("",
                                                  cmd,
                                                  Me,
                                                  VWFeatureToCompare,
                                                  False)

            ' MP holds the tag that Write_VWDGFeature puts under VWMP; Write_ToCSVFile later takes
            ' the two strategy letters out of it.
            MP = cmd.GetToolkitData("VWMP")

            'Vorbelegt oder Vorschlagswert
            '-----------------------------
            Me.TheoWidth = cmd.GetToolkitData("TheoDiameter")
            Me.MeasWidth = cmd.GetToolkitData("MeasDiameter")
            Me.TheoLength = cmd.GetToolkitData("TheoLength")
            Me.MeasLength = cmd.GetToolkitData("MeasLength")
            Me.TheoAxisVector.I = cmd.GetToolkitData("TheoAxisVector.X")
            Me.TheoAxisVector.J = cmd.GetToolkitData("TheoAxisVector.Y")
            Me.TheoAxisVector.K = cmd.GetToolkitData("TheoAxisVector.Z")
            Me.MeasAxisVector.I = cmd.GetToolkitData("MeasAxisVector.X")
            Me.MeasAxisVector.J = cmd.GetToolkitData("MeasAxisVector.Y")
            Me.MeasAxisVector.K = cmd.GetToolkitData("MeasAxisVector.Z")
            Me.RMeas.IDX = cmd.GetToolkitData("RmeasFeatureXUI")
            Me.RMeas.IDY = cmd.GetToolkitData("RmeasFeatureYUI")
            Me.RMeas.IDZ = cmd.GetToolkitData("RmeasFeatureZUI")
            Me.ActlThickness = cmd.GetToolkitData("ActlThickness")
            Me.ThicknessToggle = cmd.GetToolkitData("ThicknessToggle")
            Me.HOLE_Search = cmd.GetToolkitData("HOLE_Search")
            Me.HOLE_CheckStamped = cmd.GetToolkitData("HOLE_CheckStamped")
            Me.HOLE_CheckDistanceStamped = cmd.GetToolkitData("HOLE_CheckDistanceStamped")
            Me.HOLE_ShowErrorMessageIfNotStamped = cmd.GetToolkitData("HOLE_ShowErrorMessageIfNotStamped")
            Me.SafeDistance = cmd.GetToolkitData("SafeDistance")
            Me.LongDepth = cmd.GetToolkitData("LongDepth")
            Me.ShortDepth = cmd.GetToolkitData("ShortDepth")
            Me.LongSpacer = cmd.GetToolkitData("LongSpacer")
            Me.ShortSpacer = cmd.GetToolkitData("ShortSpacer")
            Me.DistanceFromCorner = ClsVWFeature.Read_DoubleValueFromTKCommand(cmd.GetToolkitData("DistanceFromCorner"))

            ' Feature was just created by Read_VWFeature; width goes to Var1, length to Var2, and
            ' the short depth and spacer to Feature's TELRILIN offset and distance fields.
            Me.Feature.Var1 = TheoWidth
            Me.Feature.Var2 = TheoLength
            Me.Feature.ActlThickness = ActlThickness
            Me.Feature.ThicknessToggle = ThicknessToggle
            Me.Feature.TELRILIN_OFFSET_PROBING_PT = ShortDepth
            Me.Feature.TELRILIN_DIST_PLANE_PT = ShortSpacer
            Me.Feature.DistanceFromCorner = DistanceFromCorner

            bRetVal = True

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Read_VWDGFeature", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return bRetVal
    End Function
#End Region

#Region "Update PCD VWDGFeature"
    ''' <summary>
    ''' Pushes this object's values into cmd after the base update has written the CSV values: width
    ''' goes under the diameter keys whenever VAR1 has changed, while length and corner distance go
    ''' only for the nine TELRILIN strategies. Each flag is cleared after its write, so a repeated
    ''' call does not write the same value again. An unsupported strategy returns False without
    ''' computing; otherwise the command is recomputed, redrawn and its actual values are written
    ''' back through Feature.
    ''' </summary>
    Public Overrides Function Update_VWHoleFeature(ByRef cmd As PCDLRN.Command, ByRef CSVFeature As ClsCSVFeature) As Boolean
        Dim bRetVal = False
        Dim sMessStrategy As String

        Try

            ' WrappedCmd is set only by Read_VWDGFeature, so the handover is limited to updating a
            ' feature that was read from a command.
            If Me.WriteCase = ENUM_WRITECASE.UPDATE_FEATURE Then
                Me.Feature.wCommandToFindAlignment = WrappedCmd
            End If

            'Write CSV-Values to PCD
            '-----------------------
            MyBase.Update_VWHoleFeature(cmd, CSVFeature)

            sMessStrategy = CSVFeature.GetMessStrategyName()


            ' VAR1 is written before the strategy check, so it reaches the command even when the
            ' strategy then turns out to be unsupported.
            If CSVFeature.IsChangeOn_VAR1 Then
                cmd.PutToolkitData(Me.TheoWidth, "TheoDiameter")
                cmd.PutToolkitData(Me.MeasWidth, "MeasDiameter")
                CSVFeature.IsChangeOn_VAR1 = False
            End If

            'welches VAR einlesen
            '--------------------
            Select Case sMessStrategy
                Case "TELRILIN_DG", "TELRILIN_DH", "TELRILIN_DI", "TELRILIN_EG", "TELRILIN_EH", "TELRILIN_EI", "TELRILIN_IG", "TELRILIN_IH", "TELRILIN_II"
                    If CSVFeature.IsChangeOn_VAR2 Then
                        cmd.PutToolkitData(Me.TheoLength, "TheoLength")
                        cmd.PutToolkitData(Me.MeasLength, "MeasLength")
                        CSVFeature.IsChangeOn_VAR2 = False
                    End If

                    ' The Rad column carries the corner distance, matching Create_FromCSVFeature,
                    ' which takes DistanceFromCorner from CSVFeature.Rad.
                    If CSVFeature.IsChangeOn_Rad Then
                        cmd.PutToolkitData(Me.DistanceFromCorner, "DistanceFromCorner")
                        CSVFeature.IsChangeOn_Rad = False
                    End If

                Case Else
                    MessageBox.Show(" Update_VWHoleFeature - Not supported MessStrategie: " & sMessStrategy)
                    bRetVal = False

                    ' Jumps past Compute, ReDraw and Write_ACTL straight to the return, leaving
                    ' the result False.
                    GoTo [Error]
            End Select

            ' Compute and ReDraw run only after all toolkit writes, and only then does
            ' Feature.Write_ACTL work on the command.
            cmd.Compute()
            cmd.ReDraw()
            Me.Feature.Write_ACTL(cmd)

            bRetVal = True

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Update_VWHoleFeature", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
[Error]:

        Return bRetVal
    End Function
#End Region


#Region "Write PCD VW_DGFeature"

    ''' <summary>
    ''' Make a PCD command for a VWDG feature
    ''' </summary>
    ''' <param name="cmd"></param>
    ''' <returns></returns>
    Public Function Write_VWDGFeature(ByRef cmd As PCDLRN.Command) As Boolean
        ' Uses a new, empty ClsCSVFeature in place of a CSV row and returns the other overload's
        ' result.
        Dim bRetVal = False
        Try

            ' The inner result is passed on to the caller.
            bRetVal = Write_VWDGFeature(cmd, New ClsCSVFeature)

        Catch ex As Exception
            MessageBox.Show(ex.Message, "WriteACompleteVWCAFeature", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return bRetVal
    End Function

    ''' <summary>
    ''' Make a PCD command for a VW_DG feature
    ''' </summary>
    ''' <param name="cmd"></param>
    ''' <returns></returns>
    Public Function Write_VWDGFeature(ByRef cmd As PCDLRN.Command, ByRef CSVFeature As ClsCSVFeature) As Boolean
        ' Adds a new command to cmd's parent collection by creation GUID, tags it with the
        ' strategy letters, sets the CSV feature's change status and runs Update_VWHoleFeature on
        ' it. Because cmd is ByRef, the caller's variable afterwards holds the added command, or
        ' Nothing when adding failed, also when the update fails. The time from start to a
        ' successful update is traced.
        Dim bRetVal = False
        Try

            Dim operations As PCDLRN.Commands = cmd.Parent
            Dim dtStart = Date.Now()

            Dim sMessStrategy = CSVFeature.GetMessStrategyName()
            Select Case sMessStrategy
                Case "TELRILIN_DG", "TELRILIN_DH", "TELRILIN_DI", "TELRILIN_EG", "TELRILIN_EH", "TELRILIN_EI", "TELRILIN_IG", "TELRILIN_IH", "TELRILIN_II"
                    ' From here on the added command replaces cmd, for this method and for the
                    ' caller.
                    cmd = operations.AddByCreationGuid(m_sCreationGUID, True)
                Case Else
                    MessageBox.Show(" Write_VWDGFeature - Not supported MessStrategie: " & sMessStrategy)
                    bRetVal = False

                    GoTo [Error]
            End Select

            ' When no command came back, the method returns False before tagging or touching the
            ' CSV feature.
            If cmd Is Nothing Then
                bRetVal = False
                GoTo [Error]
            End If

            Select Case sMessStrategy
                Case "TELRILIN_DG"
                    ' The VWMP value is "VW", then the two letters after "TELRILIN_", then XMLPostFix.
                    ' Write_ToCSVFile cuts these letters back out, so this layout must stay in
                    ' step with it.
                    cmd.PutToolkitData("VWDG" & CSVSettings.XMLPostFix, "VWMP")
                Case "TELRILIN_DH"
                    cmd.PutToolkitData("VWDH" & CSVSettings.XMLPostFix, "VWMP")
                Case "TELRILIN_DI"
                    cmd.PutToolkitData("VWDI" & CSVSettings.XMLPostFix, "VWMP")
                Case "TELRILIN_EG"
                    cmd.PutToolkitData("VWEG" & CSVSettings.XMLPostFix, "VWMP")
                Case "TELRILIN_EH"
                    cmd.PutToolkitData("VWEH" & CSVSettings.XMLPostFix, "VWMP")
                Case "TELRILIN_EI"
                    cmd.PutToolkitData("VWEI" & CSVSettings.XMLPostFix, "VWMP")
                Case "TELRILIN_IG"
                    cmd.PutToolkitData("VWIG" & CSVSettings.XMLPostFix, "VWMP")
                Case "TELRILIN_IH"
                    cmd.PutToolkitData("VWIH" & CSVSettings.XMLPostFix, "VWMP")
                Case "TELRILIN_II"
                    cmd.PutToolkitData("VWII" & CSVSettings.XMLPostFix, "VWMP")
                Case Else
                    MessageBox.Show(" Write_VWDGFeature - Not supported MessStrategie: " & sMessStrategy)
                    bRetVal = False

                    GoTo [Error]
            End Select

            ' The change flags decide which values Update_VWHoleFeature writes, so they are set
            ' here, before that call.
            CSVFeature.SetIsChangeStatus()

            ' The trace line is written only when the update succeeds; a failed update returns
            ' False without a trace.
            If Update_VWHoleFeature(cmd, CSVFeature) Then

                Dim dtEnd = Date.Now()
                ' The whole span is shown in seconds, with milliseconds padded to three digits:
                ' 1.5 s prints "01.500", and 5 ms prints "00.005".
                Dim Dur As TimeSpan = New TimeSpan(dtEnd.Ticks - dtStart.Ticks)
                ' Flooring TotalSeconds keeps whole seconds above 59, unlike Dur.Seconds, and
                ' PadLeft never shortens: 75.2 s prints "75.200" and 100.5 s prints "100.500".
                Trace.WriteLine("Write_VWDGFeature - VWDG " & cmd.ID & ": " & CLng(System.Math.Floor(Dur.TotalSeconds)).ToString.PadLeft(2, "0"c) & "." & Dur.Milliseconds.ToString.PadLeft(3, "0"c))
                bRetVal = True
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Write_VWDGFeature", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
[Error]:

        Return bRetVal
    End Function

    ''' <summary>
    ''' Make a CSVFeature from a PCD feature
    ''' </summary>
    ''' <returns></returns>
    Public Function Convert_ToCSVFeature() As ClsCSVFeature
        ' Builds the CSV row from Feature, with this object and -1 as arguments, keeps it in the
        ' CSVFeature member and returns it with WrappedCmd attached. On an exception it returns
        ' Nothing and shows the message with this feature's ID; if the failure comes after the
        ' assignment, CSVFeature already holds the new row.
        Dim retVal As ClsCSVFeature = Nothing

        Try

            CSVFeature = Feature.Convert_ToCSVFeature(Me, -1)
            CSVFeature.WrappedCmd = WrappedCmd
            retVal = CSVFeature

        Catch ex As Exception
            MessageBox.Show(ex.Message & vbCrLf & vbCrLf & ID, "Convert_ToCSVFeature", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return retVal
    End Function


    ''' <summary>
    ''' Create the PCD Feature from a CSV feature
    ''' </summary>
    ''' <returns>bFeatureWasMade</returns>
    Public Function Create_FromCSVFeature(CSVFeature As ClsCSVFeature) As IVWFeature
        ' The CSV values go into this instance, and this instance is returned.
        Dim retVal As IVWFeature = Me

        Try
            ' The base runs first, so any of the members below that it also sets are overwritten
            ' here.
            MyBase.Create_FromCSVFeature(CSVFeature)


            ' CSVSettings on ClsVWFeature is Shared, so this assignment changes the settings seen
            ' by every ClsVWFeature, not only this one's.
            ClsVWFeature.CSVSettings = Me.CSVSettings

            Dim sMessStrategy = CSVFeature.GetMessStrategyName()

            ShortSpacer = CSVFeature.GetTELRILIN_DIST_PLANE_PT()
            ShortDepth = CSVFeature.GetTELRILIN_OFFSET_PROBING()
            ' A blank Rad keeps the current DistanceFromCorner; a non-blank Rad is converted to
            ' Double implicitly and throws if it is not numeric, which skips every assignment
            ' after it.
            If Not String.IsNullOrWhiteSpace(CSVFeature.Rad) Then
                DistanceFromCorner = CSVFeature.Rad
            End If

            ' Fixed values: the long spacer is the short one plus 2, so a short spacer of 1 gives
            ' 3.
            SafeDistance = 10.0
            LongSpacer = ShortSpacer + 2.0
            If sMessStrategy = "TELRILIN_IG" OrElse
                sMessStrategy = "TELRILIN_IH" OrElse
                sMessStrategy = "TELRILIN_II" Then
                LongDepth = ShortDepth
            Else
                LongDepth = 3.5
            End If

            ' Theoretical and measured vectors start equal but are separate New objects, so a
            ' later change to one does not reach the other.
            TheoAxisVector = New oIJK(CSVFeature.I1, CSVFeature.J1, CSVFeature.K1)
            MeasAxisVector = New oIJK(CSVFeature.I1, CSVFeature.J1, CSVFeature.K1)
            TheoPlaneVector = New oIJK(CSVFeature.I2, CSVFeature.J2, CSVFeature.K2)
            MeasPlaneVector = New oIJK(CSVFeature.I2, CSVFeature.J2, CSVFeature.K2)

            ' Width from Var1 and length from Var2 mirror how the read methods put width into
            ' Feature.Var1 and length into Feature.Var2.
            TheoWidth = CSVFeature.Var1
            MeasWidth = CSVFeature.Var1
            TheoLength = CSVFeature.Var2
            MeasLength = CSVFeature.Var2

        Catch ex As Exception
            MessageBox.Show(ex.Message & vbCrLf & vbCrLf & ID, "Convert_ToCSVFeature", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return retVal
    End Function

    ''' <summary>
    ''' Fills this object from a command after the base has read its part; every number goes through
    ''' Read_DoubleValueFromTKCommand and the plane vector is optional. Feature, when present, then
    ''' gets the axis vector as its slot vector and the width and length as Var1 and Var2. Returns
    ''' True unless a step outside the inner Try throws.
    ''' </summary>
    Public Overrides Function Read_FromCommand_VWHoleFeature(cmd As PCDLRN.Command,
                                                             ByRef Parent As IVWFeature,
                                                             Optional VWFeatureToCompare As ClsVWFeature = Nothing) As Boolean
        Dim bRetVal = False
        Try

            MyBase.Read_FromCommand_VWHoleFeature(cmd, Parent, VWFeatureToCompare)

            CreationGUID = cmd.GetToolkitData("CreationGUID")
            TheoWidth = ClsVWFeature.Read_DoubleValueFromTKCommand(cmd.GetToolkitData("TheoDiameter"))
            MeasWidth = ClsVWFeature.Read_DoubleValueFromTKCommand(cmd.GetToolkitData("MeasDiameter"))
            TheoLength = ClsVWFeature.Read_DoubleValueFromTKCommand(cmd.GetToolkitData("TheoLength"))
            MeasLength = ClsVWFeature.Read_DoubleValueFromTKCommand(cmd.GetToolkitData("MeasLength"))
            TheoAxisVector.I = ClsVWFeature.Read_DoubleValueFromTKCommand(cmd.GetToolkitData("TheoAxisVector.X"))
            MeasAxisVector.I = ClsVWFeature.Read_DoubleValueFromTKCommand(cmd.GetToolkitData("MeasAxisVector.X"))
            TheoAxisVector.J = ClsVWFeature.Read_DoubleValueFromTKCommand(cmd.GetToolkitData("TheoAxisVector.Y"))
            MeasAxisVector.J = ClsVWFeature.Read_DoubleValueFromTKCommand(cmd.GetToolkitData("MeasAxisVector.Y"))
            TheoAxisVector.K = ClsVWFeature.Read_DoubleValueFromTKCommand(cmd.GetToolkitData("TheoAxisVector.Z"))
            MeasAxisVector.K = ClsVWFeature.Read_DoubleValueFromTKCommand(cmd.GetToolkitData("MeasAxisVector.Z"))

            ' If one PinVector key throws, the components read before it keep their new values,
            ' the rest keep their old ones, and reading still succeeds.
            Try
                TheoPlaneVector.I = ClsVWFeature.Read_DoubleValueFromTKCommand(cmd.GetToolkitData("TheoPinVector.X"))
                MeasPlaneVector.I = ClsVWFeature.Read_DoubleValueFromTKCommand(cmd.GetToolkitData("MeasPinVector.X"))
                TheoPlaneVector.J = ClsVWFeature.Read_DoubleValueFromTKCommand(cmd.GetToolkitData("TheoPinVector.Y"))
                MeasPlaneVector.J = ClsVWFeature.Read_DoubleValueFromTKCommand(cmd.GetToolkitData("MeasPinVector.Y"))
                TheoPlaneVector.K = ClsVWFeature.Read_DoubleValueFromTKCommand(cmd.GetToolkitData("TheoPinVector.Z"))
                MeasPlaneVector.K = ClsVWFeature.Read_DoubleValueFromTKCommand(cmd.GetToolkitData("MeasPinVector.Z"))

            Catch ex As Exception
                ' There ist no PlaneVector for this slot
            End Try

            ' Feature is only updated when one exists after the base read.
            If (Not IsNothing(Feature)) Then
                Feature.SlotVectorTheo = TheoAxisVector
                Feature.Var1 = TheoWidth
                Feature.Var2 = TheoLength
            End If

            bRetVal = True

        Catch ex As Exception
            MessageBox.Show(ex.Message, "VW_DG - Read_FromCommand_VWHoleFeature()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return bRetVal
    End Function
#End Region


#Region "Write to CSVFile"

    ''' <summary>
    ''' Write VWDGFeature to CSVFile with default parameters
    ''' </summary>
    ''' <param name="locCSVWriter"></param>
    ''' <param name="VWDG"></param>
    ''' <param name="iTG"></param>
    ''' <param name="iMST"></param>
    ''' <param name="CSVSettings"></param>
    ''' <returns></returns>
    Public Overloads Shared Function Write_ToCSVFile(ByRef locCSVWriter As IO.StreamWriter,
                                                     VWDG As VW_DG,
                                                     ByRef iTG As Integer,
                                                     ByRef iMST As Integer,
                                                     CSVSettings As oCSVSettings) As Boolean
        ' Runs the full overload with a fresh set of TELRILIN defaults whose
        ' IsT1WrittenToTheCSVFile is True; iTG and iMST pass through by reference so the caller's
        ' counters move on.
        Dim bRetVal = False
        Try
            Dim TELRILIN_DefaultParams As New oAllDefaults_TELRILIN With {.IsT1WrittenToTheCSVFile = True}

            VW_DG.Write_ToCSVFile(locCSVWriter,
                                  TELRILIN_DefaultParams,
                                  VWDG,
                                  iTG,
                                  iMST,
                                  CSVSettings)

            bRetVal = True

        Catch ex As Exception
            MessageBox.Show(ex.Message, "VW_CA - Write_ToCSVFile()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return bRetVal
    End Function

    ''' <summary>
    ''' Write VWDGFeature to CSVFile with given parameters
    ''' </summary>
    ''' <param name="locCSVWriter"></param>
    ''' <param name="TELRILIN_DefaultParams"></param>
    ''' <param name="VWDG"></param>
    ''' <param name="iTG"></param>
    ''' <param name="iMST"></param>
    ''' <param name="CSVSettings"></param>
    ''' <returns></returns>
    Public Overloads Shared Function Write_ToCSVFile(ByRef locCSVWriter As IO.StreamWriter,
                                                     TELRILIN_DefaultParams As oAllDefaults_TELRILIN,
                                                     VWDG As VW_DG,
                                                     ByRef iTG As Integer,
                                                     ByRef iMST As Integer,
                                                     CSVSettings As oCSVSettings) As Boolean
        ' Builds the MST line from the two strategy letters in MP, the short depth and spacer and
        ' an optional measure reference, advances iMST, and passes the line with Feature and the
        ' defaults to ClsVWFeature.Write_ToCSVFile. Returns True unless a step throws.
        Dim bRetVal = False
        Try
            Dim Defaults As oDGDefaults = TELRILIN_DefaultParams.DG

            ' MP holds "VW" plus two letters plus the postfix, so characters 2 and 3 are the
            ' letters: "VWEH" & postfix gives "EH" and the tag "TELRILIN_EH". An MP shorter than four
            ' characters throws here.
            Dim MP As String = VWDG.MP.Substring(2, 2)
            ' The line uses the counter's value before the increment below, so a feature written
            ' with iMST = 3 gets MST3 and leaves 4 for the next one.
            Dim sMST = "MST,MST" & iMST

            Dim sMeasure_Ref = String.Empty
            ' The number after the MST counter is how many fields follow it: five without a
            ' measure reference, and seven with TELRILIN_MEASURE_REF and its ID added.
            If VWDG.Feature.RMeas IsNot Nothing AndAlso Not String.IsNullOrEmpty(VWDG.Feature.RMeas.ID) Then
                ' With a reference the line ends in ",TELRILIN_MEASURE_REF," followed by RMeas.ID,
                ' after the distance value.
                sMST &= ",7"
                sMeasure_Ref = ",TELRILIN_MEASURE_REF," & VWDG.Feature.RMeas.ID
            Else
                sMST &= ",5"
            End If

            ' Example without a reference:
            ' "MST,MST3,5,TELRILIN_DG,TELRILIN_OFFSET_PROBING_PT,2,TELRILIN_DIST_PLANE_PT,1".
            sMST &= ",TELRILIN_" & MP &
                ",TELRILIN_OFFSET_PROBING_PT," & VWDG.ShortDepth &
                ",TELRILIN_DIST_PLANE_PT," & VWDG.ShortSpacer & sMeasure_Ref

            ' Advanced before the feature is written, so the counter moves on even if
            ' ClsVWFeature.Write_ToCSVFile throws.
            iMST = iMST + 1

            ' The MST line is handed over with the feature instead of being written here; iTG goes
            ' by reference so that call can advance it.
            ClsVWFeature.Write_ToCSVFile(locCSVWriter,
                                         VWDG.Feature,
                                         TELRILIN_DefaultParams,
                                         iTG,
                                         CSVSettings,
                                         sMST,
                                         Nothing)

            bRetVal = True

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Write_ToCSVFile", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return bRetVal
    End Function

#End Region


End Class
End Namespace
