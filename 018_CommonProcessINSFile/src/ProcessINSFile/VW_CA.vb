' Holds an observable list of measurement features with filtering and lookup helpers, plus a
' circle-type feature that moves data between a PCDLRN command, a CSV feature row and XML. A
' feature is either read from a command's toolkit data, or built from a CSV feature and written
' into a newly added command. Both paths end in Update_VWHoleFeature, which writes the diameters,
' computes the command and writes actual values. The VWMP value is written as "VW" plus a
' two-letter strategy code and read back into MP. Write_ToCSVFile then slices that code out of MP
' to name the TELRILIN strategy on the MST row. Errors in the read, write and conversion methods
' are shown in a message box instead of being thrown.
Imports System.Xml.Serialization
Imports PCDLRN
Imports Common.ProcessIPDFile.ProcessIPDFile
Imports System.Collections.ObjectModel
Imports Common.PCDWrapper
Imports System.Reflection.Metadata.Ecma335
Imports Common.Resources
Imports System.Windows

Namespace ProcessINSFile

    ''' <summary>
    ''' Observable collection of features, so every add and remove raises collection-changed
    ''' notifications for bound views. It also offers a PO-point filter and first-match lookups by
    ''' ID and by role.
    ''' </summary>
    Public Class VWFeatures
        Inherits ObservableCollection(Of IVWFeature)

        Private Const ConstClassName As String = "VWFeatures"

        ''' <summary>
        ''' Needed for serialization
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Constructor fills the list with the given items.
        ''' </summary>
        ''' <param name="_List"></param>
        Public Sub New(_List As IEnumerable(Of IVWFeature))
            ' Items are added one at a time through the Add overload below, so each raises its own
            ' notification. A Nothing sequence throws here.
            For Each Item As IVWFeature In _List
                Me.Add(Item)
            Next
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, item As IVWFeature)
            MyBase.InsertItem(index, item)
        End Sub

        ''' <summary>
        ''' This is not an override of the base RemoveItem because it takes an extra parameter. It
        ''' removes by index only and does not use item.
        ''' </summary>
        Protected Sub RemoveItem(index As Integer, item As IVWFeature)
            MyBase.RemoveItem(index)
        End Sub
        ''' <summary>
        ''' This method returns a VWFeatures-lst with VWFeatures without a PO-extension in their name.
        ''' </summary>
        ''' <returns></returns>
        Public Function GetListWithoutPOPointFeatures() As VWFeatures
            Dim NewListWithoutPOPointFeatures As New VWFeatures

            Try
                For Each VWFeature As IVWFeature In Me
                    ' The length check runs first, so Substring is never given a negative start.
                    ' IDs shorter than six characters are kept even if they end in "_PO". For
                    ' example, "HOLE1_PO" (8 characters) is left out, while "A_PO" (4 characters)
                    ' is kept. A Nothing ID throws, which ends the loop.
                    If VWFeature.ID.Length < 6 OrElse String.Equals(VWFeature.ID.Substring(VWFeature.ID.Length - 3, 3), "_PO") = False Then
                        NewListWithoutPOPointFeatures.Add(VWFeature)
                    End If
                Next

            Catch ex As Exception
                ' The exception is replaced by a message box, so the caller still receives the
                ' list with whatever items were gathered before the failure.
                MessageBox.Show(ex.Message, "VWFeatures.GetListWithoutPOPointFeatures()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return NewListWithoutPOPointFeatures
        End Function

        ''' <summary>
        ''' Forwards to the base Add, which goes through InsertItem and raises the change
        ''' notification.
        ''' </summary>
        Public Overloads Sub Add(ByRef Item As IVWFeature)
            MyBase.Add(Item)
        End Sub

        Public Function FindByFeatureID(ID As String) As IVWFeature
            Dim FoundVWFeature As IVWFeature = Nothing

            ' Only the argument is upper-cased, and String.Equals compares ordinally. So only
            ' features whose stored ID is already upper case can match, and a Nothing argument
            ' throws here.
            ID = ID.ToUpper

            ' Linear scan that stops at the first match, so later duplicates are never returned.
            ' With no match, the result is Nothing.
            For Each VWFeature As IVWFeature In Me
                If String.Equals(VWFeature.ID, ID) Then
                    FoundVWFeature = VWFeature
                    Exit For
                End If
            Next

            Return FoundVWFeature
        End Function
        Public Function FindByRole(RoleNameToFind As ClsVWFeature.ENUM_ROLE) As ClsVWFeature
            Dim FoundVWFeature As ClsVWFeature = Nothing

            Try
                For Each Item As IVWFeature In Me
                    ' Items that are not ClsVWFeature are skipped, so the role lookup only sees
                    ' that type. The first match wins and no match returns Nothing.
                    Dim VWFeature As ClsVWFeature = TryCast(Item, ClsVWFeature)
                    If VWFeature IsNot Nothing AndAlso VWFeature.RoleName = RoleNameToFind Then
                        FoundVWFeature = VWFeature
                        Exit For
                    End If
                Next
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Class VWFeatures - FindByRole()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return FoundVWFeature
        End Function
    End Class

    ''' <summary>
    ''' Circle-type hole feature that adds inner and outer diameters, angles, a zero-angle vector
    ''' and the wrapped source command to VW_HOLE. It converts between command toolkit data, CSV
    ''' features and the MST row of the CSV file.
    ''' </summary>
    Public Class VW_CA : Inherits VW_HOLE

        ''' <summary>
        ''' Wrapper around the command this feature was read from. Update_VWHoleFeature hands it to
        ''' Feature when updating an existing feature, and Convert_ToCSVFeature copies it into the
        ''' CSV feature.
        ''' </summary>
        Private _WrappedCmd As ClsCommandWrapper

        Protected _CreationGUID As String
        Protected _TheoDiameter As Double
        Protected _MeasDiameter As Double
        Protected _TheoOuterDiameter As Double
        Protected _MeasOuterDiameter As Double
        Protected _StartAngle As Double
        Protected _EndAngle As Double
        Protected _ZeroAngleVector As New oIJK
        ''' <summary>
        ''' Shared by all instances, so any instance setting CreationGUID replaces the entry seen by
        ''' every other instance.
        ''' </summary>
        Private Shared ReadOnly _PropertiesStringList As New List(Of String)

        Public Property WrappedCmd() As ClsCommandWrapper
            Get
                Return _WrappedCmd
            End Get
            Set(ByVal Value As ClsCommandWrapper)
                _WrappedCmd = Value
            End Set
        End Property

        Public Sub New(CSVSettings As oCSVSettings)
            MyBase.New(CSVSettings)
        End Sub

        <XmlElement(ElementName:="MyCreationGUID")>
        Public Property CreationGUID() As String
            Get
                Return _CreationGUID
            End Get
            Set(ByVal Value As String)
                _CreationGUID = Value
                ' The list is Shared, so it is cleared before each set and holds only the latest entry.
                _PropertiesStringList.Clear()
                _PropertiesStringList.Add("CreationGUID = " & Value)
            End Set
        End Property

        <XmlElement(ElementName:="TheoDiameter")>
        Public Overridable Property TheoDiameter() As Double
            Get
                Return _TheoDiameter
            End Get
            Set(ByVal Value As Double)
                ' Setting the theoretical diameter also sets the base SmallestDimension, so the
                ' two agree after every assignment through this property. That includes the string
                ' assignments in Create_FromCSVFeature.
                MyBase.SmallestDimension = Value
                _TheoDiameter = Value
            End Set
        End Property

        <XmlElement(ElementName:="MeasDiameter")>
        Public Overridable Property MeasDiameter() As Double
            Get
                Return _MeasDiameter
            End Get
            Set(ByVal Value As Double)
                _MeasDiameter = Value
            End Set
        End Property


        <XmlElement(ElementName:="TheoOuterDiameter")>
        Public Overridable Property TheoOuterDiameter() As Double
            Get
                Return _TheoOuterDiameter
            End Get
            Set(ByVal Value As Double)
                _TheoOuterDiameter = Value
            End Set
        End Property

        <XmlElement(ElementName:="MeasOuterDiameter")>
        Public Overridable Property MeasOuterDiameter() As Double
            Get
                Return _MeasOuterDiameter
            End Get
            Set(ByVal Value As Double)
                _MeasOuterDiameter = Value
            End Set
        End Property
        <XmlElement(ElementName:="StartAngle")>
        Public Property StartAngle() As Double
            Get
                Return _StartAngle
            End Get
            Set(ByVal Value As Double)
                _StartAngle = Value
            End Set
        End Property

        <XmlElement(ElementName:="EndAngle")>
        Public Property EndAngle() As Double
            Get
                Return _EndAngle
            End Get
            Set(ByVal Value As Double)
                _EndAngle = Value
            End Set
        End Property

        <XmlElement(ElementName:="ZeroAngleVector")>
        Public Property ZeroAngleVector() As oIJK
            Get
                Return _ZeroAngleVector
            End Get
            Set(ByVal Value As oIJK)
                _ZeroAngleVector = Value
            End Set
        End Property


        Public Overrides Function Read_FromCommand_VWHoleFeature(cmd As PCDLRN.Command, ByRef Parent As IVWFeature, Optional VWFeatureToCompare As ClsVWFeature = Nothing) As Boolean
            Dim bReturnValue As Boolean = False

            Try
                ' The wrapper is created before the base read, so WrappedCmd is set even if a
                ' later step fails.
                WrappedCmd = New ClsCommandWrapper(cmd, Nothing)
                ' No comparison feature is passed on, so VWFeatureToCompare has no effect on this
                ' read.
                MyBase.Read_FromCommand_VWHoleFeature(cmd, Parent, Nothing)

                CreationGUID = cmd.GetToolkitData("CreationGUID")
                TheoDiameter = ClsVWFeature.Read_DoubleValueFromTKCommand(CStr(cmd.GetToolkitData("TheoDiameter")))
                MeasDiameter = ClsVWFeature.Read_DoubleValueFromTKCommand(CStr(cmd.GetToolkitData("MeasDiameter")))
                ' The outer diameters are read in their own Try. If these toolkit entries are
                ' absent or cannot be converted, the previous values stay and the rest of the read
                ' continues.
                Try
                    TheoOuterDiameter = ClsVWFeature.Read_DoubleValueFromTKCommand(CStr(cmd.GetToolkitData("TheoOuterDiameter")))
                    MeasOuterDiameter = ClsVWFeature.Read_DoubleValueFromTKCommand(CStr(cmd.GetToolkitData("MeasOuterDiameter")))
                Catch ex As Exception

                End Try

                StartAngle = ClsVWFeature.Read_DoubleValueFromTKCommand(CStr(cmd.GetToolkitData("StartAngle")))
                ' MP receives the "VW" + code + postfix string that Write_VWCAFeature stored under
                ' "VWMP". Write_ToCSVFile later takes the two code letters from it.
                MP = cmd.GetToolkitData("VWMP")
                SetID = cmd.GetToolkitData("Set") : RMeas = Feature.RMeas

                ' Feature.Var1 mirrors the theoretical diameter, matching what
                ' Convert_ToCSVFeature puts into the CSV Var1.
                If Feature IsNot Nothing Then Feature.Var1 = TheoDiameter

                ' Returns True only when every step above ran without an exception. Otherwise the
                ' result stays False after the message box.
                bReturnValue = True

            Catch ex As Exception
                MessageBox.Show(ex.Message, "VW_CA - Read_FromCommand_VWHoleFeature()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return bReturnValue
        End Function

        Public Overrides Function Update_VWHoleFeature(ByRef cmd As PCDLRN.Command, ByRef CSVFeature As ClsCSVFeature) As Boolean
            Dim bReturnValue = False

            Try
                ' The wrapped command is handed to Feature before the base update, and only in the
                ' update-feature case. Other write cases leave it as it was.
                If WriteCase = ENUM_WRITECASE.UPDATE_FEATURE Then Feature.wCommandToFindAlignment = WrappedCmd
                MyBase.Update_VWHoleFeature(cmd, CSVFeature)

                ' Diameters are written to the toolkit data only when Var1 is flagged as changed.
                ' Clearing the flag afterwards stops a later update with the same CSV feature from
                ' writing them again.
                If CSVFeature.IsChangeOn_VAR1 = True Then
                    cmd.PutToolkitData(TheoDiameter, "TheoDiameter")
                    cmd.PutToolkitData(MeasDiameter, "MeasDiameter")
                    CSVFeature.IsChangeOn_VAR1 = False
                End If

                ' Order matters: redraw, compute so the command has results, write the actuals,
                ' then redraw again so the written values are shown.
                cmd.ReDraw()
                cmd.Compute()
                Feature.Write_ACTL(cmd)
                cmd.ReDraw()
                bReturnValue = True

            Catch ex As Exception
                MessageBox.Show(ex.Message, "Update_VWCAFeature", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return bReturnValue
        End Function

        ''' <summary>
        ''' Write actual VWHoleFeature to ACTL.
        ''' </summary>
        ''' <remarks></remarks>
        Public Function Write_VWCAFeature(ByRef cmd As PCDLRN.Command) As Boolean
            Dim bReturnValue = False

            Try
                ' The new ClsCSVFeature carries no row data, so the strategy check in the overload
                ' below decides whether any command is created.
                bReturnValue = Write_VWCAFeature(cmd, New ClsCSVFeature)

            Catch ex As Exception
                MessageBox.Show(ex.Message, "Write_VWCAFeature", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return bReturnValue
        End Function

        Public Function Write_VWCAFeature(ByRef cmd As PCDLRN.Command, ByRef CSVFeature As ClsCSVFeature) As Boolean
            Dim bReturnValue As Boolean = False

            Try
                ' The parent collection is taken before cmd is replaced, because the new command
                ' is added to that collection.
                Dim CmdParent As Commands = cmd.Parent
                Dim TimeBefore As DateTime = DateTime.Now
                Dim MessStrategyName As String = CSVFeature.GetOriginalMessStrategyName

                Select Case MessStrategyName
                    Case "TELRILIN_CA", "TELRILIN_CD", "TELRILIN_HA", "TELRILIN_HD", "TELRILIN_LE"
                        ' cmd is ByRef, so the caller's variable now points to the new command
                        ' created from the global creation GUID. The passed-in command only
                        ' supplies the collection.
                        cmd = CmdParent.AddByCreationGuid(Module_GlobalDeclarations.m_sCreationGUID, True)

                    Case Else
                        MessageBox.Show(" Write_VWCAFeature - Not supported MessStrategie: " & MessStrategyName)
                        ' Unsupported strategies return before any command is added or any field
                        ' is changed.
                        Return False

                End Select

                If cmd Is Nothing Then Return False

                ' Each supported strategy stores "VW", its two-letter code and XMLPostFix under
                ' VWMP. For example, TELRILIN_HA with postfix "_X" gives "VWHA_X".
                Select Case MessStrategyName
                    Case "TELRILIN_CA"
                        cmd.PutToolkitData("VWCA" & CSVSettings.XMLPostFix, "VWMP")
                    Case "TELRILIN_CD"
                        cmd.PutToolkitData("VWCD" & CSVSettings.XMLPostFix, "VWMP")
                    Case "TELRILIN_HA"
                        cmd.PutToolkitData("VWHA" & CSVSettings.XMLPostFix, "VWMP")
                    Case "TELRILIN_HD"
                        cmd.PutToolkitData("VWHD" & CSVSettings.XMLPostFix, "VWMP")
                    Case "TELRILIN_LE"
                        cmd.PutToolkitData("VWLE" & CSVSettings.XMLPostFix, "VWMP")
                    Case Else

                End Select

                ' This object's fields are filled from the CSV row first, then the change flags
                ' are set. Update_VWHoleFeature checks those flags, such as IsChangeOn_VAR1, when
                ' deciding what to write into the new command.
                Create_FromCSVFeature(CSVFeature)
                CSVFeature.SetIsChangeStatus()

                If Update_VWHoleFeature(cmd, CSVFeature) Then
                    Dim TimeAfter As DateTime = DateTime.Now
                    Dim deltaTime As New TimeSpan(TimeAfter.Ticks - TimeBefore.Ticks)

                    ' The log shows the whole span in seconds in the form ss.mmm, so 2.5 s appears
                    ' as "02.500".
                    Trace.WriteLine("Write_VWCAFeature - " & MessStrategyName & " " & cmd.ID & ": " & CLng(System.Math.Floor(deltaTime.TotalSeconds)).ToString.PadLeft(2, "0"c) & "." & deltaTime.Milliseconds.ToString.PadLeft(3, "0"c))

                    bReturnValue = True
                End If

                ' A failed update returns False without a log line.
                Return bReturnValue

            Catch ex As Exception
                MessageBox.Show(ex.Message, "Write_VWCAFeature", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return bReturnValue
        End Function

        ''' <summary>
        ''' This function calculates the _CSVFeature based on the actual VWFeature Parameters.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function Convert_ToCSVFeature() As ClsCSVFeature
            ' If any step throws, the result stays Nothing, although CSVFeature may already have
            ' been replaced.
            Dim bReturnValue As ClsCSVFeature = Nothing

            Try
                ' Feature builds the common CSV fields from this object. The lines after it
                ' overwrite the command wrapper, name, Var1 and image with values specific to this
                ' type.
                CSVFeature = Feature.Convert_ToCSVFeature(Me, -1)
                CSVFeature.WrappedCmd = WrappedCmd
                CSVFeature.CSVFeatureName = ID
                ' The format uses zero width, so there is no padding, and three decimals, so 12.5
                ' becomes "12.500". The decimal separator follows the current culture.
                CSVFeature.Var1 = String.Format("{0,0:0.000}", TheoDiameter)
                CSVFeature.PCDFeatureBitmapSourceUri = GlobalImageSourceUriClass.auto_circle_feature

                bReturnValue = CSVFeature

            Catch ex As Exception
                MessageBox.Show(ex.Message & vbNewLine & vbNewLine & ID, "VW_CA -Convert_ToCSVFeature()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return bReturnValue
        End Function

        Public Overrides Function Create_FromCSVFeature(CSVFeature As ClsCSVFeature) As IVWFeature
            Dim NewVWFeature As IVWFeature = Me
            Dim MessStrategy As String
            Dim locDepth, LocSpacer As oParamPair
            Dim strDiameter As String

            Try
                MyBase.Create_FromCSVFeature(CSVFeature)
                ' This is a shared setting, so it affects every ClsVWFeature, not just this one.
                ClsVWFeature.CSVSettings = CSVSettings
                ShortSpacer = CSVFeature.GetTELRILIN_DIST_PLANE_PT
                ShortDepth = CSVFeature.GetTELRILIN_OFFSET_PROBING

                ' Defaults are set before any override: the long spacer is two more than the short
                ' one, so 1.5 gives 3.5. The long depth is 3.5, the safe distance 10 and the start
                ' angle 0.
                LongSpacer = ShortSpacer + 2
                LongDepth = 3.5
                SafeDistance = 10 : StartAngle = 0.0

                strDiameter = CSVFeature.GetTELRILIN_DIAMETER
                ' Assigning a string to a Double property converts it with the current culture. A
                ' non-numeric string throws, jumps to the Catch and leaves the later fields unset.
                If Not String.IsNullOrEmpty(strDiameter) Then TheoDiameter = strDiameter : MeasDiameter = strDiameter

                ' Var1 is applied after TELRILIN_DIAMETER, so a non-empty Var1 takes precedence. Both
                ' strings are converted to Double with the current culture.
                If Not String.IsNullOrEmpty(CSVFeature.Var1) Then TheoDiameter = CSVFeature.Var1 : MeasDiameter = CSVFeature.Var1

                MessStrategy = CSVFeature.Get_MessStrategyFromStandardPart

                locDepth = Nothing : LocSpacer = Nothing

                locDepth = CSVFeature.MST.ParamPairs.Find_ByParamPairName("TELRILIN_OFFSET_PROBING_PT")
                LocSpacer = CSVFeature.MST.ParamPairs.Find_ByParamPairName("TELRILIN_DIST_PLANE_PT")

                ' MST parameter pairs, when present, override the short values taken from the
                ' getters above.
                If LocSpacer IsNot Nothing Then
                    ShortSpacer = LocSpacer.ParamValue
                End If
                If locDepth IsNot Nothing Then
                    ShortDepth = locDepth.ParamValue
                End If

                ' The long values are recomputed from the possibly overridden short values. For
                ' example, a getter spacer of 1.0 with an MST pair of 2.0 gives LongSpacer 4.0.
                ' CA, CD and LE use a fixed depth of 3.5, while HA and HD copy ShortDepth. Any
                ' other strategy keeps the earlier defaults, based on the getter spacer.
                Select Case MessStrategy

                    Case "TELRILIN_CA"
                        LongDepth = 3.5
                        LongSpacer = ShortSpacer + 2

                    Case "TELRILIN_CD"
                        LongDepth = 3.5
                        LongSpacer = ShortSpacer + 2

                    Case "TELRILIN_HA"
                        LongDepth = ShortDepth
                        LongSpacer = ShortSpacer + 2

                    Case "TELRILIN_HD"
                        LongDepth = ShortDepth
                        LongSpacer = ShortSpacer + 2

                    Case "TELRILIN_LE"
                        LongDepth = 3.5
                        LongSpacer = ShortSpacer + 2

                    Case Else

                End Select

            Catch ex As Exception
                MessageBox.Show(ex.Message & vbCrLf & vbCrLf & ID, "Convert_ToCSVFeature", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            ' Me is returned even after a caught exception, so callers get a partly filled object
            ' rather than Nothing.
            Return NewVWFeature
        End Function

        ''' <summary>
        ''' Builds the MST row for this feature from MP and its CSV parameter pairs, advances iMST
        ''' and passes the row to the shared ClsVWFeature writer.
        ''' </summary>
        Public Overloads Shared Function Write_ToCSVFile(ByRef locCSVWriter As IO.StreamWriter, TELRILIN_DefaultParams As oAllDefaults_TELRILIN, VWCA As VW_CA, ByRef iTG As Integer, ByRef iMST As Integer, CSVSettings As oCSVSettings) As Boolean
            Dim bReturnValue As Boolean = False
            Dim MessStrategyShortName As String
            Dim ParamNumbers As Integer
            Dim sLine As String
            Try
                ' For an MP such as "VWCA_X", indexes 2 and 3 give "CA". An MP shorter than four
                ' characters throws, and the method returns False.
                MessStrategyShortName = VWCA.MP.Substring(2, 2)
                ParamNumbers = VWCA.CSVFeature.MST.ParamPairs.Count
                If MessStrategyShortName = "LE" Then ParamNumbers += 1
                ' The count field is 2 × pairs + 1, covering each name/value pair plus the
                ' strategy name. For example, 4 pairs give 9, and an LE strategy with 4 pairs
                ' gives 11 because of the extra TELRILIN_STANDARDPART slot.
                sLine = "MST,MST" & iMST & "," & 2 * ParamNumbers + 1 & ",TELRILIN_" & MessStrategyShortName
                For Each ParamPair As oParamPair In VWCA.CSVFeature.MST.ParamPairs
                    ' Each value is trimmed, while names are written unchanged. The pairs keep
                    ' their list order.
                    sLine = sLine & "," & ParamPair.ParamName & "," & ParamPair.ParamValue.Trim
                Next
                ' LE rows always carry a TELRILIN_STANDARDPART entry. When the pairs lack one, an empty
                ' value is appended to match the extra count added above.
                If MessStrategyShortName = "LE" AndAlso Not sLine.Contains("TELRILIN_STANDARDPART") Then
                    sLine = sLine & ",TELRILIN_STANDARDPART,"
                End If
                ' iMST is ByRef. The row uses the caller's current number, and the counter
                ' advances only after the row is built, so a failure earlier leaves it unchanged.
                iMST += 1
                ' The built row, the feature and the ByRef iTG are passed on, so the shared writer
                ' can advance the caller's TG counter too.
                ClsVWFeature.Write_ToCSVFile(locCSVWriter, VWCA.Feature, TELRILIN_DefaultParams, iTG, CSVSettings, sLine, Nothing)
                bReturnValue = True
            Catch ex As Exception
                MessageBox.Show(ex.Message, "VW_CA Write_ToCSVFile(1)", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return bReturnValue
        End Function

        Public Overloads Shared Function Write_ToCSVFile(ByRef locCSVWriter As IO.StreamWriter, VWCA As VW_CA, ByRef iTG As Integer, ByRef iMST As Integer, CSVSettings As oCSVSettings) As Boolean
            Dim bReturnValue As Boolean = False

            Try
                ' A fresh set of defaults is created on each call, with IsT1WrittenToTheCSVFile
                ' already True, then passed to the full overload.
                Dim TELRILIN_DefaultParams As New oAllDefaults_TELRILIN With {
                    .IsT1WrittenToTheCSVFile = True
                }
                bReturnValue = VW_CA.Write_ToCSVFile(locCSVWriter, TELRILIN_DefaultParams, VWCA, iTG, iMST, CSVSettings)

            Catch ex As Exception
                MessageBox.Show(ex.Message, "VW_CA - Write_ToCSVFile()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return bReturnValue
        End Function

    End Class

End Namespace
