' VW_CB extends VW_HOLE with a theoretical and a measured diameter, start and end angles and a
' zero-angle vector, and moves them between a PCDLRN command's toolkit data, a ClsCSVFeature
' record and a CSV file. Read_FromCommand_VWHoleFeature lets the base read first and then pulls
' this class's values from the command. Write_VWCBFeature picks settings from the strategy name,
' adds a new command by creation GUID and hands it to Update_VWHoleFeature, which writes the
' values and recomputes the command. Convert_ToCSVFeature and Create_FromCSVFeature map to and
' from the CSV record, and the Shared Write_ToCSVFile overloads build the strategy line before
' handing off to ClsVWFeature.
Imports System.ComponentModel
Imports System.IO
Imports System.Windows
Imports System.Xml.Serialization
Imports Common.ProcessThePPCommands
Imports Common.Resources

Namespace ProcessINSFile
Public Class VW_CB
    Inherits VW_HOLE

    Public Sub New(ByVal CSVSettings As oCSVSettings)
        MyBase.New(CSVSettings)
    End Sub

    ''' <summary>
    ''' Set when a command is read. Update_VWHoleFeature hands it to the feature for alignment
    ''' lookup, and Convert_ToCSVFeature copies it into the CSV record.
    ''' </summary>
    Private _WrappedCmd As Common.PCDWrapper.ClsCommandWrapper
    Public Property WrappedCmd() As Common.PCDWrapper.ClsCommandWrapper
        Get
            Return _WrappedCmd
        End Get
        Set(ByVal value As Common.PCDWrapper.ClsCommandWrapper)
            _WrappedCmd = value
        End Set
    End Property

    Protected _CreationGUID As String
    <XmlElement(ElementName:="MyCreationGUID")>
    Public Property CreationGUID() As String
        Get
            Return Me._CreationGUID
        End Get
        Set(ByVal value As String)
            Me._CreationGUID = value
            ' The list is Shared, so it is cleared before each set and holds only the latest entry.
            _PropertiesStringList.Clear()
            _PropertiesStringList.Add("CreationGUID = " & value)
        End Set
    End Property

    Protected _TheoDiameter As Double ' VAR1 property of clsVWHolePCDWrapper
    <XmlElement(ElementName:="TheoDiameter")>
    Public Overridable Property TheoDiameter() As Double
        Get
            Return _TheoDiameter
        End Get
        Set(ByVal value As Double)
            ' Keeps the base SmallestDimension in step with the theoretical diameter, so any
            ' assignment, including one from XML deserialization, updates both.
            MyBase.SmallestDimension = value
            _TheoDiameter = value
        End Set
    End Property

    Protected _MeasDiameter As Double
    <XmlElement(ElementName:="MeasDiameter")>
    Public Overridable Property MeasDiameter() As Double
        Get
            Return _MeasDiameter
        End Get
        Set(ByVal value As Double)
            _MeasDiameter = value
        End Set
    End Property

    Protected _StartAngle As Double
    <XmlElement(ElementName:="StartAngle")>
    Public Property StartAngle() As Double
        Get
            Return Me._StartAngle
        End Get
        Set(ByVal value As Double)
            Me._StartAngle = value
        End Set
    End Property

    Protected _EndAngle As Double
    <XmlElement(ElementName:="EndAngle")>
    Public Property EndAngle() As Double
        Get
            Return _EndAngle
        End Get
        Set(ByVal value As Double)
            _EndAngle = value
        End Set
    End Property

    ''' <summary>
    ''' Starts as a new instance, so reading the property never gives Nothing unless Nothing is
    ''' assigned.
    ''' </summary>
    Protected _ZeroAngleVector As New oIJK
    <XmlElement(ElementName:="ZeroAngleVector")>
    Public Property ZeroAngleVector() As oIJK
        Get
            Return _ZeroAngleVector
        End Get
        Set(ByVal value As oIJK)
            _ZeroAngleVector = value
        End Set
    End Property

    ''' <summary>
    ''' One list is shared by every instance. ReadOnly fixes only the reference, so its contents
    ''' still change on each CreationGUID set.
    ''' </summary>
    Private Shared ReadOnly _PropertiesStringList As New List(Of String)

#Region "READ Command"

    Public Overrides Function Read_FromCommand_VWHoleFeature(ByVal cmd As PCDLRN.Command, ByRef Parent As IVWFeature, Optional ByVal VWFeatureToCompare As ClsVWFeature = Nothing) As Boolean

        Dim bReturn As Boolean = False
        Try
            ' The wrapper is stored before the base read so that a later UPDATE_FEATURE write can
            ' find the alignment from this same command.
            WrappedCmd = New Common.PCDWrapper.ClsCommandWrapper(cmd, Nothing)
            MyBase.Read_FromCommand_VWHoleFeature(cmd, Parent, VWFeatureToCompare)

            ' Based on the clicked vw command create the specific clas VWMP_xxx
            CreationGUID = CStr(cmd.GetToolkitData("CreationGUID"))
            ' Each CDbl throws if the toolkit value cannot convert. The catch then returns False,
            ' but values assigned before the failure stay set. EndAngle and ZeroAngleVector are
            ' not read here and keep their previous values.
            TheoDiameter = CDbl(cmd.GetToolkitData("TheoDiameter"))
            MeasDiameter = CDbl(cmd.GetToolkitData("MeasDiameter"))
            StartAngle = CDbl(cmd.GetToolkitData("StartAngle"))
            ' The feature's Var1 mirrors the theoretical diameter.
            Me.Feature.Var1 = TheoDiameter
            bReturn = True
            bReturn = True
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Read_FromCommand_VWHoleFeature", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return bReturn
    End Function

#End Region

#Region "WRITE Command"

    Public Overrides Function Update_VWHoleFeature(ByRef cmd As PCDLRN.Command, ByRef CSVFeature As ClsCSVFeature) As Boolean

        Dim bReturn As Boolean = False
        Try
            ' Only when updating an existing feature does the feature use the wrapper saved by the
            ' read. Otherwise it keeps what the caller set, such as the wrapper Write_VWCBFeature
            ' assigns.
            If (WriteCase = ENUM_WRITECASE.UPDATE_FEATURE) Then
                Me.Feature.wCommandToFindAlignment = WrappedCmd
            End If
            MyBase.Update_VWHoleFeature(cmd, CSVFeature)

            ' The diameters are written only when the VAR1 change flag is on. Clearing the flag
            ' stops a repeated call from writing them again.
            If CSVFeature.IsChangeOn_VAR1 Then
                cmd.PutToolkitData(TheoDiameter, "TheoDiameter")
                cmd.PutToolkitData(MeasDiameter, "MeasDiameter")
                CSVFeature.IsChangeOn_VAR1 = False
            End If

            ' Compute and ReDraw run after all toolkit data is in place, so Write_ACTL works on
            ' the recomputed command.
            cmd.Compute()
            cmd.ReDraw()

            Me.Feature.Write_ACTL(cmd)

            bReturn = True
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Update_VWCAFeature", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return bReturn
    End Function


    ''' <summary>
    ''' This convenience overload passes an empty ClsCSVFeature, so the strategy and parameters come
    ''' from whatever that new object supplies.
    ''' </summary>
    Public Overloads Function Write_VWCBFeature(ByRef cmd As PCDLRN.Command) As Boolean
        Dim bReturn As Boolean = False
        Try
            bReturn = Write_VWCBFeature(cmd, New ClsCSVFeature)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Write_VWCBFeature", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return bReturn
    End Function

    Public Overloads Function Write_VWCBFeature(ByRef cmd As PCDLRN.Command, ByRef CSVFeature As ClsCSVFeature) As Boolean

        Dim bReturn As Boolean = False
        Try
            ' The wrapper refers to the command passed in, because cmd may be replaced by the
            ' newly added command a few lines further on.
            Me.wCommandToFindAlignment = New Common.PCDWrapper.ClsCommandWrapper(cmd, Nothing)
            Me.Feature.wCommandToFindAlignment = Me.wCommandToFindAlignment

            ' adding new vw command uniquely
            Dim this_cmds As PCDLRN.Commands = cmd.Parent
            Dim dtStartTime As DateTime = Date.Now
            Dim Meastype As String = CSVFeature.GetMessStrategyName()
            ' For the two supported strategies a new command is added with m_sCreationGUID.
            ' Because cmd is ByRef, the caller receives the new command.
            If Meastype = "TELRILIN_CB" OrElse Meastype = "TELRILIN_HB" Then cmd = this_cmds.AddByCreationGuid(m_sCreationGUID, True)
            Select Case Meastype
                Case "TELRILIN_CB"
                    cmd.PutToolkitData("VWCB" & CSVFeature.XMLPostFix, "VWMP") ' <<< Name could be set freely by user
                    ' The short values come from the strategy's parameter pairs. For example,
                    ' TELRILIN_DIST_PLANE_PT = 5 gives ShortSpacer 5 and LongSpacer 7. Here
                    ' LongDepth is fixed at 3.5, whereas the HB case copies ShortDepth.
                    ShortDepth = CDbl(CSVFeature.MST.ParamPairs.Find_ByParamPairName("TELRILIN_OFFSET_PROBING_PT").ParamValue)
                    ShortSpacer = CDbl(CSVFeature.MST.ParamPairs.Find_ByParamPairName("TELRILIN_DIST_PLANE_PT").ParamValue)
                    LongDepth = 3.5
                    LongSpacer = ShortSpacer + 2
                Case "TELRILIN_HB"
                    cmd.PutToolkitData("VWHB" & CSVFeature.XMLPostFix, "VWMP") ' <<< Name could be set freely by user
                    ShortDepth = CDbl(CSVFeature.MST.ParamPairs.Find_ByParamPairName("TELRILIN_OFFSET_PROBING_PT").ParamValue)
                    ShortSpacer = CDbl(CSVFeature.MST.ParamPairs.Find_ByParamPairName("TELRILIN_DIST_PLANE_PT").ParamValue)
                    LongDepth = ShortDepth
                    LongSpacer = ShortSpacer + 2
                ' For an unsupported strategy, no command has been added and cmd is unchanged. The
                ' jump skips the update and returns False.
                Case Else
                    MessageBox.Show(" Write_VWCAFeature - Not supported MessStrategie: " & Meastype)
                    bReturn = False
                    GoTo label
            End Select
            If cmd IsNot Nothing Then
                ' Called before Update_VWHoleFeature, which checks change flags such as
                ' IsChangeOn_VAR1 to decide what to write.
                CSVFeature.SetIsChangeStatus()
                If Update_VWHoleFeature(cmd, CSVFeature) Then
                    Dim dtEndTime As DateTime = Date.Now
                    ' The elapsed time is traced as whole seconds padded to two digits and
                    ' milliseconds padded to three. For example, 3.05 s prints as "03.050".
                    Dim tsCyc As TimeSpan = New TimeSpan(dtEndTime.Ticks - dtStartTime.Ticks)
                    System.Diagnostics.Trace.WriteLine("Write_VWCBFeature - VWCB " & cmd.ID & ": " & CLng(System.Math.Floor(tsCyc.TotalSeconds)).ToString.PadLeft(2, "0"c) & "." & tsCyc.Milliseconds.ToString.PadLeft(3, "0"c))
                    bReturn = True
                End If
            Else
                bReturn = False
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Write_VWCBFeature", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
' Both the unsupported-strategy jump and the normal path end here.
label:  Return bReturn
    End Function

#End Region

#Region "INS/CSV FILE functions"

    ''' <summary>
    ''' The base feature builds the record with hole type -1 (not set), and this class then
    ''' overrides its name, Var1 and image. Returns Nothing on an exception, although Me.CSVFeature
    ''' may already have been replaced.
    ''' </summary>
    Function Convert_ToCSVFeature() As ClsCSVFeature
        Dim this_oCSVFeature As ClsCSVFeature = Nothing
        Try
            Dim iHoletype As Integer = -1 ' not set
            With MyBase.Feature
                Me.CSVFeature = .Convert_ToCSVFeature(Me, iHoletype)
            End With
            Me.CSVFeature.WrappedCmd = Me.WrappedCmd
            Me.CSVFeature.CSVFeatureName = Me.ID
            ' Formats with three decimals, for example 12.5 becomes "12.500".
            Me.CSVFeature.Var1 = String.Format("{0,0:0.000}", Me.TheoDiameter)
            Me.CSVFeature.PCDFeatureBitmapSourceUri = GlobalImageSourceUriClass.auto_circle_feature
            this_oCSVFeature = Me.CSVFeature
        Catch ex As Exception
            MessageBox.Show(ex.Message & vbCrLf & vbCrLf & Me.ID, "Convert_ToCSVFeature", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return this_oCSVFeature
    End Function

    ''' <summary>
    ''' The base fills the common fields first. This method then sets the shared
    ''' ClsVWFeature.CSVSettings, which affects all features, and derives its own values. It returns
    ''' Me even if a conversion throws, leaving some fields unset.
    ''' </summary>
    Overrides Function Create_FromCSVFeature(ByVal CSVFeature As ClsCSVFeature) As IVWFeature
        Try
            'this function is used to create MP1, the holebased MPs and MP2 = (the same) TP!
            MyBase.Create_FromCSVFeature(CSVFeature)
            ClsVWFeature.CSVSettings = CSVSettings
            ShortSpacer = CDbl(CSVFeature.GetTELRILIN_DIST_PLANE_PT())
            ShortDepth = CDbl(CSVFeature.GetTELRILIN_OFFSET_PROBING())
            ' Same offsets as the TELRILIN_CB write case: the long spacer is the short spacer plus
            ' 2, and the long depth is 3.5.
            LongSpacer = ShortSpacer + 2
            LongDepth = 3.5
            SafeDistance = 10
            StartAngle = 0
            ' Both diameters start from the same CSV value, so a record with Var1 "12.500" gives
            ' 12.5 for theoretical and measured.
            TheoDiameter = CDbl(CSVFeature.Var1)
            MeasDiameter = CDbl(CSVFeature.Var1)
        Catch ex As Exception
            MessageBox.Show(ex.Message & vbCrLf & vbCrLf & Me.ID, "Convert_ToCSVFeature", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return Me
    End Function

    ''' <summary>
    ''' Supplies default parameters with IsT1WrittenToTheCSVFile already True and otherwise matches
    ''' the full overload.
    ''' </summary>
    Shared Function Write_ToCSVFile(ByRef locCSVWriter As StreamWriter, ByVal VWCB As VW_CB, ByRef iTG As Integer, ByRef iMST As Integer, ByVal CSVSettings As oCSVSettings) As Boolean
        Dim bSuccess As Boolean = False
        Try
            ' the recursion is denfined in ClsVWFeature.Write_ToCSVFile()
            Dim TELRILIN_DefaultParams As New oAllDefaults_TELRILIN With {.IsT1WrittenToTheCSVFile = True}
            bSuccess = Write_ToCSVFile(locCSVWriter, TELRILIN_DefaultParams, VWCB, iTG, iMST, CSVSettings)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "VW_CB - Write_ToCSVFile()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return bSuccess
    End Function

    Shared Function Write_ToCSVFile(ByRef locCSVWriter As StreamWriter, ByVal TELRILIN_DefaultParams As oAllDefaults_TELRILIN, ByVal VWCB As VW_CB, ByRef iTG As Integer, ByRef iMST As Integer, ByVal CSVSettings As oCSVSettings) As Boolean
        Dim bSuccess As Boolean = False
        Try
            Dim cCB As New CB(VWCB)
            ' Takes characters 3 and 4 of MP, so an MP starting "VWCB" gives "CB" and the strategy
            ' "TELRILIN_CB". An MP shorter than four characters throws, and the exception is caught
            ' below.
            Dim sGC As String = VWCB.MP.Substring(2, 2)
            ' The count is two fields per parameter pair plus the strategy name. For example, iMST
            ' = 4 with three pairs gives "MST,MST4,7,TELRILIN_CB" followed by the three name,value
            ' pairs, each value trimmed.
            Dim sMST As String = "MST,MST" & CStr(iMST) & "," & CStr(2 * VWCB.CSVFeature.MST.ParamPairs.Count + 1) & ",TELRILIN_" & sGC
            For Each oPP As oParamPair In VWCB.CSVFeature.MST.ParamPairs
                sMST &= "," & oPP.ParamName & "," & oPP.ParamValue.Trim
            Next
            ' iMST is ByRef, so the caller's counter advances and the next feature gets the next
            ' MST number.
            iMST += 1
            ' Writing the feature and its strategy line is delegated here. iTG is passed through
            ' by reference, so any advance made there reaches the caller.
            ClsVWFeature.Write_ToCSVFile(locCSVWriter, VWCB.Feature, TELRILIN_DefaultParams, iTG, CSVSettings, sMST, Nothing)
            bSuccess = True
        Catch ex As Exception
            MessageBox.Show(ex.Message, "VW_CB - Write_ToCSVFile()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return bSuccess
    End Function

#End Region

End Class
End Namespace
