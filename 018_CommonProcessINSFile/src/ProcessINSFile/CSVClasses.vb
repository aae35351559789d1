Imports Common.PCDWrapper

Namespace ProcessINSFile
    ''' <summary>
    ''' OPR line of a plan: an operation (distance, symmetry, construction, TELRILIN edge ...) over
    ''' the features named in it. It stands in the plan lists beside the features and answers as
    ''' one of them; CSVFeature is the feature that carries its result.
    ''' </summary>
    <Serializable>
    Public Class CSV_OPR
        Inherits ClsCSVFeature
        Implements ICSVFeature, ICloneable

        Public Sub New()
        End Sub

        ''' <summary>
        ''' An operation over a chain of features, carried by the first of them.
        ''' </summary>
        Public Sub New(_CSVFeature As ClsCSVFeature, _Features As CollectionOfCSVFeature)
            CSVFeature = _CSVFeature
            Name = _CSVFeature.CSVFeatureName
            For Each f As ClsCSVFeature In _Features
                Features.Add(f.CSVFeatureName)
                FeatureInExecutionOrder.Add(f)
            Next
            NumberOfFeatures = Features.Count
        End Sub

        ''' <summary>
        ''' The name of the operation is its ID.
        ''' </summary>
        Public Property Name As String
            Get
                Return ID
            End Get
            Set(value As String)
                ID = value
            End Set
        End Property

        Public Property OperationType As String
        Public Property CSVFeature As ClsCSVFeature
        Public Property CONSTorDISTFeature As ClsCSVFeature
        Public Property Axis As String
        Public Property NumberOfFeatures As Integer
        Public Property NumberOfPairs As Integer
        Public Property Features As New List(Of String)
        Public Property Pairs As New oPairs
        Public Property FeatureInExecutionOrder As New List(Of ClsCSVFeature)
        Public Property IsUnsupported As Boolean
        Public Property Missing_TELRILIN_Rolenames As New List(Of String)
        Public Property Mandatory_TELRILIN_Rolenames As New List(Of String)
        Public Property UidCollection As ClsUIDs
        Public Property IsHoleWithHitsFromCSVFiles As Boolean

        ''' <summary>
        ''' A copy of the operation with its own lists.
        ''' </summary>
        Public Shadows Function Clone() As Object Implements ICloneable.Clone
            Dim c As CSV_OPR = CType(MemberwiseClone(), CSV_OPR)
            c.Features = New List(Of String)(Features)
            c.Pairs = New oPairs
            c.Pairs.AddRange(Pairs)
            c.FeatureInExecutionOrder = New List(Of ClsCSVFeature)(FeatureInExecutionOrder)
            c.Missing_TELRILIN_Rolenames = New List(Of String)(Missing_TELRILIN_Rolenames)
            c.Mandatory_TELRILIN_Rolenames = New List(Of String)(Mandatory_TELRILIN_Rolenames)
            Return c
        End Function

        ''' <summary>
        ''' The point of this role is measured again for this operation: the pair gets a copy of it
        ''' named after the point and the operation, and the copy joins the plan.
        ''' </summary>
        Public Sub CreateClone_ByRoleName(sRoleName As String, CSVFeatures As ClsCSVFeatures)
            Dim pair As oPair = Pairs.FindPairByRoleName(sRoleName)
            If pair Is Nothing OrElse pair.CSVFeature Is Nothing Then Return
            Dim copy As ClsCSVFeature = CType(pair.CSVFeature.Clone(), ClsCSVFeature)
            copy.CSVFeatureName = pair.CSVFeature.CSVFeatureName & "_" & Name
            pair.CSVFeature = copy
            pair.FeatureName = copy.CSVFeatureName
            CSVFeatures.Add(copy)
        End Sub

        ''' <summary>
        ''' The feature that carries the operation.
        ''' </summary>
        Public Shadows Function GetCSVFeature() As ClsCSVFeature Implements ICSVFeature.GetCSVFeature
            Return CSVFeature
        End Function

        ''' <summary>
        ''' The feature an alignment refers to: the constructed or distance feature if there is one,
        ''' else the carrying feature.
        ''' </summary>
        Public Function GetCSVFeatureForAlignment() As ClsCSVFeature
            Return If(CONSTorDISTFeature, CSVFeature)
        End Function

        ''' <summary>
        ''' The feature of the pair with this role name, Nothing if there is none.
        ''' </summary>
        Public Function FindCSVFeature_ByRoleName(sRoleName As String) As ClsCSVFeature
            Return Pairs.FindPairByRoleName(sRoleName)?.CSVFeature
        End Function

        ''' <summary>
        ''' Distances, symmetries and sums need two operands.
        ''' </summary>
        Public ReadOnly Property RequiresTwoOperands As Boolean
            Get
                Select Case OperationType
                    Case "SYM", "ABS", "SYP", "DIST"
                        Return True
                End Select
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Calculated elements (constructions and distances) measure nothing themselves.
        ''' </summary>
        Public ReadOnly Property IsBerechnungsElement As Boolean
            Get
                Return CONSTorDISTFeature IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' Takes the picture of the carrying feature.
        ''' </summary>
        Public Sub AssociateImageFromOPRType()
            If CSVFeature IsNot Nothing Then PCDFeatureTypePicture = CSVFeature.PCDFeatureTypePicture
        End Sub

        Public Shared Overloads Function FindByID(sID As String, OPRs As IEnumerable(Of CSV_OPR)) As CSV_OPR
            Return OPRs.FirstOrDefault(Function(o) String.Equals(o.Name, sID))
        End Function

        ''' <summary>
        ''' The mirrored counterpart of this operation: its name and the names of its features and
        ''' pairs get the other side, and its features are taken from the mirrored features.
        ''' </summary>
        Public Overloads Function Mirror(MirroredCSVFeatures As List(Of ClsCSVFeature), AllOPRs As List(Of CSV_OPR), Parent As ClsCSVFeatures) As CSV_OPR
            Dim mirrored As New CSV_OPR With {
                .Name = Get_MirroredFeatureID(Name),
                .OperationType = OperationType,
                .Axis = Axis,
                .NumberOfFeatures = NumberOfFeatures,
                .NumberOfPairs = NumberOfPairs,
                .CSVFileName = CSVFileName,
                .CSVFullFileName = CSVFullFileName,
                .CSVInputLine = "MIRRORED: " & CSV_TXT.Mirror_InputLine(CSVInputLine),
                .ParentCSV_SET = ParentCSV_SET
            }
            For Each f In Features
                mirrored.Features.Add(Get_MirroredFeatureID(f))
            Next
            For Each p In Pairs
                Dim m As ClsCSVFeature = If(p.CSVFeature Is Nothing, Nothing, FindByID(Get_MirroredFeatureID(p.CSVFeature.CSVFeatureName), MirroredCSVFeatures))
                mirrored.Pairs.Add(New oPair With {.RoleName = p.RoleName, .FeatureName = Get_MirroredFeatureID(p.FeatureName), .CSVFeature = If(m, p.CSVFeature)})
            Next
            For Each f In FeatureInExecutionOrder
                Dim m As ClsCSVFeature = FindByID(Get_MirroredFeatureID(f.CSVFeatureName), MirroredCSVFeatures)
                mirrored.FeatureInExecutionOrder.Add(If(m, f))
            Next
            If CSVFeature IsNot Nothing Then mirrored.CSVFeature = If(FindByID(Get_MirroredFeatureID(CSVFeature.CSVFeatureName), MirroredCSVFeatures), CSVFeature)
            If CONSTorDISTFeature IsNot Nothing Then mirrored.CONSTorDISTFeature = FindByID(Get_MirroredFeatureID(CONSTorDISTFeature.CSVFeatureName), MirroredCSVFeatures)
            Return mirrored
        End Function
    End Class

    ''' <summary>
    ''' Role name and feature name of a TELRILIN operation.
    ''' </summary>
    <Serializable>
    Public Class oPair
        Public Property RoleName As String
        Public Property FeatureName As String
        Public Property CSVFeature As ClsCSVFeature
    End Class

    <Serializable>
    Public Class oPairs
        Inherits List(Of oPair)

        Public Function FindPairByRoleName(sRoleName As String) As oPair
            Return Me.FirstOrDefault(Function(p) String.Equals(p.RoleName, sRoleName))
        End Function
    End Class

    ''' <summary>
    ''' TOL line: one tolerance of a tolerance group (TOL,name,type,lower,upper,,,outputflag).
    ''' </summary>
    <Serializable>
    Public Class CSV_TOL
        Implements ICloneable

        Public Sub New()
        End Sub

        Public Sub New(sInputLine As String, CSVSettings As oCSVSettings)
            CSVInputLine = sInputLine
            Dim f As String() = sInputLine.Split(","c)
            If f.Length > 1 Then Name = f(1).Trim()
            If f.Length > 2 Then Type = f(2).Trim()
            If f.Length > 3 Then Lower = f(3).Trim()
            If f.Length > 4 Then Upper = f(4).Trim()
            If f.Length > 7 Then OutputFlag = f(7).Trim()
        End Sub

        Public Property CSVInputLine As String
        Public Property IndexOfLineInCSVFile As Integer
        Public Property Name As String
        ''' <summary>
        ''' Type code: 10, 11, 12 = X, Y, Z; 2 = position; 4 = diameter or length; 13 = length.
        ''' </summary>
        Public Property Type As String
        Public Property Upper As String
        Public Property Lower As String
        Public Property Nominal As String
        Public Property AxisLetter As String
        Public Property PossibleAxisLetters As String()
        Public Property OutputFlag As String
        Public Property IsUpperFromDefaultTolerance As Boolean
        Public Property IsLowerFromDefaultTolerance As Boolean
        Public Property LanromexKFields As ClsKFieldsPerAxis
        Public Property LanromexLevelAttribute As String
        Public Property IsPresentInPP As Boolean

        Public Function Clone() As Object Implements ICloneable.Clone
            Return MemberwiseClone()
        End Function
    End Class

    ''' <summary>
    ''' TG line: a tolerance group, the names of its TOL lines and the tolerances found for them.
    ''' </summary>
    <Serializable>
    Public Class CSV_TG
        Public Property CSVInputLine As String
        Public Property IndexOfLineInCSVFile As Integer
        Public Property Name As String
        Public Property NumberOfItems As Integer
        Public Property Items As New List(Of String)
        Public Property TolItems As New CSV_TOLs
        Public Property IsMirroredAlready As Boolean

        ''' <summary>
        ''' Mirroring across Y = 0 turns the Y band over: the new upper is the negated lower and the
        ''' new lower the negated upper; a Y nominal is negated.
        ''' </summary>
        Public Function Mirror() As Boolean
            For Each tol In TolItems
                If String.Equals(tol.AxisLetter, "Y") OrElse String.Equals(tol.Type, "11") Then
                    Dim up As String = tol.Upper
                    tol.Upper = Negate(tol.Lower)
                    tol.Lower = Negate(up)
                    tol.Nominal = Negate(tol.Nominal)
                End If
            Next
            IsMirroredAlready = True
            Return True
        End Function

        Private Shared Function Negate(s As String) As String
            If String.IsNullOrEmpty(s) Then Return s
            Dim d As Double = -ClsCSVFeatures.ToDouble(s)
            Return d.ToString("F3", Globalization.CultureInfo.InvariantCulture)
        End Function
    End Class

    ''' <summary>
    ''' Which dimensions of a feature's tolerance group are written.
    ''' </summary>
    <Serializable>
    Public Class TG_OutputFlags
        Public Property Is_TolItem_1_ERuleDimension As Boolean
        Public Property Is_TolItem_2_ERuleDimension As Boolean
        Public Property Is_TolItem_3_ERuleDimension As Boolean
        Public Property Is_TolItem_4_ERuleDimension As Boolean
        Public Property Is_TolItem_5_ERuleDimension As Boolean
        Public Property Is_TolItem_6_ERuleDimension As Boolean
        Public Property IsXAddedMandatory As Boolean
        Public Property IsYAddedMandatory As Boolean
        Public Property IsZAddedMandatory As Boolean
    End Class

    ''' <summary>
    ''' TXT line and the comment lines that follow it.
    ''' </summary>
    <Serializable>
    Public Class CSV_TXT
        Public Property CSVInputLine As String
        Public Property IndexOfLineInCSVFile As Integer
        Public Property Name As String
        Public Property NumberOfItems As Integer
        Public Property Items As New List(Of String)
        Public Property AllItems As New List(Of String)
        Public Property IsMirroredAlready As Boolean

        ''' <summary>
        ''' The input line with the name in its second field turned to the other side.
        ''' </summary>
        Public Shared Function Mirror_InputLine(sInputLine As String) As String
            If String.IsNullOrEmpty(sInputLine) Then Return sInputLine
            Dim f As String() = sInputLine.Split(","c)
            If f.Length > 1 Then f(1) = ClsCSVFeature.Get_MirroredFeatureID(f(1))
            Return String.Join(",", f)
        End Function

        ''' <summary>
        ''' Replaces the feature's name by the mirrored name in every comment line.
        ''' </summary>
        Public Sub Mirror(sFeatureName As String, sMirroredFeatureName As String)
            If Not String.IsNullOrEmpty(sFeatureName) Then
                For i = 0 To Items.Count - 1
                    Items(i) = Items(i).Replace(sFeatureName, sMirroredFeatureName)
                Next
                For i = 0 To AllItems.Count - 1
                    AllItems(i) = AllItems(i).Replace(sFeatureName, sMirroredFeatureName)
                Next
            End If
            IsMirroredAlready = True
        End Sub

        ''' <summary>
        ''' Turns the feature name of each "MP name" comment line to the other side.
        ''' </summary>
        Public Sub Mirror_Comments()
            If IsMirroredAlready Then Return
            For i = 0 To Items.Count - 1
                If Items(i).StartsWith("MP ") Then Items(i) = "MP " & ClsCSVFeature.Get_MirroredFeatureID(Items(i).Substring(3).Trim())
            Next
            IsMirroredAlready = True
        End Sub
    End Class

    ''' <summary>
    ''' SET line: the features and operations that follow it up to the next SET.
    ''' </summary>
    <Serializable>
    Public Class CSV_SET
        Public Property CSVInputLine As String
        Public Property ID As String
        Public Property NumberOfFeatures As Integer
        Public Property CurrentFeatureNumber As Integer
        Public Property AllFeaturesInOneLine As String
        Public Property Features As New List(Of ClsCSVFeature)
        Public Property OperationsOrFeatures As New List(Of ICSVFeature)
    End Class

    ''' <summary>
    ''' RSY line: a reference system and its reference points.
    ''' </summary>
    <Serializable>
    Public Class CSV_RSY
        Public Property CSVInputLine As String
        Public Property Name As String
        Public Property NumberOfFeatures As Integer
        Public Property ReferenceFeatures As New List(Of CSV_RPT)
    End Class

    ''' <summary>
    ''' RPT line: a reference point of a reference system.
    ''' </summary>
    <Serializable>
    Public Class CSV_RPT
        Public Property CSVInputLine As String
        Public Property NameOfReferencepoint As String
        Public Property X As String
        Public Property Y As String
        Public Property Z As String
        Public Property RPTFeatureType As String
        Public Property FeatureName As String
    End Class

    ''' <summary>
    ''' RFT line: a reference feature of an alignment and its parameters.
    ''' </summary>
    <Serializable>
    Public Class CSV_RFT
        Public Property CSVInputLine As String
        Public Property ReferenceFeature As String
        Public Property Parameters As New List(Of String)
    End Class

    ''' <summary>
    ''' ALG line: an alignment and the RFT lines it is built from.
    ''' </summary>
    <Serializable>
    Public Class CSV_ALG
        Public Property CSVInputLine As String
        Public Property ReferenceSystenName As String
        Public Property Type As String
        Public Property NumberOfReferenceFeatures As Integer
        Public Property NumberOfIterations As String
        Public Property TerminatingConditions As String
        Public Property Parameters As New List(Of String)
        Public Property RFTFeatureCommandList As List(Of CSV_RFT)
    End Class

    ''' <summary>
    ''' MST line: a measuring strategy and its parameters (role name and value).
    ''' </summary>
    <Serializable>
    Public Class oCSV_MST
        Public Enum ENUM_ROLE
            TELRILIN_MEASURE_REF
        End Enum

        Public Sub New()
            ParamPairs = New oParamPairs(Me)
        End Sub

        Public Property CSVInputLine As String
        Public Property IndexOfLineInCSVFile As Integer
        Public Property MSTName As String
        Public Property NumberOfParameters As Integer
        Public Property StrategyName As String
        Public Property StrategyNameInCSVFile As String
        Public Property ParamPairs As oParamPairs
        Public Property CSVFeature As ClsCSVFeature
        Public Property IsMirroredAlready As Boolean

        Public Function FindParamPairByRolename(sRoleName As String) As oParamPair
            Return ParamPairs.Find_ByParamPairName(sRoleName)
        End Function

        Public Function FindParamPairByRolename(eRole As ENUM_ROLE) As oParamPair
            Return FindParamPairByRolename(eRole.ToString())
        End Function

        ''' <summary>
        ''' The value of the parameter with this role name, Nothing if there is none.
        ''' </summary>
        Public Function FindParamValueByRolename(sRoleName As String) As String
            Return FindParamPairByRolename(sRoleName)?.ParamValue
        End Function

        ''' <summary>
        ''' The strategy then belongs to the mirrored feature; its measure reference is turned by
        ''' the plan's mirroring of the operation.
        ''' </summary>
        Public Sub Mirror(MirroredCSVFeature As ClsCSVFeature, sMirroredFeatureName As String)
            CSVFeature = MirroredCSVFeature
        End Sub
    End Class

    <Serializable>
    Public Class oParamPair
        Public Sub New()
        End Sub

        Public Sub New(_ParamName As String, _ParamValue As String)
            ParamName = _ParamName
            ParamValue = _ParamValue
        End Sub

        Public Property ParamName As String
        Public Property ParamValue As String
        Public Property ParamValueUnflipped As String

        Public ReadOnly Property dParamValue As Double
            Get
                Return ClsCSVFeatures.ToDouble(ParamValue)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The parameters of one measuring strategy.
    ''' </summary>
    <Serializable>
    Public Class oParamPairs
        Inherits List(Of oParamPair)

        Public Sub New(_MST As oCSV_MST)
            MST = _MST
        End Sub

        Public Property MST As oCSV_MST

        Public Function Find_ByParamPairName(sName As String) As oParamPair
            Return Me.FirstOrDefault(Function(p) String.Equals(p.ParamName, sName))
        End Function
    End Class
End Namespace
