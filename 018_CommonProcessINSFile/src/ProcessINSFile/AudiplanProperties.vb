Imports Common.Localization.CSVConverterView.Localize 
Imports System.ComponentModel
Imports System.IO


Namespace ProcessINSFile

    ''' <summary>
    ''' Settings object shown in a property browser through the ComponentModel attributes below,
    ''' where the Loc attributes supply keys for localized category, display name and description.
    ''' It is saved either through the SOAP helper or through XmlSerializer. Serializable is what
    ''' the runtime formatters look for, and those copy fields, protected ones included.
    ''' XmlSerializer ignores that attribute and writes only public read/write properties, so a
    ''' value kept only in a field is carried by one path and not by the other.
    ''' </summary>
    <Serializable(), DefaultPropertyAttribute("Title"), Description("Application Properties")>
    Public Class AudiplanProperties


#Region "Felder"


        ''' <summary>
        ''' Neither constructor assigns this field and no property exposes it, so the XML methods at
        ''' the end of the class never write or restore it.
        ''' </summary>
        Protected _Title As String

        Protected _bAutoKreissuche As Boolean = False 'standardmässig vorschaltvariable zur abschaltung der automatischen kreissuche
        ''' <summary>
        ''' Each initializer from here down to _dDurchmesser equals the DefaultValue on its
        ''' property, and the two must change together. XmlSerializer omits a property whose value
        ''' equals its DefaultValue, and on reading it falls back to the field initializer. If
        ''' _iIterationen started at 10 while DefaultValue stayed 5, a saved 5 would be omitted and
        ''' reload as 10.
        ''' </summary>
        Protected _bAusrichtung As Boolean = False
        Protected _sNameAusrichtung As String = "PCS"
        Protected _sRPSKennung As String = "RPS"
        ''' <summary>
        ''' Pairs with DefaultValue(5) on Iterationen, so a browser Reset and an XML round trip both
        ''' come back to 5.
        ''' </summary>
        Protected _iIterationen As Integer = 5
        ''' <summary>
        ''' Pairs with DefaultValue(CDbl(0.02)) on Toleranz; a different literal here would break
        ''' the XML round trip described above.
        ''' </summary>
        Protected _dToleranz As Double = 0.02
        Protected _dZielradius As Double = 2.5
        Protected _dSuchabstand As Double = 1.0
        Protected _dDurchmesser As Double = 4.0

        'Elementtypen in der CMM-Datei
        Protected _sElementTyperkennung As String = "VALVIVIA"

        ''' <summary>
        ''' The recognition strings from here to _sKugelErkennung have no DefaultValue on their
        ''' properties, so XmlSerializer writes them every time. Changing an initializer only
        ''' affects new instances and XML files that lack the element.
        ''' </summary>
        Protected _sKreisErkennung As String = "Kreis"
        Protected _sLanglochErkennung As String = "Rundloch"
        Protected _sRechtecklochErkennung As String = "Rechteckloch"
        Protected _sBeschnitt As String = "Beschnitt"
        Protected _sNEckErkennung As String = "Vieleck"
        Protected _sKugelErkennung As String = "Kugel"
        ''' <summary>
        ''' The long constructor has no parameter for this, so instances built that way keep this
        ''' pattern until ElementName is set or a file supplies another value.
        ''' </summary>
        Protected _sElementName As String = "[A-Z][A-Z][A-Z][A-Z]###[LR][A-Z][A-A]"

        'ob R()-Messungen Einfluss haben
        Protected _bRMeasJanein As Boolean = False
        'Punkterkennung für R()-Messungen
        Protected _sRPunktErkennung As String = "R("
        ''' <summary>
        ''' The F, G, V, Corner and BA markers are all set by the long constructor from parameters
        ''' of the same names.
        ''' </summary>
        Protected _sFPunktErkennung As String = "F("
        Protected _sGPunktErkennung As String = "G("
        Protected _sVPunktErkennung As String = "Vorantastpunkt"

        Protected _sCornerPunktErkennung As String = "Cornerpunkt"

        Protected _sBAPunktErkennung As String = "BA-Punkt"

        ''' <summary>
        ''' This field and the four switches below are plain flags. The long constructor sets each
        ''' of them, and each has DefaultValue(False) on its property, matching its initializer.
        ''' </summary>
        Protected _bBTAAusrichtungJaNein As Boolean = False

        Protected _bERuleJaNein As Boolean = False
        Protected _bPositionJanein As Boolean = False
        Protected _bTasterEinfügen As Boolean = False
        Protected _bZweiarmProgrammJaNein As Boolean = False
        ''' <summary>
        ''' Filled from the constructor parameter b10StelligeNamenJaNein and exposed as
        ''' NamenNur10StellenJaNein. Field, parameter and property are one setting, even though the
        ''' digits in their names differ.
        ''' </summary>
        Protected _b9StelligeNamenJaNein As Boolean = False

        'Indikator, aus dem erkennbar ist, der untergeordnete Punkt entspricht der Hauptvektor copy oder pick
        Protected _sKantenPunktVektorIsEdgeVector As String = ""

        ''' <summary>
        ''' Not among the long constructor's parameters, so it stays False unless set through
        ''' LochungenNurEinmalMessen or restored by deserialization.
        ''' </summary>
        Protected _bLochungenNurEinmalMessen As Boolean = False

#End Region


        ''' <summary>
        ''' XmlSerializer needs this public parameterless constructor to create the instance before
        ''' it assigns properties. Every field keeps its initializer, and that is the value any
        ''' element missing from an XML file falls back to.
        ''' </summary>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' Copies each argument into its field by position. Many neighbouring parameters share a
        ''' type, seven Strings in one run and several Booleans, so swapped arguments compile
        ''' without error. Callers must follow this order, which differs from the field order:
        ''' RPSKennung comes before NameAusrichtung, and BAPunktErkennung before VPunktErkennung.
        ''' _Title, _sElementName, _bLochungenNurEinmalMessen and the mirror-feature flag are not
        ''' parameters and keep their initializers.
        ''' </summary>
        Public Sub New(AutoKreissuche As Boolean, Suchabstand As Double, Durchmesser As Double, Ausrichtung As Boolean, RPSKennung As String, NameAusrichtung As String, Iterationen As Integer, Toleranz As Double, Zielradius As Double,
                            ElementtypErkennung As String, KreisErkennung As String, LanglochErkennung As String, RechtecklochErkennung As String, BeschnittErkennung As String, NEckErkennung As String, KugelErkennung As String,
                            RMeasJaNein As Boolean, RPunktErkennung As String, FPunktErkennung As String, GPunktErkennung As String, BAPunktErkennung As String, VPunktErkennung As String, CornerPunktErkennung As String, BTAAusrichtungJaNein As Boolean, ERuleJaNein As Boolean, PositionJaNein As Boolean, TasterEinfügenJaNein As Boolean, ZweiarmProgrammJaNein As Boolean, b10StelligeNamenJaNein As Boolean, sMerkmalName As String, sKantenPunktVektorIsEdgeVector As String)

            _bAutoKreissuche = AutoKreissuche
            _dSuchabstand = Suchabstand
            _dDurchmesser = Durchmesser

            _bAusrichtung = Ausrichtung
            _sRPSKennung = RPSKennung
            _sNameAusrichtung = NameAusrichtung
            _iIterationen = Iterationen
            _dToleranz = Toleranz
            _dZielradius = Zielradius

            _sElementTyperkennung = ElementtypErkennung
            _sKreisErkennung = KreisErkennung
            _sLanglochErkennung = LanglochErkennung
            _sRechtecklochErkennung = RechtecklochErkennung
            _sBeschnitt = BeschnittErkennung
            _sNEckErkennung = NEckErkennung
            _sKugelErkennung = KugelErkennung

            _bRMeasJanein = RMeasJaNein
            _sRPunktErkennung = RPunktErkennung
            _sFPunktErkennung = FPunktErkennung
            _sGPunktErkennung = GPunktErkennung
            _sBAPunktErkennung = BAPunktErkennung
            _sVPunktErkennung = VPunktErkennung
            _sCornerPunktErkennung = CornerPunktErkennung

            _bBTAAusrichtungJaNein = BTAAusrichtungJaNein

            _bERuleJaNein = ERuleJaNein
            _bPositionJanein = PositionJaNein
            _bTasterEinfügen = TasterEinfügenJaNein
            _bZweiarmProgrammJaNein = ZweiarmProgrammJaNein
            ' The parameter named with 10 goes into the field named with 9; both belong to the
            ' NamenNur10StellenJaNein setting.
            _b9StelligeNamenJaNein = b10StelligeNamenJaNein
            ' Writes the private backing field declared further down, beside its property, before
            ' the Merkmal category.
            _Merkmalname = sMerkmalName
            _sKantenPunktVektorIsEdgeVector = sKantenPunktVektorIsEdgeVector

        End Sub


#Region "Eigenschaften"

        'Kreissuche
        <LocCategory("Category_AutoKreissuche")> _
        <LocDisplayname("Displayname_AutoKreissucheJaNein")> _
         <Browsable(True), [ReadOnly](False), Bindable(False), _
        DefaultValue(False), DesignOnly(False)> _
        <LocDescription("Description_AutoKreissucheJaNein")> _
        Public Overridable Property AutoKreissuche() As Boolean
            Get
                Return _bAutoKreissuche
            End Get
            Set(ByVal Value As Boolean)
                _bAutoKreissuche = Value
            End Set
        End Property

        ''' <summary>
        ''' CDbl makes the attribute hold a Double, the property's own type. The browser and
        ''' XmlSerializer compare that default with the current value through Equals, and a boxed
        ''' Integer 1 never equals a Double 1.0. With an Integer default, the value would always
        ''' count as changed and always be written.
        ''' </summary>
        <LocCategory("Category_AutoKreissuche")> _
         <LocDisplayname("Displayname_Suchabstand")> _
        <Browsable(True), [ReadOnly](False), Bindable(False), _
       DefaultValue(CDbl(1.0)), DesignOnly(False)> _
       <LocDescription("Description_Suchabstand")> _
        Public Overridable Property Suchabstand() As Double
            Get
                Return _dSuchabstand
            End Get
            Set(ByVal Value As Double)
                ' The value is stored unchecked; zero, negative or NaN are accepted here like any
                ' other Double.
                _dSuchabstand = Value
            End Set
        End Property

        ''' <summary>
        ''' DefaultValue(CDbl(4.0)) must stay equal to the _dDurchmesser initializer so that Reset
        ''' and XML reload give the same diameter.
        ''' </summary>
        <LocCategory("Category_AutoKreissuche")> _
         <LocDisplayname("Displayname_Durchmesser")> _
        <Browsable(True), [ReadOnly](False), Bindable(False), _
       DefaultValue(CDbl(4.0)), DesignOnly(False)> _
       <LocDescription("Description_Durchmesser")> _
        Public Overridable Property Durchmesser() As Double
            Get
                Return _dDurchmesser
            End Get
            Set(ByVal Value As Double)
                _dDurchmesser = Value
            End Set
        End Property


        'Parameter, die für die Ausrichtung benötigt werden...
        <LocCategory("Category_Ausrichtung")> _
         <LocDisplayname("Displayname_AusrichtungJaNein")> _
         <Browsable(True), [ReadOnly](False), Bindable(False), _
        DefaultValue(False), DesignOnly(False)> _
        <LocDescription("Description_Ausrichtung")> _
        Public Overridable Property AusrichtungJaNein() As Boolean
            Get
                Return _bAusrichtung
            End Get
            Set(ByVal Value As Boolean)
                _bAusrichtung = Value
            End Set
        End Property

        'dies hier umgekehrt lesen: Wert True --> es werden nach einer MeasLn von 2 Punkten, die innerhalb einer Bohrung sich befinden,
        '                                         pro Bohrung alle weiteren Messungen entfernt --> also Line-Entry.
        '                            Wert False --> ist Standardverhalten, in allen Bohrungen werden nach 2 MeasLn-Messungen alle weiteren Messungen beibehalten.
        <LocCategory("Category_Ausrichtung")> _
         <LocDisplayname("Displayname_LochungenNurEinmalMessen")> _
    <Browsable(True), [ReadOnly](False), Bindable(False), _
   DefaultValue(False), DesignOnly(False)> _
   <LocDescription("Description_LochungenNurEinmalMessen")> _
        Public Overridable Property LochungenNurEinmalMessen() As Boolean
            Get
                Return _bLochungenNurEinmalMessen
            End Get
            Set(ByVal Value As Boolean)
                _bLochungenNurEinmalMessen = Value
            End Set
        End Property


        ''' <summary>
        ''' A String default is compared by value, so XML leaves this element out while the property
        ''' still reads RPS, and reloads it from the field initializer.
        ''' </summary>
        <LocCategory("Category_Ausrichtung")> _
         <LocDisplayname("Displayname_RPSKennung")> _
        <Browsable(True), [ReadOnly](False), Bindable(False), _
       DefaultValue("RPS"), DesignOnly(False)> _
       <LocDescription("Description_RPSKennung")> _
        Public Overridable Property RPSKennung() As String
            Get
                Return _sRPSKennung
            End Get
            Set(ByVal Value As String)
                _sRPSKennung = Value
            End Set
        End Property

        <LocCategory("Category_Ausrichtung")> _
         <LocDisplayname("Displayname_NameAusrichtung")> _
        <Browsable(True), [ReadOnly](False), Bindable(False), _
       DefaultValue("PCS"), DesignOnly(False)> _
       <LocDescription("Description_NameAusrichtung")> _
        Public Overridable Property NameAusrichtung() As String
            Get
                Return _sNameAusrichtung
            End Get
            Set(ByVal Value As String)
                _sNameAusrichtung = Value
            End Set
        End Property

        ''' <summary>
        ''' Integer default matching the Integer property. The setter accepts zero and negative
        ''' counts without complaint.
        ''' </summary>
        <LocCategory("Category_Ausrichtung")> _
         <LocDisplayname("Displayname_AnzahlDerIterationen")> _
        <Browsable(True), [ReadOnly](False), Bindable(False), _
       DefaultValue(5), DesignOnly(False)> _
       <LocDescription("Description_AnzahlDerIterationen")> _
        Public Overridable Property Iterationen() As Integer
            Get
                Return _iIterationen
            End Get
            Set(ByVal Value As Integer)
                _iIterationen = Value
            End Set
        End Property

        ''' <summary>
        ''' Pairs with _dToleranz. As with the other Double settings, any value is stored as given.
        ''' </summary>
        <LocCategory("Category_Ausrichtung")> _
         <LocDisplayname("Displayname_Toleranz")> _
        <Browsable(True), [ReadOnly](False), Bindable(False), _
       DefaultValue(CDbl(0.02)), DesignOnly(False)> _
       <LocDescription("Description_Toleranz")> _
        Public Overridable Property Toleranz() As Double
            Get
                Return _dToleranz
            End Get
            Set(ByVal Value As Double)
                _dToleranz = Value
            End Set

        End Property

        ''' <summary>
        ''' DefaultValue(CDbl(2.5)) mirrors _dZielradius. Changing one without the other breaks the
        ''' XML round trip for this radius.
        ''' </summary>
        <LocCategory("Category_Ausrichtung")> _
         <LocDisplayname("Displayname_Zielradius")> _
        <Browsable(True), [ReadOnly](False), Bindable(False), _
       DefaultValue(CDbl(2.5)), DesignOnly(False)> _
       <LocDescription("Description_Zielradius")> _
        Public Overridable Property Zielradius() As Double
            Get
                Return _dZielradius
            End Get
            Set(ByVal Value As Double)
                _dZielradius = Value
            End Set
        End Property

        ''' <summary>
        ''' The browser edits this value through ArtDerElementErkennung_Converter instead of as a
        ''' plain string. Unlike the Boolean and numeric settings, this property is not Overridable
        ''' and has no DefaultValue, so XML always writes it.
        ''' </summary>
        <TypeConverter(GetType(ArtDerElementErkennung_Converter))> _
         <LocCategory("CategoryAttribute_ElementtypErkennung")> _
         <LocDisplayname("Displayname_ElementtypErkennung")> _
         <LocDescription("Description_ElementtypErkennung")> _
         Public Property ElementtypErkennung() As String
            Get
                Return _sElementTyperkennung
            End Get
            Set(ByVal Value As String)
                _sElementTyperkennung = Value
            End Set
        End Property


        ''' <summary>
        ''' These recognition-string properties are not Overridable. A subclass can still reach the
        ''' protected fields but cannot replace these accessors.
        ''' </summary>
        <LocCategory("CategoryAttribute_ElementtypErkennung")> _
        <LocDisplayname("Displayname_ElementtypErkennung_Kreis")> _
        <Browsable(True), [ReadOnly](False), Bindable(False), DesignOnly(False)> _
        <LocDescription("Description_ElementtypErkennung_Kreis")> _
        Public Property KreisErkennung() As String
            Get
                Return _sKreisErkennung
            End Get
            Set(ByVal Value As String)
                _sKreisErkennung = Value
            End Set
        End Property

        <LocCategory("CategoryAttribute_ElementtypErkennung")> _
        <LocDisplayname("Displayname_ElementtypErkennung_Langloch")> _
        <Browsable(True), [ReadOnly](False), Bindable(False), DesignOnly(False)> _
        <LocDescription("Description_ElementtypErkennung_Langloch")> _
        Public Property LanglochErkennung() As String
            Get
                Return _sLanglochErkennung
            End Get
            Set(ByVal Value As String)
                _sLanglochErkennung = Value
            End Set
        End Property

        <LocCategory("CategoryAttribute_ElementtypErkennung")> _
       <LocDisplayname("Displayname_ElementtypErkennung_Rechteckloch")> _
       <Browsable(True), [ReadOnly](False), Bindable(False), DesignOnly(False)> _
       <LocDescription("Description_ElementtypErkennung_Rechteckloch")> _
        Public Property RechtecklochErkennung() As String
            Get
                Return _sRechtecklochErkennung
            End Get
            Set(ByVal Value As String)
                _sRechtecklochErkennung = Value
            End Set
        End Property


        <LocCategory("CategoryAttribute_ElementtypErkennung")> _
        <LocDisplayname("Displayname_ElementtypErkennung_NEck")> _
        <Browsable(True), [ReadOnly](False), Bindable(False), DesignOnly(False)> _
        <LocDescription("Description_ElementtypErkennung_NEck")> _
        Public Property NEckErkennung() As String
            Get
                Return _sNEckErkennung
            End Get
            Set(ByVal Value As String)
                _sNEckErkennung = Value
            End Set
        End Property

        <LocCategory("CategoryAttribute_ElementtypErkennung")> _
        <LocDisplayname("Displayname_ElementtypErkennung_Kugel")> _
        <Browsable(True), [ReadOnly](False), Bindable(False), DesignOnly(False)> _
        <LocDescription("Description_ElementtypErkennung_Kugel")> _
        Public Property KugelErkennung() As String
            Get
                Return _sKugelErkennung
            End Get
            Set(ByVal Value As String)
                _sKugelErkennung = Value
            End Set
        End Property

        <LocCategory("CategoryAttribute_ElementtypErkennung")> _
       <LocDisplayname("Displayname_ElementtypErkennung_Beschnitt")> _
       <Browsable(True), [ReadOnly](False), Bindable(False), DesignOnly(False)> _
       <LocDescription("Description_ElementtypErkennung_Beschnitt")> _
        Public Property BeschnittErkennung() As String
            Get
                Return _sBeschnitt
            End Get
            Set(ByVal Value As String)
                _sBeschnitt = Value
            End Set
        End Property

        ''' <summary>
        ''' No DefaultValue is given, so the pattern from _sElementName is written to every XML file
        ''' even when unchanged.
        ''' </summary>
        <LocCategory("CategoryAttribute_ElementtypErkennung")> _
        <LocDisplayname("Displayname_ElementtypErkennung_ElementName")> _
        <Browsable(True), [ReadOnly](False), Bindable(False), DesignOnly(False)> _
        <LocDescription("Description_ElementtypErkennung_ElementName")> _
        Public Property ElementName() As String
            Get
                Return _sElementName
            End Get
            Set(ByVal Value As String)
                _sElementName = Value
            End Set
        End Property

        'oder namen vom Schweisspunkt wie (302, 340, 341, 842_1 ......)
        Private _Merkmalname As String = ""
        ''' <summary>
        ''' The backing field is Private, unlike the others, so a subclass can only reach it through
        ''' this property. It carries no Browsable or DefaultValue attribute, so the browser shows
        ''' it and XML always writes it.
        ''' </summary>
        <LocCategory("Category_Merkmal")> _
        <LocDisplayname("Displayname_MerkmalID")> _
        <LocDescription("Description_MerkmalID")> _
        Public Property Merkmalname() As String
            Get
                Return _Merkmalname
            End Get
            Set(ByVal Value As String)
                _Merkmalname = Value
            End Set
        End Property


        ''' <summary>
        ''' The Overridable Boolean switches in this and the following categories all default to
        ''' False in both the field and the attribute.
        ''' </summary>
        <LocCategory("Category_Merkmal")> _
         <LocDisplayname("Displayname_ERuleJaNein")> _
        <Browsable(True), [ReadOnly](False), Bindable(False), _
       DefaultValue(False), DesignOnly(False)> _
       <LocDescription("Description_ERuleJaNein")> _
        Public Overridable Property ERuleJaNein() As Boolean
            Get
                Return _bERuleJaNein
            End Get
            Set(ByVal Value As Boolean)
                _bERuleJaNein = Value
            End Set
        End Property

        <LocCategory("Category_Merkmal")> _
         <LocDisplayname("Displayname_PositionJaNein")> _
        <Browsable(True), [ReadOnly](False), Bindable(False), _
       DefaultValue(False), DesignOnly(False)> _
        <LocDescription("Description_PositionJaNein")> _
        Public Overridable Property PositionJaNein() As Boolean
            Get
                Return _bPositionJanein
            End Get
            Set(ByVal Value As Boolean)
                _bPositionJanein = Value
            End Set
        End Property

        'R(...) als Ausrichtung benutzen...
        <LocCategory("Category_RMeas")> _
         <LocDisplayname("Displayname_RMeasJaNein")> _
        <Browsable(True), [ReadOnly](False), Bindable(False), _
       DefaultValue(False), DesignOnly(False)> _
        <LocDescription("Description_RMeasJaNein")> _
        Public Property RMeasJaNein() As Boolean
            Get
                ' Unlike the other Boolean switches, this one is not Overridable.
                Return _bRMeasJanein
            End Get
            Set(ByVal Value As Boolean)
                _bRMeasJanein = Value
            End Set
        End Property

        'Punkterkennung von R-Messungen
        <LocCategory("Category_RMeas")> _
          <LocDisplayname("Displayname_ElementtypErkennung_FPunkt")> _
          <Browsable(True), [ReadOnly](False), Bindable(False), DesignOnly(False)> _
          <LocDescription("Description_ElementtypErkennung_FPunkt")> _
          Public Property FPunktErkennung() As String
            Get
                ' The R marker _sRPunktErkennung has no property, so XmlSerializer neither writes
                ' nor restores it; it changes only through the long constructor. The F, G, V,
                ' Corner and BA markers here each have one.
                Return _sFPunktErkennung
            End Get
            Set(ByVal Value As String)
                _sFPunktErkennung = Value
            End Set
        End Property

        <LocCategory("Category_RMeas")> _
          <LocDisplayname("Displayname_ElementtypErkennung_GPunkt")> _
          <Browsable(True), [ReadOnly](False), Bindable(False), DesignOnly(False)> _
          <LocDescription("Description_ElementtypErkennung_GPunkt")> _
          Public Property GPunktErkennung() As String
            Get
                Return _sGPunktErkennung
            End Get
            Set(ByVal Value As String)
                _sGPunktErkennung = Value
            End Set
        End Property


        <LocCategory("Category_RMeas")> _
        <LocDisplayname("Displayname_ElementtypErkennung_VPunkt")> _
        <Browsable(True), [ReadOnly](False), Bindable(False), DesignOnly(False)> _
        <LocDescription("Description_ElementtypErkennung_VPunkt")> _
        Public Property VPunktErkennung() As String
            Get
                Return _sVPunktErkennung
            End Get
            Set(ByVal Value As String)
                _sVPunktErkennung = Value
            End Set
        End Property

        <LocCategory("Category_RMeas")> _
          <LocDisplayname("Displayname_ElementtypErkennung_CornerPunkt")> _
          <Browsable(True), [ReadOnly](False), Bindable(False), DesignOnly(False)> _
          <LocDescription("Description_ElementtypErkennung_CornerPunkt")> _
          Public Property CornerPunktErkennung() As String
            Get
                Return _sCornerPunktErkennung
            End Get
            Set(ByVal Value As String)
                _sCornerPunktErkennung = Value
            End Set
        End Property


        ''' <summary>
        ''' The resource keys for this entry contain a hyphen; they must match the localization
        ''' entries exactly, since the Loc attributes look them up by string.
        ''' </summary>
        <LocCategory("Category_RMeas")> _
        <LocDisplayname("Displayname_ElementtypErkennung_BA-Punkt")> _
        <Browsable(True), [ReadOnly](False), Bindable(False), DesignOnly(False)> _
        <LocDescription("Description_ElementtypErkennung_BA-Punkt")> _
        Public Property BAPunktErkennung() As String
            Get
                Return _sBAPunktErkennung
            End Get
            Set(ByVal Value As String)
                _sBAPunktErkennung = Value
            End Set
        End Property
#Region "MirrorMELBERENFeatures"

        ''' <summary>
        ''' Has no initializer and is not a constructor parameter, so it starts as False, which
        ''' matches the DefaultValue(False) on its property.
        ''' </summary>
        Protected _IsMirrorMELBERENFeaturesEnabled As Boolean

        <LocCategory("Category_MirrorMELBERENFeatures")>
        <LocDisplayname("Displayname_IsMirrorMELBERENFeaturesEnabled")>
        <Browsable(True), [ReadOnly](False), Bindable(False), DefaultValue(False), DesignOnly(False)>
        <LocDescription("Description_IsMirrorMELBERENFeaturesEnabled")>
        Public Overridable Property IsMirrorMELBERENFeaturesEnabled As Boolean
            Get
                Return _IsMirrorMELBERENFeaturesEnabled
            End Get
            Set(ByVal Value As Boolean)
                _IsMirrorMELBERENFeaturesEnabled = Value
            End Set
        End Property
#End Region

        <LocCategory("Category_Sonstige")> _
         <LocDisplayname("Displayname_BTAAusrichtungJaNein")> _
        <Browsable(True), [ReadOnly](False), Bindable(False), _
       DefaultValue(False), DesignOnly(False)> _
       <LocDescription("Description_BTAAusrichtungJaNein")> _
        Public Overridable Property BTAAusrichtungJaNein() As Boolean
            Get
                Return _bBTAAusrichtungJaNein
            End Get
            Set(ByVal Value As Boolean)
                _bBTAAusrichtungJaNein = Value
            End Set
        End Property

        <LocCategory("Category_Sonstige")> _
         <LocDisplayname("Displayname_TasterEinfügenJaNein")> _
        <Browsable(True), [ReadOnly](False), Bindable(False), _
       DefaultValue(False), DesignOnly(False)> _
        <LocDescription("Description_TasterEinfügenJaNein")> _
        Public Overridable Property TasterEinfügenJaNein() As Boolean
            Get
                Return _bTasterEinfügen
            End Get
            Set(ByVal Value As Boolean)
                _bTasterEinfügen = Value
            End Set
        End Property


        <LocCategory("Category_Sonstige")> _
         <LocDisplayname("Displayname_ZweiarmProgrammJaNein")> _
        <Browsable(True), [ReadOnly](False), Bindable(False), _
       DefaultValue(False), DesignOnly(False)> _
        <LocDescription("Description_ZweiarmProgrammJaNein")> _
        Public Overridable Property ZweiarmProgrammJaNein() As Boolean
            Get
                Return _bZweiarmProgrammJaNein
            End Get
            Set(ByVal Value As Boolean)
                _bZweiarmProgrammJaNein = Value
            End Set
        End Property

        ''' <summary>
        ''' The display and description keys say 10, while the backing field's name says 9; this
        ''' property reads and writes _b9StelligeNamenJaNein.
        ''' </summary>
        <LocCategory("Category_Sonstige")> _
        <LocDisplayname("Displayname_10StelligeNamenJaNein")> _
       <Browsable(True), [ReadOnly](False), Bindable(False), _
      DefaultValue(False), DesignOnly(False)> _
      <LocDescription("Description_10StelligeNamenJaNein")> _
        Public Overridable Property NamenNur10StellenJaNein() As Boolean
            Get
                Return _b9StelligeNamenJaNein
            End Get
            Set(ByVal Value As Boolean)
                _b9StelligeNamenJaNein = Value
            End Set
        End Property

        ''' <summary>
        ''' No DefaultValue is declared, so XML writes this string on every save regardless of its
        ''' value.
        ''' </summary>
        <LocCategory("Category_Sonstige")> _
        <LocDisplayname("Displayname_KantenPunktVektorIsEdgeVector")> _
        <LocDescription("Description_KantenPunktVektorIsEdgeVector")> _
        Public Overridable Property KantenPunktVektorIsEdgeVector() As String
            Get
                Return _sKantenPunktVektorIsEdgeVector
            End Get
            Set(ByVal Value As String)
                _sKantenPunktVektorIsEdgeVector = Value
            End Set
        End Property


#End Region


        ''' <summary>
        ''' Wraps the path in a FileInfo and hands it, with the object, to ADSoapSerializer. The
        ''' argument order here is (object, path), the reverse of XMLSerializeToFile's (path,
        ''' object).
        ''' </summary>
        Public Shared Sub SerializeSoapToFile(adr As AudiplanProperties, Filename As String)
            ADSoapSerializer.SerializeToFile(New FileInfo(Filename), adr)
        End Sub


        ''' <summary>
        ''' Passes the type as the generic argument so the helper returns it typed, without a cast
        ''' here.
        ''' </summary>
        Public Shared Function DeserializeSoapFromFile(Filename As String) As AudiplanProperties
            Return ADSoapSerializer.DeserializeFromFile(Of AudiplanProperties)(New FileInfo(Filename))
        End Function

        ''' <summary>
        ''' Builds an XmlSerializer for this type on each call; the framework caches the code it
        ''' generates for this constructor overload, so repeated calls stay cheap. Elements absent
        ''' from the file keep the values from the parameterless constructor. A missing file or
        ''' malformed XML raises an exception that reaches the caller unchanged.
        ''' </summary>
        Public Shared Function XMLDeserializeFromFile(Dateiname As String) As AudiplanProperties

            Dim locSerclass As New System.Xml.Serialization.XmlSerializer(GetType(AudiplanProperties))
            ' Returning inside Using still disposes the reader, both after Deserialize returns and
            ' when it throws.
            Using locStreamReader As StreamReader = New StreamReader(Dateiname)

                ' The cast holds because the serializer was created for exactly this type.
                Return DirectCast(locSerclass.Deserialize(locStreamReader), AudiplanProperties)
            End Using

        End Function


        ''' <summary>
        ''' StreamWriter(path) creates the file or overwrites an existing one and writes UTF-8. Only
        ''' public read/write properties are written, and those equal to their DefaultValue are left
        ''' out, so _Title and _sRPunktErkennung never reach this file.
        ''' </summary>
        Public Shared Sub XMLSerializeToFile(Dateiname As String, locVALVIVIAPlanProperties As AudiplanProperties)

            Dim locSerclass As New System.Xml.Serialization.XmlSerializer(GetType(AudiplanProperties))
            Using locStreamWriter As StreamWriter = New StreamWriter(Dateiname)

            ' The file was already opened for overwrite, so if Serialize throws, the old content
            ' is gone and the file may hold only part of the new XML. The Using block still
            ' releases the handle.
            locSerclass.Serialize(locStreamWriter, locVALVIVIAPlanProperties)
            ' Flush and Close are called explicitly. The dispose at End Using then finds the
            ' writer already closed and does nothing more.
            locStreamWriter.Flush()
            locStreamWriter.Close()
            End Using


        End Sub

    End Class


End Namespace
