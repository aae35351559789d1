' Holds the attributes parsed out of one CSV feature's name and level string, for display in a
' property grid and for XML serialization. When the shared feature-name regex matches, the
' constructor cuts the name into fixed-width fields and derives a section range from the feature
' number. AddLevelInformationFromLevelInputString is called separately to store the per-axis level
' columns and set the type flags. The IsX, IsY and IsZ checks read the direction letter taken from
' the name, and IsRTForcedToApproachDirection reads the CSV header of the feature's parent.
' Failures in the constructor and in level parsing are reported by message box rather than thrown.
Imports System.ComponentModel
Imports System.Windows
Imports System.Xml.Serialization
Imports Common.CommonEnumerations
Imports Common.SerializableCommentClasses

Namespace ProcessINSFile
    ''' <summary>
    ''' Attributes derived from one CSV feature's name and level columns. It is serializable, but
    ''' KFieldsPerFeature is excluded from XML by XmlIgnore.
    ''' </summary>
    <Serializable()>
    <DisplayName("")>
    Public Class ClsLanromexIDAttributes

        ''' <summary>
        ''' Used as the prefix of message box captions, for example "ClsLanromexIDAttributes Sub
        ''' New()".
        ''' </summary>
        Private Const ConstClassName As String = "ClsLanromexIDAttributes"

#Region "Property CSVFeature"
        'Eigenschaft Lanromex Attribute
        <Browsable(False)>
        Public Property CSVFeature As ClsCSVFeature
            Get
                Return _CSVFeature
            End Get
            Set(value As ClsCSVFeature)
                _CSVFeature = value
            End Set
        End Property

        Protected _CSVFeature As ClsCSVFeature
#End Region

#Region "Property SideOfVehicle"
        'Eigenschaft Lanromex Attribute (informativ)
        <DisplayName("Side of Vehicle")>
        Public Property SideOfVehicle As String
            Get
                Return _SideOfVehicle
            End Get
            Set(value As String)
                _SideOfVehicle = value
            End Set
        End Property

        ''' <summary>
        ''' The string fields start as String.Empty, so an instance whose name did not match the
        ''' regex returns empty text rather than Nothing.
        ''' </summary>
        Protected _SideOfVehicle As String = String.Empty
#End Region

#Region "Property FuncArea"
        'Eigenschaft Lanromex Attribute (Info)
        <DisplayName("Func.Area")>
        Public Property FuncArea As String
            Get
                Return _FuncArea
            End Get
            Set(value As String)
                _FuncArea = value
            End Set
        End Property

        Protected _FuncArea As String = String.Empty
#End Region

#Region "Property PartName"
        'Eigenschaft Lanromex Attribute (Info)
        <DisplayName("Part Name")>
        Public Property PartName As String
            Get
                Return _PartName
            End Get
            Set(value As String)
                _PartName = value
            End Set
        End Property

        Protected _PartName As String = String.Empty
#End Region

#Region "Property PartNumber"
        'Eigenschaft Lanromex Attribute (Info)
        <DisplayName("Part Number")>
        Public Property PartNumber As String
            Get
                Return _PartNumber
            End Get
            Set(value As String)
                _PartNumber = value
            End Set
        End Property

        Protected _PartNumber As String = String.Empty
#End Region

#Region "Property PartRev"
        'Eigenschaft Lanromex Attribute (Info)
        <DisplayName("Part Rev")>
        Public Property PartRev As String
            Get
                Return _PartRev
            End Get
            Set(value As String)
                _PartRev = value
            End Set
        End Property

        Protected _PartRev As String = String.Empty
#End Region

#Region "Property Info"
        'Eigenschaft Lanromex Attribute (Info)
        Public Property Info As String
            Get
                Return _Info
            End Get
            Set(value As String)
                _Info = value
            End Set
        End Property

        Protected _Info As String = String.Empty
#End Region

#Region "Property Level"
        'Eigenschaft Lanromex Attribute (Info)
        Public Property Level As String
            Get
                Return _Level
            End Get
            Set(value As String)
                _Level = value
            End Set
        End Property

        Protected _Level As String = String.Empty
#End Region

#Region "Property Flags"
        'Eigenschaft Lanromex Attribute (Info)
        Public Property Flags As String
            Get
                Return _Flags
            End Get
            Set(value As String)
                _Flags = value
            End Set
        End Property

        Protected _Flags As String = String.Empty
#End Region

#Region "Property SectionID"
        'Eigenschaft Lanromex Attribute (Info)
        <DisplayName("Section")>
        Public Property SectionID As String
            Get
                Return _SectionID
            End Get
            Set(value As String)
                _SectionID = value
            End Set
        End Property

        Protected _SectionID As String = String.Empty
#End Region

#Region "Property IsRTForcedToApproachDirection"
        ' hat der RT - File die korrekte Maus-Approach-Direction
        <Browsable(False)>
        Public ReadOnly Property IsRTForcedToApproachDirection As Boolean
            Get
                ' True only when the feature, its parent and the parent's CSV header all exist and
                ' the header has LanromexIsOldAssembly set to False; any missing link gives False.
                If CSVFeature IsNot Nothing AndAlso CSVFeature.Parent IsNot Nothing AndAlso CSVFeature.Parent.CSVFileHeader IsNot Nothing AndAlso CSVFeature.Parent.CSVFileHeader.LanromexIsOldAssembly = False Then
                    Return True
                Else
                    Return False
                End If
            End Get
        End Property
#End Region

#Region "Property FeatureNumber"
        <DisplayName("Feature Number")>
        Public Property FeatureNumber As String
            Get
                Return _FeatureNumber
            End Get
            Set(value As String)
                _FeatureNumber = value
            End Set
        End Property

        Protected _FeatureNumber As String = String.Empty
#End Region

#Region "Property FeatureSequenceLetter"
        <DisplayName("Feature sequence Letter")>
        Public Property FeatureSequenceLetter As String
            Get
                Return _FeatureSequenceLetter
            End Get
            Set(value As String)
                _FeatureSequenceLetter = value
            End Set
        End Property

        Protected _FeatureSequenceLetter As String = String.Empty
#End Region

#Region "Property MeasuringTask"
        <DisplayName("Measuring Task")>
        Public Property MeasuringTask As String
            Get
                Return _MeasuringTask
            End Get
            Set(value As String)
                _MeasuringTask = value
            End Set
        End Property

        Protected _MeasuringTask As String = String.Empty
#End Region

#Region "Property DirectionOfCheck"
        'Eigenschaft Lanromex Attribute
        <DisplayName("Direction of Check")>
        Public Property DirectionOfCheck As String
            Get
                Return _DirectionOfCheck
            End Get
            Set(value As String)
                _DirectionOfCheck = value
            End Set
        End Property

        Protected _DirectionOfCheck As String = String.Empty
#End Region

#Region "Property ModelType"
        'Eigenschaft Lanromex Attribute
        <DisplayName("Model Type")>
        Public Property ModelType As String
            Get
                Return _ModelType
            End Get
            Set(value As String)
                _ModelType = value
            End Set
        End Property

        Protected _ModelType As String = String.Empty
#End Region

#Region "Property LastThreeDigitsOfThePartNumber"
        'Eigenschaft Lanromex Attribute
        <DisplayName("Three digits Part Number")>
        Public Property LastThreeDigitsOfThePartNumber As String
            Get
                Return _LastThreeDigitsOfThePartNumber
            End Get
            Set(value As String)
                _LastThreeDigitsOfThePartNumber = value
            End Set
        End Property

        Protected _LastThreeDigitsOfThePartNumber As String = String.Empty
#End Region

#Region "Property IsTypeThree"
        'Eigenschaft Lanromex 
        ' wird gesetzt, wenn Level-s die Zahl 3 enthalten
        <DisplayName("Is Type 3")>
        Public Property IsTypeThree As Boolean
            Get
                Return _IsTypeThree
            End Get
            Set(value As Boolean)
                _IsTypeThree = value
            End Set
        End Property

        Protected _IsTypeThree As Boolean
#End Region

#Region "Property IsTypeFour"
        'Eigenschaft Lanromex 
        <DisplayName("Is Type 4")>
        Public Property IsTypeFour As Boolean
            Get
                Return _IsTypeFour
            End Get
            Set(value As Boolean)
                _IsTypeFour = value
            End Set
        End Property

        Protected _IsTypeFour As Boolean
#End Region

#Region "Property AxisLevelAttributesPerFeature"
        ''' <summary>
        ''' Holds the level string split on "|", one entry per axis column. It stays Nothing until a
        ''' level string passes the axis-count check.
        ''' </summary>
        <Browsable(False)>
        Public Property AxisLevelAttributesPerFeature As String()
            Get
                Return _AxisLevelAttributesPerFeature
            End Get
            Set(value As String())
                _AxisLevelAttributesPerFeature = value
            End Set
        End Property

        Protected _AxisLevelAttributesPerFeature As String()
#End Region

#Region "Property KFieldsPerFeature"
        ''' <summary>
        ''' Excluded from XML, so a deserialized instance keeps the fresh object from the field
        ''' initializer instead of the saved one.
        ''' </summary>
        <Browsable(False)>
        <XmlIgnore()>
        Public Property KFieldsPerFeature As ClsKFieldsPerFeature
            Get
                Return _KFieldsPerFeature
            End Get
            Set(value As ClsKFieldsPerFeature)
                _KFieldsPerFeature = value
            End Set
        End Property

        Protected _KFieldsPerFeature As New ClsKFieldsPerFeature
#End Region

#Region "Constructors"
        ''' <summary>
        ''' The parameterless constructor is what XML serialization uses; it leaves every
        ''' name-derived field empty.
        ''' </summary>
        Public Sub New()

        End Sub

        Public Sub New(ByVal _locCSVFeature As ClsCSVFeature)

            Const ConstProcName As String = ConstClassName & " Sub New()"

            Try
                ' The feature is stored first so that the CSVFeature property used below returns
                ' it.
                _CSVFeature = _locCSVFeature

                ' Only names accepted by the shared regex are split; any other name leaves all
                ' derived fields empty. Offsets outside the name make Substring throw, which lands
                ' in the catch below.
                If Common.ProcessThePPCommands.SharedRegex.SharedCompiledRegex.RegexLanromexFeature.Match(CSVFeature.CSVFeatureName).Success Then
                    ' Character 0 is the side, 1-3 the feature number, 4 the sequence letter, 5
                    ' the measuring task and 6 the direction of check. For a name such as
                    ' "R250CMX" this gives side "R", number "250", letter "C", task "M" and
                    ' direction "X", and SectionID "100-299" below.
                    SideOfVehicle = CSVFeature.CSVFeatureName.Substring(0, 1)
                    FeatureNumber = CSVFeature.CSVFeatureName.Substring(1, 3)
                    FeatureSequenceLetter = CSVFeature.CSVFeatureName.Substring(4, 1)
                    MeasuringTask = CSVFeature.CSVFeatureName.Substring(5, 1)
                    DirectionOfCheck = CSVFeature.CSVFeatureName.Substring(6, 1)
                    ' Only names of exactly twelve characters carry the model type (characters
                    ' 7-8) and the last three part-number digits (characters 9-11); any other
                    ' length leaves both empty.
                    If CSVFeature.CSVFeatureName.Length = 12 Then
                        ModelType = CSVFeature.CSVFeatureName.Substring(7, 2)
                        LastThreeDigitsOfThePartNumber = CSVFeature.CSVFeatureName.Substring(9, 3)
                    End If
                    'FeatureNumber         01234567890
                    'Feature-Description   FYYYXZM-XPCS <= MaxLength
                    'Feature-Description   FYYYXZM-XXXPCS 
                    Select Case CInt(FeatureNumber)
                        ' CInt throws on a non-numeric feature number, which is caught below while
                        ' SectionID is still empty. A value of 0 also gets the "001-099" label,
                        ' and values outside 0-999 set no section.
                        Case 0 To 99
                            SectionID = "001-099"
                        Case 100 To 299
                            SectionID = "100-299"
                        Case 300 To 499
                            SectionID = "300-499"
                        Case 500 To 699
                            SectionID = "500-699"
                        Case 700 To 899
                            SectionID = "700-899"
                        Case 900 To 999
                            SectionID = "900-999"
                    End Select
                End If
            Catch ex As Exception
                ' A parsing failure is shown as a warning, and fields assigned before the failure
                ' keep their values.
                MessageBox.Show(ex.Message, ConstProcName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

#End Region

#Region "Function IsXInDirectionOfCheck"
        ' ist die Hülle in X-Direktion zu messen
        Public Function IsXInDirectionOfCheck() As Boolean

            ' A DirectionOfCheck of Nothing or an unknown letter matches no case and returns
            ' False.
            Dim bolRet As Boolean = False

            Try
                Select Case DirectionOfCheck
                    ' A, P and S include the X axis, which are the same letters ClsKFieldsPerAxis
                    ' maps a column to X for.
                    Case "X", "P", "S", "A"
                        bolRet = True
                End Select
            Catch ex As Exception
            End Try
            Return bolRet
        End Function
#End Region

#Region "Function IsYInDirectionOfCheck"
        ' ist die Hülle in Y-Direktion zu messen
        Public Function IsYInDirectionOfCheck() As Boolean

            Dim bolRet As Boolean = False

            Try
                Select Case DirectionOfCheck
                    ' Y is included by A, P and F.
                    Case "Y", "P", "F", "A"
                        bolRet = True
                End Select
            Catch ex As Exception
            End Try
            Return bolRet
        End Function
#End Region

#Region "Function IsZInDirectionOfCheck"
        ' ist die Hülle in Z-Direktion zu messen
        Public Function IsZInDirectionOfCheck() As Boolean

            Dim bolRet As Boolean = False

            Try
                Select Case DirectionOfCheck
                    ' Z is included by A, F and S, so A alone covers all three axes.
                    Case "Z", "F", "S", "A"
                        bolRet = True
                End Select
            Catch ex As Exception
            End Try
            Return bolRet
        End Function
#End Region

#Region "AddLevelInformationFromLevelInputString"
        ''' <summary>
        ''' Returns True whenever no exception occurs, including the mismatch case where nothing is
        ''' stored. It returns False only when an exception is caught, for example on a Nothing
        ''' level string or feature.
        ''' </summary>
        Public Function AddLevelInformationFromLevelInputString(ByVal _CSVFeature As ClsCSVFeature, ByVal _LevelString As String, ByVal _Operation As ENUM_OPERATION) As Boolean
            Dim ret As Boolean = False
            Dim PrcName As String = String.Empty
            PrcName = String.Format("{0} {1}", ConstClassName, "AddLevelInformationFromLevelInputString")
            Try
                ' Example: "1|3|4" splits into three entries, one per axis column.
                Dim aryStr As String() = _LevelString.Split(CChar("|"))
                ' The feature decides whether the number of entries fits its DirectionOfCheck. On
                ' a mismatch neither flag nor the level array is set.
                If _CSVFeature.Find_MismatchWithAxisNumber(aryStr) Then
                    ' wenn ein anderer Thread dasselbe Common.CImportIPDFile.CImportIPDFile - File wegen DirectionOfCheck anders öffnet, 
                    ' kann es zu doppelten Fehlermeldungen kommen
                    ' deshalb unterdrücken wir den Fehler bei Operation ENUM_OPERATION.IMPORTCSVFILES

                    Select Case _Operation
                        ' In this empty case the mismatch is not reported, yet the function still
                        ' returns True.
                        Case ENUM_OPERATION.IMPORTCSVFILES
                        Case Else
                            ' The message shows the Level already stored in the feature's own
                            ' attributes, not the string passed in.
                            MessageBox.Show(String.Format("Mismatch between DirectionOfCheck and number of Level columns{0}{0}{1}         {2}-({3}) <-> {4}-({5})", Environment.NewLine, _CSVFeature.CSVFeatureName, "DirectionOfCheck", _CSVFeature.DirectionOfCheck, "Level", _CSVFeature.LanromexIDAttributes.Level), PrcName, MessageBoxButton.OK, MessageBoxImage.Information)
                    End Select

                Else
                    ' A "4" anywhere in the whole string wins, so "1|3|4" sets IsTypeFour only,
                    ' and IsTypeThree is set only when no "4" occurs. Neither flag is reset to
                    ' False here, so repeated calls can only switch flags on.
                    If _LevelString.Contains("4") Then
                        IsTypeFour = True
                    ElseIf _LevelString.Contains("3") Then
                        IsTypeThree = True
                    End If
                    ' Stored only after the axis-count check has passed.
                    AxisLevelAttributesPerFeature = aryStr
                End If
                ret = True
            Catch ex As Exception
                ' An exception leaves ret False and is reported as a warning.
                MessageBox.Show(ex.Message, PrcName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return ret
        End Function
#End Region

    End Class
End Namespace
