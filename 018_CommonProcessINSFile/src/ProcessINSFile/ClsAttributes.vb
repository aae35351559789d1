' Turns one parsed CSV feature row, a ClsCSVFeature with an ImportDictionary of column keys and
' its raw input lines, into typed attribute objects. ClsIXVIVANAttributes reads the
' point-measurement settings and boolean function flags, and its constructor builds a
' ClsFeatureAttributes and a ClsQualityCriteria from the same feature object. ClsFeatureAttributes
' copies the identifying keys and builds a label plus comment lines that echo the raw input and
' the mandatory attributes. ClsQualityCriteria creates nine ClsCharacteristic objects, one each
' for X, Y, Z and 1 to 6, and marks as mandatory those named in the slash-separated
' QC.GeoObjectDetail value. Missing keys leave fields at their defaults, and errors in the first
' two classes are shown and rethrown, while errors in the last two are only shown.
Option Explicit On
Option Infer Off

Imports System.Windows

Imports Common.CommonEnumerations
Imports Common.Math

Imports Common.ProcessThePPCommands.SharedPattern

Namespace ProcessINSFile

    ''' <summary>
    ''' Marked serializable, so a serializer also walks the ReadOnly CSVFeature field and the nested
    ''' FeatureAttributes and QualityCriteria objects; the type of each of these has to be
    ''' serializable as well.
    ''' </summary>
    <Serializable()>
    Public Class ClsIXVIVANAttributes

#Region "Field"
        ''' <summary>
        ''' The feature row that every dictionary lookup in this class reads from; being ReadOnly it
        ''' can only be set in a constructor, so an instance made with New() keeps it as Nothing for
        ''' its whole life.
        ''' </summary>
        Private ReadOnly CSVFeature As ClsCSVFeature

        ' neue Attribute für alle Æ InspektionsplanText - Datei

        'Kopfdaten der CSV - Datei
        Private _InspectionCategories As String
        ''' <summary>
        ''' These two header values are filled only in the constructor, because the matching
        ''' properties have no setters; each stays Nothing when the row lacks its key.
        ''' </summary>
        Private _ComponentID As String

        'Feature Attribute
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _TouchDirection As String
        ''' <summary>
        ''' Holds the value returned by ConvertToFormattedString with the argument 3, not the raw
        ''' dictionary text.
        ''' </summary>
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _MaterialThickness As String

        ''' <summary>
        ''' Both flags default to False, and the constructor can only switch them to True, so a row
        ''' value other than "true" leaves them False.
        ''' </summary>
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _IsFlipped As Boolean
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _Symmetry As Boolean
#End Region

#Region "Konstruktor"
        ''' <summary>
        ''' Leaves every flag False and FeatureAttributes and QualityCriteria as Nothing, since
        ''' neither child object is built here.
        ''' </summary>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' Reads one feature row in a fixed order: point settings, then the two child objects, then
        ''' the flags and header values. Because the child objects come before the flag checks, an
        ''' exception from ClsFeatureAttributes ends this constructor before any flag is read.
        ''' </summary>
        Public Sub New(ByVal _CSVFeature As ClsCSVFeature)

            ' Used only as the caption of the error message box in the Catch block.
            Dim METHODNAME As String = String.Format("{0} - Sub New()", "ClsTELRILINAttributes")

            Try

                ' Has to run before every lookup below, since all of them go through this field.
                Me.CSVFeature = _CSVFeature

                'Tastrichtung bei Punktmessungen (csv - Điì Spalte 21 - 23)
                If CSVFeature.ImportDictionary.ContainsKey("IPE.TouchDirection") = True Then
                    ' Copied as raw text without conversion; an absent key leaves TouchDirection
                    ' as Nothing.
                    TouchDirection = CSVFeature.ImportDictionary.Item("IPE.TouchDirection")
                End If

                'Materialstärke (csv - Điì Spalte 24 - 26)
                If CSVFeature.ImportDictionary.ContainsKey("IPE.MaterialThickness") = True Then
                    ' The raw dictionary text is passed to ConvertToFormattedString twice, once
                    ' for each target below.
                    Dim MaterialThick As String = CSVFeature.ImportDictionary.Item("IPE.MaterialThickness") 'Value in m
                    MaterialThickness = CSVFeature.ConvertToFormattedString(MaterialThick, 3)
                    ' Writes the same formatted value back onto the passed-in CSVFeature, so
                    ' building this object also changes the caller's feature row, and any later
                    ' reader of Thick sees the formatted string.
                    CSVFeature.Thick = CSVFeature.ConvertToFormattedString(MaterialThick, 3) ' Value in mm, weil die Methode ConvertToFormattedString den Wert in m liefert und beim Developer Mode will ich, die Eingabe in mm haben
                End If

                'FeatureAttributes
                FeatureAttributes = New ClsFeatureAttributes(CSVFeature)

                'QualityCriteria
                QualityCriteria = New ClsQualityCriteria(CSVFeature)

                'Anschlag (csv - Điì Spalte 20)
                If CSVFeature.ImportDictionary.ContainsKey("IPE.MoveByMaterialThickness") = True Then
                    ' ToLower makes the comparison ignore letter case, so "True" and "TRUE" both
                    ' set the flag, while values such as "1" or "yes" leave it False.
                    Dim Flipped As String = CSVFeature.ImportDictionary.Item("IPE.MoveByMaterialThickness").ToLower
                    If Flipped = "true" Then
                        IsFlipped = True
                    End If
                End If

                'Verwenden der Symmetrie bei Messpunkten (csv - Điì Spalte 34)
                If CSVFeature.ImportDictionary.ContainsKey("IPE.Use.Symmetry") = True Then
                    ' This local has the same name as the field and hides it inside this block;
                    ' the assignment below goes through the Symmetry property, so the field is
                    ' still set.
                    Dim _Symmetry As String = CSVFeature.ImportDictionary.Item("IPE.Use.Symmetry").ToLower
                    If _Symmetry = "true" Then
                        Symmetry = True
                    End If
                End If

                'Spalten 35- 40 in der CSV - Datei (IXVIVAN Funktionalwerte)

                'Funktionalwert CPK Streuung
                If CSVFeature.ImportDictionary.ContainsKey("IPEGroup.Function.CPK") = True Then
                    ' All five function flags follow one pattern: key present and text equal to
                    ' "true" after ToLower sets the flag, any other case leaves it False.
                    Dim Value As String = CSVFeature.ImportDictionary.Item("IPEGroup.Function.CPK").ToLower
                    If Value = "true" Then
                        IsFunctionCPK = True
                    End If
                End If

                'Funktionalwert Blechteil
                If CSVFeature.ImportDictionary.ContainsKey("IPEGroup.Function.BodyInWhite") = True Then
                    Dim Value As String = CSVFeature.ImportDictionary.Item("IPEGroup.Function.BodyInWhite").ToLower
                    If Value = "true" Then
                        IsFunctionBodyInWhite = True
                    End If
                End If

                'Funktionalwert Ausrichtung
                If CSVFeature.ImportDictionary.ContainsKey("IPEGroup.Function.Alignment") = True Then
                    Dim Value As String = CSVFeature.ImportDictionary.Item("IPEGroup.Function.Alignment").ToLower
                    If Value = "true" Then
                        IsFunctionAlignment = True
                    End If
                End If

                'Funktionalwert Inline
                If CSVFeature.ImportDictionary.ContainsKey("IPEGroup.Function.Inline") = True Then
                    Dim Value As String = CSVFeature.ImportDictionary.Item("IPEGroup.Function.Inline").ToLower
                    If Value = "true" Then
                        IsFunctionInline = True
                    End If
                End If

                'Funktionalwert Serienrun
                If CSVFeature.ImportDictionary.ContainsKey("IPEGroup.Function.ProductionRun") = True Then
                    Dim Value As String = CSVFeature.ImportDictionary.Item("IPEGroup.Function.ProductionRun").ToLower
                    If Value = "true" Then
                        IsFunctionProductionRun = True
                    End If
                End If

                'Neue Attribute für die Æ InspektionsplanText - Datei ab V3.0

                'Kopfdaten der CSV - Datei
                If CSVFeature.ImportDictionary.ContainsKey("InspectionCategories") Then
                    ' Assigned to the backing fields directly because InspectionCategories and
                    ' ComponentID are ReadOnly properties.
                    _InspectionCategories = CSVFeature.ImportDictionary.Item("InspectionCategories")
                End If

                If CSVFeature.ImportDictionary.ContainsKey("Component.ID") Then
                    _ComponentID = CSVFeature.ImportDictionary.Item("Component.ID")
                End If

            Catch ex As Exception

                ' Any exception ends the constructor here after the message box and is passed on
                ' to the caller, so no half-filled object is returned.
                MessageBox.Show(ex.Message, METHODNAME, MessageBoxButton.OK, MessageBoxImage.Information)
                ' ClsFeatureAttributes also shows a box and rethrows, so a single failure there
                ' produces two message boxes, the inner one first, before the exception reaches
                ' the caller.
                Throw

            End Try

        End Sub

#End Region

#Region "Eigenschaften - Properties"

        ''' <summary>
        ''' Nothing when the row had no InspectionCategories key or the object was made with New().
        ''' </summary>
        Public ReadOnly Property InspectionCategories As String
            Get

                Return _InspectionCategories

            End Get

        End Property

        Public ReadOnly Property ComponentID As String
            Get

                Return _ComponentID

            End Get

        End Property

        'Tastrichtung bei Punktmessungen (csv - Điì Spalte 20 - 22)
        Public Property TouchDirection As String
            Get

                Return _TouchDirection

            End Get
            Set(ByVal value As String)

                _TouchDirection = value

            End Set

        End Property

        'Materialstärke (csv - Điì Spalte 24 - 26)
        Public Property MaterialThickness As String
            Get

                Return _MaterialThickness

            End Get
            Set(ByVal value As String)

                _MaterialThickness = value

            End Set
        End Property

        'Funktionaler Maá - Beschreibung
        Public ReadOnly Property FunctionalMeasureDescription() As String
            Get

                ' Returns Nothing when the row lacks the key or when CSVFeature is Nothing, as the
                ' parameterless constructor leaves it.
                If CSVFeature Is Nothing Then Return Nothing
                Return CSVFeature.Get_ValueFromDictionaryIfKeyExist("IPEGroup.Function.FunctionalMeasure.Description")

            End Get
        End Property

        'Anschlag (csv - Điì Spalte 20)
        Public Property IsFlipped As Boolean
            Get

                Return _IsFlipped

            End Get
            Set(ByVal value As Boolean)

                _IsFlipped = value

            End Set

        End Property

        'Verwenden der Symmetrie bei Messpunkten (seit V4.1)
        Public Property Symmetry As Boolean
            Get

                Return _Symmetry

            End Get
            Set(ByVal value As Boolean)

                _Symmetry = value

            End Set

        End Property

        ''' <summary>
        ''' Default False and not assigned anywhere in this class; Browsable(False) hides the
        ''' property from property grids and DebuggerBrowsable hides the field from the debugger.
        ''' </summary>
        <System.ComponentModel.Browsable(False)>
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _IsMeasuredFeature As Boolean = False
        Public Property IsMeasuredFeature As Boolean
            Get
                Return _IsMeasuredFeature
            End Get
            Set(value As Boolean)
                _IsMeasuredFeature = value
            End Set
        End Property

        'Spalten 35- 40 in der CSV - Datei (IXVIVAN Funktionalwerte)

        'Funktionalwert CPK Streuung
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _IsFunctionCPK As Boolean
        ''' <summary>
        ''' True only when the constructor found "IPEGroup.Function.CPK" set to "true"; the setter
        ''' lets a caller change it afterwards.
        ''' </summary>
        Public Property IsFunctionCPK As Boolean
            Get

                Return _IsFunctionCPK

            End Get
            Set(ByVal value As Boolean)

                _IsFunctionCPK = value

            End Set
        End Property

        'Funktionalwert Blechteil
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _IsFunctionBodyInWhite As Boolean
        Public Property IsFunctionBodyInWhite As Boolean
            Get

                Return _IsFunctionBodyInWhite

            End Get
            Set(ByVal value As Boolean)

                _IsFunctionBodyInWhite = value

            End Set
        End Property

        'Funktionalwert Ausrichtung
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _IsFunctionAlignment As Boolean
        Public Property IsFunctionAlignment As Boolean
            Get

                Return _IsFunctionAlignment

            End Get
            Set(ByVal value As Boolean)
                _IsFunctionAlignment = value
            End Set
        End Property

        'Funktionalwert Inline
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _IsFunctionInline As Boolean
        Public Property IsFunctionInline As Boolean
            Get

                Return _IsFunctionInline

            End Get
            Set(ByVal value As Boolean)

                _IsFunctionInline = value

            End Set

        End Property

        'Funktionalwert Serienrun
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _IsFunctionProductionRun As Boolean
        Public Property IsFunctionProductionRun As Boolean
            Get

                Return _IsFunctionProductionRun

            End Get
            Set(ByVal value As Boolean)

                _IsFunctionProductionRun = value

            End Set
        End Property

        'Funktionsbereich
        Public ReadOnly Property FunctionBereich As String

            Get

                ' Returns Nothing when the row lacks the key. It still needs CSVFeature, which the
                ' parameterless constructor leaves as Nothing.
                Return CSVFeature.Get_ValueFromDictionaryIfKeyExist("IPEGroup.Function.Bereich")

            End Get
        End Property

        'Attribute für die Bearbeitung nach P10 Import
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _FeatureAttributes As ClsFeatureAttributes
        ''' <summary>
        ''' Built by the data constructor from the same CSVFeature; Nothing for an instance made
        ''' with New().
        ''' </summary>
        Public Property FeatureAttributes As ClsFeatureAttributes
            Get

                Return _FeatureAttributes

            End Get
            Set(ByVal value As ClsFeatureAttributes)

                _FeatureAttributes = value

            End Set
        End Property

        'Attribute für die Bearbeitung nach P10 Import
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _QualityCriteria As ClsQualityCriteria
        ''' <summary>
        ''' Also built by the data constructor; since ClsQualityCriteria does not rethrow its
        ''' errors, this object can exist even when some of its characteristics were not created.
        ''' </summary>
        Public Property QualityCriteria As ClsQualityCriteria
            Get

                Return _QualityCriteria

            End Get
            Set(ByVal value As ClsQualityCriteria)

                _QualityCriteria = value

            End Set
        End Property

#End Region

    End Class

    ''' <summary>
    ''' Copies the identifying columns of one feature row and prepares text describing it, a label
    ''' and a list of comment lines, each starting with an indicator string taken from
    ''' SharedStrings.
    ''' </summary>
    <Serializable()>
    Public Class ClsFeatureAttributes

        'Konstanten

        Private Const LENGTH As Integer = 20

#Region "Field"

        ''' <summary>
        ''' Kept after construction but read only inside the data constructor in this class.
        ''' </summary>
        Private ReadOnly CSVFeature As ClsCSVFeature

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _InspectionTask As String
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _InspectionPlan As String
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _PartSingle As String

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _IPE_Name As String
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _IPE_Type As String

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _FeatureLabel As String
        ''' <summary>
        ''' Starts as an empty list, so an instance made with New() never returns Nothing here; the
        ''' data constructor replaces it with a fresh list.
        ''' </summary>
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _FeatureCommentsList As New List(Of String)

        ''' <summary>
        ''' The order of this array fixes both the order of the attribute comment lines and the
        ''' column order produced by GetHeaderLine.
        ''' </summary>
        Private _MandatoryFeatureAttributes() As String = {"InspectionTask", "InspectionPlan", "PartSingle", "IPE.Name", "IPE.Type"}

#End Region

#Region "Construktor"

        ''' <summary>
        ''' Leaves CSVFeature as Nothing and the comment list empty, but keeps the default
        ''' MandatoryFeatureAttributes, so GetHeaderLine still returns the full header.
        ''' </summary>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' Steps run in order: copy the five identifying keys, build the label, echo each raw input
        ''' line as a comment, then add one comment per mandatory attribute using the values copied
        ''' in the first step.
        ''' </summary>
        Public Sub New(ByVal _CSVFeature As ClsCSVFeature)

            Dim METHODNAME As String = String.Format("{0} - Sub New()", "ClsFeatureAttributes")

            Try

                ' Both indicators prefix every label and comment line built in this constructor.
                Dim IPPFeatureCommentIndicator As String = SharedStrings.IXVIVANIppFeatureCommentIndicator
                Dim IPPFeatureLabelIndicator As String = SharedStrings.IXVIVANIppFeatureLabelIndicator

                Me.CSVFeature = _CSVFeature

                'InspectionsTask (csv - Điì - neu seit V2.01)
                If CSVFeature.ImportDictionary.ContainsKey("InspectionTask") = True Then
                    ' Each of the five identifying values is copied only when its key exists;
                    ' otherwise the property stays Nothing.
                    InspectionTask = CSVFeature.ImportDictionary.Item("InspectionTask")
                End If

                'Inspection Plan (csv - Điì - neu seit V2.01)
                If CSVFeature.ImportDictionary.ContainsKey("InspectionPlan") = True Then
                    InspectionPlan = CSVFeature.ImportDictionary.Item("InspectionPlan")
                End If

                'Part Single (csv - Điì - neu ab V2.01)
                If CSVFeature.ImportDictionary.ContainsKey("PartSingle") = True Then
                    PartSingle = CSVFeature.ImportDictionary.Item("PartSingle")
                End If

                'IPE Name (csv - Điì - neu ab V2.01)
                If CSVFeature.ImportDictionary.ContainsKey("IPE.Name") = True Then
                    IPE_Name = CSVFeature.ImportDictionary.Item("IPE.Name")
                End If

                'IPE Type (csv - Điì - neu ab V2.01)
                If CSVFeature.ImportDictionary.ContainsKey("IPE.Type") = True Then
                    IPE_Type = CSVFeature.ImportDictionary.Item("IPE.Type")
                Else
                    ' The upper-case key is tried only when "IPE.Type" is absent, so a row holding
                    ' both spellings uses the mixed-case one.
                    If CSVFeature.ImportDictionary.ContainsKey("IPE.TYPE") = True Then
                        IPE_Type = CSVFeature.ImportDictionary.Item("IPE.TYPE")
                    End If
                End If

                'Baue Featured - Label
                FeatureLabel = IPPFeatureLabelIndicator & CSVFeature.CSVFeatureName

                'FeatureCommentsList
                FeatureCommentsList = New List(Of String)

                ' Produces one comment line per raw input line, in input order.
                For Each FeatureCommentLine As String In CSVFeature.CSVInputLines

                    Dim FeatureCommentLineTitle As String = String.Empty

                    ' IndexOf returns the first position of an equal string, so a later line with
                    ' the same text as the first or second line gets that line's title too, and
                    ' lines at position 2 or beyond get an empty title. Each call scans the list,
                    ' so the work grows with the square of the line count.
                    Select Case CSVFeature.CSVInputLines.IndexOf(FeatureCommentLine)

                        Case 0
                            FeatureCommentLineTitle = "HEADERFIELDS"

                        Case 1
                            FeatureCommentLineTitle = "FEATUREFIELDS"

                    End Select

                    ' PadRight pads the title to LENGTH, 20 characters, but never shortens it, so
                    ' the colons line up. Example: "HEADERFIELDS" has 12 characters and gets 8
                    ' spaces, giving the indicator, a space, "HEADERFIELDS        : " and the raw
                    ' line; an empty title becomes 20 spaces.
                    FeatureCommentsList.Add(IPPFeatureCommentIndicator & " " & FeatureCommentLineTitle.PadRight(LENGTH) & ": " & FeatureCommentLine)
                Next

                'Kontrolle vorhandener Merkmalsattribute
                For Each Attribute As String In MandatoryFeatureAttributes

                    ' Adds one line per entry of MandatoryFeatureAttributes in array order,
                    ' pairing the name with the value copied above. A value left Nothing prints as
                    ' nothing after the colon, because the & operator treats Nothing as an empty
                    ' string. An entry that matches none of the five names adds no line.
                    If String.Equals(Attribute, "InspectionTask") Then
                        FeatureCommentsList.Add(IPPFeatureCommentIndicator & " " & Attribute.PadRight(LENGTH) & ": " & Me.InspectionTask)
                    ElseIf String.Equals(Attribute, "InspectionPlan") Then
                        FeatureCommentsList.Add(IPPFeatureCommentIndicator & " " & Attribute.PadRight(LENGTH) & ": " & Me.InspectionPlan)
                    ElseIf String.Equals(Attribute, "PartSingle") Then
                        FeatureCommentsList.Add(IPPFeatureCommentIndicator & " " & Attribute.PadRight(LENGTH) & ": " & Me.PartSingle)
                    ElseIf String.Equals(Attribute, "IPE.Name") Then
                        FeatureCommentsList.Add(IPPFeatureCommentIndicator & " " & Attribute.PadRight(LENGTH) & ": " & Me.IPE_Name)
                    ElseIf String.Equals(Attribute, "IPE.Type") Then
                        FeatureCommentsList.Add(IPPFeatureCommentIndicator & " " & Attribute.PadRight(LENGTH) & ": " & Me.IPE_Type)
                    End If

                Next

            Catch ex As Exception

                MessageBox.Show(ex.Message, METHODNAME, MessageBoxButton.OK, MessageBoxImage.Information)
                ' Rethrown after the message so the constructor of ClsIXVIVANAttributes, which
                ' calls this one, stops as well.
                Throw

            End Try

        End Sub

#End Region

#Region "Properties"
        Public Property InspectionTask As String
            Get

                Return _InspectionTask

            End Get
            Set(value As String)

                _InspectionTask = value

            End Set
        End Property

        Public Property InspectionPlan As String
            Get

                Return _InspectionPlan

            End Get
            Set(value As String)

                _InspectionPlan = value

            End Set
        End Property

        Public Property PartSingle As String
            Get

                Return _PartSingle

            End Get
            Set(value As String)

                _PartSingle = value

            End Set
        End Property

        Public Property IPE_Name As String
            Get

                Return _IPE_Name

            End Get
            Set(value As String)

                _IPE_Name = value

            End Set
        End Property

        Public Property IPE_Type As String
            Get

                Return _IPE_Type

            End Get
            Set(value As String)

                _IPE_Type = value

            End Set
        End Property

        Public Property FeatureLabel As String
            Get

                Return _FeatureLabel

            End Get
            Set(value As String)

                _FeatureLabel = value

            End Set
        End Property

        Public Property FeatureCommentsList As List(Of String)
            Get

                Return _FeatureCommentsList

            End Get
            Set(value As List(Of String))

                _FeatureCommentsList = value

            End Set
        End Property

        ''' <summary>
        ''' The comment loop reads this array during construction, so replacing it afterwards
        ''' changes only later GetHeaderLine results, not the comment lines already built.
        ''' </summary>
        Public Property MandatoryFeatureAttributes As String()
            Get

                Return _MandatoryFeatureAttributes

            End Get
            Set(value As String())

                _MandatoryFeatureAttributes = value

            End Set
        End Property

#End Region

#Region "Method"

        'Neu: Bau die Merkmalszeile mit den MandatoryFeatureAttributes
        Public Function GetHeaderLine() As String

            ' Starts empty, so an empty array yields an empty header.
            Dim HeaderLine As String = String.Empty

            Try

                For i As Integer = 0 To MandatoryFeatureAttributes.Length - 1

                    HeaderLine &= MandatoryFeatureAttributes(i)

                    ' A separator goes only between entries; with the default array the result is
                    ' "InspectionTask;InspectionPlan;PartSingle;IPE.Name;IPE.Type", with no
                    ' trailing semicolon.
                    If i < MandatoryFeatureAttributes.Length - 1 Then
                        HeaderLine &= ";"
                    End If
                Next

            Catch ex As Exception

                ' Unlike the constructors, this does not rethrow; the method returns whatever text
                ' was built before the failure, for instance an empty string when the array is
                ' Nothing.
                MessageBox.Show(ex.Message, "ClsIXVIVANAttributes - GetHeaderLine()", MessageBoxButton.OK, MessageBoxImage.Information)


            End Try

            Return HeaderLine

        End Function

#End Region

    End Class

    ''' <summary>
    ''' Reads the nominal values and tolerances of one feature row into nine ClsCharacteristic
    ''' objects and records which of them the row lists as mandatory.
    ''' </summary>
    <Serializable()>
    Public Class ClsQualityCriteria

#Region "Field"
        Private ReadOnly CSVFeature As ClsCSVFeature

        ''' <summary>
        ''' Becomes True as soon as at least one token of Ausgabesteuerung matches an axis letter;
        ''' stays False when QC.GeoObjectDetail is absent or lists no known letter.
        ''' </summary>
        Private _IsDefinedWithTolerances As Boolean
        ''' <summary>
        ''' Raw slash-separated list of axis letters; Nothing when the row has no QC.GeoObjectDetail
        ''' key.
        ''' </summary>
        Private _Ausgabesteuerung As String

        'Characteristics
        Private _Characteristic_X As ClsCharacteristic
        Private _Characteristic_Y As ClsCharacteristic
        Private _Characteristic_Z As ClsCharacteristic
        Private _Characteristic_1 As ClsCharacteristic
        Private _Characteristic_2 As ClsCharacteristic
        Private _Characteristic_3 As ClsCharacteristic
        Private _Characteristic_4 As ClsCharacteristic
        Private _Characteristic_5 As ClsCharacteristic
        Private _Characteristic_6 As ClsCharacteristic

#End Region

#Region "Konstruktor"

        ''' <summary>
        ''' Leaves all nine characteristics as Nothing and IsDefinedWithTolerances False.
        ''' </summary>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' Creates every characteristic first and only then sets the mandatory marks, because the
        ''' marking loop writes to objects that must already exist.
        ''' </summary>
        Public Sub New(ByVal _CSVFeature As ClsCSVFeature)

            Dim METHODNAME As String = String.Format("{0} - Sub New()", "ClsQualityCriteria")

            Try

                Me.CSVFeature = _CSVFeature

                ' Nothing when the key is missing, which skips the marking loop below.
                Ausgabesteuerung = CSVFeature.Get_ValueFromDictionaryIfKeyExist("QC.GeoObjectDetail")

                ' All nine are created whether or not the row lists them, so once construction
                ' gets past this point every Characteristic_ property holds an object.
                Characteristic_X = New ClsCharacteristic(CSVFeature, "X")
                Characteristic_Y = New ClsCharacteristic(CSVFeature, "Y")
                Characteristic_Z = New ClsCharacteristic(CSVFeature, "Z")
                Characteristic_1 = New ClsCharacteristic(CSVFeature, "1")
                Characteristic_2 = New ClsCharacteristic(CSVFeature, "2")
                Characteristic_3 = New ClsCharacteristic(CSVFeature, "3")
                Characteristic_4 = New ClsCharacteristic(CSVFeature, "4")
                Characteristic_5 = New ClsCharacteristic(CSVFeature, "5")
                Characteristic_6 = New ClsCharacteristic(CSVFeature, "6")

                If Ausgabesteuerung IsNot Nothing Then
                    ' Example: "X/Z/3" splits into "X", "Z" and "3", marking Characteristic_X,
                    ' Characteristic_Z and Characteristic_3 and setting IsDefinedWithTolerances.
                    ' Tokens with surrounding spaces such as " Z", and unknown letters, match no
                    ' Case and are skipped; a repeated token just sets the same flags again.
                    For Each Axis As String In Ausgabesteuerung.Split("/"c)
                        Select Case Axis
                            Case "X"
                                Characteristic_X.IsMandatory = True
                                IsDefinedWithTolerances = True
                            Case "Y"
                                Characteristic_Y.IsMandatory = True
                                IsDefinedWithTolerances = True
                            Case "Z"
                                Characteristic_Z.IsMandatory = True
                                IsDefinedWithTolerances = True
                            Case "1"
                                Characteristic_1.IsMandatory = True
                                IsDefinedWithTolerances = True
                            Case "2"
                                Characteristic_2.IsMandatory = True
                                IsDefinedWithTolerances = True
                            Case "3"
                                Characteristic_3.IsMandatory = True
                                IsDefinedWithTolerances = True
                            Case "4"
                                Characteristic_4.IsMandatory = True
                                IsDefinedWithTolerances = True
                            Case "5"
                                Characteristic_5.IsMandatory = True
                                IsDefinedWithTolerances = True
                            Case "6"
                                Characteristic_6.IsMandatory = True
                                IsDefinedWithTolerances = True
                        End Select
                    Next
                End If

            Catch ex As Exception

                ' Shown with a warning icon and not rethrown, so the caller receives an object in
                ' which the steps after the failing one did not run.
                MessageBox.Show(ex.Message, METHODNAME, MessageBoxButton.OK, MessageBoxImage.Warning)

            End Try

        End Sub

#End Region

#Region "Properties"

        Public Property IsDefinedWithTolerances As Boolean
            Get
                Return _IsDefinedWithTolerances
            End Get
            Set(ByVal value As Boolean)
                _IsDefinedWithTolerances = value
            End Set
        End Property

        'Ausgabesteuerung eines IPE
        Public Property Ausgabesteuerung() As String
            Get
                Return _Ausgabesteuerung
            End Get
            Set(ByVal value As String)
                _Ausgabesteuerung = value
            End Set
        End Property

        'Characteristics
        Public Property Characteristic_X As ClsCharacteristic
            Get
                Return _Characteristic_X
            End Get
            Set(value As ClsCharacteristic)
                _Characteristic_X = value
            End Set
        End Property
        Public Property Characteristic_Y As ClsCharacteristic
            Get
                Return _Characteristic_Y
            End Get
            Set(value As ClsCharacteristic)
                _Characteristic_Y = value
            End Set
        End Property
        Public Property Characteristic_Z As ClsCharacteristic
            Get
                Return _Characteristic_Z
            End Get
            Set(value As ClsCharacteristic)
                _Characteristic_Z = value
            End Set
        End Property
        Public Property Characteristic_1 As ClsCharacteristic
            Get
                Return _Characteristic_1
            End Get
            Set(value As ClsCharacteristic)
                _Characteristic_1 = value
            End Set
        End Property
        Public Property Characteristic_2 As ClsCharacteristic
            Get
                Return _Characteristic_2
            End Get
            Set(value As ClsCharacteristic)
                _Characteristic_2 = value
            End Set
        End Property

        Public Property Characteristic_3 As ClsCharacteristic
            Get
                Return _Characteristic_3
            End Get
            Set(value As ClsCharacteristic)
                _Characteristic_3 = value
            End Set
        End Property
        Public Property Characteristic_4 As ClsCharacteristic
            Get
                Return _Characteristic_4
            End Get
            Set(value As ClsCharacteristic)
                _Characteristic_4 = value
            End Set
        End Property
        Public Property Characteristic_5 As ClsCharacteristic
            Get
                Return _Characteristic_5
            End Get
            Set(value As ClsCharacteristic)
                _Characteristic_5 = value
            End Set
        End Property
        Public Property Characteristic_6 As ClsCharacteristic
            Get
                Return _Characteristic_6
            End Get
            Set(value As ClsCharacteristic)
                _Characteristic_6 = value
            End Set
        End Property

#End Region


#Region "Subklasse ClsCharacteristic"

        ''' <summary>
        ''' Holds one characteristic of a feature: its axis letter, the nominal value and the lower
        ''' and upper tolerance, all kept as formatted strings.
        ''' </summary>
        <Serializable()>
        Public Class ClsCharacteristic

            Private ReadOnly CSVFeature As ClsCSVFeature

            Private _AxisLetter As String
            Private _Characteristic As String
            Private _LoTol As String
            Private _UpTol As String
            ''' <summary>
            ''' Set only by ClsQualityCriteria from QC.GeoObjectDetail; defaults to False.
            ''' </summary>
            Private _IsMandatory As Boolean

            Public Property AxisLetter As String
                Get
                    Return _AxisLetter
                End Get
                Set(value As String)
                    _AxisLetter = value
                End Set
            End Property

            Public Property Characteristic As String
                Get
                    Return _Characteristic
                End Get
                Set(value As String)
                    _Characteristic = value
                End Set
            End Property

            Public Property LoTol As String
                Get
                    Return _LoTol
                End Get
                Set(value As String)
                    _LoTol = value
                End Set
            End Property

            Public Property UpTol As String
                Get
                    Return _UpTol
                End Get
                Set(value As String)
                    _UpTol = value
                End Set
            End Property

            Public Property IsMandatory As Boolean
                Get
                    Return _IsMandatory
                End Get
                Set(value As Boolean)
                    _IsMandatory = value
                End Set
            End Property

            ''' <summary>
            ''' Leaves every value Nothing and IsMandatory False, with no axis letter.
            ''' </summary>
            Public Sub New()

            End Sub

            ''' <summary>
            ''' The axis letter selects the key family: X, Y and Z read the origin coordinate and
            ''' the positional tolerances, while any other letter reads the numbered characteristic
            ''' and its tolerances.
            ''' </summary>
            Public Sub New(ByVal _CSVFeature As ClsCSVFeature, ByVal _AxisLetter As String)

                Dim METHODNAME As String = String.Format("{0} - Sub New()", "ClsCharacteristic")

                Try
                    Me.CSVFeature = _CSVFeature
                    ' Set before the Select Case, which branches on it and builds the dictionary
                    ' keys from it.
                    Me.AxisLetter = _AxisLetter

                    Select Case AxisLetter
                        Case "X", "Y", "Z"
                            ' For "X" the keys are "IPE.Origin.X",
                            ' "TolAxisPosX.LowerToleranceValue" and
                            ' "TolAxisPosX.UpperToleranceValue", each formatted with the argument
                            ' 3.
                            Characteristic = CSVFeature.ConvertToFormattedString(CSVFeature.Get_ValueFromDictionaryIfKeyExist("IPE.Origin." & AxisLetter), 3)
                            LoTol = CSVFeature.ConvertToFormattedString(CSVFeature.Get_ValueFromDictionaryIfKeyExist("TolAxisPos" & AxisLetter & ".LowerToleranceValue"), 3)
                            UpTol = CSVFeature.ConvertToFormattedString(CSVFeature.Get_ValueFromDictionaryIfKeyExist("TolAxisPos" & AxisLetter & ".UpperToleranceValue"), 3)
                        Case Else
                            ' For "3" the keys are "IPE.Characteristic.3",
                            ' "TolCharacteristic3.LowerToleranceValue" and
                            ' "TolCharacteristic3.UpperToleranceValue".
                            Characteristic = CSVFeature.ConvertToFormattedString(CSVFeature.Get_ValueFromDictionaryIfKeyExist("IPE.Characteristic." & AxisLetter), 3)
                            LoTol = CSVFeature.ConvertToFormattedString(CSVFeature.Get_ValueFromDictionaryIfKeyExist("TolCharacteristic" & AxisLetter & ".LowerToleranceValue"), 3)
                            UpTol = CSVFeature.ConvertToFormattedString(CSVFeature.Get_ValueFromDictionaryIfKeyExist("TolCharacteristic" & AxisLetter & ".UpperToleranceValue"), 3)
                    End Select

                Catch ex As Exception

                    ' Shown but not rethrown, so the object is still created, with AxisLetter set
                    ' and only the values assigned before the failure.
                    MessageBox.Show(ex.Message, METHODNAME, MessageBoxButton.OK, MessageBoxImage.Information)

                End Try

            End Sub

        End Class

#End Region

    End Class

End Namespace
