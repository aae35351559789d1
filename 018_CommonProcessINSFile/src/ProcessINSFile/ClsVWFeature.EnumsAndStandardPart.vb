' Defines the role, write-case and CSV-export-case enumerations and two numeric helpers for the
' feature class, plus a standard-part class that moves its data between PCDLRN command toolkit
' data, a CSV feature model and a CSV file. Reading fills the object from named toolkit keys and
' copies diameter, thickness, depth and spacer values onto its wrapped Feature. Writing creates a
' new command by creation GUID for six strategy names, tags it with a VWMP code, sets the CSV
' feature's change status and then runs Update_VWHoleFeature, which writes toolkit data, computes
' and redraws. Convert_ToCSVFeature and Create_FromCSVFeature translate to and from the CSV model,
' and Write_ToCSVFile builds the MST line before handing off to the feature's own CSV writer.
' Except for the string parser, each method catches exceptions, shows them in a message box and
' returns a default or failure value instead of rethrowing.
Option Strict On
Option Explicit On
Option Infer On

Imports Common.PCDWrapper
Imports Common.ProcessIPDFile.ProcessIPDFile
Imports Common.Resources
Imports Common.WpfCustomControlLib
Imports CommunityToolkit.Mvvm.ComponentModel
Imports PCDLRN
Imports System.IO
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Media.Media3D
Imports System.Xml.Serialization
Imports TypeConverter


Namespace ProcessINSFile
    Partial Public Class ClsVWFeature
        Inherits ClsVWFeatureBase
        Implements IVWFeature

        ''' <summary>
        ''' Every member has an explicit integer, so a role stored as a number maps back to the same
        ''' member; UNKOWN is 0 and is therefore what an unassigned field of this type holds.
        ''' </summary>
        Public Enum ENUM_ROLE
            UNKOWN = 0
            TELRILIN_PRE_PROBING_PT1 = 1
            TELRILIN_PRE_PROBING_PT2 = 2
            TELRILIN_FORM_PT1 = 3
            TELRILIN_FORM_PT2 = 4
            TELRILIN_CORNER_PT = 5
            TELRILIN_CORNER_PLN = 6
            TELRILIN_TNG_PT = 7
            TELRILIN_PRE_PROBING_CUT_PT = 8
            TELRILIN_CUT_PT = 9
            TELRILIN_PRE_PROBING_MID_PT = 10
            TELRILIN_MID_PT = 11
            TELRILIN_MID_TNG_PT = 12
            TELRILIN_CORNER_TNG_PT = 13
            TELRILIN_EDGE_MID_PT = 14
            TELRILIN_PRE_PROBING_TNG_PT = 15
            TELRILIN_PRE_PROBING_FORM_PT1 = 16
        End Enum

        ''' <summary>
        ''' UPDATE_FEATURE is 0 and so the default; Update_VWHoleFeature copies WrappedCmd onto
        ''' Feature only in that case, because for a newly created feature the write path has
        ''' already set the alignment wrapper.
        ''' </summary>
        Public Enum ENUM_WRITECASE
            UPDATE_FEATURE = 0
            NEW_CREATED_FEATURE = 1
        End Enum

        ''' <summary>
        ''' UNKNOWN is 0, which makes it the value of any field of this type that is never set.
        ''' </summary>
        Public Enum ENUM_CSVEXPORTCASE
            UNKNOWN = 0
            VA = 1
            VC = 2
        End Enum


        'Helper Funktions 

        'Berechnkung der Distanz als Funktion
        Public Shared Function GetDistanceForVA(LocPoint As oPoint) As Double
            ' Returns the length of the difference between the XYZ position and the IJK triple
            ' taken as a second point, e.g. XYZ (1,2,3) and IJK (1,2,0) give 3; on any exception
            ' the warning is shown and 0 is returned.
            Dim dist As Double = 0
            Try
                Dim startTheoPt As New Common.Math.SOLLETIX.Point(LocPoint.X, LocPoint.Y, LocPoint.Z)
                Dim endTheoPt As New Common.Math.SOLLETIX.Point(LocPoint.I, LocPoint.J, LocPoint.K)
                Dim sTheoVctr As Common.Math.SOLLETIX.Point = (startTheoPt - endTheoPt) 'Richtungsvektor Soll
                dist = sTheoVctr.Lenght
            Catch ex As Exception
                MessageBox.Show(ex.Message, "VWFeature - GetDistanceForVA()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return (dist)
        End Function

        ''' <summary>
        ''' Liefert einen Double-Wert aus einem String, der den Schreibregeln von AUSTEM/PCDMIS entspricht
        ''' (das Komma ist immer der Punkt, nicht das Komma. Ein führendes Plus-Zeichen ist möglich.)
        ''' </summary>
        ''' <param name="sValue">Sring, der einen double-Wert enthalten soll, z.B. im Format 1.23 oder 45</param>
        ''' <returns>Wert des Strings als double, oder 0 (null), wenn der String nicht interpretierbar ist.</returns>
        Private Shared Function GetDoubleFromString(sValue As String) As Double
            ' Null and empty both give 0, the same result as unparsable text, so a caller cannot
            ' tell a stored 0 from a missing value.
            If String.IsNullOrEmpty(sValue) Then
                Return 0.0
            End If

            Dim dblValue As Double
            ' Invariant culture with NumberStyles.Float accepts "+4.5E1" as 45 on any system
            ' locale, but thousands separators are not allowed, so "1,23" fails and yields 0.
            If Double.TryParse(sValue, NumberStyles.Float, CultureInfo.InvariantCulture, dblValue) Then
                Return dblValue
            Else
                Return 0.0 'Im Fehlerfall 0 zurückgeben
            End If
        End Function

    End Class

    Partial Public Class ClsVWStandardPart
        Inherits VW_HOLE 'VW_Hole

        ''' <summary>
        ''' Backing field for WrappedCmd; the update path hands it to Feature as the alignment
        ''' wrapper, and Convert_ToCSVFeature passes it on to the CSV feature.
        ''' </summary>
        Private _WrappedCmd As ClsCommandWrapper

        Public Property WrappedCmd() As ClsCommandWrapper
            Get
                Return _WrappedCmd
            End Get
            Set(value As ClsCommandWrapper)
                _WrappedCmd = value
            End Set
        End Property


        ''' <summary>
        ''' The XML element name is fixed here, so renaming the property does not change the
        ''' serialized element name.
        ''' </summary>
        <XmlElement(ElementName:="MyCreationGUID")>
        Public Property CreationGUID() As String

        <XmlElement(ElementName:="BasePlaneSpacer")>
        Public Property BasePlaneSpacer() As Double

        '  Speziell für die TELRILINFeatures aufgenommen, da diese eine extra GUID haben
        'Sub Constructor für die TELRILINFeatures
        Public Sub New(CSVSettings As oCSVSettings)
            ' CSV settings go straight to the VW_HOLE base; nothing else is initialised here.
            MyBase.New(CSVSettings)
        End Sub


        ''' <summary>
        ''' Returns True only when every toolkit read below finishes; the first exception shows a
        ''' warning and leaves the object partly filled with False returned.
        ''' </summary>
        Public Function Read_VWStandardPartFeature(cmd As Command, Optional VWFeatureToCompare As ClsVWFeature = Nothing) As Boolean
            Dim bRet As Boolean = False

            Try

                Dim lowUID As Integer
                Dim HighUID As Integer

                Me.ID = cmd.ID
                Me.CreationGUID = CType(cmd.GetToolkitData("CreationGUID"), String)
                ' The unique ID comes back through two ByRef integers and is then stored as the Hi
                ' and Lo halves of UID.
                cmd.GetUniqueID(HighUID, lowUID)
                Me.UID.Hi = HighUID
                Me.UID.Lo = lowUID

                Me.MP = CType(cmd.GetToolkitData("VWMP"), String)
                'Read Standard Part dependend Feature
                Me.Feature = Read_VWFeature("", cmd, Me, VWFeatureToCompare, False)

                Me.ArtifactID = CType(cmd.GetToolkitData("ARTIFACT"), String)
                ' Numeric toolkit values arrive as strings and go through
                ' Read_DoubleValueFromTKCommand; the measured diameter is read from the
                ' "MeasTheoDiameter" key, the same key Update_VWHoleFeature writes it to.
                Me.ArtifactTheoDiameter = Read_DoubleValueFromTKCommand(CType(cmd.GetToolkitData("ArtifactTheoDiameter"), String))

                Me.ArtifactMeasDiameter = Read_DoubleValueFromTKCommand(CType(cmd.GetToolkitData("MeasTheoDiameter"), String))

                ' The axis vector is stored under X, Y and Z keys but kept in the I, J and K
                ' components.
                Me.ArtifactTheoVector.I = Read_DoubleValueFromTKCommand(CType(cmd.GetToolkitData("TheoAxisVector.X"), String))
                Me.ArtifactTheoVector.J = Read_DoubleValueFromTKCommand(CType(cmd.GetToolkitData("TheoAxisVector.Y"), String))
                Me.ArtifactTheoVector.K = Read_DoubleValueFromTKCommand(CType(cmd.GetToolkitData("TheoAxisVector.Z"), String))

                Me.ArtifactMeasVector.I = Read_DoubleValueFromTKCommand(CType(cmd.GetToolkitData("MeasAxisVector.X"), String))
                Me.ArtifactMeasVector.J = Read_DoubleValueFromTKCommand(CType(cmd.GetToolkitData("MeasAxisVector.Y"), String))
                Me.ArtifactMeasVector.K = Read_DoubleValueFromTKCommand(CType(cmd.GetToolkitData("MeasAxisVector.Z"), String))


                Me.RMeas.IDX = CType(cmd.GetToolkitData("RmeasFeatureXUI"), String)
                Me.RMeas.IDY = CType(cmd.GetToolkitData("RmeasFeatureYUI"), String)
                Me.RMeas.IDZ = CType(cmd.GetToolkitData("RmeasFeatureZUI"), String)

                Me.ActlThickness = Read_DoubleValueFromTKCommand(CType(cmd.GetToolkitData("ActlThickness"), String))
                Me.ThicknessToggle = CType(cmd.GetToolkitData("ThicknessToggle"), Integer)


                ' The search mode is stored as a number and parsed as a double, then narrowed to
                ' the enum, so a stored "2" becomes the member with value 2.
                Me.HOLE_Search = CType(Read_DoubleValueFromTKCommand(CType(cmd.GetToolkitData("HOLE_Search"), String)), oCSVSettings.ENUM_SUCHLAUF)
                Me.HOLE_CheckStamped = Read_BooleanValueFromTKCommand(CType(cmd.GetToolkitData("HOLE_CheckStamped"), String))
                Me.HOLE_CheckDistanceStamped = Read_DoubleValueFromTKCommand(CType(cmd.GetToolkitData("HOLE_CheckDistanceStamped"), String))
                Me.HOLE_ShowErrorMessageIfNotStamped = Read_BooleanValueFromTKCommand(CType(cmd.GetToolkitData("HOLE_ShowErrorMessageIfNotStamped"), String))


                'Read Alignment Features
                Me.SafeDistance = Read_DoubleValueFromTKCommand(CType(cmd.GetToolkitData("SafeDistance"), String))
                Me.LongDepth = Read_DoubleValueFromTKCommand(CType(cmd.GetToolkitData("LongDepth"), String))
                Me.ShortDepth = Read_DoubleValueFromTKCommand(CType(cmd.GetToolkitData("ShortDepth"), String))
                Me.BasePlaneSpacer = Read_DoubleValueFromTKCommand(CType(cmd.GetToolkitData("BasePlaneSpacer"), String))
                Me.LongSpacer = Read_DoubleValueFromTKCommand(CType(cmd.GetToolkitData("LongSpacer"), String))
                Me.ShortSpacer = Read_DoubleValueFromTKCommand(CType(cmd.GetToolkitData("ShortSpacer"), String))

                ' These copies keep Feature consistent with the standard part: the theoretical
                ' diameter becomes Var1, ShortDepth the probing offset and ShortSpacer the plane
                ' distance, the two values Create_FromCSVFeature later reads back from the CSV
                ' getters.
                Me.Feature.Var1 = Me.ArtifactTheoDiameter
                Me.Feature.ActlThickness = Me.ActlThickness
                Me.Feature.ThicknessToggle = Me.ThicknessToggle

                Me.Feature.TELRILIN_OFFSET_PROBING_PT = Me.ShortDepth
                Me.Feature.TELRILIN_DIST_PLANE_PT = Me.ShortSpacer
                Me.Feature.TELRILIN_STANDARDPART = Me.ArtifactID

                bRet = True
            Catch ex As Exception
                MessageBox.Show(ex.Message, "VW_GA - Read_VWStandardPartFeature()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return bRet
        End Function


        Public Overrides Function Update_VWHoleFeature(ByRef cmd As Command, ByRef CSVFeature As ClsCSVFeature) As Boolean
            Dim bRet As Boolean = False

            Try

                Dim sValue As String

                ' For an existing feature the alignment wrapper is taken from WrappedCmd; for a
                ' new one Write_VWStandardPartFeature has already set it before this call.
                If Me.WriteCase = ENUM_WRITECASE.UPDATE_FEATURE Then
                    Feature.wCommandToFindAlignment = WrappedCmd
                End If

                ' The base class writes the common hole data first; the standard-part keys below
                ' are written on top of it.
                MyBase.Update_VWHoleFeature(cmd, CSVFeature)

                Dim strategyName As String = CSVFeature.GetMessStrategyName()

                ' After writing, the theoretical diameter is read back and compared within
                ' THRESHOLD.COORD; the change flag is cleared only when the command holds the
                ' value, so it stays set if the write did not take.
                If (CSVFeature.IsChangeOn_VAR1) Then
                    cmd.PutToolkitData(Me.ArtifactTheoDiameter, "ArtifactTheoDiameter")
                    cmd.PutToolkitData(Me.ArtifactMeasDiameter, "MeasTheoDiameter")
                    If (System.Math.Abs(Read_DoubleValueFromTKCommand(CType(cmd.GetToolkitData("ArtifactTheoDiameter"), String)) - Me.ArtifactTheoDiameter) < THRESHOLD.COORD) Then
                        CSVFeature.IsChangeOn_VAR1 = False
                    End If
                End If

                ' When the strategy has a TELRILIN_STANDARDPART parameter, its value is written as
                ' the artifact and FIND_ARTIFACT is switched off; without MST or that parameter
                ' both keys are left untouched.
                If (CSVFeature.MST IsNot Nothing) Then
                    If (CSVFeature.MST.ParamPairs.Find_ByParamPairName("TELRILIN_STANDARDPART") IsNot Nothing) Then
                        sValue = CSVFeature.MST.ParamPairs.Find_ByParamPairName("TELRILIN_STANDARDPART").ParamValue
                        cmd.PutToolkitData(sValue, "Artifact")
                        cmd.PutToolkitData(False, "FIND_ARTIFACT")
                    End If
                End If

                '-----------------------------------------------
                cmd.Compute()
                ' Write_ACTL runs only after the command has been computed and redrawn.
                cmd.ReDraw()
                '-----------------------------------------------
                Me.Feature.Write_ACTL(cmd)
                bRet = True
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Update_VWHoleFeature", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return bRet
        End Function


        ''' <summary>
        ''' Convenience overload that passes a freshly constructed ClsCSVFeature to the full
        ''' overload.
        ''' </summary>
        Public Function Write_VWStandardPartFeature(ByRef cmd As Command) As Boolean
            Dim bRet As Boolean

            Try
                bRet = Write_VWStandardPartFeature(cmd, New ClsCSVFeature())
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Write_VWStandardPartFeature()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return bRet
        End Function

        Public Function Write_VWStandardPartFeature(ByRef cmd As Command, ByRef CSVFeature As ClsCSVFeature) As Boolean
            Dim bRet As Boolean

            Try

                ' The wrapper is built on the command passed in, before cmd is replaced by the
                ' newly created command below; this object and its Feature share the same wrapper
                ' instance.
                Me.wCommandToFindAlignment = New ClsCommandWrapper(cmd, Nothing) 'Muss vor New Mastefeature.Write Wrapped Command gesetzt sein!!
                Me.Feature.wCommandToFindAlignment = wCommandToFindAlignment


                ' The parent collection is captured from the incoming command, because cmd is
                ' reassigned in the Select below.
                Dim CmdsColl As Commands = cmd.Parent
                Dim Starttime As DateTime = DateTime.Now
                Dim strategyName As String = CSVFeature.GetMessStrategyName()

                ' Only these six strategy names create a command; any other name shows a message
                ' and returns False without touching the command list.
                Select Case strategyName
                    Case "TELRILIN_LA", "TELRILIN_LB", "TELRILIN_LC", "TELRILIN_LD", "TELRILIN_LF", "TELRILIN_LG"

                        ' cmd is ByRef, so the caller receives the newly created command instead
                        ' of the one it passed in.
                        cmd = CmdsColl.AddByCreationGuid(m_sCreationGUID, True) 'Neu erzeugen

                    Case Else
                        MessageBox.Show(" Write_VWGAFeature - Not supported MessStrategie: " + strategyName)
                        bRet = False
                        Exit Function
                End Select

                ' A failed creation returns False before any toolkit data is written.
                If cmd Is Nothing Then
                    bRet = False
                    Exit Function
                End If

                ' The VWMP code is "VW", the two letters after "TELRILIN_", then the XML postfix,
                ' e.g. TELRILIN_LC gives "VWLC" followed by the postfix.
                If strategyName = "TELRILIN_LA" Then
                    cmd.PutToolkitData("VWLA" & CSVSettings.XMLPostFix, "VWMP")
                ElseIf strategyName = "TELRILIN_LB" Then
                    cmd.PutToolkitData("VWLB" & CSVSettings.XMLPostFix, "VWMP")
                ElseIf strategyName = "TELRILIN_LC" Then
                    cmd.PutToolkitData("VWLC" & CSVSettings.XMLPostFix, "VWMP")
                ElseIf strategyName = "TELRILIN_LD" Then
                    cmd.PutToolkitData("VWLD" & CSVSettings.XMLPostFix, "VWMP")
                ElseIf strategyName = "TELRILIN_LF" Then
                    cmd.PutToolkitData("VWLF" & CSVSettings.XMLPostFix, "VWMP")
                ElseIf strategyName = "TELRILIN_LG" Then
                    cmd.PutToolkitData("VWLG" & CSVSettings.XMLPostFix, "VWMP")
                End If

                ' Runs before Update_VWHoleFeature, which reads CSVFeature change flags such as
                ' IsChangeOn_VAR1.
                CSVFeature.SetIsChangeStatus()
                If Update_VWHoleFeature(cmd, CSVFeature) Then
                    Dim duration As TimeSpan = New TimeSpan(DateTime.Now.Ticks - Starttime.Ticks)
                    bRet = True
                End If
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Write_VWStandardPartFeature()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return bRet
        End Function

        Public Function Convert_ToCSVFeature() As ClsCSVFeature
            ' Stays Nothing, so a failed conversion returns Nothing while a successful one returns
            ' the CSVFeature property.
            Dim locCSVFeature As ClsCSVFeature = Nothing
            Try

                ' The result is assigned to the CSVFeature member, not a local, so the conversion
                ' also replaces the CSV feature held by this object.
                CSVFeature = CType(Feature, ClsVWFeature).Convert_ToCSVFeature(Me, -1)
                CSVFeature.WrappedCmd = WrappedCmd ' Wichtig fürs Update des Images
                CSVFeature.CSVFeatureName = ID

                ' Formats with three decimals in the current culture, e.g. 12.5 gives "12.500" (or
                ' "12,500" under a comma-decimal culture); Create_FromCSVFeature parses it back
                ' with CDbl in that same culture.
                CSVFeature.Var1 = String.Format("{0,0:0.000}", ArtifactTheoDiameter)

                ' vw1 is the fallback image; Feature.MP is matched exactly against these codes,
                ' and any other value keeps vw1.
                CSVFeature.PCDFeatureBitmapSourceUri = GlobalImageSourceUriClass.vw1 ' R1 Feature
                Select Case Feature.MP
                    Case "VWLA", "VWLF"
                        CSVFeature.PCDFeatureBitmapSourceUri = GlobalImageSourceUriClass.auto_cone_feature
                    Case "VWLC"
                        CSVFeature.PCDFeatureBitmapSourceUri = GlobalImageSourceUriClass.auto_sphere_feature
                    Case "VWLB", "VWLD", "VWLG"
                        CSVFeature.PCDFeatureBitmapSourceUri = GlobalImageSourceUriClass.auto_cylinder_feature
                End Select

                Return CSVFeature
            Catch ex As Exception
                MessageBox.Show(ex.Message + vbCrLf + vbCrLf + ID, "Convert_ToCSVFeature", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return locCSVFeature
        End Function

        Public Function Create_FromCSVFeature(CSVFeature As ClsCSVFeature) As IVWFeature
            ' Me is returned whether or not the copy succeeds, so callers always get this object
            ' back.
            Dim ivwFeature As IVWFeature = Me
            Try
                ' The base fills the common hole data first; only the standard-part fields are set
                ' here.
                MyBase.Create_FromCSVFeature(CSVFeature)

                ' Assigns a Shared member, so the settings take effect for every ClsVWFeature, not
                ' just this one.
                ClsVWFeature.CSVSettings = CSVSettings

                ShortSpacer = CDbl(CSVFeature.GetTELRILIN_DIST_PLANE_PT())
                ShortDepth = CDbl(CSVFeature.GetTELRILIN_OFFSET_PROBING())
                ' Only the short values come from the CSV; the long spacer is derived, e.g. a
                ' short spacer of 0.5 gives 2.5, while LongDepth and SafeDistance are fixed at 3.5
                ' and 10.
                LongSpacer = ShortSpacer + 2
                LongDepth = 3.5
                SafeDistance = 10.0

                'Theodurchmesser                
                If CSVFeature.Var1 <> "" Then
                    ArtifactTheoDiameter = CDbl(CSVFeature.Var1)
                    ArtifactMeasDiameter = CDbl(CSVFeature.Var1)
                End If


            Catch ex As Exception
                MessageBox.Show(ex.Message + vbCrLf + vbCrLf + ID, "Convert_ToCSVFeature", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return ivwFeature
        End Function

        'CSV-Export
        '-----------------------------------------------------------
        Public Shared Function Write_ToCSVFile(ByRef locCSVWriter As StreamWriter,
                                               VWStandardPart As ClsVWStandardPart,
                                               ByRef iTG As Integer,
                                               ByRef iMST As Integer,
                                               CSVSettings As oCSVSettings) As Boolean
            Dim bRet As Boolean
            Try

                ' Fresh defaults with IsT1WrittenToTheCSVFile set are passed to the full overload.
                Dim TELRILIN_DefaultParams As New oAllDefaults_TELRILIN()
                TELRILIN_DefaultParams.IsT1WrittenToTheCSVFile = True
                bRet = Write_ToCSVFile(locCSVWriter, TELRILIN_DefaultParams, VWStandardPart, iTG, iMST, CSVSettings)
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Write_ToCSVFile", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return bRet
        End Function
        Public Shared Function Write_ToCSVFile(ByRef locCSVWriter As StreamWriter,
                                               TELRILIN_DefaultParams As oAllDefaults_TELRILIN,
                                               VWStandardPart As ClsVWStandardPart,
                                               ByRef iTG As Integer,
                                               ByRef iMST As Integer,
                                               CSVSettings As oCSVSettings) As Boolean
            Dim bRet As Boolean

            Try
                Dim locLC As New LC(VWStandardPart)

                ' Characters 3 and 4 of MP give the strategy suffix, e.g. MP "VWLB" plus the XML
                ' postfix gives "LB" and so "TELRILIN_LB", matching what Write_VWStandardPartFeature
                ' stores in VWMP. An MP shorter than four characters throws and the method returns
                ' False.
                Dim sMP As String = VWStandardPart.MP.Substring(2, 2)
                Dim MessStrategie As String = "TELRILIN_" & sMP

                Dim param1 As oParamPair = VWStandardPart.CSVFeature.MST.ParamPairs.Find_ByParamPairName("TELRILIN_STANDARDPART")
                Dim param2 As oParamPair = VWStandardPart.CSVFeature.MST.ParamPairs.Find_ByParamPairName("TELRILIN_STANDARDPART")
                ' The count is the number of fields after it: the strategy plus a name and a value
                ' per pair, e.g. iMST 3 with two pairs gives "MST,MST3,5,TELRILIN_LB," followed by
                ' the four pair fields.
                Dim Line As String = "MST,MST" & CStr(iMST) & "," & CStr((2 * VWStandardPart.CSVFeature.MST.ParamPairs.Count) + 1) & "," & MessStrategie '",MST,MST3,5,LB,TELRILIN_DIAMETER,0,TELRILIN_SPACER,0.5,TELRILIN_MAXFITDIAMETER,10"

                For Each p As oParamPair In VWStandardPart.CSVFeature.MST.ParamPairs
                    ' Values are trimmed before being appended; names are written as stored.
                    Line += "," & p.ParamName & "," & p.ParamValue.Trim()
                Next

                ' iMST is ByRef, so the next feature written gets the next MST number; the line
                ' already built keeps the current number.
                iMST += 1
                ' The finished MST line and the ByRef iTG counter go to the feature's own CSV
                ' writer, which writes this part's rows.
                ClsVWFeature.Write_ToCSVFile(locCSVWriter, VWStandardPart.Feature, TELRILIN_DefaultParams, iTG, CSVSettings, Line, Nothing)

                bRet = True
            Catch ex As Exception
                MessageBox.Show(ex.Message, "ClsVWStandardPart - Write_ToCSVFile()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return bRet
        End Function


    End Class

End Namespace
