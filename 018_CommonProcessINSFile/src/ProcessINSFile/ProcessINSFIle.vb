' Parses one comma-separated inspection line into a ClsCSVFeature, holds error and warning
' records, and adds number-formatting helpers and UI commands to ClsCSVFeature.
' ClsEinlesenZeile.DCA3_Plus splits the raw line and writes each field by its position onto the
' feature it is given. It hands the level and flags fields on to the feature's
' LanromexIDAttributes. An optional CancellationTokenSource, shared with whoever built the reader,
' is cancelled when the user rejects a feature ID. The ClsCSVFeature commands replace the
' feature's hit pattern or delete PCD groups, and they report cursor and status-bar changes only
' by sending WeakReferenceMessenger messages.
Imports System
Imports System.Collections.Generic
Imports System.IO
Imports System.Linq
Imports System.Text.RegularExpressions
Imports Common.BasisKlassen
Imports Common.BasisKlassen.cIAMExtensions
Imports Common.BasisKlassen.ExtensionMethods
Imports Common.BasisKlassen.Quadruple
Imports Common.CommonEnumerations
Imports Common.Math.Interface_Math
Imports Common.ProcessIPDFile.ProcessIPDFile
Imports CommunityToolkit.Mvvm.Messaging
Imports IppDMS.Forms
Imports IppDMSServiceLibrary
Imports System.Xml.Serialization
Imports System.Threading
Imports Common.BasisKlassen.Messages
Imports System.ComponentModel
Imports System.Windows
Imports Common.BasisKlassen.BasisMessages
Imports System.Windows.Input
Imports Common.ProcessINSFile.VWLochmessung
Imports Common.WpfCustomControlLib.SimplePropertyGrid
Imports Common.BasisKlassen.RelayCommand
Imports Common.PCDWrapper
Imports Common.ProcessINSFile.VWLochmessung.G01_Example_Rapid_Plunge_Hole
Imports System.Text.Encoding
Imports Common.Helper
Imports Common.Math.Math_2.TheMath
Imports Common.ProcessThePPCommands.ProcessThePPCommands
Imports Common.Resources.Language

Namespace ProcessINSFile
    ''' <summary>
    ''' CSVFeatureFinder
    ''' </summary>
    ''' <remarks></remarks>
    Public Class CSVFeatureFinder
        ''' <summary>
        ''' Holds the first feature whose CSVFeatureName equals the searched text, or Nothing when
        ''' none matches; it is filled once, by the constructor.
        ''' </summary>
        Public Found As ClsCSVFeature
        Private ReadOnly mToFind As String
        Public Sub New(lst As List(Of ClsCSVFeature), tofind As String)
            ' The search text must be stored before lst.Find runs, because Find compares each
            ' element against it.
            mToFind = tofind
            ' List.Find stops at the first match, so when several features share a name the
            ' earliest one in the list is returned.
            Found = lst.Find(AddressOf Find)
        End Sub
        ''' <summary>
        ''' When the names differ the function ends without a Return, which yields False, the
        ''' Boolean default, so List.Find moves on to the next element.
        ''' </summary>
        Private Function Find(LocCSV As ClsCSVFeature) As Boolean
            If LocCSV.CSVFeatureName = mToFind Then Return True
        End Function
    End Class
    ''' <summary>
    ''' TELRILIN_ZZ
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()> Public Class TELRILIN_ZZ
        Public Overridable Property TELRILIN_MEASURE_REF As String
    End Class
    ''' <summary>
    ''' ClsEinlesenZeile
    ''' </summary>
    ''' <remarks></remarks>
    Public Class ClsEinlesenZeile
        ''' <summary>
        ''' Used only to build the caption of the message boxes that DCA3_Plus shows.
        ''' </summary>
        Private Const ConstClassName As String = "ClsExamineInspectionFileFormat"

        ''' <summary>
        ''' This token source may be Nothing; DCA3_Plus cancels it through ?. when the user presses
        ''' Cancel on the feature-ID prompt, so a caller holding the same source can stop a longer
        ''' run.
        ''' </summary>
        Private ReadOnly cts As CancellationTokenSource
        Sub New(Optional _cts As CancellationTokenSource = Nothing)
            cts = _cts
        End Sub

        ''' <summary>
        ''' DCA3_Plus
        ''' </summary>
        ''' <param name="_CSVFeature"></param>
        ''' <param name="_CSVSettings"></param>
        ''' <param name="_Operation"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function DCA3_Plus(ByRef _CSVFeature As ClsCSVFeature, _CSVSettings As oCSVSettings, _Operation As ENUM_OPERATION) As ClsCSVFeature

            ' Caption for every message box this method shows.
            Dim MyMethod As String = String.Format("{0} {1}", ConstClassName, "DCA3_Plus")

            ' Stays Nothing on cancel or exception, so a Nothing result means failure; on success
            ' it is the same instance that was passed ByRef, now filled in place.
            Dim MyReturn As ClsCSVFeature = Nothing

            Dim MyResult As MessageBoxResult

            Try
                ' The input-line list is reset to just the current raw line, so parsing the same
                ' feature twice does not pile up lines.
                Call _CSVFeature.CSVInputLines.Clear()
                Call _CSVFeature.CSVInputLines.Add(_CSVFeature.CSVInputLine)

                ' Fields are strictly positional: the split has no quoting, and empty fields are
                ' kept, so "A,B,," gives four fields, the last two empty.
                Dim InputArray = _CSVFeature.CSVInputLine.Split(CChar(","))

                ' Each field is trimmed in place, so the later IsNullOrEmpty checks treat a field
                ' holding only spaces as empty.
                For i As Integer = 0 To InputArray.Count - 1
                    InputArray(i) = InputArray(i).Trim
                Next

                'first feature
                If InputArray.Length > 0 Then
                    ' Field 0 is the feature type; a line with no commas still yields one field,
                    ' so the type is always set.
                    _CSVFeature.CSVFeatureType = InputArray(0)
                End If

                If InputArray.Length > 1 Then
                    _CSVFeature.CSVFeatureName = InputArray(1)
                    ' LanromexIDAttributes is created right after the name is set and before the
                    ' length check. Fields 17 to 23 below always have an object to write into,
                    ' because a line with fewer than two fields never reaches them.
                    _CSVFeature.LanromexIDAttributes = New ClsLanromexIDAttributes(_CSVFeature)

                    ' Only a 12-character name is split into parts, using zero-based positions;
                    ' for example "0123456789AB" gives MeasuringTask "5" and DirectionOfCheck "6".
                    If _CSVFeature.CSVFeatureName.Length = 12 Then
                        _CSVFeature.MeasuringTask = _CSVFeature.CSVFeatureName.Substring(5, 1)
                        _CSVFeature.DirectionOfCheck = _CSVFeature.CSVFeatureName.Substring(6, 1)
                    Else

                        ' Any other name length reaches this prompt; OK continues parsing and
                        ' leaves MeasuringTask and DirectionOfCheck unchanged, while Cancel stops.
                        MyResult = MessageBox.Show("The feature ID may only have 7 or 12 digits", MyMethod, MessageBoxButton.OKCancel, MessageBoxImage.Error)


                        ' On Cancel, the type, name, input lines and the new LanromexIDAttributes
                        ' already written to the ByRef feature stay on it, even though the method
                        ' returns Nothing.
                        If MyResult = MessageBoxResult.Cancel Then
                            cts?.Cancel()
                            MyReturn = Nothing
                            Return MyReturn
                        Else

                        End If
                    End If
                End If

                If InputArray.Length > 2 Then
                    ' X, Y and Z pass 3 as the second argument to ToMTAFormattedString, while the
                    ' I/J/K vector fields below use the one-argument form.
                    _CSVFeature.X = ClsCSVFeatures.ToMTAFormattedString(InputArray(2), 3)
                End If

                If InputArray.Length > 3 Then
                    _CSVFeature.Y = ClsCSVFeatures.ToMTAFormattedString(InputArray(3), 3)
                End If

                If InputArray.Length > 4 Then
                    _CSVFeature.Z = ClsCSVFeatures.ToMTAFormattedString(InputArray(4), 3)
                End If

                ' I, J and K change only when their field is non-empty, so a blank field keeps any
                ' earlier value; each one is also copied to its Unflipped string and, as a double,
                ' to UnflippedSurfaceVector, which keeps the value as parsed next to I.
                If InputArray.Length > 5 AndAlso Not String.IsNullOrEmpty(InputArray(5)) Then
                    _CSVFeature.I = ClsCSVFeatures.ToMTAFormattedString(InputArray(5))
                    _CSVFeature.IUnflipped = _CSVFeature.I
                    _CSVFeature.UnflippedSurfaceVector.I = ClsCSVFeatures.ToDouble(_CSVFeature.I)
                End If

                If InputArray.Length > 6 AndAlso Not String.IsNullOrEmpty(InputArray(6)) Then
                    _CSVFeature.J = ClsCSVFeatures.ToMTAFormattedString(InputArray(6))
                    _CSVFeature.JUnflipped = _CSVFeature.J
                    _CSVFeature.UnflippedSurfaceVector.J = ClsCSVFeatures.ToDouble(_CSVFeature.J)
                End If

                If InputArray.Length > 7 AndAlso Not String.IsNullOrEmpty(InputArray(7)) Then
                    _CSVFeature.K = ClsCSVFeatures.ToMTAFormattedString(InputArray(7))
                    _CSVFeature.KUnflipped = _CSVFeature.K
                    _CSVFeature.UnflippedSurfaceVector.K = ClsCSVFeatures.ToDouble(_CSVFeature.K)
                End If

                If InputArray.Length > 8 Then
                    ' Fields 8 to 10 are stored as raw text with no numeric conversion.
                    _CSVFeature.Attr1 = InputArray(8)
                End If

                If InputArray.Length > 9 Then
                    _CSVFeature.Var1 = InputArray(9)
                End If

                If InputArray.Length > 10 Then
                    _CSVFeature.Var2 = InputArray(10)
                End If

                ' Unlike I, J and K, an I1/J1/K1 column that is present but blank is stored as an
                ' empty string, which clears any earlier value; only non-blank text goes through
                ' ToMTAFormattedString.
                If InputArray.Length > 11 Then
                    If Not String.IsNullOrWhiteSpace(InputArray(11)) Then
                        _CSVFeature.I1 = ClsCSVFeatures.ToMTAFormattedString(InputArray(11))
                    Else
                        _CSVFeature.I1 = InputArray(11)
                    End If
                    _CSVFeature.I1Unflipped = _CSVFeature.I1
                End If

                If InputArray.Length > 12 Then
                    If Not String.IsNullOrWhiteSpace(InputArray(12)) Then
                        _CSVFeature.J1 = ClsCSVFeatures.ToMTAFormattedString(InputArray(12))
                    Else
                        _CSVFeature.J1 = InputArray(12)
                    End If
                    _CSVFeature.J1Unflipped = _CSVFeature.J1
                End If

                If InputArray.Length > 13 Then
                    If Not String.IsNullOrWhiteSpace(InputArray(13)) Then
                        _CSVFeature.K1 = ClsCSVFeatures.ToMTAFormattedString(InputArray(13))
                    Else
                        _CSVFeature.K1 = InputArray(13)
                    End If
                    _CSVFeature.K1Unflipped = _CSVFeature.K1
                End If

                If InputArray.Length > 14 Then
                    ' Fields 14 to 16 are stored as raw text.
                    _CSVFeature.Orient = InputArray(14)
                End If

                If InputArray.Length > 15 Then
                    _CSVFeature.TOLName = InputArray(15)
                End If

                If InputArray.Length > 16 Then
                    _CSVFeature.Thick = InputArray(16)
                End If

                If InputArray.Length > 17 Then
                    _CSVFeature.LanromexIDAttributes.PartRev = InputArray(17)
                End If

                If InputArray.Length > 18 Then
                    _CSVFeature.LanromexIDAttributes.Info = InputArray(18)
                End If


                If InputArray.Length > 19 Then
                    ' Level is stored first and then passed to
                    ' AddLevelInformationFromLevelInputString, together with _Operation, which
                    ' copies the level information onto the feature.
                    _CSVFeature.LanromexIDAttributes.Level = InputArray(19)

                    '' COPY INFO FROM LEVEL TO CSV
                    _CSVFeature.LanromexIDAttributes.AddLevelInformationFromLevelInputString(_CSVFeature, _CSVFeature.LanromexIDAttributes.Level, _Operation)
                End If

                If InputArray.Length > 20 Then
                    ' Flags are handled the same way: stored, then given to
                    ' KFieldsPerFeature.CreateInstanceFromInputString with the feature and
                    ' _Operation.
                    _CSVFeature.LanromexIDAttributes.Flags = InputArray(20)

                    '' COPY INFO FROM FLAGS TO CSV
                    Call _CSVFeature.LanromexIDAttributes.KFieldsPerFeature.CreateInstanceFromInputString(_CSVFeature, _CSVFeature.LanromexIDAttributes.Flags, _Operation)
                End If

                If InputArray.Length > 21 Then
                    _CSVFeature.LanromexIDAttributes.PartName = InputArray(21)
                End If

                If InputArray.Length > 22 Then
                    _CSVFeature.LanromexIDAttributes.PartNumber = InputArray(22)
                End If

                If InputArray.Length > 23 Then
                    ' Fields after index 23 are read by no branch, so they are ignored.
                    _CSVFeature.LanromexIDAttributes.FuncArea = InputArray(23)
                End If

                ' Reached only when every present field was handled without an exception.
                MyReturn = _CSVFeature
            Catch ex As Exception
                ' Any exception is shown as a warning and the method returns Nothing; fields set
                ' before the failure stay on the feature.
                Call MessageBox.Show(ex.Message, MyMethod, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return MyReturn
        End Function

    End Class
    ''' <summary>
    ''' clsErrorWarningMessage
    ''' </summary>
    ''' <remarks></remarks>
    Public Class clsErrorWarningMessage

        ''' <summary>
        ''' Set only by the status-feature constructor; CSVFeature reads through it.
        ''' </summary>
        Private _StatusFeature As ClsStatusFeature
        Private _ID As String
        Private _Line As Integer
        Private _Description As String
        Private _AdditionalInformation As String
        Private _Type As Integer
        Private _File As String

        ''' <summary>
        ''' This constructor takes the values directly and leaves StatusFeature as Nothing, so
        ''' CSVFeature returns Nothing for such records.
        ''' </summary>
        Sub New(ID As String, Line As Integer, Description As String, Type As Integer, File As String, Optional AdditionalInformation As String = "")
            _ID = ID
            _Line = Line
            _Description = Description
            _Type = Type
            _File = File
            _AdditionalInformation = AdditionalInformation
        End Sub


        ''' <summary>
        ''' The values are copied once from the status feature and its CSV feature; later changes to
        ''' either object do not reach ID, Line, Description, Type, File or AdditionalInformation.
        ''' </summary>
        Sub New(ByVal _StatusFeature As ClsStatusFeature)
            Dim MyMethod As String = String.Format("{0} - Sub New()", NameOf(clsErrorWarningMessage))

            Try
                ' Must be assigned before the reads below, because CSVFeature reads it; if the
                ' status feature or its CSV feature is Nothing, the first read throws, and the
                ' fields after that point keep their defaults.
                Me.StatusFeature = _StatusFeature
                Me._ID = Me.CSVFeature.CSVFeatureName
                Me._Line = Me.CSVFeature.LineNumberInCSVFile
                Me._Description = Me.StatusFeature.Description
                ' The status type is stored as its integer value through CInt.
                Me._Type = CInt(Me.StatusFeature.Type)
                Me._File = Me.CSVFeature.CSVFileName
                Me._AdditionalInformation = Me.StatusFeature.AdditionalInformation

            Catch ex As Exception
                Call MessageBox.Show(ex.Message, MyMethod, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

        End Sub

        ''' <summary>
        ''' Returns Nothing when no status feature is attached, instead of throwing.
        ''' </summary>
        Public ReadOnly Property CSVFeature As ClsCSVFeature
            Get
                Dim Myreturn As ClsCSVFeature = Nothing
                If Not Me.StatusFeature Is Nothing Then Myreturn = Me.StatusFeature.CSVFeature
                Return Myreturn
            End Get
        End Property

        Public Property StatusFeature As ClsStatusFeature
            Get
                Return Me._StatusFeature
            End Get

            Set(ByVal value As ClsStatusFeature)
                Me._StatusFeature = value
            End Set
        End Property

        ''' <summary>
        ''' The setters change only this record's own copy, never the status feature.
        ''' </summary>
        Public Property ID As String

            Get
                Return Me._ID
            End Get
            Set(ByVal value As String)
                Me._ID = value
            End Set
        End Property

        Public Property Line As Integer

            Get
                Return Me._Line
            End Get
            Set(ByVal value As Integer)
                Me._Line = value
            End Set
        End Property

        Public Property Description As String

            Get
                Return Me._Description
            End Get
            Set(ByVal value As String)
                Me._Description = value
            End Set
        End Property

        Public Property AdditionalInformation As String

            Get
                Return Me._AdditionalInformation
            End Get
            Set(ByVal value As String)
                Me._AdditionalInformation = value
            End Set
        End Property

        Public Property Type As Integer
            Get
                Return Me._Type
            End Get
            Set(ByVal value As Integer)
                Me._Type = value
            End Set
        End Property

        Public Property File As String
            Get
                Return Me._File
            End Get
            Set(ByVal value As String)
                Me._File = value
            End Set
        End Property
    End Class

#Region "Overrides ClsCSVFeature"
    Partial Public Class ClsCSVFeature
        Implements ICloneable, INotifyPropertyChanged, ICSVFeature

        ''' <summary>
        ''' Converts a given string-value to a double value.
        ''' </summary>
        ''' <param name="_Dictionary"></param>
        ''' <param name="_key"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function ConvertToDouble(_Dictionary As Dictionary(Of String, String), _key As String) As Double

            ' Returns 0.0 when the dictionary is Nothing, the key is empty or missing, the value
            ' is not numeric, or the conversion throws; the caller cannot tell any of these apart
            ' from a real zero.
            Dim MyReturn As Double = 0.0

            Try

                If _Dictionary Is Nothing OrElse String.IsNullOrEmpty(_key) Then
                    MyReturn = 0.0
                    Return MyReturn
                Else
                End If


                Dim InputString As String = Nothing

                If _Dictionary.TryGetValue(_key, InputString) Then
                    ' Commas become dots before parsing with en-US rules, so the value "1,5" is
                    ' read as 1.5 whatever the current culture is.
                    InputString = InputString.Replace(CChar(","), CChar("."))

                    If IsNumeric(InputString) Then
                        MyReturn = System.Convert.ToDouble(InputString, Globalization.CultureInfo.GetCultureInfo("en-US").NumberFormat)
                    Else
                    End If
                End If
            Catch ex As Exception
                ' The caption includes the feature name, so the message shows which feature's
                ' value failed.
                Dim MyMethod As String = String.Format("{0}{1}{2}{3} - {4}", ConstClassName, vbCrLf, vbCrLf, Me.CSVFeatureName, "ConvertToDouble")
                Call MessageBox.Show(ex.Message, MyMethod, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return MyReturn
        End Function

        ''' <summary>
        ''' ConvertToFormattedString
        ''' </summary>
        ''' <param name="sValue"></param>
        ''' <param name="Place"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function ConvertToFormattedString(sValue As String, Place As String) As String Implements ICSVFeature.ConvertToFormattedString
            Dim MyReturn As String = String.Empty
            ' The caller's text is kept because sValue is changed below, and the error message
            ' shows the value as it was passed in.
            Dim MyOriginalProposedValue As String = sValue

            Try
                ' Nothing or empty input returns an empty string without any message.
                If String.IsNullOrEmpty(sValue) Then
                    MyReturn = String.Empty
                    Return MyReturn
                End If
                IsNumeric(sValue)
                '' // Prüfen, ob der Proposed Value überhaupt numerisch ist.
                If Not IsNumeric(sValue) Then
                    ' This is caught below, so a non-numeric value shows a warning and the method
                    ' returns an empty string.
                    Throw New Exception(String.Format("{0} is not a numeric value", sValue))
                End If
                '" // ersetzen
                sValue = sValue.Replace(CChar(","), CChar("."))
                ' "F" plus Place forms a fixed-point format; for example sValue "2,5" with Place
                ' "3" becomes "2.5", then 2.5, then "2.500", and ToString uses the current
                ' culture's decimal separator in its output.
                Dim MyCultureInfo = Globalization.CultureInfo.CurrentCulture
                '' // Den Dezimaltrennernzeichen entsprechend zurückgeben
                MyReturn = System.Convert.ToDouble(sValue, Globalization.CultureInfo.GetCultureInfo("en-US").NumberFormat).ToString("F" & Place)
            Catch ex As Exception
                Dim MyMethod As String = String.Format("{0} - {1}(sValue,sDecimals)", ConstClassName, "ConvertToFormattedString")
                ' The message shows the error text, the original value and the feature ID,
                ' separated by blank lines.
                Call MessageBox.Show(String.Format("{0}{1}{1}{2}{1}{1}{3}", ex.Message, Environment.NewLine, MyOriginalProposedValue, Me.ID), MyMethod, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return MyReturn
        End Function


        ''' <summary>
        ''' ConvertToFormattedString
        ''' </summary>
        ''' <param name="_Dictionary"></param>
        ''' <param name="_Key"></param>
        ''' <param name="sDecimals"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function ConvertToFormattedString(_Dictionary As Dictionary(Of String, String), _Key As String, sDecimals As String) As String

            ' Returns an empty string when the dictionary is Nothing, the key is empty or missing,
            ' or the value is not numeric; unlike the single-value overload, a non-numeric value
            ' gives no message.
            Dim MyReturn As String = String.Empty

            Try

                If _Dictionary Is Nothing OrElse String.IsNullOrEmpty(_Key) Then
                    MyReturn = String.Empty
                    Return MyReturn
                Else
                End If


                Dim InputString As String = Nothing

                If _Dictionary.TryGetValue(_Key, InputString) Then
                    ' Uses the same comma-to-dot change and en-US parse as the other overload, so
                    ' the value "0,25" with sDecimals "1" is formatted by ToString("F1") in the
                    ' current culture.
                    InputString = InputString.Replace(CChar(","), CChar("."))
                    Dim MyCultureInfo = Globalization.CultureInfo.CurrentCulture

                    If IsNumeric(InputString) Then
                        MyReturn = System.Convert.ToDouble(InputString, Globalization.CultureInfo.GetCultureInfo("en-US").NumberFormat).ToString("F" & sDecimals)
                    Else
                    End If
                End If
            Catch ex As Exception
                Dim MyMethod As String = String.Format("{0} - {1}", ConstClassName, "ConvertToFormattedString")
                Call MessageBox.Show(ex.Message, MyMethod, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return MyReturn
        End Function

        ''' <summary>
        ''' Takes a property-grid entry and, when its value is one of the listed measurement types,
        ''' deletes the PCD group reached through that value's WStartGroup.
        ''' </summary>
        Private Sub Run_Command_RemoveVectorPointsFromPCD(obj As Object)
            Dim MyMethod As String = String.Format("{0} - {1}", ConstClassName, NameOf(Command_RemoveVectorPointsFromPCD))
            Try
                Dim lProperyEntry = TryCast(obj, PropertyEntry)
                ' A parameter that is not a PropertyEntry returns before the cursor is changed, so
                ' there is nothing to restore.
                If lProperyEntry Is Nothing Then Return
                Call SwitchCursor(Cursors.Wait)
                ' selectedValue is a member rather than a local, so it keeps the last entry's
                ' value after this method returns.
                selectedValue = lProperyEntry.Value

                ' The types are checked in order and every branch does the same deletion; a value
                ' of any unlisted type falls through with nothing deleted, and a Nothing
                ' WStartGroup makes the ?. skip the call.
                If (TypeOf selectedValue Is VWLochmessung.ClsMessungHoleTELRILIN) Then
                    Dim temp As VWLochmessung.ClsMessungHoleTELRILIN = TryCast(selectedValue, VWLochmessung.ClsMessungHoleTELRILIN)
                    ' Remove SCC-Measure PCD Code (if Exists)
                    temp.WStartGroup?.Uid.Group.Delete()
                ElseIf TypeOf selectedValue Is VWLochmessung.ClsMessungPlungedHoleWithEdgePoints Then
                    Dim temp As VWLochmessung.ClsMessungPlungedHoleWithEdgePoints = TryCast(selectedValue, VWLochmessung.ClsMessungPlungedHoleWithEdgePoints)
                    ' Remove SCC-Measure PCD Code (if Exists)
                    temp.WStartGroup?.Uid.Group.Delete()
                ElseIf TypeOf selectedValue Is VWLochmessung.ClsMessungLayoutFeature Then
                    Dim temp As VWLochmessung.ClsMessungLayoutFeature = TryCast(selectedValue, VWLochmessung.ClsMessungLayoutFeature)
                    ' Remove SCC-Measure PCD Code (if Exists)
                    temp.WStartGroup?.Uid.Group.Delete()
                ElseIf TypeOf selectedValue Is VWLochmessung.ClsMessungLayoutSchnittebenen Then
                    Dim temp As VWLochmessung.ClsMessungLayoutSchnittebenen = TryCast(selectedValue, VWLochmessung.ClsMessungLayoutSchnittebenen)
                    ' Remove SCC-Measure PCD Code (if Exists)
                    temp.WStartGroup?.Uid.Group.Delete()
                ElseIf TypeOf selectedValue Is VWLochmessung.ClsVWHits Then
                    Dim temp As VWLochmessung.ClsVWHits = TryCast(selectedValue, VWLochmessung.ClsVWHits)
                    ' Remove SCC-Measure PCD Code (if Exists)
                    temp.WStartGroup?.Uid.Group.Delete()
                ElseIf TypeOf selectedValue Is VWLochmessung.ClsVWEdgePoints Then
                    Dim temp As VWLochmessung.ClsVWEdgePoints = TryCast(selectedValue, VWLochmessung.ClsVWEdgePoints)
                    ' Remove SCC-Measure PCD Code (if Exists)
                    temp.WStartGroup?.Uid.Group.Delete()
                ElseIf TypeOf selectedValue Is VWLochmessung.ClsVectorPoints Then
                    Dim temp As VWLochmessung.ClsVectorPoints = TryCast(selectedValue, VWLochmessung.ClsVectorPoints)
                    ' Remove SCC-Measure PCD Code (if Exists)
                    temp.WStartGroup?.Uid.Group.Delete()
                ElseIf TypeOf selectedValue Is VWLochmessung.ClsSchnittebenen Then
                    Dim temp As VWLochmessung.ClsSchnittebenen = TryCast(selectedValue, VWLochmessung.ClsSchnittebenen)
                    ' Remove SCC-Measure PCD Code (if Exists)
                    temp.WStartGroup?.Uid.Group.Delete()
                End If
                ' The cursor is reset on the normal path and again in the Catch, so a failed
                ' deletion does not leave the wait cursor showing.
                Call SwitchCursor(Cursors.Arrow)

            Catch ex As Exception

                Call SwitchCursor(Cursors.Arrow)
                Call MessageBox.Show(ex.Message, MyMethod, MessageBoxButton.OK, MessageBoxImage.Warning)

            End Try

        End Sub

        ''' <summary>
        ''' The command is created on first read and cached in _Command_CreateHitPattern; its
        ''' CanExecute always returns True, so it stays enabled whatever the feature's state.
        ''' </summary>
        Public ReadOnly Property Command_CreateHitPattern As nRelayCommand.RelayCommand

            Get
                Dim lCSVFeature As ClsCSVFeature = Nothing

                If _Command_CreateHitPattern Is Nothing Then
                    _Command_CreateHitPattern = New nRelayCommand.RelayCommand(Sub(obj As Object)
                                                                                   Dim MyMethod As String = String.Format(Globalization.CultureInfo.CurrentCulture, "{0} - {1}", ConstClassName, "Command_CreateHitPattern")
                                                                                   Try
                                                                                       ' The command parameter must be a ClsCSVFeature,
                                                                                       ' otherwise the ArgumentNullException is shown as a
                                                                                       ' warning; the hit pattern is built from the
                                                                                       ' parameter but stored on Me.
                                                                                       lCSVFeature = TryCast(obj, ClsCSVFeature)
                                                                                       If lCSVFeature Is Nothing Then Throw New ArgumentNullException("CSVFeature Is Nothing")
                                                                                       Call SwitchCuror(Cursors.Wait)
                                                                                       Call SendProgressBarTwo("Calculating measurement points ...", True, Visibility.Visible)
                                                                                       Dim x = Me.Hitpattern
                                                                                       ' Replaces any earlier hit pattern on this feature,
                                                                                       ' and only after that is the new one marked for
                                                                                       ' display in the UI.
                                                                                       Me.Hitpattern = New VWLochmessung.ClsHitPattern(lCSVFeature)
                                                                                       Me.Hitpattern.VWLochMessung.IsAnzeigenImUI = True
                                                                                   Catch ex As Exception
                                                                                       Call MessageBox.Show(ex.Message, MyMethod, MessageBoxButton.OK, MessageBoxImage.Warning)
                                                                                   Finally
                                                                                       ' The Finally hides the progress bar and resets the
                                                                                       ' cursor even when the parameter check fails before
                                                                                       ' the wait cursor was set.
                                                                                       Call SendProgressBarTwo(String.Empty, False, Visibility.Hidden)
                                                                                       Call SwitchCuror(Cursors.Arrow)
                                                                                   End Try
                                                                               End Sub, Function(obj As Object) True)
                End If
                Return _Command_CreateHitPattern
            End Get
        End Property


        ''' <summary>
        ''' Only sends a SwitchCursor message; the cursor changes only if some recipient is
        ''' registered with WeakReferenceMessenger.Default.
        ''' </summary>
        Private Sub SwitchCuror(_Cursor As Cursor)
            Dim MyMethod As String = String.Format(Globalization.CultureInfo.CurrentCulture, "{0} - {1}", ConstClassName, "SwitchCuror")

            Try
                Dim oMsg As New SwitchCursor(_Cursor)
                WeakReferenceMessenger.Default.Send(oMsg)

            Catch ex As Exception
                Call MessageBox.Show(ex.Message, MyMethod, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub


        ''' <summary>
        ''' Builds a new status-bar info for the second progress bar and sends it as an
        ''' UpdateStatusBarMessage; any exception here is discarded, so a status update never stops
        ''' the caller.
        ''' </summary>
        Private Sub SendProgressBarTwo(text As String, isIndeterminate As Boolean, visibility As Visibility)

            Try
                Dim MyProgressbarInfo As ClsStatusBarInfo = New ClsStatusBarInfo()
                MyProgressbarInfo.ProgressbarTwo.Visibility = visibility
                MyProgressbarInfo.ProgressbarTwo.IsIndeterminate = isIndeterminate
                MyProgressbarInfo.Message = text
                WeakReferenceMessenger.Default.Send(New UpdateStatusBarMessage(MyProgressbarInfo))

            Catch e As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Cached like Command_CreateHitPattern, but Execute only replaces Hitpattern; it changes
        ''' no cursor or progress bar and does not mark the pattern for display.
        ''' </summary>
        Public ReadOnly Property Command_ExamineIG As nRelayCommand.RelayCommand
            Get
                Dim lCSVFeature As ClsCSVFeature = Nothing

                If _Command_ExamineIG Is Nothing Then
                    _Command_ExamineIG = New nRelayCommand.RelayCommand(Sub(obj As Object)
                                                                            Dim MyMethod As String = String.Format(Globalization.CultureInfo.CurrentCulture, "{0} - {1}", ConstClassName, "Command_CreateHitPattern")
                                                                            Try
                                                                                lCSVFeature = TryCast(obj, ClsCSVFeature)
                                                                                If lCSVFeature Is Nothing Then Throw New ArgumentNullException("CSVFeature Is Nothing")

                                                                                ' The ArgumentNullException above makes a
                                                                                ' non-feature parameter show a warning instead of
                                                                                ' building a pattern.
                                                                                Me.Hitpattern = New VWLochmessung.ClsHitPattern(lCSVFeature)
                                                                            Catch ex As Exception
                                                                                Call MessageBox.Show(ex.Message, MyMethod, MessageBoxButton.OK, MessageBoxImage.Warning)
                                                                            End Try
                                                                        End Sub, Function(obj As Object)
                                                                                     ' CanExecute has a side effect. For an IG feature it
                                                                                     ' creates TELRILINAttributes with IsExaminePlungedHole
                                                                                     ' set the first time the binding asks, so the
                                                                                     ' attributes exist before Execute runs. Any other
                                                                                     ' EnumVWMP disables the command and leaves
                                                                                     ' TELRILINAttributes untouched.
                                                                                     If Me.EnumVWMP = ENUM_VWMP.IG Then
                                                                                         If Me.TELRILINAttributes Is Nothing Then Me.TELRILINAttributes = New ClsTELRILINAttributes(Me) With {.IsExaminePlungedHole = True}
                                                                                         Return True
                                                                                     Else
                                                                                         Return False
                                                                                     End If
                                                                                 End Function)
                End If
                Return _Command_ExamineIG
            End Get

        End Property

        ''' <summary>
        ''' Raises PropertyChanged with the given name; derived classes can override it to add
        ''' behavior around the notification.
        ''' </summary>
        Protected Overridable Sub OnPropertyChanged(propertyName As String)

            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))

        End Sub

        Enum ENUM_WRITEPOPOINTCASE
            NotDefined = 0
            IsReferencedByVCButMeasuredInsideAContourPoint = 1

        End Enum


    End Class

#End Region

End Namespace
