Imports System.Collections.ObjectModel

Namespace ProcessINSFile
    ''' <summary>
    ''' A measuring-strategy ID (AA, CA, BK ...) of the catalogue and whether it can be measured by
    ''' touch or optically, and whether it is marked to be measured so.
    ''' </summary>
    <Serializable>
    Public Class AvailableESF
        Public Sub New()
        End Sub

        Public Sub New(sID As String, eType As ENUM_AVAILABLE_ESFTYPE)
            ID = sID
            Type = eType
        End Sub

        Public Property ID As String
        Public Property Type As ENUM_AVAILABLE_ESFTYPE
        Public Property IsAvailableTactile As Boolean
        Public Property IsAvailableOptical As Boolean
        Public Property IsMarkedTactile As Boolean
        Public Property IsMarkedOptical As Boolean
    End Class

    ''' <summary>
    ''' One feature of a MELBEREN inspection file.
    ''' </summary>
    <Serializable>
    Public Class MELBERENFeature
        Public Property ID As String
        Public Property Featuretyp As String
        Public Property PCDFeaturetyp As PCDLRN.OBTYPE
        Public Property BMP As System.Drawing.Bitmap
        Public Property XVal As Double
        Public Property YVal As Double
        Public Property ZVal As Double
        Public Property XHauptVec As Double
        Public Property YHauptVec As Double
        Public Property ZHauptVec As Double
        Public Property XNebenachseVec As Double
        Public Property YNebenachseVec As Double
        Public Property ZNebenachseVec As Double
        Public Property T1 As String
        Public Property T2 As String
        Public Property T3 As String
        Public Property InspectionFileName As String
        Public Property InspectionFullFileName As String
        Public Property IsRMEASFeature As Boolean
        Public Property RMEASFeatureIDs As String()
        Public Property RMEASType As String
        Public Property RMEASFeatureIsWritten As Boolean
        Public Property RMEASIsVerified As Boolean
        Public Property IsBAPunktFeature As Boolean
        Public Property IsCornerpunktFeature As Boolean
    End Class

    ''' <summary>
    ''' The status messages (errors, warnings) of a plan.
    ''' </summary>
    Public Class StatusFeatures
        Inherits ObservableCollection(Of ClsStatusFeature)

        ''' <summary>
        ''' True if the feature already has a message of this status and type.
        ''' </summary>
        Public Function IsFeatureAlreadyInList(CSVFeature As ClsCSVFeature, Status As ENUM_STATUS, Type As ENUM_STATUS_TYPE) As Boolean
            Return Me.Any(Function(s) s.CSVFeature Is CSVFeature AndAlso s.Status = Status AndAlso s.Type = Type)
        End Function
    End Class

    ''' <summary>
    ''' The K-fields of a Lanromex feature, one per level column.
    ''' </summary>
    <Serializable>
    Public Class ClsKFieldsPerFeature
        Inherits List(Of ClsKFieldsPerAxis)

        ''' <summary>
        ''' Builds the K-fields from the pipe-separated columns of the input string, replacing
        ''' those held before. Column n (1-based) goes to the axis that the feature's direction of
        ''' check gives it.
        ''' </summary>
        Public Sub CreateInstanceFromInputString(CSVFeature As ClsCSVFeature, sInput As String, Operation As ENUM_OPERATION)
            Clear()
            If String.IsNullOrEmpty(sInput) Then Return
            Dim columns As String() = sInput.Split("|"c)
            For i = 0 To columns.Length - 1
                Add(New ClsKFieldsPerAxis(columns(i), CSVFeature, i + 1))
            Next
        End Sub
    End Class

    ''' <summary>
    ''' How a feature is written into the routine: as a measuring strategy (ESF) or in single
    ''' steps, optically or by touch.
    ''' </summary>
    <Serializable>
    Public Class ClsWriteMode
        Public Enum ENUM_WRITTEN_AS
            EINZELSCHRITT_TACTILE
            EINZELSCHRITT_OPTICAL
            ESF_TACTILE
            ESF_OPTICAL
        End Enum

        ''' <summary>
        ''' A feature with a measuring strategy is written as ESF, else in single steps; optically
        ''' when its catalogue entry is marked optical.
        ''' </summary>
        Public Sub New(CSVFeature As ClsCSVFeature, Cmd As PCDLRN.Command)
            Dim optical As Boolean = CSVFeature.AvailableESFOptical IsNot Nothing AndAlso CSVFeature.AvailableESFOptical.IsMarkedOptical
            Dim esf As Boolean = CSVFeature.MST IsNot Nothing AndAlso Not String.IsNullOrEmpty(CSVFeature.MST.StrategyName)
            If esf Then
                IsWrittenAS = If(optical, ENUM_WRITTEN_AS.ESF_OPTICAL, ENUM_WRITTEN_AS.ESF_TACTILE)
            Else
                IsWrittenAS = If(optical, ENUM_WRITTEN_AS.EINZELSCHRITT_OPTICAL, ENUM_WRITTEN_AS.EINZELSCHRITT_TACTILE)
            End If
        End Sub

        Public Property IsWrittenAS As ENUM_WRITTEN_AS

        Public ReadOnly Property IsESF As Boolean
            Get
                Return IsWrittenAS = ENUM_WRITTEN_AS.ESF_OPTICAL OrElse IsWrittenAS = ENUM_WRITTEN_AS.ESF_TACTILE
            End Get
        End Property
    End Class

    ''' <summary>
    ''' A chain of features that one operation is built from.
    ''' </summary>
    Public Class CollectionOfCSVFeature
        Inherits List(Of ClsCSVFeature)

        Public Sub New()
        End Sub

        Public Sub New(Features As IEnumerable(Of ICSVFeature))
            For Each f In Features
                Add(CType(f, ClsCSVFeature))
            Next
        End Sub
    End Class

    ''' <summary>
    ''' The features of a plan that the routine holds already.
    ''' </summary>
    Public Class CollectionOfCSVFeatureThatExistsAlreadyInPP
        Inherits List(Of ClsCSVFeature)
    End Class

    ''' <summary>
    ''' The referenced features of a feature that the plan does not hold.
    ''' </summary>
    <Serializable>
    Public Class MissingReferenceFeatures
        ''' <summary>
        ''' Their IDs, comma-separated.
        ''' </summary>
        Public Property IDs As String = ""
        Public Property StrategyName As String
    End Class
End Namespace

Namespace ProcessINSFile
    ''' <summary>
    ''' The tolerances of a tolerance group.
    ''' </summary>
    <Serializable>
    Public Class CSV_TOLs
        Inherits List(Of CSV_TOL)

        Public Function FindByType(sType As String) As CSV_TOL
            Return Me.FirstOrDefault(Function(t) String.Equals(t.Type, sType))
        End Function
    End Class

    ''' <summary>
    ''' Finds a line record of the plan by its name (exact, case-sensitive).
    ''' </summary>
    Public Class MyCSV_MSTPredicate
        Private ReadOnly _ID As String

        Public Sub New(ID As String)
            _ID = ID
        End Sub

        Public Function CompareNames(MST As oCSV_MST) As Boolean
            Return String.Equals(MST.MSTName, _ID)
        End Function
    End Class

    Public Class MyCSV_TXTPredicate
        Private ReadOnly _ID As String

        Public Sub New(ID As String)
            _ID = ID
        End Sub

        Public Function CompareNames(TXT As CSV_TXT) As Boolean
            Return String.Equals(TXT.Name, _ID)
        End Function
    End Class

    Public Class MyCSV_TGPredicate
        Private ReadOnly _ID As String

        Public Sub New(ID As String)
            _ID = ID
        End Sub

        Public Function CompareNames(TG As CSV_TG) As Boolean
            Return String.Equals(TG.Name, _ID)
        End Function
    End Class

    Public Class MyCSV_TOLPredicate
        Private ReadOnly _ID As String

        Public Sub New(ID As String)
            _ID = ID
        End Sub

        Public Function CompareNames(TOL As CSV_TOL) As Boolean
            Return String.Equals(TOL.Name, _ID)
        End Function
    End Class

    ''' <summary>
    ''' Feature types of IXVIVAN plans, compared with a feature's routine type.
    ''' </summary>
    Public Enum enumFeatureType
        MeaspointPP = 2001
        ProfileLinePN
        ProfileSurfacePN
        OuterContourPN
        InnerContourPN
        CleaningPN
        FillingGroovePN
        CuttingThroughSlotPN
        FDauschAreaPN
    End Enum
End Namespace

Namespace ProcessINSFile
    ''' <summary>
    ''' The unique IDs of the routine commands that an operation wrote.
    ''' </summary>
    Public Class ClsUIDs
        Inherits List(Of Common.PCDWrapper.ClsUID)
    End Class
End Namespace

Namespace ProcessINSFile
    ''' <summary>
    ''' The DMIS view of a VW feature that is written as a DMIS element.
    ''' </summary>
    <Serializable>
    Public Class DMISFeature
        Public Sub New(_VWFeature As ClsVWFeature)
            VWFeature = _VWFeature
        End Sub

        Public Property VWFeature As ClsVWFeature
    End Class
End Namespace
