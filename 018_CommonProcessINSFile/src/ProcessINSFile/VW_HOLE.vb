Imports System.Windows

Namespace ProcessINSFile
    ''' <summary>
    ''' Base of the VW hole features (CA, CB, DG, GA, standard parts): the hole search, the probing
    ''' depths and spacers of its strategy, and the VW feature (Feature) that the routine command
    ''' carries. The subclasses add their own dimensions.
    ''' </summary>
    Public Class VW_HOLE
        Inherits ClsVWFeature
        Implements IVWFeature

        Public Sub New(CSVSettings As oCSVSettings)
            MyBase.New(CSVSettings)
        End Sub

        Public Property Feature As ClsVWFeature
        ''' <summary>
        ''' The smallest nominal dimension (diameter or width) of the hole.
        ''' </summary>
        Public Property SmallestDimension As Double
        Public Property HOLE_Search As oCSVSettings.ENUM_SUCHLAUF
        Public Property HOLE_CheckStamped As Boolean
        Public Property HOLE_CheckDistanceStamped As Double
        Public Property HOLE_ShowErrorMessageIfNotStamped As Boolean
        Public Property SafeDistance As Double
        Public Property LongDepth As Double
        Public Property ShortDepth As Double
        Public Property LongSpacer As Double
        Public Property ShortSpacer As Double
        ''' <summary>
        ''' The standard part (artifact) measured in the hole, if any.
        ''' </summary>
        Public Property ArtifactID As String

        ''' <summary>
        ''' Reads what all holes keep in their command: ID and unique ID, the VW feature, the
        ''' relative-measure features, the thickness, the hole search and the depths and spacers.
        ''' </summary>
        Public Overridable Function Read_FromCommand_VWHoleFeature(cmd As PCDLRN.Command, ByRef Parent As IVWFeature, Optional VWFeatureToCompare As ClsVWFeature = Nothing) As Boolean
            Try
                Dim hi, lo As Integer
                ID = cmd.ID
                cmd.GetUniqueID(hi, lo)
                UID.Hi = hi
                UID.Lo = lo
                Feature = Read_VWFeature("", cmd, If(Parent, Me), VWFeatureToCompare, False)
                RMeas.IDX = CStr(cmd.GetToolkitData("RmeasFeatureXUI"))
                RMeas.IDY = CStr(cmd.GetToolkitData("RmeasFeatureYUI"))
                RMeas.IDZ = CStr(cmd.GetToolkitData("RmeasFeatureZUI"))
                ActlThickness = Read_DoubleValueFromTKCommand(CStr(cmd.GetToolkitData("ActlThickness")))
                ThicknessToggle = CInt(Read_DoubleValueFromTKCommand(CStr(cmd.GetToolkitData("ThicknessToggle"))))
                HOLE_Search = CType(Read_DoubleValueFromTKCommand(CStr(cmd.GetToolkitData("HOLE_Search"))), oCSVSettings.ENUM_SUCHLAUF)
                HOLE_CheckStamped = Read_BooleanValueFromTKCommand(CStr(cmd.GetToolkitData("HOLE_CheckStamped")))
                HOLE_CheckDistanceStamped = Read_DoubleValueFromTKCommand(CStr(cmd.GetToolkitData("HOLE_CheckDistanceStamped")))
                HOLE_ShowErrorMessageIfNotStamped = Read_BooleanValueFromTKCommand(CStr(cmd.GetToolkitData("HOLE_ShowErrorMessageIfNotStamped")))
                SafeDistance = Read_DoubleValueFromTKCommand(CStr(cmd.GetToolkitData("SafeDistance")))
                LongDepth = Read_DoubleValueFromTKCommand(CStr(cmd.GetToolkitData("LongDepth")))
                ShortDepth = Read_DoubleValueFromTKCommand(CStr(cmd.GetToolkitData("ShortDepth")))
                LongSpacer = Read_DoubleValueFromTKCommand(CStr(cmd.GetToolkitData("LongSpacer")))
                ShortSpacer = Read_DoubleValueFromTKCommand(CStr(cmd.GetToolkitData("ShortSpacer")))
                If Feature IsNot Nothing Then
                    Feature.ActlThickness = ActlThickness
                    Feature.ThicknessToggle = ThicknessToggle
                    Feature.TELRILIN_OFFSET_PROBING_PT = ShortDepth
                    Feature.TELRILIN_DIST_PLANE_PT = ShortSpacer
                End If
                Return True
            Catch ex As Exception
                MessageBox.Show(ex.Message, "VW_HOLE - Read_FromCommand_VWHoleFeature()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return False
        End Function

        ''' <summary>
        ''' Writes the VW feature and the hole search, depths and spacers into the command.
        ''' </summary>
        Public Overridable Function Update_VWHoleFeature(ByRef cmd As PCDLRN.Command, ByRef CSVFeature As ClsCSVFeature) As Boolean
            Try
                If Feature Is Nothing Then Feature = New ClsVWFeature(CSVSettings)
                If Not String.Equals(cmd.ID, Feature.ID) AndAlso Not String.IsNullOrEmpty(Feature.ID) Then cmd.ID = Feature.ID
                If Not Feature.Write_VWFeature("", cmd, CSVFeature) Then
                    Throw New Exception("Can't write VWMP for " & Feature.ID)
                End If
                cmd.PutToolkitData(CInt(HOLE_Search), "HOLE_Search")
                cmd.PutToolkitData(HOLE_CheckStamped, "HOLE_CheckStamped")
                cmd.PutToolkitData(HOLE_CheckDistanceStamped, "HOLE_CheckDistanceStamped")
                cmd.PutToolkitData(HOLE_ShowErrorMessageIfNotStamped, "HOLE_ShowErrorMessageIfNotStamped")
                cmd.PutToolkitData(SafeDistance, "SafeDistance")
                cmd.PutToolkitData(LongDepth, "LongDepth")
                cmd.PutToolkitData(ShortDepth, "ShortDepth")
                cmd.PutToolkitData(LongSpacer, "LongSpacer")
                cmd.PutToolkitData(ShortSpacer, "ShortSpacer")
                Return True
            Catch ex As Exception
                MessageBox.Show(ex.Message, "VW_HOLE - Update_VWHoleFeature()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return False
        End Function

        ''' <summary>
        ''' Takes ID, measuring point and VW feature from the plan feature.
        ''' </summary>
        Public Overridable Shadows Function Create_FromCSVFeature(CSVFeature As ClsCSVFeature) As IVWFeature Implements IVWFeature.Create_FromCSVFeature
            Try
                ID = CSVFeature.CSVFeatureName
                MP = CSVFeature.MP
                Feature = ClsVWFeature.Create_FromCSVFeature(CSVFeature, Me)
            Catch ex As Exception
                MessageBox.Show(ex.Message, "VW_HOLE - Create_FromCSVFeature()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return Me
        End Function
    End Class

    Partial Public Class ClsVWStandardPart
        Public Property ArtifactTheoDiameter As Double
        Public Property ArtifactMeasDiameter As Double
        Public Property ArtifactTheoVector As New oIJK
        Public Property ArtifactMeasVector As New oIJK
    End Class
End Namespace
