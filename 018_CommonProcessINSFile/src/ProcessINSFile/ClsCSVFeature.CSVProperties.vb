Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports Common
Imports Common.BasisKlassen
Imports Common.CommonEnumerations
Imports Common.Math.SOLLETIX
Imports Common.PCDWrapper
Imports Common.PCDWrapper.SharedClasses
Imports Common.ProcessINSFile.VWLasermessung
Imports Common.ProcessINSFile.VWLochmessung
Imports Common.Singletons
Imports IppDMSServiceLibraryNS.IppDMSwh
Namespace ProcessINSFile
Partial Public Class ClsCSVFeature
    Implements ICloneable, INotifyPropertyChanged, ICSVFeature

    Public ReadOnly Property IppDmsPlan() As IPlan
        Get
            ' Requires Parent. A feature outside a ClsCSVFeatures collection cannot reach the
            ' plan.
            Return Parent.IppDmsPlan
        End Get
    End Property

    Public Property AlignmentMatrix() As ClsAlignmentMatrix

    Public Property Hitpattern() As ClsHitPattern
        Set(value As ClsHitPattern)
            _Hitpattern = value
            ' This setter raises the change notification. The auto-implemented properties in this
            ' file do not.
            OnPropertyChanged("Hitpattern")
        End Set
        Get
            Return _Hitpattern
        End Get
    End Property

    Public ReadOnly Property FeatureMoves() As ClsFeatureMoves
        Get
            ' Hitpattern, its VWLochMessung and that object's MP must all be set before this is
            ' read.
            Return Hitpattern.VWLochMessung.MP.Moves
        End Get
    End Property

    Public Property GemesseneElementeDictionary() As Dictionary(Of String, ClsUID)

    ''' <summary>
    ''' Flag zur Kennzeichnung, ob es sich um ein Feature der linken Seite handelt oder der rechten Seite.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>

    Public ReadOnly Property IsLeftSideFeature As Boolean
        Get
            ' DY of exactly zero counts as left. IsRightSideFeature is the strict complement, so
            ' every feature is on exactly one side.
            If Me.DY <= 0 Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property
    ''' <summary>
    ''' Flag zur Kennzeichnung, ob es sich um ein Feature der linken Seite handelt oder der rechten Seite.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>

    Public ReadOnly Property IsRightSideFeature As Boolean
        Get
            If Me.DY > 0 Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property
    ''' <summary>
    ''' CSV Feature Operation VWLasermessung, MEASURE
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>

    Public Property Operation() As ENUM_OPERATION
    ''' <summary>
    ''' Each CSV Loop has a variable, which indicates if the WKS is measured/ checked/ set.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property IsNebenRPSInWKSAlignmentLoop() As Boolean


    Public Property IsEinstellpunkt() As Boolean Implements ICSVFeature.IsEinstellpunkt

    Public ReadOnly Property Point() As Point
        Get
            Return New Point(DX, DY, DZ)
        End Get
    End Property

    Public ReadOnly Property LineInLochSollRichtung() As Math.SOLLETIX.Line
        Get
            ' The line runs through Point along the normalized Vector, which is neither
            ' flip-dependent nor based on UnflippedVector.
            Return New Math.SOLLETIX.Line(Point, Vector)
        End Get
    End Property


    Public ReadOnly Property Vector() As Vektor3
        Get
            Return New Vektor3(DI, DJ, DK).Normalize
        End Get
    End Property
    Public Property MathAttibutesMTA() As ClsMathAttributes

    Public ReadOnly Property GetVectorFlipDependent() As Vektor3
        Get
            ' Starts from UnflippedVector, not from Vector, so DI, DJ and DK do not enter the
            ' flipped result.
            Dim l_Vector = UnflippedVector
            If IsMarkedForFlipVector Then
                l_Vector = -l_Vector
            End If
            Return l_Vector
        End Get
    End Property

    ''' <summary>
    ''' Berechnet den Vektor der das objekt wiederspiegelt
    ''' Dieser beinhaltet die Vorzeichenkorrektur nach Vereinbarung
    ''' Er wird nach dem Umklappen nicht mehr benötigt. Das entfernen ist aber zu Risikobehaftet für Änderungen. für die Parallelen zu Linie ist der nicht nötig wir haben DI1-3 Index 1=PlaneVector index 2 = Achse. Index 3 = FeatureVector
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property GetPlaneVectorFlipDependent() As Vektor3
        Get
            ' Built from PlaneVector, so the negation applies to the projected vector and not to
            ' the raw DI2, DJ2, DK2 values.
            Dim l_Vector = PlaneVector
            If IsMarkedForFlipVector Then
                l_Vector = -l_Vector
            End If
            Return l_Vector
        End Get
    End Property

    Public ReadOnly Property GetFeatureVectorFlipDependent() As Vektor3
        Get
            ' MathAttibutesMTA must be assigned before this or the flipped centre is read.
            Dim l_Vector = Me.MathAttibutesMTA.FeatureVektorCAD
            If IsMarkedForFlipVector Then
                l_Vector = -l_Vector
            End If
            Return l_Vector
        End Get
    End Property

    Public ReadOnly Property GetFeatureCenterFlipDependent() As Point
        Get
            '//Ebene_hinten = [Lochmitte_mit_Durchmesser]-[Winkel_aus_CSV]*[Blechstaerke]

            '//Lot auf Grunddaten_Sensoren bilden und bis Ebene_hinten schneiden
            Dim l_Point As Point = Me.MathAttibutesMTA.FeatureCenterCAD
            ' When the feature is marked for flipping, the centre moves to the far face of the
            ' sheet. A plane through the CAD centre shifted back by DThick along PlaneVector is
            ' intersected with the line through the centre along the CAD feature vector. For
            ' example, with centre (0,0,0), PlaneVector (0,0,1), DThick 2 and feature vector
            ' (0,0.6,0.8), the plane is z = -2, the line parameter is -2.5 and the result is
            ' (0,-1.5,-2). If Thick is empty, DThick is NaN and so is the plane origin.
            If IsMarkedForFlipVector Then
                Dim l_Line = New Math.SOLLETIX.Line(Me.MathAttibutesMTA.FeatureCenterCAD, Me.MathAttibutesMTA.FeatureVektorCAD)
                Dim l_Plane = New Math.SOLLETIX.Plane(Me.MathAttibutesMTA.FeatureCenterCAD - Me.PlaneVector * DThick, Me.PlaneVector, "")
                l_Point = Structures.Point3.IntersectLinePlane(l_Line, l_Plane)
            End If
            Return l_Point
        End Get
    End Property

    ''' <summary>
    ''' Returns the unflipped vector, not Vector built from DI, DJ and DK. The two can differ once a
    ''' feature has been flipped.
    ''' </summary>
    Public ReadOnly Property FeatureVector() As Vektor3
        Get
            Return UnflippedVector
        End Get
    End Property
    ''' <summary>
    ''' windows-> Plane vector<- .
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property PlaneVector() As Vektor3
        Get
            Dim l_Vector As New Vektor3(DI2, DJ2, DK2)
            l_Vector = l_Vector.Normalize
            ' The result is computed from Vector and the normalized (DI2, DJ2, DK2). Changing DI,
            ' DJ or DK changes PlaneVector as well, and with it the flipped plane vector and the
            ' flipped centre.
            l_Vector = Me.Vector.ProjectedToVector(l_Vector)
            Return l_Vector
        End Get
    End Property

    Public ReadOnly Property OrientVector() As Vektor3
        Get
            Return New Vektor3(DI1, DJ1, DK1).Normalize
        End Get
    End Property

    Public ReadOnly Property UnflippedVector() As Vektor3
        Get
            Return New Vektor3(DIUnflipped, DJUnflipped, DKUnflipped).Normalize
        End Get
    End Property

    Property AvailableESFOptical() As AvailableESF


    Public Property Parent() As ClsCSVFeatures

    Public Property CSVSettings() As oCSVSettings
        Get
            ' The parent's settings take precedence. The locally stored value is only returned
            ' when there is no parent or the parent has no settings, so assigning this property
            ' has no visible effect while the parent has settings.
            If Parent IsNot Nothing AndAlso Parent.CSVSettings IsNot Nothing Then
                Return Parent.CSVSettings
            Else
                Return _CSVSettings
            End If
        End Get
        Set(ByVal value As oCSVSettings)
            If value Is Nothing Then
                Stop

            End If

            _CSVSettings = value

        End Set
    End Property
    Property ParentDistOrSymOPR() As CSV_OPR

    ''' <summary>
    ''' This feature is used have a secound Section cut in x acis or an intermediate Line
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>

    Property SectionCutPlane() As ClsCSVFeature

    Public Property IsInReplaceByFeatureMode() As Boolean
    ''' <summary>
    ''' Used to calculate the Angle for return to position
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>

    Public Property WinkelToRotateToForStandardParts() As Double


    Public Overridable Property ParentCSV_SET() As New CSV_SET

    Public Overridable Property IDInAttachPP() As String
        Get
            ' The value is computed on first read and cached. Later changes to CSVFeatureName or
            ' WrappedCmd are not picked up until the property is set back to Nothing. With an
            ' attach prefix "PP1" and ID "A1" the result is "PP1:A1"; without attach info it is
            ' the bare feature name.
            If _IDInAttachPP Is Nothing Then
                _IDInAttachPP = CSVFeatureName

                If Me.WrappedCmd IsNot Nothing AndAlso _
                    Me.WrappedCmd.WPP IsNot Nothing AndAlso _
                    Me.WrappedCmd.WPP.AttachInfo IsNot Nothing Then
                    With Me.WrappedCmd.WPP.AttachInfo
                        _IDInAttachPP = $"{ .partProgramPrefix}:{ID}"
                    End With
                End If
            End If
            Return _IDInAttachPP
        End Get
        Set(value As String)
            _IDInAttachPP = value

        End Set
    End Property
    Private _IDInAttachPP As String

    ''' <summary>
    ''' Zeile aus dem CSV-File dieses Features
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property CSVInputLine() As String
    ''' <summary>
    ''' Zeilen aus dem CSV-File für dieses Feature
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>

    Public Property CSVInputLines() As New List(Of String)

    Public ReadOnly Property Alignment_ID() As String
        Get
            If CSVFeatureName Is Nothing Then
                Return String.Empty
            Else
                If CSVFeatureName.Length > 11 Then
                    ' Takes the single characters at indexes 9 and 11, so at least 12 characters
                    ' are needed. "ABCDEFGHIJKLMN" gives "JL"; anything shorter gives an empty
                    ' string.
                    Return String.Concat(CSVFeatureName.AsSpan(9, 1), CSVFeatureName.AsSpan(11, 1))
                Else
                    Return String.Empty
                End If
            End If
        End Get
    End Property
    ''' <summary>
    ''' Dateiname der CSV-Datei
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property CSVFileName() As String Implements ICSVFeature.CSVFileName

    Public Property PartProgramList() As List(Of String)

    Property RoleName() As String

    ''' <summary>
    ''' Pfad und Dateiname der CSV-Datei
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property CSVFullFileName() As String

    Public Property LineNumberInCSVFile() As Integer
    ''' <summary>
    ''' Index of this Feature in the list of Features ( CSV_SET)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>

    Public Property IndexInCSVFile() As Integer
    ''' <summary>
    ''' Neuer Name aus der csv-Datei
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property NewCSVFeatureName() As String

    Public Property MST() As oCSV_MST
        Get
            Return _MST
        End Get
        Set
            Me._MST = value
            If value IsNot Nothing Then
                ' Strategy names not listed here, and an MST of Nothing, leave EnumVWMP at its
                ' previous value instead of resetting it.
                Select Case value.StrategyNameInCSVFile
                    Case "TELRILIN_CA"
                        Me.EnumVWMP = ENUM_VWMP.CA
                    Case "TELRILIN_CB"
                        Me.EnumVWMP = ENUM_VWMP.CB
                    Case "TELRILIN_CD"
                        Me.EnumVWMP = ENUM_VWMP.CD
                    Case "TELRILIN_CK"
                        Me.EnumVWMP = ENUM_VWMP.CK
                    Case "TELRILIN_DG"
                        Me.EnumVWMP = ENUM_VWMP.DG
                    Case "TELRILIN_DH"
                        Me.EnumVWMP = ENUM_VWMP.DH
                    Case "TELRILIN_DI"
                        Me.EnumVWMP = ENUM_VWMP.DI
                    Case "TELRILIN_DK"
                        Me.EnumVWMP = ENUM_VWMP.DK
                    Case "TELRILIN_EG"
                        Me.EnumVWMP = ENUM_VWMP.EG
                    Case "TELRILIN_EH"
                        Me.EnumVWMP = ENUM_VWMP.EH
                    Case "TELRILIN_EI"
                        Me.EnumVWMP = ENUM_VWMP.EI
                    Case "TELRILIN_EK"
                        Me.EnumVWMP = ENUM_VWMP.EK
                    Case "TELRILIN_GA"
                        Me.EnumVWMP = ENUM_VWMP.GA
                    Case "TELRILIN_GB"
                        Me.EnumVWMP = ENUM_VWMP.GB
                    Case "TELRILIN_GD"
                        Me.EnumVWMP = ENUM_VWMP.GD
                    Case "TELRILIN_GK"
                        Me.EnumVWMP = ENUM_VWMP.GK
                    Case "TELRILIN_HA"
                        Me.EnumVWMP = ENUM_VWMP.HA
                    Case "TELRILIN_HB"
                        Me.EnumVWMP = ENUM_VWMP.HB
                    Case "TELRILIN_HK"
                        Me.EnumVWMP = ENUM_VWMP.HK
                    Case "TELRILIN_HD"
                        Me.EnumVWMP = ENUM_VWMP.HD

                    Case "TELRILIN_IG"
                        Me.EnumVWMP = ENUM_VWMP.IG
                    Case "TELRILIN_IH"
                        Me.EnumVWMP = ENUM_VWMP.IH
                    Case "TELRILIN_II"
                        Me.EnumVWMP = ENUM_VWMP.II
                    Case "TELRILIN_IK"
                        Me.EnumVWMP = ENUM_VWMP.IK

                End Select

            End If
        End Set
    End Property
    Private _MST As oCSV_MST
    ''' <summary>
    ''' lokale Text
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property TXT() As CSV_TXT Implements ICSVFeature.TXT
    ''' <summary>
    ''' Toleranz Generierung
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property TG() As CSV_TG

    ''' <summary>
    ''' Steuerung zum Ausgeben von bestimmten Texten und Toleranzen
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property OutputFlags() As New TG_OutputFlags
    ''' <summary>
    ''' Toleranz
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property TOL() As CSV_TOL
    ''' <summary>
    ''' Mess-Programm (Operation)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property OPR() As CSV_OPR
    ''' <summary>
    ''' führendes Mess-Programm
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property MP() As String
        Get
            ' An explicitly stored MP always wins. Otherwise it is characters 12 and 13 of ID, but
            ' only when ID is exactly 14 characters long. "ABCDEFGHIJKLCA" gives "CA"; a
            ' 15-character ID gives Nothing.
            If _MP Is Nothing Then
                If Me.ID IsNot Nothing AndAlso Me.ID.Length = 14 Then
                    Return Me.ID.Substring(12, 2)
                Else
                    Return Nothing
                End If
            Else
                Return _MP
            End If
        End Get
        Set(value As String)
            _MP = value
        End Set
    End Property
    ''' <summary>
    ''' Flag, ob das Feature in einem CSV-SET von Parts liegt
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>

    Public Property IsSetMember() As Boolean

    Private _IsKonturPunkt As Boolean
    ''' <summary>
    ''' Check if the current strategy is TELRILIN_B*<- .
    ''' At VW the Austrittskante is measured with a line scan. The name of that linescanstrategy starts with TELRILIN_B*
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property IsKonturPunkt() As Boolean '24.09.2019: Geändert definitio: MST.Name TELRILIN_B*
        Get
            ' Recomputed on every read, and the backing field is overwritten as a side effect.
            ' Either a strategy name matching TELRILIN_B* or an MP starting with "B" is enough.
            _IsKonturPunkt = False 'Default
            If Me.MST IsNot Nothing AndAlso Me.MST.StrategyName Like "TELRILIN_B*" Then
                Me._IsKonturPunkt = True 'der letzte Punkt einer Kontur
            End If
            If MP IsNot Nothing AndAlso MP.StartsWith("B"c) Then
                _IsKonturPunkt = True
            End If
            Return _IsKonturPunkt
        End Get
    End Property
    Public Property IsLangesLangloch() As Boolean
    Public Property IsLangesRechteckloch() As Boolean
    Public Property IsDurchmesserGGZehn() As Boolean
    ''' <summary>
    ''' Is also used for flipMirror
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property IsMarkedForMirror() As Boolean
    ''' <summary>
    ''' für IXVIVAN Attach , RPS-Feature vorhanden. Lochkante vorhanden
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property IsIXVIVANMeasuredFeature() As Boolean
    ''' <summary>
    ''' The feature already exists and can be updated, it needs to be updated in the cad coordinate system.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property IsUpdateInCADCoordinates() As Boolean

    Public Property Normteil() As Normteil
    ''' <summary>
    ''' If a feature didnt make it into the list, we can store the Reason_WhyTheCSVFeatureDidntImport_Name here.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ReasonWhyTheCSVFeatureDidntImport() As String

    Public Property RowIndexInGrid() As Integer
    ''' <summary>
    ''' Model the Value states STATE0...STATE5
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property TELRILIN_ZZ() As TELRILIN_ZZ
    ''' <summary>
    ''' Store together all remssing reference features
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>

    Public Property MissingReferenceFeatures() As MissingReferenceFeatures

    Public ReadOnly Property VWMP() As String Implements ICSVFeature.VWMP
        Get

            Dim l_CSVFeatureName As String = String.Empty
            If Me.CSVFeatureName Is Nothing Then
            Else
                ' Names longer than 13 characters always take characters 12 and 13, not the last
                ' two. Names of 5 to 13 characters take their last two, so "AB_CD" gives "CD".
                ' Nothing or 4 characters or fewer give an empty string.
                If Me.CSVFeatureName.Length > 13 Then
                    Return Me.CSVFeatureName.Substring(12, 2)
                ElseIf Me.CSVFeatureName.Length > 4 Then
                    Return Me.CSVFeatureName.Substring(Me._CSVFeatureName.Length - 2, 2)
                End If
            End If
            Return l_CSVFeatureName

        End Get
    End Property
    ''' <summary>
    ''' Each messstrategy has naming convention, VALVIVIA is using an other naming convention as TELRILIN
    ''' Here we track down the the kind of naming convention.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property TELRILIN_Messprinzip() As String
        Get
            Dim l_TELRILIN_Messprinzip = String.Empty
            ' Once MST is set, the feature name is never consulted. A strategy name without the
            ' "TELRILIN_" prefix yields an empty string rather than falling back to the name. Without
            ' MST, only an exactly 14-character name yields characters 12 and 13.
            If Me.MST IsNot Nothing Then
                Dim l_Value = Me.MST.StrategyNameInCSVFile
                If l_Value IsNot Nothing AndAlso l_Value.StartsWith("TELRILIN_") Then
                    l_Value = Me.MST.StrategyNameInCSVFile.Replace("TELRILIN_", "")
                    l_TELRILIN_Messprinzip = l_Value

                End If
            Else
                If Me.CSVFeatureName IsNot Nothing AndAlso Me.CSVFeatureName.Length = 14 Then
                    l_TELRILIN_Messprinzip = Me.CSVFeatureName.Substring(12, 2) ' CA A2 ...
                End If
            End If

            Return l_TELRILIN_Messprinzip
        End Get
    End Property
    ''' <summary>
    ''' Postfix used for the assembly XML file
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property XMLPostFix() As String
        Get
            Return _XMLPostfix
        End Get
        Set(value As String)
            _XMLPostfix = value
        End Set
    End Property

    Public ReadOnly Property FeatureLabel() As ClsFeatureLabel
        Get
            ' Only a successfully built label is cached. Auxiliary points under AIRBUS,
            ' TORLARIA and NONE, any other company, and a missing Parent return Nothing and
            ' are evaluated again on the next read. Parent.CSVSettings must not be Nothing here.
            If _FeatureLabel IsNot Nothing Then
                Return _FeatureLabel
            End If
            If Me.Parent IsNot Nothing Then
                Select Case Me.Parent.CSVSettings.Firma
                    Case ENUM_COMPANIES.AIRBUS, ENUM_COMPANIES.TORLARIA, ENUM_COMPANIES.NONE
                        If IsHilfspunkt Then Return Nothing
                        Dim l_Len = Me.CSVFeatureName.Length
                        Me._FeatureLabel = New ClsFeatureLabel("", Me.CSVFeatureName, "TELRILIN")
                    Case ENUM_COMPANIES.IXVIVAN
                        Dim l_IXVIVANTeil = Me.IppDmsFeature
                        Me._FeatureLabel = New ClsFeatureLabel("BMWIPP", Me.CSVFeatureName, "GROUP")
                End Select

            End If
            Return Me._FeatureLabel
        End Get
    End Property


    Public Property PCDFeatureBitmapSourceUri() As Uri
    Public Property PCDFeatureTypePicture() As System.Drawing.Bitmap

    Public Overridable Property PCDFeatureFeatureType() As PCDLRN.OBTYPE
        Get
            Return _PCDFeatureType
        End Get
        Set(value As PCDLRN.OBTYPE)
            _PCDFeatureType = value
        End Set
    End Property

    Public Overridable Property CSVFeatureName() As String
        Get
            Return _CSVFeatureName
        End Get
        Set(value As String)
            ' Under AIRBUS, TORLARIA and NONE, a 14-character name also stores its
            ' characters 12 and 13 as an explicit MP, which then wins over the derived value. This
            ' reads value.Length and Parent.CSVSettings.Firma, so under a parent neither may be
            ' Nothing. Names of any other length leave a previously stored MP unchanged.
            _CSVFeatureName = value
            If Me.Parent IsNot Nothing Then
                Select Case Me.Parent.CSVSettings.Firma
                    Case ENUM_COMPANIES.AIRBUS, ENUM_COMPANIES.TORLARIA, ENUM_COMPANIES.NONE
                        If value.Length = 14 Then
                            Me.MP = value.Substring(12, 2)
                        End If
                End Select
            End If
        End Set
    End Property

    ''' <summary>
    ''' The featureID is the same as the FemName
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Property ID() As String Implements ICSVFeature.ID
        Get
            ' Shares the backing field with CSVFeatureName but skips that setter. Assigning ID
            ' therefore never stores an MP and never runs an override of CSVFeatureName.
            Return Me._CSVFeatureName
        End Get
        Set(ByVal Value As String)
            Me._CSVFeatureName = Value
        End Set
    End Property


    ''' <summary>
    ''' Need to INS STARTLOOP CSV_Feature
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property IDFullNameInPP() As String
        Get
            Dim l_ID As String = String.Empty
            Try
                ' For an ESF, the item is addressed inside its container. The container is the OPR
                ' name when the feature lies inside a contour point, otherwise the feature itself.
                ' Name "P1" with OPR "K1" gives "K1.ITEM[P1]"; otherwise it gives "P1.ITEM[P1]".
                ' Any exception is shown in a message box and then passed on to the caller.
                If Me.IsWrittenAs IsNot Nothing AndAlso Me.IsWrittenAs.IsESF Then
                    If Me.IsMeasuredAsFeatureInsideAContourPoint Then
                        l_ID = Me.OPR.Name & ".ITEM[" & Me.CSVFeatureName & "]"
                    Else
                        l_ID = Me.CSVFeatureName & ".ITEM[" & Me.CSVFeatureName & "]"
                    End If
                Else
                    l_ID = Me.CSVFeatureName
                End If
            Catch ex As Exception
                System.Windows.MessageBox.Show(ex.Message, "ClsCSVFeature - IDFullNameInPP()", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Exclamation)
                Throw
            End Try
            Return l_ID
        End Get
    End Property
    ''' <summary>
    ''' Need to INS STARTLOOP CSV_Feature
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property IDFullNameInPP(ByVal Cmds As PCDLRN.Commands) As String
        Get
            Dim l_ID As String = String.Empty
            Try
                Dim l_Feature = Me.CSVFeatureName
                Dim l_CmdName = Me.GetMessStrategyName()
                ' Features with VWMP "VC" are always looked up under their own name. Others are
                ' looked up under the OPR name when they lie inside a contour point.
                Select Case Me.VWMP
                    Case "VC"
                        '! NICHT
                    Case Else
                        If Me.IsMeasuredAsFeatureInsideAContourPoint Then
                            l_Feature = Me.OPR.Name
                        End If
                End Select

                Dim l_Cmd = Cmds.Item(l_Feature)
                ' When the lookup gives Nothing, the result stays an empty string, unlike the
                ' parameterless overload, which always returns at least the name.
                If l_Cmd Is Nothing = False Then
                    If VerifyIf.IsESFeatureForVW(l_Cmd) Then
                        If Me.IsMeasuredAsFeatureInsideAContourPoint Then
                            l_ID = Me.OPR.Name & ".ITEM[" & Me.CSVFeatureName & "]"
                        Else
                            l_ID = Me.CSVFeatureName & ".ITEM[" & Me.CSVFeatureName & "]"
                        End If
                    Else
                        l_ID = Me.CSVFeatureName
                    End If
                End If

            Catch ex As Exception
                System.Windows.MessageBox.Show(ex.Message, "ClsCSVFeature - IDFullNameInPP()", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Exclamation)
                Throw
            End Try
            Return l_ID
        End Get

    End Property

    Public Overridable Property CSVFeatureType() As String


    Private _FeatureData As MathData
    ''' <summary>
    ''' Coordinates and vectors as numbers; each feature gets its own on first use.
    ''' </summary>
    Property FeatureData() As MathData
        Get
            If _FeatureData Is Nothing Then _FeatureData = New MathData
            Return _FeatureData
        End Get
        Set(value As MathData)
            _FeatureData = value
        End Set
    End Property
    ''' <summary>
    ''' X-Koordinate, Kreiszentrum
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property X() As String
        Get
            Return _X
        End Get
        Set(ByVal value As String)
            _X = value
            ' The raw text is kept and its parsed value is written into FeatureData as well. The
            ' same holds for the following setters.
            Me.FeatureData.XYZ.X = ConvertToDouble(value)
        End Set
    End Property
    ''' <summary>
    ''' Y-Koordinate, Kreiszentrum
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Y() As String
        Get
            Return _Y
        End Get
        Set(ByVal value As String)
            _Y = value
            Me.FeatureData.XYZ.Y = ConvertToDouble(value)
        End Set
    End Property
    ''' <summary>
    ''' Z-Koordinate, Kreiszentrum
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Z() As String
        Get
            Return _Z
        End Get
        Set(ByVal value As String)
            _Z = value
            Me.FeatureData.XYZ.Z = ConvertToDouble(value)
        End Set
    End Property

    ''' <summary>
    ''' Not normalized, unlike Vector, which is built from the same three components.
    ''' </summary>
    Public ReadOnly Property IJK() As Vektor3
        Get
            Return New Vektor3(DI, DJ, DK)
        End Get
    End Property

    Public ReadOnly Property IJKUnflipped() As Vektor3
        Get
            ' Not normalized, unlike UnflippedVector.
            Return New Vektor3(DIUnflipped, DJUnflipped, DKUnflipped)
        End Get
    End Property
    ''' <summary>
    ''' Vektor in x-Richtung
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property I() As String
    ''' <summary>
    ''' Vektor in y-Richtung
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property J() As String
    ''' <summary>
    ''' Vektor in z-Richtung
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property K() As String
    ''' <summary>
    ''' Object related attribute value 1 like diameter of roundhole
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Attr1() As String
    ''' <summary>
    ''' Object related value 1 like diameter of roundhole
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Var1() As String
        Get
            Return _Var1
        End Get
        Set(ByVal Value As String)
            _Var1 = Value
        End Set
    End Property

    Public ReadOnly Property DVar1() As Double
        Get
            Dim l_Val As Double = Double.NaN
            If String.IsNullOrEmpty(Me.Var1) = False Then
                ' Empty or Nothing gives NaN. Any other text goes through Visual Basic's
                ' string-to-Double conversion, which uses the current culture's number format and
                ' throws for non-numeric text.
                l_Val = Var1
            End If
            Return l_Val
        End Get
    End Property

    ''' <summary>
    ''' Object related value 2 like Length of rectanglepocket Langloch, Gehrung, Radkasten
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Var2() As String
        Set(ByVal Value As String)
            _Var2 = Value
        End Set
        Get
            Return _Var2
        End Get
    End Property

    Public ReadOnly Property DVar2() As Double
        Get
            Dim l_Val As Double = Double.NaN
            If String.IsNullOrEmpty(Me.Var2) = False Then
                ' Same rules as DVar1: NaN for empty text, a culture-dependent conversion
                ' otherwise, and an exception for non-numeric text.
                l_Val = Var2
            End If
            Return l_Val
        End Get
    End Property

    Public Property I1() As String
        Get
            Return _I1
        End Get
        Set(ByVal value As String)
            _I1 = value
            Me.FeatureData.IJK_1.I = ConvertToDouble(value)
        End Set
    End Property
    ''' <summary>
    ''' Vektor Drehwinkel
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property J1() As String
        Get
            Return _J1
        End Get
        Set(ByVal value As String)
            _J1 = value
            Me.FeatureData.IJK_1.J = ConvertToDouble(value)
        End Set
    End Property
    Public Property K1() As String
        Get
            Return _K1
        End Get
        Set(ByVal value As String)
            _K1 = value
            Me.FeatureData.IJK_1.K = ConvertToDouble(value)
        End Set
    End Property

    ''' <summary>
    ''' Ist Z, d.h. Kopfüber
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Orient() As String
        Get
            Return _Orient
        End Get
        Set(ByVal value As String)
            _Orient = value
        End Set
    End Property
    ''' <summary>
    ''' Name der Toleranz, default = AnalyseTol.TOL
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property TOLName() As String
        Get
            Return _TOLName
        End Get
        Set(ByVal value As String)
            _TOLName = value
        End Set
    End Property
    ''' <summary>
    ''' Layer ODD Links (Hilfspunkt, ...)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Layer() As String

    Public Property LayerValviviaExtensions() As ClsLayerValviviaExtensions

    Public ReadOnly Property IsOddLayerDefined() As Boolean '! Layer = Hilfspunkt (ODD)
        Get
            If String.IsNullOrEmpty(Me.Layer) = False Then
                ' Only positive odd numbers count. CInt rounds half to even, so "3.5" becomes 4
                ' and is not odd. "-3" Mod 2 is -1, which fails the test. Text beyond the Integer
                ' range, such as "3000000000", makes CInt throw.
                If IsNumeric(Layer) AndAlso CInt(Layer) Mod 2 > 0 Then
                    Return True
                End If
            End If
            Return False
        End Get

    End Property
    Public ReadOnly Property DThick As Double
        Get
            Dim l_Val As Double = Double.NaN
            If String.IsNullOrEmpty(Me.Thick) = False Then
                ' Same conversion rules as DVar1. The NaN for an empty Thick reaches
                ' GetFeatureCenterFlipDependent.
                l_Val = Thick
            End If
            Return l_Val
        End Get
    End Property
    ''' <summary>
    ''' Materialdicke für die Locheinbringung
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Thick() As String
        Get
            Return _Thick
        End Get
        Set(ByVal value As String)
            _Thick = value
            Me.FeatureData.Thick = ConvertToDouble(value)
        End Set
    End Property
    Public Property ZGS As String
        Get
            Return _ZGS
        End Get
        Set(ByVal value As String)
            _ZGS = value
        End Set
    End Property
    ''' <summary>
    ''' Radiues
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Rad() As String
        Get
            Return _Rad
        End Get
        Set(ByVal value As String)
            _Rad = value
        End Set
    End Property
    ''' <summary>
    ''' Name der globalen Text
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property TXTName() As String

    Public Property MSTName() As String

    Public Property FlangeRadius() As String
        Get
            Return _FlangeRadius
        End Get
        Set(ByVal value As String)
            _FlangeRadius = value
        End Set
    End Property

    Public Property FlangeHeight() As String
        Get
            Return _FlangeHeight
        End Get
        Set(ByVal value As String)
            _FlangeHeight = value
        End Set
    End Property

    Public Overridable Property LanromexIDAttributes() As ClsLanromexIDAttributes

    Public Overridable Property TorlaRiaIDAttributes() As oTorlaRiaIDAttributes

End Class
End Namespace
