' Holds per-feature change flags and reason lists, turns the feature's stored text coordinates and
' vectors into doubles, and derives probing geometry for a measurement program driven through the
' PCDLRN automation objects. Retract, prehit and theoretical probe radius are read live from a
' given PCDLRN command by evaluating expressions. RetractMove and GetMaximumPrehitAndRetract then
' combine these values with the feature's center, vector and Var1. ThicknessOffset corrects the
' stored thickness by the angle between the thickness and surface vectors, and GetCommandRange
' finds the program commands that bound the feature. Most methods catch their own exceptions, show
' a warning box and return a default, so callers must test for NaN, zero, -1 or Nothing rather
' than expect an exception.
Imports System.ComponentModel
Imports System.Globalization


Imports Common.Math.SOLLETIX
Imports Common.Math.SOLLETIX.Structures

Imports Common.ProcessIPDFile.ProcessIPDFile
Imports Common.ProcessThePPCommands.ProcessThePPCommands

Imports Common.CommonEnumerations.CommonEnumerations
Imports Common.Resources

Imports Common.BasisKlassen
Imports Common.WpfCustomControlLib.SOLLETIX.Structures

Imports Common.Helper.DynamicMessageBuilder

Imports Common.PCDWrapper

Imports Common.SerializableCommentClasses
Imports Common.SerializableCommentClasses.Enums

Imports IppDMSServiceLibraryNS.IppDmsNS
Imports IppDMSServiceLibraryNS.IppDMSwh

Namespace ProcessINSFile
Partial Public Class ClsCSVFeature
    Implements ICloneable
    Implements INotifyPropertyChanged
    Implements ICSVFeature

    ''' <summary>
    ''' Change flags come in pairs with the reason lists below. The reason lists have no
    ''' initializer, so each one is Nothing until something assigns it, and code that adds a reason
    ''' must create the list first.
    ''' </summary>
    Public Property IsChangeOn_J1 As Boolean
    Public Property IsChangeOn_K1 As Boolean
    Public Property IsChangeOn_I2 As Boolean
    Public Property IsChangeOn_J2 As Boolean
    Public Property IsChangeOn_K2 As Boolean

    Public Property IsChangeOn_UpTolItem_1 As Boolean
    Public Property IsChangeOn_UpTolItem_2 As Boolean
    Public Property IsChangeOn_UpTolItem_3 As Boolean
    Public Property IsChangeOn_UpTolItem_4 As Boolean
    Public Property IsChangeOn_UpTolItem_5 As Boolean

    Public Property IsChangeOn_UpTolItem_1_Reason As List(Of String)
    Public Property IsChangeOn_UpTolItem_2_Reason As List(Of String)
    Public Property IsChangeOn_UpTolItem_3_Reason As List(Of String)
    Public Property IsChangeOn_UpTolItem_4_Reason As List(Of String)
    Public Property IsChangeOn_UpTolItem_5_Reason As List(Of String)

    Public Property IsChangeOn_LoTolItem_1 As Boolean
    Public Property IsChangeOn_LoTolItem_2 As Boolean
    Public Property IsChangeOn_LoTolItem_3 As Boolean
    Public Property IsChangeOn_LoTolItem_4 As Boolean
    Public Property IsChangeOn_LoTolItem_5 As Boolean

    Public Property IsChangeOn_LoTolItem_1_Reason As List(Of String)
    Public Property IsChangeOn_LoTolItem_2_Reason As List(Of String)
    Public Property IsChangeOn_LoTolItem_3_Reason As List(Of String)
    Public Property IsChangeOn_LoTolItem_4_Reason As List(Of String)
    Public Property IsChangeOn_LoTolItem_5_Reason As List(Of String)

    Public Property IsChangeOn_T1_Reason As List(Of String)
    Public Property IsChangeOn_T2_Reason As List(Of String)
    Public Property IsChangeOn_T3_Reason As List(Of String)

    Public Property IsChangeOn_T1 As Boolean
    Public Property IsChangeOn_T2 As Boolean
    Public Property IsChangeOn_T3 As Boolean

    Public Property IsChangeOn_Thick_Reason As List(Of String)
    Public Property IsChangeOn_VAR1_Reason As List(Of String)
    Public Property IsChangeOn_VAR2_Reason As List(Of String)
    Public Property IsChangeOn_Rad_Reason As List(Of String)

    Public Property IsChangeOn_VAR1 As Boolean
    Public Property IsChangeOn_VAR2 As Boolean
    Public Property IsChangeOn_Thick As Boolean
    Public Property IsChangeOn_Rad As Boolean
    Public Property IsChangeOn_RMEAS As Boolean
    Public Property IsChangeOn_Skip As Boolean

    ''' <summary>
    ''' Unlike the other reasons, this one is a single String rather than a list.
    ''' </summary>
    Public Property IsChangeOn_InternalRMEASFeatureID As Boolean
    Public Property IsChangeOn_InternalRMEASFeatureID_Reason As String
    Public Property IsChangeOn_FidesLines As Boolean
    Public Property IsChangeOn_FidesLines_Reason As List(Of String)

    ''' <summary>
    ''' Computed on every read from the current I, J and K text, so it follows any change to the
    ''' surface vector without caching.
    ''' </summary>
    Public ReadOnly Property PCDLevelAxis As PCDLRN.ENUM_AXIS_TYPE Implements ICSVFeature.PCDLevelAxis
        Get
            Return Get_FeaturePCDLevelAxis()
        End Get
    End Property

    ''' <summary>
    ''' Shadows hides any base member with the same name. The ICSVFeature members bind to these
    ''' declarations, not to the hidden ones.
    ''' </summary>
    Public Shadows Property TargetPoint As Common.Math.SOLLETIX.Point Implements ICSVFeature.TargetPoint
    Public Shadows Property ReportVectorSoll As Common.Math.SOLLETIX.Vektor3 Implements ICSVFeature.ReportVectorSoll
    ''' <summary>
    ''' Created at construction, so it is not Nothing unless something assigns Nothing to it.
    ''' </summary>
    Public Shadows Property UnflippedSurfaceVector As New Common.Math.SOLLETIX.Vektor3 Implements ICSVFeature.UnflippedSurfaceVector

    Public Shadows Property TransOffset_List As List(Of PCDLRN.Command) Implements ICSVFeature.TransOffset_List

    ''' <summary>
    ''' Four cases. A VW hole on the first row returns Thick round-tripped through CDbl. A missing
    ''' I2, J2 or K2 component returns Thick unchanged. An empty Thick is returned as it is.
    ''' Otherwise Thick is divided by the cosine of the angle between the surface vector and the
    ''' projected thickness vector. For example, Thick 2 at an angle of 60 degrees gives 2 / 0.5 =
    ''' 4. At 0 degrees the value is unchanged, and as the angle approaches 90 degrees the result
    ''' grows without bound.
    ''' </summary>
    Public Overloads ReadOnly Property ThicknessOffset As String Implements ICSVFeature.ThicknessOffset
        Get
            Dim ReturnValue As String = ""

            ' CDbl and CStr use the current culture, so the decimal separator in Thick must match
            ' it or CDbl throws. There is no Try here, so the exception reaches the caller.
            If VerifyIf.IsVWHoleOnFirstRow(GetMessStrategyName) Then
                ReturnValue = CStr(CDbl(Me.Thick))

            ElseIf String.IsNullOrEmpty(Me.I2) OrElse String.IsNullOrEmpty(Me.J2) OrElse String.IsNullOrEmpty(Me.K2) Then
                ReturnValue = CStr(Me.Thick)

            Else
                If String.IsNullOrEmpty(CStr(Me.Thick)) Then
                    ReturnValue = CStr(Me.Thick)

                Else

                    ' Normalizing the surface vector first means only its direction matters in the
                    ' projection and the angle below.
                    Dim surfaceVectorToMachine As New Common.Math.SOLLETIX.Vektor3(CDbl(Me.I), CDbl(Me.J), CDbl(Me.K))
                    surfaceVectorToMachine.Normalize()

                    Dim thicknessVectorToMachine As New Common.Math.SOLLETIX.Vektor3(CDbl(Me.I2), CDbl(Me.J2), CDbl(Me.K2))
                    ' The thickness direction is projected with respect to the surface vector and
                    ' normalized again before the angle is measured between the two.
                    thicknessVectorToMachine = Common.Math.SOLLETIX.Structures.Vektor3.GetOrthoganalProjectedVector(surfaceVectorToMachine, thicknessVectorToMachine)
                    thicknessVectorToMachine.Normalize()

                    Dim angle As Double = Common.Math.SOLLETIX.Structures.Vektor3.WinkelZwischen(thicknessVectorToMachine,
                                                                                           surfaceVectorToMachine)

                    Dim rawThick As Double = CDbl(Me.Thick)
                    ' WinkelZwischen is treated as returning degrees, hence the PI/180 conversion
                    ' before Math.Cos. The result is rounded to three decimals before it is turned
                    ' back into text.
                    Dim correctedThick As Double = rawThick / System.Math.Cos(angle * System.Math.PI / 180)
                    ReturnValue = CStr(System.Math.Round(correctedThick, 3))
                End If

            End If

            Return ReturnValue
        End Get
    End Property

    Private _ThicknessOffsetWritten As Double
    ''' <summary>
    ''' Plain stored value with no link to ThicknessOffset; nothing in this class derives it from
    ''' that property.
    ''' </summary>
    Public Overloads Property ThicknessOffsetWritten As Double Implements ICSVFeature.ThicknessOffsetWritten
        Get
            Return _ThicknessOffsetWritten
        End Get
        Set(value As Double)
            _ThicknessOffsetWritten = value
        End Set
    End Property

    Public Overridable Property PCDDimensionID As String Implements ICSVFeature.PCDDimensionID
    Public Overridable Property RecallAlignmentCommand As PCDLRN.Command Implements ICSVFeature.RecallAlignmentCommand
    Public Overridable Property RecallAlignmentID As String Implements ICSVFeature.RecallAlignmentID

    ''' <summary>
    ''' Uses the _RRSAlignmentFeature field instead of an auto-property, so any other member of the
    ''' partial class that reads or writes that field sees the same object.
    ''' </summary>
    Public Overridable Property RPSAlignmentFeature As o321AlignmentFeature Implements ICSVFeature.RPSAlignmentFeature
        Get
            Return _RRSAlignmentFeature
        End Get
        Set(value As o321AlignmentFeature)
            _RRSAlignmentFeature = value
        End Set
    End Property

    ''' <summary>
    ''' Offsets the center along Vector by retract plus theoretical probe radius, then converts the
    ''' point into the coordinate system of _cmd. For example, retract 2 and probe radius 1.5 give a
    ''' point 3.5 times Vector from the center, which is 3.5 units if Vector is a unit vector.
    ''' </summary>
    Public ReadOnly Property RetractMove(_cmd As PCDLRN.Command) As Common.Math.SOLLETIX.Point Implements ICSVFeature.RetractMove
        Get
            Return (Me.Center + (GetCurrentRetract(_cmd) + GetCurrentTheoProbeRad(_cmd)) * Me.Vector).ToLocalCoordinates(_cmd)
        End Get
    End Property

    Public Property IsWrittenAs As ClsWriteMode Implements ICSVFeature.IsWrittenAs
    Public Shadows Property WritePOPointCase As ClsCSVFeature.ENUM_WRITEPOPOINTCASE Implements ICSVFeature.WritePOPointCase

    Public Shadows Property IDOfOPRForPOPunktInAlignment As String Implements ICSVFeature.IDOfOPRForPOPunktInAlignment
    Public Property ImportDictionary As New Dictionary(Of String, String) Implements ICSVFeature.ImportDictionary
    Public Property ImportType As ENUM_IMPORT_FROM Implements ICSVFeature.ImportType

    ''' <summary>
    ''' Each D-property parses its text counterpart on every read. Empty or Nothing gives NaN so
    ''' callers can tell a missing value from zero. Other text goes through culture-dependent CDbl
    ''' and throws if it cannot be parsed.
    ''' </summary>
    Public ReadOnly Property DX As Double
        Get
            Dim d As Double = Double.NaN
            If Not String.IsNullOrEmpty(Me.X) Then d = CDbl(Me.X)
            Return d
        End Get
    End Property
    Public ReadOnly Property DY As Double
        Get
            Dim d As Double = Double.NaN
            If Not String.IsNullOrEmpty(Me.Y) Then d = CDbl(Me.Y)
            Return d
        End Get
    End Property
    Public ReadOnly Property DZ As Double
        Get
            Dim d As Double = Double.NaN
            If Not String.IsNullOrEmpty(Me.Z) Then d = CDbl(Me.Z)
            Return d
        End Get
    End Property
    Public ReadOnly Property DI As Double
        Get
            Dim d As Double = Double.NaN
            If Not String.IsNullOrEmpty(Me.I) Then d = CDbl(Me.I)
            Return d
        End Get
    End Property
    Public ReadOnly Property DJ As Double
        Get
            Dim d As Double = Double.NaN
            If Not String.IsNullOrEmpty(Me.J) Then d = CDbl(Me.J)
            Return d
        End Get
    End Property
    Public ReadOnly Property DK As Double
        Get
            Dim d As Double = Double.NaN
            If Not String.IsNullOrEmpty(Me.K) Then d = CDbl(Me.K)
            Return d
        End Get
    End Property
    Public ReadOnly Property DI1 As Double
        Get
            Dim d As Double = Double.NaN
            If Not String.IsNullOrEmpty(Me.I1) Then d = CDbl(Me.I1)
            Return d
        End Get
    End Property
    Public ReadOnly Property DJ1 As Double
        Get
            Dim d As Double = Double.NaN
            If Not String.IsNullOrEmpty(Me.J1) Then d = CDbl(Me.J1)
            Return d
        End Get
    End Property
    Public ReadOnly Property DK1 As Double
        Get
            Dim d As Double = Double.NaN
            If Not String.IsNullOrEmpty(Me.K1) Then d = CDbl(Me.K1)
            Return d
        End Get
    End Property
    Public ReadOnly Property DI2 As Double
        Get
            Dim d As Double = Double.NaN
            If Not String.IsNullOrEmpty(Me.I2) Then d = CDbl(Me.I2)
            Return d
        End Get
    End Property
    Public ReadOnly Property DJ2 As Double
        Get
            Dim d As Double = Double.NaN
            If Not String.IsNullOrEmpty(Me.J2) Then d = CDbl(Me.J2)
            Return d
        End Get
    End Property
    Public ReadOnly Property DK2 As Double
        Get
            Dim d As Double = Double.NaN
            If Not String.IsNullOrEmpty(Me.K2) Then d = CDbl(Me.K2)
            Return d
        End Get
    End Property
    ''' <summary>
    ''' The unflipped I, J and K components follow the same rule as the others: NaN when empty, CDbl
    ''' otherwise.
    ''' </summary>
    Public ReadOnly Property DIUnflipped As Double
        Get
            Dim d As Double = Double.NaN
            If Not String.IsNullOrEmpty(Me.IUnflipped) Then d = CDbl(Me.IUnflipped)
            Return d
        End Get
    End Property
    Public ReadOnly Property DJUnflipped As Double
        Get
            Dim d As Double = Double.NaN
            If Not String.IsNullOrEmpty(Me.JUnflipped) Then d = CDbl(Me.JUnflipped)
            Return d
        End Get
    End Property
    Public ReadOnly Property DKUnflipped As Double
        Get
            Dim d As Double = Double.NaN
            If Not String.IsNullOrEmpty(Me.KUnflipped) Then d = CDbl(Me.KUnflipped)
            Return d
        End Get
    End Property

    Public Shadows Property EnumVWMP() As ENUM_VWMP

    Public Shadows Property StatusBarInfoTwo As ClsStatusBarInfo
    Public Shadows Property AsyncBackgroundWorker As ComponentModel.BackgroundWorker
    Public Shadows Property Progress As IProgress(Of ClsStatusBarInfo)


    Public Shadows Property EnumSchritt As ENUM_SCHRITT


#Region "Methoden"

    ''' <summary>
    ''' Compares the runtime type name as a string, so only an object whose class is named exactly
    ''' IPE_Group takes the early exit; derived types do not. A Nothing _IPE throws, and the catch
    ''' turns that into a message box.
    ''' </summary>
    Public Overloads Sub CollectReferencedFeaturesRecursive(_IPE As IppDMSServiceLibraryNS.IppDmsNS.IPE,
                                                  _1 As IppDMSServiceLibraryNS.IppDMSwh.IPlan)
        Dim METHOD_NAME As String = String.Format("{0} - {1}",
                                                  Me.ConstClassName,
                                                  "CollectReferencedFeaturesRecursive")
        Try

            Dim ExistingIPEasIPE_Geometric = TryCast(_IPE, IPE_Geometric)
            Dim ipeTypeName As String = _IPE.GetType().Name
            If ipeTypeName = "IPE_Group" Then

                Exit Sub
            End If

        Catch ex As Exception
            System.Windows.MessageBox.Show(ex.Message, METHOD_NAME, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)

        End Try
    End Sub


    ''' <summary>
    ''' The argument is ignored; the result is -1 cast to ENUM_AXIS_TYPE on every call.
    ''' </summary>
    Public Overloads Function GetPCDLevelAxis(_1 As PCDLRN.ENUM_AXIS_TYPE) As PCDLRN.ENUM_AXIS_TYPE
        Dim METHOD_NAME As String = String.Format("{0} - {1}",
                                                  Me.ConstClassName,
                                                  "GetPCDLevelAxis")
        Dim ReturnValue As PCDLRN.ENUM_AXIS_TYPE

        ReturnValue = CType(-1, PCDLRN.ENUM_AXIS_TYPE)

        Return ReturnValue

    End Function

    ''' <summary>
    ''' Returns a two-element array whose first and last entries bound the feature. Nothing is
    ''' returned when no command in _Cmds has this feature's ID. An ESF command yields the same
    ''' wrapper twice. A pair of move commands less than 1 unit apart is returned as is. Otherwise
    ''' the result is the feature's own wrapper plus the wrapper of its location end dimension
    ''' command.
    ''' </summary>
    Public Overloads Function GetCommandRange(_Cmds As PCDLRN.Commands) As PCDWrapper.ClsCommandWrapper() Implements ICSVFeature.GetCommandRange
        Dim METHOD_NAME As String = String.Format("{0} - {1}",
                                                  Me.ConstClassName,
                                                  "GetCommandRange")
        ' Preset to a two-element array of Nothing entries. If the contour-point lookup finds no
        ' first or last command, this array is what the caller gets back.
        Dim ReturnValue As PCDWrapper.ClsCommandWrapper() = New PCDWrapper.ClsCommandWrapper(1) {}

        Try
            Dim FileCommand As PCDLRN.Command = _Cmds.Item(Me.ID)
            If FileCommand Is Nothing Then
                ReturnValue = Nothing
                Exit Try
            End If

            Dim FileCommandWrapper As New ClsCommandWrapper(FileCommand, Nothing)
            If FileCommandWrapper Is Nothing Then
                ReturnValue = Nothing
                Exit Try
            End If

            ' Neu 01.07.2022

            Dim FirstCommand As PCDWrapper.ClsCommandWrapper
            Dim LastCommand As PCDWrapper.ClsCommandWrapper

            If FileCommandWrapper.IsESF Then
                ReturnValue = New PCDWrapper.ClsCommandWrapper() {FileCommandWrapper, FileCommandWrapper}
                Exit Try

            End If

            FirstCommand = FileCommandWrapper.Uid.GetFirstCommandOnContourPoint
            LastCommand = FileCommandWrapper.Uid.GetLastCommandOnContourPoint

            If Not FirstCommand Is Nothing AndAlso Not LastCommand Is Nothing Then

                ' Example: moves at (0,0,0) and (0,0,0.5) are 0.5 apart and count as one move
                ' pair. Moves 2 units apart fall through to the dimension-command pair.
                If FirstCommand.Type = PCDLRN.ENUM_CMD_TYPE.ctMove AndAlso
                LastCommand.Type = PCDLRN.ENUM_CMD_TYPE.ctMove AndAlso
                (FirstCommand.WMove.WXYZ.ToSolletixPoint - LastCommand.WMove.WXYZ.ToSolletixPoint).Lenght < 1 Then

                    ReturnValue = New PCDWrapper.ClsCommandWrapper() {FirstCommand, LastCommand}
                    Exit Try
                End If

                Dim LastFDLCmd As New PCDWrapper.ClsCommandWrapper(FileCommandWrapper.WFeature.FindFeatureLocationEndDimensionCommand, Nothing)
                ReturnValue = New PCDWrapper.ClsCommandWrapper() {FileCommandWrapper, LastFDLCmd}
                Exit Try
            Else
                Debugger.Break()
            End If

        Catch ex As Exception
            System.Windows.MessageBox.Show(ex.Message, METHOD_NAME, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)

        End Try

        Return ReturnValue

    End Function

    ''' <summary>
    ''' When half of Var1 is smaller than retract or prehit plus probe radius, the clearance shrinks
    ''' to half of Var1 minus the radius. Otherwise it is the larger of prehit and retract plus the
    ''' radius. For example, with Var1 6, retract 2, prehit 1 and radius 1.5, the test 3 &lt; 3.5
    ''' gives 1.5. With Var1 20, prehit 3, retract 2 and radius 1, the result is 4. A Nothing Cmd or
    ''' empty Var1 shows a warning and returns NaN.
    ''' </summary>
    Public Overloads Function GetMaximumPrehitAndRetract(Cmd As PCDLRN.Command) As Double Implements ICSVFeature.GetMaximumPrehitAndRetract
        Dim ReturnValue As Double = Double.NaN
        Dim METHOD_NAME As String = String.Format("{0} - {1}",
                                                  Me.ConstClassName,
                                                  "GetMaximumPrehitAndRetract")
        Try
            If Cmd Is Nothing Then
                Throw New Exception("Cmd Is Nothing")
            Else
                Dim RootParentOfCmd As PCDLRN.Commands = CType(Cmd.Parent, PCDLRN.Commands)

                Dim currentRetract As Double = Me.GetCurrentRetract(Cmd)
                Dim currentPrehit As Double = Me.GetCurrentPrehit(Cmd)
                Dim variable1 As Double = CDbl(Me.Var1) / 2
                Dim current_TheoProbeRad As Double = Me.GetCurrentTheoProbeRad(Cmd)
                ' Or evaluates both comparisons; the retract and prehit checks are independent,
                ' and either one being too large triggers the reduced value.
                If variable1 < currentRetract + current_TheoProbeRad Or variable1 < currentPrehit + current_TheoProbeRad Then
                    ReturnValue = variable1 - current_TheoProbeRad
                    ReturnValue = ReturnValue
                    Exit Try
                End If

                ' When prehit equals retract the prehit branch is taken, which gives the same
                ' number.
                If currentPrehit >= currentRetract Then
                    ReturnValue = currentPrehit + current_TheoProbeRad
                    ReturnValue = ReturnValue
                    Exit Try
                End If
                ReturnValue = currentRetract + current_TheoProbeRad
                ReturnValue = ReturnValue

            End If
        Catch ex As Exception
            System.Windows.MessageBox.Show(ex.Message, METHOD_NAME, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
        End Try

        Return ReturnValue
    End Function

    ''' <summary>
    ''' This Function uses PCDLRN.IVariable's DoubleValue Property to get current Retract
    ''' </summary>
    Public Overloads Function GetCurrentRetract(ByRef Cmd As PCDLRN.Command) As Double
        Dim METHOD_NAME As String = String.Format(CultureInfo.CurrentCulture, "{0} - {1}", Me.ConstClassName, "GetCurrentRetract")

        Dim ReturnValue As Double = 0.0

        Try
            If Cmd IsNot Nothing Then
                ReturnValue = Cmd.SolveExpression("GetSetting(""Retract"")").DoubleValue
            End If

        Catch ex As Exception
            System.Windows.MessageBox.Show(ex.Message, METHOD_NAME, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)

        End Try

        Return ReturnValue

    End Function

    ''' <summary>
    ''' This Function uses PCDLRN.IVariable's DoubleValue Property to get current PreHit
    ''' </summary>
    Public Overloads Function GetCurrentPrehit(Cmd As PCDLRN.Command) As Double
        Dim METHOD_NAME As String = String.Format(CultureInfo.CurrentCulture, "{0} - {1}", Me.ConstClassName, "GetCurrentPrehit")

        Dim ReturnValue As Double = 0.0

        Try
            If Cmd IsNot Nothing Then
                ReturnValue = Cmd.SolveExpression("GetSetting(""Prehit"")").DoubleValue
            End If

        Catch ex As Exception
            System.Windows.MessageBox.Show(ex.Message, METHOD_NAME, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)

        End Try

        Return ReturnValue

    End Function

    ''' <summary>
    ''' This Function uses PCDLRN.IVariable's DoubleValue Property to get current TheoProbeRad
    ''' </summary>
    Public Overloads Function GetCurrentTheoProbeRad(Cmd As PCDLRN.Command) As Double Implements ICSVFeature.GetCurrentTheoProbeRad
        Dim ReturnValue As Double = 0.0

        Dim METHOD_NAME As String = String.Format(CultureInfo.CurrentCulture, "{0} - {1}", Me.ConstClassName, "GetCurrentTheoProbeRad")

        Try
            ' The laser test runs before the Nothing check, so IsLaserProbeActive receives Cmd
            ' even when it is Nothing.
            If VerifyIf.IsLaserProbeActive(Cmd) Then
                ReturnValue = 0.0
                Exit Try
            End If
            If Cmd IsNot Nothing Then
                ReturnValue = Cmd.SolveExpression("PROBEDATA(""TDIAM"")").DoubleValue / 2.0

                If ReturnValue = 0 Then
                    Throw New Exception("GetCurrentTheoProbeRad = 0")

                End If
            End If

        Catch ex As Exception
            System.Windows.MessageBox.Show(ex.Message, METHOD_NAME, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)

        End Try

        Return ReturnValue

    End Function

    ''' <summary>
    '''  'intern '17.04.2020 Norm-As:
    '''    "CA" = 23
    '''    "CB" = 29
    '''    "CD" = 37
    '''    "DG" = 31
    '''    "DH" = 42
    '''    "DI" = 60
    '''    "EG" = 38
    '''    "EH" = 44
    '''    "EI" = 67
    '''    "GA" = 23
    '''    "GB" = 29
    '''    "GD" = 43
    '''    "HA" = 23
    '''    "HB" = 29
    '''    "HD" = 37
    '''    "IG" = 31
    '''    "II" = 60
    ''' </summary>
    Public Overloads Function GetStepsForVWNorm() As Integer
        Dim ReturnValue As Integer = -1
        Try
            Select Case Me.EnumVWMP
                Case ENUM_VWMP.CA : ReturnValue = 23
                Case ENUM_VWMP.CB : ReturnValue = 29
                Case ENUM_VWMP.CD, ENUM_VWMP.CK : ReturnValue = 37
                Case ENUM_VWMP.DG : ReturnValue = 31
                Case ENUM_VWMP.DH : ReturnValue = 42
                Case ENUM_VWMP.DI, ENUM_VWMP.DK : ReturnValue = 60

                Case ENUM_VWMP.EG : ReturnValue = 38
                Case ENUM_VWMP.EH : ReturnValue = 44
                Case ENUM_VWMP.EI, ENUM_VWMP.EK : ReturnValue = 67

                Case ENUM_VWMP.GA : ReturnValue = 23
                Case ENUM_VWMP.GB : ReturnValue = 29
                Case ENUM_VWMP.GD, ENUM_VWMP.GK : ReturnValue = 43

                Case ENUM_VWMP.HA : ReturnValue = 23
                Case ENUM_VWMP.HB : ReturnValue = 29
                Case ENUM_VWMP.HD, ENUM_VWMP.HK : ReturnValue = 37

                Case ENUM_VWMP.IG : ReturnValue = 31
                Case ENUM_VWMP.II, ENUM_VWMP.IK : ReturnValue = 60
            End Select
        Catch ex As Exception
            Dim METHOD_NAME As String = String.Format(CultureInfo.CurrentCulture, "{0} - {1}", Me.ConstClassName, "GetStepsForVWNorm")
            System.Windows.MessageBox.Show(ex.Message, METHOD_NAME, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
        End Try

        Return ReturnValue
    End Function

    ''' <summary>
    ''' Returns False on every path; the TXT check does not change the result.
    ''' </summary>
    Public Overloads Function Assign_AlignmentAxisFromCommentLine() As Boolean
        Dim ReturnValue As Boolean = False

        Try
            If Me.TXT Is Nothing Then
                ReturnValue = False

            End If

        Catch ex As Exception
            Dim METHOD_NAME As String = String.Format(CultureInfo.CurrentCulture, "{0} - {1}", Me.ConstClassName, "Assign_AlignmentAxisFromCommentLine")
            System.Windows.MessageBox.Show(ex.Message, METHOD_NAME, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)

        End Try

        Return ReturnValue

    End Function

    ''' <summary>
    ''' Starts from axis value 1, which is kept if I, J or K cannot be parsed. Otherwise the
    ''' normalized surface vector is passed to GetPCDLevelAxisForVW with False and its result is
    ''' cast to the PCDLRN axis enum.
    ''' </summary>
    Public Overloads Function Get_FeaturePCDLevelAxis() As PCDLRN.ENUM_AXIS_TYPE
        Dim ReturnValue As PCDLRN.ENUM_AXIS_TYPE = CType(1, PCDLRN.ENUM_AXIS_TYPE)

        Try
            Dim theoVectorOriginal As New Common.Math.SOLLETIX.Vektor3(CDbl(Me.I), CDbl(Me.J), CDbl(Me.K))
            theoVectorOriginal.Normalize()
            ReturnValue = CType(Common.Math.SOLLETIX.Structures.Vektor3.GetPCDLevelAxisForVW(theoVectorOriginal, False), PCDLRN.ENUM_AXIS_TYPE)

        Catch ex As Exception
            System.Windows.MessageBox.Show(ex.Message, "Get_FeaturePCDLevelAxis", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
        End Try

        Return ReturnValue
    End Function

#End Region

End Class
End Namespace
