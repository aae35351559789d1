Imports System.Collections
Imports System.Collections.Concurrent
Imports System.Globalization
Imports Common.BasisKlassen.Basics
Imports Common.Math
Imports Common.Math.SOLLETIX
Imports Common.Math.SOLLETIX.Structures
Imports Common.PCDWrapper

Imports Common.SerializableCommentClasses
Imports Common.WPF.CustomControlLib

Public Class ClsFeature

#Region "Members"
    Const ConstClassName = "ClsFeature"

    ''' <summary>
    ''' Trennzeichen zwischen Feldern (;)
    ''' </summary>
    ''' <remarks></remarks>
    Protected Seperator As Char

    ''' <summary>
    ''' Zwischenspeicher f³r gemessenes Feature
    ''' </summary>
    Private _measurementCache As MeasurementCache

    ''' <summary>
    ''' Kompletter File- Feature- Eintrag
    ''' </summary>
    ''' <remarks></remarks>
    Protected _LineInIXVIVANIppFile As String

    ''' <summary>
    ''' Index des Features in IXVIVAN- Datei
    ''' </summary>
    ''' <remarks></remarks>
    Protected _IndexInIXVIVANIppFile As Int32

    ''' <summary>
    ''' Cultur- Info (en-US)
    ''' </summary>
    ''' <remarks></remarks>
    Private _CultureInfo As CultureInfo

    ''' <summary>
    ''' Aufbereitung des IXVIVANIppFeature- Eintrages in Key und Value
    ''' (IPE.character....
    ''' </summary>
    Protected _FeatureDictionary As ConcurrentDictionary(Of String, String)

    ''' <summary>
    ''' Fields eines Eintrages in Piece- File (String zerlegt in Einzelfelder)
    ''' </summary>
    ''' <remarks></remarks>
    Protected _FeatureFields() As String

    ''' <summary>
    ''' Nomineller BasisPunkt
    ''' </summary>
    ''' <remarks></remarks>
    Protected _NominalPoint As Point

    ' KRE  5 DA  11
    ' FRM  5 DA  11
    ' LLO 14 DB  12
    ' RLO 14 DB  12
    ' BPT  6 na  na

    ' IPE.PRG.BMWIDRRLO.11.Ã“weite X
    ' DA    2.800000
    ' DB    31.803978 (Zeile 74-97)

    'IPE.PRG.DK_A2_01_SURF.6.Ã“bohrung X
    ' DA   11.099999
    ' DB   11.099999 (Zeile 74- 97) 

    ''' <summary>
    ''' Nomineller DeltaX beim Kreis bzw. n.A. bei Langloch
    ''' </summary>
    ''' <remarks></remarks>
    Private _NominalDA As Double = Double.NaN

    ''' <summary>
    ''' nomineller Delta- Y beim Kreis bzw. Breite bei Langloch
    ''' </summary>
    ''' <remarks></remarks>
    Private _NominalDB As Double = Double.NaN

    ''' <summary>
    ''' Nomineller Richtungsvektor (geht Punkt absolut)
    ''' Kreis und FlÃƒÂ¤chenname: zum MIttelpunkt
    ''' </summary>
    ''' <remarks></remarks>
    Protected _NominalVector As Vektor3

    ''' <summary>
    ''' Nomineller Slot-Richtungsvektor (Lage, Richtung des Langlochs)
    ''' </summary>
    ''' <remarks></remarks>
    Protected _NominalSlotVektor As Vektor3

    ''' <summary>
    ''' Nomineller Flaechennormalenvektor, der bei einer Flaechenrichtung angegeben wurde
    ''' </summary>
    ''' <remarks></remarks>
    Protected _NominalSurfaceVektor As Vektor3

    ''' <summary>
    ''' Gemessener Flaechennormalenvektor, der bei einer Flaechenrichtung angegeben wurde
    ''' </summary>
    ''' <remarks></remarks>
    Protected _MeasuredSurfaceVektor As Vektor3

    ''' <summary>
    ''' Nomineller Durchmesser, wenn es ein Kreis ist
    ''' </summary>
    ''' <remarks></remarks>
    Protected _NominalDiameter As Double


    ''' <summary>
    ''' Nominelle Weite, wenn es ein Slot ist
    ''' </summary>
    ''' <remarks></remarks>
    Protected _NominalWidth As Double

    ''' <summary>
    ''' nominelle LÃƒÂ¤nge, wenn es ein Slot ist
    ''' </summary>
    ''' <remarks></remarks>
    Protected _NominalLength As Double

    ''' <summary>
    ''' gemessener Basispunkt
    ''' </summary>
    ''' <remarks></remarks>
    Protected _MeasuredPoint As Point

    ''' <summary>
    ''' gemessener Richtungsvektor (geht relativ und wird auf AusgangsBasispunkt gerechnet)
    ''' Bei Kreis zum MIttelpunkt
    ''' </summary>
    ''' <remarks></remarks>
    Protected _MeasuredDeltaAVector As Vektor3

    ''' <summary>
    ''' gemessener Durchmesser, wenn es ein Kreis ist
    ''' </summary>
    ''' <remarks></remarks>
    Protected _MeasuredDiameter As Double

    ''' <summary>
    ''' Weite des Slots, wenn es ein Langloch ist
    ''' </summary>
    ''' <remarks></remarks>
    Protected _MeasuredWidth As Double

    ''' <summary>
    ''' LÃƒÂ¤nge des Slots, wenn es ein Langloch ist
    ''' </summary>
    ''' <remarks></remarks>
    Protected _MeasuredLength As Double

    ''' <summary>
    ''' Errechneter- Delta X 
    ''' DifferenzVektor ( Nominal- Vektor minus Gemessen- Vektor ) lt. WastlsAbwicklung # 15 und 17
    ''' Nominal - Gemessen
    ''' </summary>
    ''' <remarks></remarks>
    Protected _Delta As Point

    ''' <summary>
    ''' Alle Angaben zur Ausgabe bnei Gruppierung und Ausgabeliste
    ''' </summary>
    Protected _Ausgabesteuerung As ClsAusgabesteuerung

    ''' <summary>
    ''' Merker, dass das aktuelle Feature einmal ausgelesen wurde
    ''' </summary>
    Private IsReadMeasuredFeature As Boolean

    ' Nominal Informtion
    ' ---------------------------------------------------------------------------------
    ' Typ KRE
    ' IPE.Characteristic.1 = 4  'Durchmesser
    ' IPE.MainAxis.X = 1.00000

    ' Typ LLO, RLO
    ' IPE.Characteristic.2 (Wenn Langloch) = 2 ' Breite oder FlÃƒÂ¤chenkonfiguration
    ' IPE.Characteristic.1 (Wenn Langloch) = 2   'LÃƒÂ¤nge
    ' IPE.MainAxis.X = -0.707106765
    ' IPE.AdditionalAxis.1 (wenn Langloch) = 0.707105665

    ' Typ BPT
    ' IPE.Characteristic.5 (DeltaX)
    ' IPE.Characteristic.6 (DeltaY)
#End Region

#Region "Constructors"

    Public Sub New()
    End Sub

    Public Sub New(ByVal _FeatureDict As Dictionary(Of String, String), ByVal sCommentLine As String, ByVal _SeparatorFromHeader As Char)

        Dim ConstMethodName As String = $"{ConstClassName} - Sub New()"

        Try
            ' The copy separates the feature's dictionary from the caller's. Later changes to
            ' either one are not seen by the other.
            FeatureDictionary = New ConcurrentDictionary(Of String, String)(_FeatureDict)
            LineInIXVIVANIppFile = sCommentLine
            Seperator = _SeparatorFromHeader
            ' Split keeps empty fields, so joining them again with the same separator rebuilds
            ' the line. For example, "A;;B" gives three fields and comes back as "A;;B".
            FeatureFields = sCommentLine.Split(Seperator)
            ' FeatureDictionary must be set before GetNominalFeature and ClsAusgabesteuerung
            ' read it. Any exception here is only shown in a message box, and the object is
            ' still returned, partly initialized. A Nothing line, for instance, leaves
            ' FeatureFields and all nominal values unset.
            GetNominalFeature(FeatureDictionary)
            Ausgabesteuerung = New ClsAusgabesteuerung(FeatureDictionary)
        Catch ex As Exception
            System.Windows.MessageBox.Show(ex.Message, ConstMethodName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
        End Try

    End Sub

#End Region

    'Properties
#Region "Properties"

    Property LineInIXVIVANIppFile() As String
        Get
            Return _LineInIXVIVANIppFile
        End Get
        Set(ByVal value As String)
            _LineInIXVIVANIppFile = value
        End Set
    End Property

    Property IndexInIXVIVANIppFile() As Int32
        Get
            Return _IndexInIXVIVANIppFile
        End Get
        Set(ByVal value As Int32)
            _IndexInIXVIVANIppFile = value
        End Set
    End Property

    Property CultureInfo() As CultureInfo
        Get
            Return _CultureInfo
        End Get
        Set(ByVal value As CultureInfo)
            _CultureInfo = value
        End Set
    End Property

    Property FeatureDictionary() As ConcurrentDictionary(Of String, String)
        Get
            Return _FeatureDictionary
        End Get
        Set(ByVal value As ConcurrentDictionary(Of String, String))
            _FeatureDictionary = value
        End Set
    End Property
    ''' <summary>
    ''' Identifikation des Features (Make....
    ''' </summary>
    ''' <remarks></remarks>
    Private _cachedID As String
    ReadOnly Property ID() As String
        Get
            ' Identifikation des Features (IPE.PRG.DK_A2_01_SURF.15....

            If _cachedID Is Nothing Then
                ' A missing "IPE.Name" throws KeyNotFoundException to the caller. The value is
                ' cached on first access, so later changes to FeatureDictionary are not seen.
                ' A Nothing value is not cached and is looked up again.
                _cachedID = _FeatureDictionary("IPE.Name")
            End If
            Return _cachedID
        End Get
    End Property

    ''' <summary>
    ''' Typ des Features aus  IXVIVANIpp- Comment- Line und FeatureDictonary (BPT, KRE, LLO, RLO)
    ''' </summary>
    ''' <remarks></remarks>
    Private _cachedType As String
    ReadOnly Property Type() As String
        Get
            If _cachedType Is Nothing Then
                ' "IPE.Type" is looked up first, then "IPE.TYPE", as in GetNominalFeature.
                ' A dictionary holding neither key throws here. The caching works as for ID.
                If Not _FeatureDictionary.TryGetValue("IPE.Type", _cachedType) Then _cachedType = _FeatureDictionary("IPE.TYPE")
            End If
            Return _cachedType
        End Get
    End Property


    ''' <summary>
    ''' Filed aus IXVIVANIppFile- Eintrag als Array
    ''' </summary>
    ''' <remarks></remarks>
    Property FeatureFields() As String()
        Get
            Return _FeatureFields
        End Get
        Set(ByVal value As String())
            _FeatureFields = value
        End Set
    End Property

    Property NominalPoint() As Point
        Get
            Return _NominalPoint
        End Get
        Set(ByVal value As Point)
            _NominalPoint = value
        End Set
    End Property

    Property NominalDA() As Double
        '=  IPE.Characteristic.5

        'KRE 4.9
        'FRM 1 oder 6 / 2
        'LLO n. A.
        'RLO n. A.
        'BPT n. A.

        Get
            Return _NominalDA
        End Get
        Set(ByVal value As Double)
            _NominalDA = value
        End Set
    End Property

    Property NominalDB() As Double
        'IPE.Characteristic.6 (bei LLO RLO enthÃƒÂ¤lt es die Breite)
        Get
            Return _NominalDB
        End Get
        Set(ByVal value As Double)
            _NominalDB = value
        End Set
    End Property

    Property NominalVector() As Vektor3
        Get
            Return _NominalVector
        End Get
        Set(ByVal value As Vektor3)
            _NominalVector = value
        End Set
    End Property

    ''' <summary>
    ''' Nomineller Slot-Richtungsvektor (Lage, Richtung des Langlochs)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property NominalSlotVektor() As Vektor3
        Get
            Return _NominalSlotVektor
        End Get
        Set(ByVal value As Vektor3)
            _NominalSlotVektor = value
        End Set
    End Property

    ''' <summary>
    ''' Nomineller Flächennormalenvektor, wenn Flächenlage angegeben wurde
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property NominalSurfaceVektor() As Vektor3
        Get
            Return _NominalSurfaceVektor
        End Get
        Set(ByVal value As Vektor3)
            _NominalSurfaceVektor = value
        End Set
    End Property

    ''' <summary>
    ''' Gemessener Flächennormalenvektor, wenn Flächenlage angegeben wurde
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property MeasuredSurfaceVektor() As Vektor3
        Get
            Return _MeasuredSurfaceVektor
        End Get
        Set(ByVal value As Vektor3)
            _MeasuredSurfaceVektor = value
        End Set
    End Property

    Property NominalDiameter() As Double
        Get
            'IPE: Characterstic.1 enthÃƒÂ¤lt den Nominalen Wert
            Return _NominalDiameter
        End Get
        Set(ByVal value As Double)
            _NominalDiameter = value
        End Set
    End Property

    Property NominalWidth() As Double
        Get
            Return _NominalWidth
        End Get
        Set(ByVal value As Double)
            _NominalWidth = value
        End Set
    End Property

    Property NominalLength() As Double
        Get
            Return _NominalLength
        End Get
        Set(ByVal value As Double)
            _NominalLength = value
        End Set
    End Property

    Property MeasuredPoint() As Point
        Get
            Return _MeasuredPoint
        End Get
        Set(ByVal value As Point)
            _MeasuredPoint = value
            ' Every change of the measured point discards Delta. A deviation must therefore be
            ' set after MeasuredPoint, and each read in ReadMeasuredFeature clears it.
            _Delta = New Point   ' Ãƒâ€žnderung, wenn MeasurePoint gesetzt
        End Set
    End Property

    Property MeasuredVector() As Vektor3
        Get
            Return _MeasuredDeltaAVector
        End Get
        Set(ByVal value As Vektor3)
            _MeasuredDeltaAVector = value
        End Set
    End Property

    Property MeasuredDiameter() As Double
        Get
            Return _MeasuredDiameter
        End Get
        Set(ByVal value As Double)
            _MeasuredDiameter = value
        End Set
    End Property


    Property MeasuredWidth() As Double
        Get
            Return _MeasuredWidth
        End Get
        Set(ByVal value As Double)
            _MeasuredWidth = value
        End Set
    End Property

    Property MeasuredLength() As Double
        Get
            Return _MeasuredLength
        End Get
        Set(ByVal value As Double)
            _MeasuredLength = value
        End Set
    End Property

    Property Delta() As Point
        Get
            Return _Delta
        End Get
        Set(ByVal value As Point)
            _Delta = value
        End Set
    End Property

    Property Ausgabesteuerung() As ClsAusgabesteuerung
        Get
            Return _Ausgabesteuerung
        End Get
        Set(ByVal value As ClsAusgabesteuerung)
            _Ausgabesteuerung = value
        End Set
    End Property

#End Region

    '-------------------------------------------------------------------------------------------------------------------------------------------------------
    'Public methodes
#Region "Public methods"

    ''' <summary>
    ''' Wandelt die Zahl in einen formatierten String um.
    ''' </summary>
    ''' <param name="Number"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetFormattedString(ByVal Number As Double, ByVal _CultureInfo As CultureInfo) As String
        GetFormattedString = String.Empty
        Try

            ' F6 always writes six decimals, and PadLeft(12) right-aligns the result without
            ' cutting longer values. In en-US, 2.8 becomes "    2.800000", and 123456.7
            ' becomes 13 characters. A Nothing culture falls back to the current culture,
            ' including its decimal separator.
            GetFormattedString = Number.ToString("F6", _CultureInfo).PadLeft(12)

        Catch ex As Exception
            System.Windows.MessageBox.Show(ex.Message, "ClsImportIXVIVANIppCSVFileFromComment - Class Feature - GetFormattedString()", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
        End Try
    End Function

    ''' <summary>
    ''' Wandelt die Zahl in einen formatierten String um.
    ''' </summary>
    ''' <param name="Number"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetFormattedCoordinate(ByVal Number As Double, ByVal _CultureInfo As CultureInfo) As String
        GetFormattedCoordinate = String.Empty
        Try

            ' F4 rounds to four decimals. For example, -31.803978 becomes "    -31.8040".
            GetFormattedCoordinate = Number.ToString("F4", _CultureInfo).PadLeft(12)

        Catch ex As Exception
            System.Windows.MessageBox.Show(ex.Message, "ClsImportIXVIVANIppCSVFileFromComment - Class Feature - GetFormattedCoordinate()", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
        End Try
    End Function


    ''' <summary>
    ''' Reconstructs the IXVIVAN IPP line from the feature fields
    ''' </summary>
    ''' <returns>Formatted IXVIVAN IPP line</returns>
    Public Function CreateFeatureLineForCSVExport() As String
        Dim sReturn As String = String.Empty

        Try
            ' Pre-allocate StringBuilder with estimated capacity
            Dim sb As New Text.StringBuilder(1024)

            ' Build the line from _FeatureFields
            For i As Integer = 0 To _FeatureFields.Length - 1
                ' A separator goes only between fields, never at the end. A Nothing field
                ' still gets its separators, so column positions are kept. An empty array
                ' gives an empty string. A Nothing array throws, shows a message and also
                ' gives an empty string.
                If i > 0 Then
                    sb.Append(Seperator)
                End If

                ' Append field value
                Dim fieldValue As String = _FeatureFields(i)
                If fieldValue IsNot Nothing Then
                    sb.Append(fieldValue)
                End If
            Next

            sReturn = sb.ToString()

        Catch ex As System.Exception
            System.Windows.MessageBox.Show(ex.Message, "clsFeature - CreateFeatureLineForCSVExport()", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            sReturn = String.Empty
        End Try

        Return sReturn
    End Function

    ''' <summary>
    ''' Compute Deviation between nominal orientation and measured point
    ''' </summary>
    Public Function ComputeRT() As Double

        ComputeRT = 0.0
        Try
            ' The plane through the measured point, normal to the nominal axis, meets the axis
            ' at the measured point's projection onto it. RT is therefore the offset along the
            ' axis. Example: nominal point (0,0,0), axis (0,0,1) and measured (1,2,3) give the
            ' intersection (0,0,3), RT (0,0,3) and the result 3.
            Dim LNominal As New Line(NominalPoint, NominalVector)
            Dim PGemessen As New Plane(MeasuredPoint, NominalVector, "")
            Dim IS1 = Point3.IntersectLinePlane(LNominal, PGemessen)

            ' Compute Vector NominalPoint to Intersection Point
            Dim RT As Vektor3 = (IS1 - NominalPoint).ToVector

            ' Take Length of Vector and if parallel to polaire rotation, it is positive else negtive
            Dim dRTL As Double = RT.Lenght
            ' SindVektorenParallel is false for opposite directions, so measured (1,2,-3)
            ' gives -3. A measured point lying in the plane
            ' through the nominal point gives a zero RT and a result of 0. Any exception, for
            ' example with a Nothing point or vector, also yields 0.0.
            If Vektor3.SindVektorenParallel(RT, NominalVector) Then
                ' Same Direction
                ComputeRT = System.Math.Round(dRTL, 7)
            Else
                ' Opposite-Direction
                ComputeRT = System.Math.Round(-dRTL, 7)
            End If

        Catch ex As Exception
            System.Windows.MessageBox.Show(ex.Message, "ClsImportIXVIVANIppCSVFileFromComment - Class Feature - ComputeRT()", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)

        End Try
    End Function

    ''' <summary>
    ''' Setzt den gemessenen Nominell= Istwert je nach Type durch PCD- Message- Ãƒâ€œberlagerung
    ''' </summary>
    ''' <param name="_IXVIVANIppExport">The IXVIVANImportExportForm-Form</param>
    ''' <param name="ImportCSVFileFromComment">The importClass of this feature</param>
    ''' <param name="PCD">The PCD-Controll</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetMeasuredFeature(ByRef _IXVIVANIppExport As IXVIVANIppExport, _
                                       ByVal ImportCSVFileFromComment As ClsImportIXVIVANIppCSVFileFromComment, _
                                       ByVal PCD As PCDLRN.Application, _
                                       ByVal PointData As PCDLRN.PointData, _
                                       ByVal wMRs As ClsPPsWrapper) As Boolean
        GetMeasuredFeature = False
        Try

            ' Feature mit der ID in PP-Liste suchen
            Dim awFeature As ClsCommandWrapper = wMRs?.FindFeatureByID(ID)

            ' A Nothing wMRs also leaves awFeature Nothing and is reported as
            ' COMMAND_NOT_FOUND. Each error code enters ErrorList only once. The ID, however,
            ' is appended to the export list on every call, so repeated calls list it
            ' repeatedly.
            If awFeature Is Nothing Then

                ' KOMMANDO NICHT GEFUNDEN
                If ImportCSVFileFromComment.ErrorList.IndexOf(IXVIVANIppExport.ENUM_ERROR.COMMAND_NOT_FOUND) = -1 Then
                    ImportCSVFileFromComment.ErrorList.Add(IXVIVANIppExport.ENUM_ERROR.COMMAND_NOT_FOUND)
                End If

                _IXVIVANIppExport.CommandNotPresentInPPList.Add(ID)
                Return False

            End If

            ' A found command without WFeature is reported here. The item overload of
            ' ReadMeasuredFeature would throw for it.
            If awFeature.WFeature Is Nothing Then
                ' KOMMANDO GEFUNDEN --> FALSCHER COMMANDTYP
                If ImportCSVFileFromComment.ErrorList.IndexOf(IXVIVANIppExport.ENUM_ERROR.COMMAND_OF_WRONG_COMMANDTYPE) = -1 Then
                    ImportCSVFileFromComment.ErrorList.Add(IXVIVANIppExport.ENUM_ERROR.COMMAND_OF_WRONG_COMMANDTYPE)
                End If

                _IXVIVANIppExport.CommandPresentInPPButOfWrongCommandTypeList.Add(ID)
                Return False

            Else
                ' KOMMANDO GEFUNDEN --> RICHTIGER COMMANDTYP

                GetMeasuredFeature = ReadMeasuredFeature(awFeature, PointData)

            End If


        Catch ex As Exception
            ' This also catches the exceptions thrown by the item overload, for example when
            ' no alignment ID is found. The result then stays False.
            System.Windows.MessageBox.Show(ex.Message, "clsFeature - GetMeasuredFeature()", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error)
        End Try


    End Function

    ''' <summary>
    ''' Liest das gemessene Feature anhand des gefundenen Lordabex-Kommandos
    ''' </summary>
    ''' <param name="item">Das Lordabex- Feature, das gerade angesprochen wird</param>
    Public Function ReadMeasuredFeature(item As ClsCommandWrapper, PointData As PCDLRN.PointData) As Boolean

        Const NAME_ROUTINE = "ReadMeasuredFeature"

        Dim ConstMethodName As String = $"{ConstClassName} - {NAME_ROUTINE}"

        ' Unlike the other members, this overload throws instead of showing a message box, so
        ' the caller must catch.
        If item Is Nothing Then
            Throw New ArgumentNullException(NameOf(item))
        End If

        Dim WFeature As ClsFeatureCommandWrapper = item.WFeature
        If WFeature Is Nothing Then
            Throw New InvalidOperationException($"{ConstMethodName} - Feature '{ID}': item.WFeature ist Nothing (Command ist evtl. kein Feature-Command).")
        End If

        Dim currentAlignmentID As String = ResolveAlignmentID(item)

        If String.IsNullOrEmpty(currentAlignmentID) Then
            Throw New InvalidOperationException($"{ConstMethodName} - Feature '{ID}': Keine AlignmentID aus item ermittelbar " & "(weder AlignmentIDFromWrappedCommands noch AlignmentID liefern einen Wert).")
        End If

        Return ReadMeasuredFeature(WFeature, PointData, currentAlignmentID)

    End Function


    ''' <summary>
    ''' Ermittelt die zu verwendende AlignmentID eines ClsCommandWrapper mit klarer, 
    ''' konsistenter Fehlerbehandlung und Vorzug für die Wrapped-Alignment-ID.
    ''' </summary>
    ''' <param name="item">Der CommandWrapper.</param>
    ''' <returns>Die vorzugsweise vom Command selbst gelieferte AlignmentID, sonst die "geerbte" AlignmentID oder String.Empty, wenn nicht ermittelbar.</returns>
    Private Shared Function ResolveAlignmentID(item As ClsCommandWrapper) As String

        If item Is Nothing Then
            Return String.Empty
        End If

        ' The ID from the wrapped commands takes priority over the command's own AlignmentID.
        ' String.Empty means neither supplied one, and ReadMeasuredFeature turns that into an
        ' exception.
        Dim tempID As String = item.AlignmentIDFromWrappedCommands
        If Not String.IsNullOrEmpty(tempID) Then
            Return tempID
        End If

        tempID = item.AlignmentID
        If Not String.IsNullOrEmpty(tempID) Then
            Return tempID
        End If

        Return String.Empty

    End Function

    ''' <summary>
    ''' Liest die gemessenen Werte aus dem gefundenen Lordabex-Feature und transformiert 
    ''' sie in das übergebene Ziel-Alignment. Bei iterativen Alignments wird 
    ''' zusätzlich durch das initiale Alignment zurücktransformiert, damit die 
    ''' gemessenen Werte konsistent im aktuell verwendeten Alignment
    ''' vorliegen.
    ''' </summary>
    ''' <param name="wFeatureCmd">Das Wrapper-Objekt des gefundenen gemessenen Lordabex-Features.</param>
    ''' <param name="PointData">PointData-Puffer für Rückgabewerte.</param>
    ''' <param name="currentAlignmentID">
    ''' Die aktuell zu verwendende AlignmentID (nach FIND BY ID bzw. AlignmentID-Hierarchie aufgelöst).
    ''' </param>
    ''' <returns>True bei Erfolg, False bei Fehler.</returns>
    Public Function ReadMeasuredFeature(wFeatureCmd As ClsFeatureCommandWrapper, PointData As PCDLRN.PointData, currentAlignmentID As String) As Boolean

        Dim bresult As Boolean = False

        Const NAME_ROUTINE = "ReadMeasuredFeature"

        Dim ConstMethodName As String = $"{ConstClassName} - {NAME_ROUTINE}"

        Try

            ' An iterative alignment ID arrives as "current:base". Only when the split gives
            ' exactly two parts is the first part kept, so "A1:A0" is read and cached under
            ' "A1". An ID without a colon, or with two or more colons, is used unchanged.
            Dim parts() As String = currentAlignmentID.Split(":"c)
            If parts.Length = 2 Then
                ' Bei iterativem Alignment: Die Basis abtrennen
                currentAlignmentID = parts(0)
            End If

            ' OPTIMIERUNG: Prüfe ob Feature/Alignment-Kombination bereits gecacht ist
            If (_measurementCache IsNot Nothing AndAlso
                _measurementCache.IsCached AndAlso
                _measurementCache.AlignmentID = currentAlignmentID) Then

                ' Cache-Hit: Messwerte bereits vorhanden - nutze Cache
                MeasuredPoint = _measurementCache.CachedPoint
                MeasuredVector = _measurementCache.CachedVector
                MeasuredDiameter = _measurementCache.CachedDiameter
                MeasuredWidth = _measurementCache.CachedWidth
                MeasuredLength = _measurementCache.CachedLength
                MeasuredSurfaceVektor = _measurementCache.CachedSurfaceVector
                IsReadMeasuredFeature = True
                ' A hit needs IsCached and an equal stripped alignment ID. PointData and the
                ' command play no part in the check, so "A1:A0" and plain "A1" share one
                ' entry. The restored point and vector already include the iterative
                ' back-transform done below. NominalSurfaceVektor is not restored and keeps
                ' whatever the last full read left. Restoring MeasuredPoint also resets Delta
                ' through its setter.
                bresult = True
                Return bresult
            End If

            ' Cache-Miss oder anderes Alignment: Lese und cache neue Werte
            If _measurementCache Is Nothing Then
                ' The cache holds one alignment at a time, and a successful read under another
                ' ID replaces it. It is created before any GetData, so after a failed first
                ' read it exists with IsCached still False. A failed read under a new ID
                ' leaves the older entry and its ID untouched.
                _measurementCache = New MeasurementCache()
            End If


            ' Richte Pointdata an der AlignmentID aus
            ' 20230224 Austausch Punktausrichtung gegen Linienausrichtung. Dadurch können SpitzensLinien und AuslÃƒÂ¤ufer innerhalb von Outlines ausgewertet werden
            ' 20240216 gegen Punktausrichtung getauscht
            If Not wFeatureCmd.GetData(PointData, PCDLRN.FDATA_TYPES.FDATA_POS, PCDLRN.FDATA_DATASET.FDATA_ACTDATA, PCDLRN.FDATA_COORDSYS.FDATA_PART, currentAlignmentID) Then Exit Function

            ' Richte Pointdata an der AlignmentID aus
            MeasuredPoint = New Point(PointData)

            ' Delta A (Vektor) auslesen
            If Not wFeatureCmd.GetData(PointData, PCDLRN.FDATA_TYPES.FDATA_VECTOR, PCDLRN.FDATA_DATASET.FDATA_ACTDATA, PCDLRN.FDATA_COORDSYS.FDATA_PART, currentAlignmentID) Then Exit Function

            ' Each Exit Function returns False. Values already assigned, such as MeasuredPoint
            ' from the position read, stay on the object, and the cache is not updated.
            MeasuredVector = New Vektor3(PointData)  ' Tans: 0 x/y/z

            ' Detail. Analyse IPE.Characteristic.1
            ' Wenn Art des Features KRE ist, Durchmesser lt. Auswertung auslesen und in wMRs.Durchmesser stellen

            Select Case Type

                Case "KRE"

                    Dim currentPointTypeValue As ClsFeatureCommandWrapper.ENUM_FDATA_TYPES
                    Dim PointDiameter As Point

                    ' Achtung!! Durchmesser liegt als Punkt X-Komponente vor
                    currentPointTypeValue = ClsFeatureCommandWrapper.ENUM_FDATA_TYPES.FDATA_DIAMETER
                    ' The diameter is returned as a point, and only its X component holds the
                    ' value.
                    If Not wFeatureCmd.GetData(PointData, currentPointTypeValue, PCDLRN.FDATA_DATASET.FDATA_ACTDATA, PCDLRN.FDATA_COORDSYS.FDATA_PART, currentAlignmentID) Then Exit Function
                    PointDiameter = New Point(PointData)

                    ' Wert lt. PCD-Sybmbol (Durchmesser)
                    MeasuredDiameter = PointDiameter.X

                Case "LLO", "RLO"

                    Dim currentPointTypeValue As ClsFeatureCommandWrapper.ENUM_FDATA_TYPES
                    Dim PointSlot As Point

                    ' Slot: Weite und LÃƒÂ¤nge sind in wMRs.FDATA_SLOTD und wMRs.FDATA_SLOTL
                    '-------------------------------------------------------------------------
                    ' Inhalt des Punktes zurÃƒÂ¼ckgeben sind Weite (x) und LÃƒÂ¤nge (y) 
                    ' Achtung! Weite und LÃƒÂ¤nge liegen ebenfalls als X Komponente vor

                    currentPointTypeValue = ClsFeatureCommandWrapper.ENUM_FDATA_TYPES.FDATA_SLOTD
                    ' Width and length come from two separate reads into the same PointData
                    ' buffer, each value in X. MeasuredWidth is taken before the second
                    ' GetData reuses the buffer.
                    If Not wFeatureCmd.GetData(PointData, currentPointTypeValue, PCDLRN.FDATA_DATASET.FDATA_ACTDATA, PCDLRN.FDATA_COORDSYS.FDATA_PART, currentAlignmentID) Then Exit Function
                    PointSlot = New Point(PointData)
                    MeasuredWidth = PointSlot.X

                    currentPointTypeValue = ClsFeatureCommandWrapper.ENUM_FDATA_TYPES.FDATA_SLOTL
                    If Not wFeatureCmd.GetData(PointData, currentPointTypeValue, PCDLRN.FDATA_DATASET.FDATA_ACTDATA, PCDLRN.FDATA_COORDSYS.FDATA_PART, currentAlignmentID) Then Exit Function
                    PointSlot = New Point(PointData)
                    MeasuredLength = PointSlot.X

                Case "BPT"

                    ' Flächenfeature: Flächenfeature auslesen
                    If Not wFeatureCmd.GetData(PointData, PCDLRN.FDATA_TYPES.FDATA_ACTVEC, PCDLRN.FDATA_DATASET.FDATA_NOMINALDATA, PCDLRN.FDATA_COORDSYS.FDATA_PART, currentAlignmentID) Then Exit Function
                    ' This replaces the normal taken from IPE.AdditionalAxis in
                    ' GetNominalFeature with the program's nominal vector, normalized. Only
                    ' "BPT" gets this, while "KPT" keeps the IPE value. The measured normal is
                    ' also normalized, so both are unit vectors.
                    NominalSurfaceVektor = (New Vektor3(PointData)).Normalize()

                    If Not wFeatureCmd.GetData(PointData, PCDLRN.FDATA_TYPES.FDATA_ACTVEC, PCDLRN.FDATA_DATASET.FDATA_ACTDATA, PCDLRN.FDATA_COORDSYS.FDATA_PART, currentAlignmentID) Then Exit Function
                    MeasuredSurfaceVektor = (New Vektor3(PointData)).Normalize()

            End Select

            ' Diese Funktion wird gebraucht
            ' (z.B. soll Langloch richtig ausgewertet werden im iterativen Alignment)

            ' ID vorhanden
            If wFeatureCmd.WParent.IsFeatureInIteratAlignment Then

                ' Orientiert sich dieses Kommando an einer anderen AlignmentID?
                Dim wIterativeAlignCommand As ClsAlignmentCommandWrapper = wFeatureCmd.
                                                                        WParent.
                                                                        WAlignment.
                                                                        WIteratAlignCommand
                Dim iterAligAttributes As ClsIterAligAttributes = wIterativeAlignCommand.IterAligAttributes

                Dim wInitIDAlignment As ClsAlignmentCommandWrapper = iterAligAttributes.ParentAlignment

                ' The back-transform runs only when the parent alignment has both an ID and an
                ' InitID. Otherwise the values stay as read in currentAlignmentID.
                If Not (String.IsNullOrEmpty(wInitIDAlignment.ID) OrElse String.IsNullOrEmpty(wInitIDAlignment.InitID)) Then

                    ' Es wird bezugnehmend auf ein anderes Alignment ausgerichtet
                    ' Dieses Kommando liefern lassen

                    Dim awNewAlig As PCDLRN.Command = wFeatureCmd.Parent.Parent.Item(wInitIDAlignment.InitID)
                    ' If no command with that InitID is found, point and vector stay
                    ' untransformed.
                    If awNewAlig IsNot Nothing Then

                        Dim wInitIDAlign As New ClsAlignmentCommandWrapper(awNewAlig)

                        ' The value is taken back through the InitID command's alignment and
                        ' then forward through the parent alignment's machine-to-part matrix.
                        ' The results replace MeasuredPoint and MeasuredVector, so Delta is
                        ' reset once more.
                        MeasuredPoint = TransformPointToAlignment(MeasuredPoint.Clone(), wInitIDAlignment, wInitIDAlign)
                        MeasuredVector = TransformVectorToAlignment(MeasuredVector.Clone(), wInitIDAlignment, wInitIDAlign)
                        If MeasuredPoint Is Nothing OrElse MeasuredVector Is Nothing Then Exit Function
                    Else

                        If Debugger.IsAttached Then Debugger.Break()

                    End If
                End If

            End If
            ' Ende

            ' Cache die gemessenen Werte für spätere Wiederverwendung
            _measurementCache.CachedPoint = MeasuredPoint
            _measurementCache.CachedVector = MeasuredVector
            _measurementCache.CachedDiameter = MeasuredDiameter
            _measurementCache.CachedWidth = MeasuredWidth
            _measurementCache.CachedLength = MeasuredLength
            _measurementCache.CachedSurfaceVector = MeasuredSurfaceVektor
            _measurementCache.AlignmentID = currentAlignmentID
            ' IsCached is set only after all values and the alignment ID are stored. The
            ' stored values are the final ones after any iterative transform, so a later hit
            ' skips both the reads and the transform. Diameter, width and length are stored
            ' for every type, including values left over from another type.
            _measurementCache.IsCached = True

            ' Merker, dass aktuelles Feature einmal ausgelesen wurde
            IsReadMeasuredFeature = True
            Trace.WriteLine($"{NAME_ROUTINE}({ID}) MeasFeat: X={MeasuredPoint.X:F3} Y={MeasuredPoint.Y:F3} Z={MeasuredPoint.Z:F3}")

            bresult = True

        Catch ex As Exception
            System.Windows.MessageBox.Show(ex.Message, ConstMethodName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error)
        End Try

        Return bresult

    End Function

    ''' <summary>
    ''' Transformiert einen Punkt durch alle in _wAlignForComputation hinzugefÃƒÂ¼gten Alignments,
    ''' inklusive dem optionalen iterativen Basis-Alignment.
    ''' </summary>
    ''' <param name="_Point">Zu transformierender Punkt</param>
    ''' <param name="_wAlignForComputation">Alignment-Wrapper mit angefÃƒÂ¼gten abhÃƒÂ¤ngigen (Feature-)Alignments</param>
    ''' <param name="_wInitIDAlign">Basis-Alignment bei iterativer Ausrichtung (Nothing bei normaler Ausrichtung)</param>
    ''' <returns>Der transformierte Punkt im Zielalignment</returns>
    Public Function TransformPointToAlignment(_Point As Point, _wAlignForComputation As ClsAlignmentCommandWrapper, _wInitIDAlign As ClsAlignmentCommandWrapper) As Point

        Const NAME_ROUTINE = "TransformPointToAlignment"

        Dim myPointData As PCDLRN.PointData = Nothing

        Try
            ' The PointData is released in Finally on success and failure alike, after New
            ' Point has read from it. On an exception the method returns Nothing.
            myPointData = _Point.ToPCDPointData()
            TransformThroughAlignments(myPointData, _wAlignForComputation, _wInitIDAlign,
                                       PCDLRN.ENUM_TRANSFORMATION_TYPES.POSITIONDATA_TRANSFORMATION)
            TransformPointToAlignment = New Point(myPointData)
        Catch ex As Exception
            System.Windows.MessageBox.Show(ex.Message, $"{ConstClassName} - {NAME_ROUTINE}", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            TransformPointToAlignment = Nothing
        Finally
            If myPointData IsNot Nothing Then
                Common.Math.PCDPointDataExtensions.ReleasePointData(myPointData)
            End If
        End Try

    End Function

    ''' <summary>
    ''' Transformiert einen Vektor durch alle in _wAlignForComputation hinzugefÃƒÂ¼gten Alignments,
    ''' inklusive dem optionalen iterativen Basis-Alignment.
    ''' </summary>
    ''' <param name="_Vector">Zu transformierender Vektor</param>
    ''' <param name="_wAlignForComputation">Alignment-Wrapper mit angefÃƒÂ¼gten abhÃƒÂ¤ngigen (Feature-)Alignments</param>
    ''' <param name="_wInitIDAlign">Basis-Alignment bei iterativer Ausrichtung (Nothing bei normaler Ausrichtung)</param>
    ''' <returns>Der transformierte Vektor im Zielalignment</returns>
    Public Function TransformVectorToAlignment(_Vector As Vektor3, _wAlignForComputation As ClsAlignmentCommandWrapper, _wInitIDAlign As ClsAlignmentCommandWrapper) As Vektor3

        Const NAME_ROUTINE = "TransformVectorToAlignment"

        Dim myPointData As PCDLRN.PointData = Nothing

        Try
            ' The PointData is released here in the same way as for points, and Nothing is
            ' returned on an exception.
            myPointData = _Vector.ToPCDPointData()
            TransformThroughAlignments(myPointData, _wAlignForComputation, _wInitIDAlign,
                                       PCDLRN.ENUM_TRANSFORMATION_TYPES.VECTORDATA_TRANSFORMATION)
            TransformVectorToAlignment = New Vektor3(myPointData)
        Catch ex As Exception
            System.Windows.MessageBox.Show(ex.Message, $"{ConstClassName} - {NAME_ROUTINE}", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            TransformVectorToAlignment = Nothing
        Finally
            If myPointData IsNot Nothing Then
                Common.Math.PCDPointDataExtensions.ReleasePointData(myPointData)
            End If
        End Try

    End Function

    ''' <summary>
    ''' Gemeinsame Hilfsfunktion zur Transformation von PCDPointData durch alle
    ''' angefÃƒÂ¼gten Alignments. Bei iterativer Ausrichtung erfolgt zunÃƒÂ¤chst eine
    ''' RÃƒÂ¼ck-Transformation durch das Basis-Alignment (_wInitIDAlign).
    ''' </summary>
    Private Sub TransformThroughAlignments(_PCDPointData As PCDLRN.PointData,
                                           _wAlignForComputation As ClsAlignmentCommandWrapper,
                                           _wInitIDAlign As ClsAlignmentCommandWrapper,
                                           _transformationType As PCDLRN.ENUM_TRANSFORMATION_TYPES)

        ' The order matters: the value is first taken back through the base alignment, then
        ' forward through the target alignment. Rigid transforms generally do not commute, so
        ' swapping the two calls gives a different result. The PointData is changed in place.
        Dim wAligCmd As ClsDmisMatrixWrapper = _wAlignForComputation.WMachineToPart

        ' RÃƒÂ¼cktransformation des im iterativen Alignment gemessenen Wertes
        _wInitIDAlign.WMachineToPart.TransformDataBack(_PCDPointData, _transformationType)

        ' Transformation des Wertes durch das aktuelle Alignment
        wAligCmd.TransformDataForward(_PCDPointData, _transformationType)

    End Sub

    ''' <summary>
    ''' Hole die Nominelle Vorgabe eines Features aus Key und Value
    ''' </summary>
    ''' <param name="FeatureDictonary"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetNominalFeature(ByVal FeatureDictonary As IDictionary(Of String, String)) As Boolean
        Const NAME_ROUTINE = "GetNominalFeature"

        Dim ConstMethodName As String = $"{ConstClassName} - {NAME_ROUTINE}"

        GetNominalFeature = False
        Try

            ' The zero vector is only a starting value. It is overwritten below, possibly with
            ' Nothing.
            _NominalVector = New Vektor3

            ' Feature: BPT, KRE, LLO, RLO
            Dim _FeatureType As String = String.Empty

            ' Feature- Type lt. IPE- Eintrag
            ' IPE.Type enthÃƒÂ¤lt den Lordabex- Feature- Type - Eintrag (Key IPE.Name)
            If FeatureDictonary.ContainsKey("IPE.Type") Then
                ' When neither key exists, the type stays String.Empty. Then only point, axis,
                ' DA and DB are read, and no size.
                _FeatureType = FeatureDictonary.Item("IPE.Type")
            ElseIf FeatureDictonary.ContainsKey("IPE.TYPE") Then
                _FeatureType = FeatureDictonary.Item("IPE.TYPE")
            End If

            ' Typ lt. Class Feature --> hole den nominelle Punkt bei allen Feature- Arten
            NominalPoint = GetPointFromString(FeatureDictonary, "IPE.Origin.X", "IPE.Origin.Y", "IPE.Origin.Z")

            ' The axis becomes Nothing when any MainAxis value is empty or missing, and
            ' ComputeRT then returns 0.0.
            NominalVector = GetPointFromString(FeatureDictonary, "IPE.MainAxis.X", "IPE.MainAxis.Y", "IPE.MainAxis.Z")?.ToNormalizedVector()

            Select Case _FeatureType

                Case "KRE"

                    ' Nomineller Durchmesser lt. IPE anstehend
                    NominalDiameter = GetDoubleFromString(FeatureDictonary, "IPE.Characteristic.1")

                Case "LLO", "RLO"

                    ' Nomineller Breite und LÃƒÂ¤ngsrichtung eines Langloches
                    NominalWidth = GetDoubleFromString(FeatureDictonary, "IPE.Characteristic.1")
                    NominalLength = GetDoubleFromString(FeatureDictonary, "IPE.Characteristic.2")
                    ' AdditionalAxis.1 to .3 are taken as X, Y and Z. BPT and KPT read the
                    ' same keys as the surface normal.
                    NominalSlotVektor = GetPointFromString(FeatureDictonary, "IPE.AdditionalAxis.1", "IPE.AdditionalAxis.2", "IPE.AdditionalAxis.3")?.ToNormalizedVector()

                Case "BPT", "KPT"

                    ' Neu: Additional.Axis.1.X... = Flaechennormale!
                    NominalSurfaceVektor = GetPointFromString(FeatureDictonary, "IPE.AdditionalAxis.1", "IPE.AdditionalAxis.2", "IPE.AdditionalAxis.3")?.ToNormalizedVector()

                    ' Alt: IPEBPT fÃƒÂ¼r Export_IPE...LLO, Export_IPE..KRE
                    ' aber: nicht mehr!!! vgl. _Help FEATUREDICT... 

            End Select


            ' Aktuelle Nominelle Vorgabe holen (Durchmesser, Weite, LÃƒÂ¤nge, Basispunkt, Richtungsvektor

            ' Initialisere Nominal- Wert (s. Eintrag in IPPLOG.csv - Datei)
            NominalDA = GetDoubleFromString(FeatureDictonary, "IPE.Characteristic.5")              ' BohrungsAbweichung  DA oder Flaeche Sollpos

            ' Initialisere Soll-pos
            NominalDB = GetDoubleFromString(FeatureDictonary, "IPE.Characteristic.6")              ' Bohrungsunrundheit
            ' Flaeche Sollpos   IPE.Characteristic.5, .6


        Catch ex As Exception
            System.Windows.MessageBox.Show(ex.Message, ConstMethodName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error)

        End Try
    End Function


    ''' <summary>
    ''' Double- Wert aus IXVIVANIppEintrag- String ziehen.
    ''' </summary>
    ''' <param name="FeatureDictonary"></param>
    ''' <param name="sDictionaryKey"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetDoubleFromString(ByVal FeatureDictonary As IDictionary(Of String, String), ByVal sDictionaryKey As String) As Double

        Const NAME_ROUTINE = "GetDoubleFromString"

        Dim ConstMethodName As String = $"{ConstClassName} - {NAME_ROUTINE}"

        Dim _nominalValue As String = Nothing
        GetDoubleFromString = Double.NaN

        Try
            ' A missing key throws KeyNotFoundException, which is caught below: a message is
            ' shown and NaN is returned. An empty or Nothing value returns NaN without a
            ' message.
            _nominalValue = FeatureDictonary.Item(sDictionaryKey)

            'Wert aus Lordabex Feature dictionary darf nicht null sein
            If Not String.IsNullOrEmpty(_nominalValue) Then

                ' Comma in Punkt umwandeln
                _nominalValue = _nominalValue.Replace(Chr(44), Chr(46))
                GetDoubleFromString = Convert.ToDouble(_nominalValue, CultureInfo.GetCultureInfo("en-US").NumberFormat)
            End If
        Catch ex As Exception
            System.Windows.MessageBox.Show(ex.Message, ConstMethodName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)

        End Try
    End Function


    ''' <summary>
    ''' Erzeugt einen Punkt aus IPE- nominell- Wert
    ''' </summary>
    ''' <param name="FeatureDictonary"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetPointFromString(ByVal FeatureDictonary As IDictionary(Of String, String),
                                       ByVal sDictionaryKeyX As String,
                                       ByVal sDictionaryKeyY As String,
                                       ByVal sDictionaryKeyZ As String) As Point

        Const NAME_ROUTINE = "GetPointFromString"

        Dim ConstMethodName As String = $"{ConstClassName} - {NAME_ROUTINE}"

        Dim _valueX As String
        Dim _valueY As String
        Dim _valueZ As String
        GetPointFromString = Nothing

        Try

            _valueX = FeatureDictonary.Item(sDictionaryKeyX)
            _valueY = FeatureDictonary.Item(sDictionaryKeyY)
            _valueZ = FeatureDictonary.Item(sDictionaryKeyZ)
            ' Comma in Punkt umwandeln
            _valueX = _valueX.Replace(Chr(44), Chr(46))
            _valueY = _valueY.Replace(Chr(44), Chr(46))
            _valueZ = _valueZ.Replace(Chr(44), Chr(46))

            'Wert aus Lordabex Feature dictionary darf nicht null sein
            ' Replace Decimal Point
            If Not String.IsNullOrEmpty(_valueX) AndAlso Not String.IsNullOrEmpty(_valueY) AndAlso Not String.IsNullOrEmpty(_valueZ) Then
                Dim X As Double = Convert.ToDouble(_valueX, CultureInfo.GetCultureInfo("en-US").NumberFormat)
                Dim Y As Double = Convert.ToDouble(_valueY, CultureInfo.GetCultureInfo("en-US").NumberFormat)
                Dim Z As Double = Convert.ToDouble(_valueZ, CultureInfo.GetCultureInfo("en-US").NumberFormat)

                Return New Point(X, Y, Z)
            End If

        Catch ex As Exception
            System.Windows.MessageBox.Show(ex.Message, ConstMethodName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
        End Try
    End Function

    ''' <summary>
    ''' For the GUI
    ''' </summary>
    ''' <returns>ID = Name of feature</returns>
    Public Overrides Function ToString() As String
        Return ID ' Siehe ReadOnly Property ID of this kLass
    End Function 'ToString

    ''' <summary>
    ''' Gibt zurück, ob das Feature vom Typ MF oder ABW ist -
    ''' diese Features müssen nur im MasterFile auf Tolerancen überprüft werden,
    ''' bei der Einzelnstück-Prüfung nicht.
    ''' </summary>
    ''' <returns></returns>
    Friend Function IsCalculatedDimensionFeature() As Boolean
        Select Case Me.Type
            ' The comparison is case-sensitive, and any other type gives False. A missing type
            ' key throws from Type.
            Case "FRM", "ABS"
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Gibt zurück, dass es sich um einen Abstand vom Ursprung aus handelt
    ''' </summary>
    ''' <returns></returns>
    Friend Function IsDistanceFeature() As Boolean
        Select Case Me.Type
            Case "ABS"
                Return True
            Case Else
                Return False
        End Select
    End Function

#End Region
    ''' <summary>
    ''' Hält Messwerte eines Features für ein bestimmtes Alignment temporär vor.
    ''' Vermeidet mehrfaches Auslesen und Transformieren derselben Werte.
    ''' </summary>
    ''' <remarks></remarks>
    Private Class MeasurementCache
        Public Property IsCached As Boolean = False
        Public Property CachedPoint As Point
        Public Property CachedVector As Vektor3
        ''' <summary>
        ''' The NaN defaults are visible only before the first store. Every store overwrites all
        ''' values.
        ''' </summary>
        Public Property CachedDiameter As Double = Double.NaN
        Public Property CachedWidth As Double = Double.NaN
        Public Property CachedLength As Double = Double.NaN
        Public Property CachedSurfaceVector As Vektor3
        Public Property AlignmentID As String
    End Class
End Class
