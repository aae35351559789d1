' Builds, at runtime, one object per measured-feature record, with public properties generated
' from a dictionary's keys. BuildDynamicTypeWithProperties defines a new dynamic assembly and
' type, and calls BuildProperty to emit a backing field and get/set accessors for "No" (Int32) and
' for each non-empty key (String). It then instantiates the type and fills the properties by
' reflection. Dots in keys become double underscores, and both property definition and
' InvokeMember apply the same replacement. Values for the three IPE origin keys pass through
' ReduceDecimalPlaces, and all values then pass through FormatDoubleNumbers. Failures show a
' warning message box instead of throwing.
Imports System.Globalization
Imports System.Reflection
Imports System.Reflection.Emit
Imports System.Windows
Imports Common.WpfCustomControlLib

Namespace ViewModel

Public NotInheritable Class MeasuredFeatureDataFactory

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Each call defines a fresh assembly and a fresh MeasuredFeatureData type, so objects from
    ''' different calls never share a Type even when their keys are identical. iIndex ends up in No,
    ''' and Nothing is returned if any step throws.
    ''' </summary>
    Public Shared Function BuildDynamicTypeWithProperties(ByVal _Dictionary As Dictionary(Of String, String), iIndex As Integer) As Object

        Dim myDynamicInstance As Object = Nothing

        Try

            'Create an assembly
            Dim myAssemblyName As New AssemblyName()
            myAssemblyName.Name = "MyDynamicAssembly"

            'Create a dynamic assembly
            Dim myAsseblyBuilder As AssemblyBuilder = AssemblyBuilder.DefineDynamicAssembly(myAssemblyName, AssemblyBuilderAccess.Run)

            'Create a dynamic module
            Dim myModuleBuilder As ModuleBuilder = myAsseblyBuilder.DefineDynamicModule(myAssemblyName.Name)

            'Create a type
            Dim myTypeBuilder As TypeBuilder = myModuleBuilder.DefineType("MeasuredFeatureData", TypeAttributes.Public)

            BuildProperty("No",
                          myTypeBuilder,
                          GetType(Int32))

            Dim sPropertyName As String = String.Empty

            For Each vKey As String In _Dictionary.Keys
                If Not String.IsNullOrEmpty(vKey) Then BuildProperty(vKey,
                                                                     myTypeBuilder,
                                                                     GetType(String))

            Next

            ' CreateType finalizes the type, and no members can be added after it, so every
            ' property must already be defined by the loop above.
            Dim myType As Type = myTypeBuilder.CreateType()
            Dim myInstance As Object = Activator.CreateInstance(myType)

            Dim sKey As String
            For Each kvp In _Dictionary
                ' Must match the renaming in BuildProperty, or InvokeMember cannot find the
                ' setter; for example, key IPE.Origin.X sets the property IPE__Origin__X.
                sKey = kvp.Key.Replace(".", "__")

                If Not String.IsNullOrEmpty(sKey) Then

                    Dim sRawValue As String = kvp.Value
                    ' The origin check uses the original dotted key, not sKey; for example,
                    ' 12.345678 becomes 12.3457 before padding.
                    If IsOriginColumn(kvp.Key) Then sRawValue = ReduceDecimalPlaces(sRawValue, 4)

                    Dim sValue = FormatDoubleNumbers(sRawValue)
                    ' SetProperty invokes the generated set_ accessor with sValue as its single
                    ' argument.
                    myType.InvokeMember(sKey, BindingFlags.SetProperty, Nothing, myInstance, New Object() {sValue})

                End If
            Next

            ' No is typed Int32, so iIndex is passed as a number rather than formatted text.
            myType.InvokeMember("No", BindingFlags.SetProperty, Nothing, myInstance, New Object() {iIndex})

            myDynamicInstance = myInstance

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "MeasuredFeatureDataFactory - BuildDynamicTypeWithProperties", MessageBoxButton.OK, MessageBoxImage.Warning)

        End Try

        Return myDynamicInstance

    End Function

    ''' <summary>
    ''' Emits a private field named "_" plus the name, and public get_/set_ methods that read or
    ''' write that field, then attaches them to a property of the given type. The name used is the
    ''' input with every dot replaced by a double underscore.
    ''' </summary>
    Private Shared Sub BuildProperty(ByVal _PropertyName As String, ByVal myTypeBuilder As TypeBuilder, ByVal _PropertyType As Type)

        Try

            Dim sReplace As String = _PropertyName.Replace(".", "__")
            Dim t As Type = _PropertyType

            ' An empty name hits Debugger.Break and returns without defining anything; a Nothing
            ' name has already thrown in Replace above and is reported by the Catch.
            If String.IsNullOrEmpty(_PropertyName) Then
                Debugger.Break()
                Return
            End If

            ' SpecialName and HideBySig mark these methods as property accessors, the same way
            ' compilers emit them.
            Dim getSetAttributes = MethodAttributes.Public Or MethodAttributes.SpecialName Or
                                   MethodAttributes.HideBySig

            'private field
            Dim myFieldBuilder As FieldBuilder = myTypeBuilder.DefineField("_" & sReplace,
                                                                           t,
                                                                           FieldAttributes.Private)

            ' public property
            Dim propertyBuilder As PropertyBuilder = myTypeBuilder.DefineProperty(sReplace,
                                                                                  PropertyAttributes.HasDefault,
                                                                                  t,
                                                                                  Nothing)

            'Define PROPERTY's GET method (getProperty)
            Dim getPropertyBuilder As MethodBuilder = myTypeBuilder.DefineMethod("get_" & sReplace,
                                                                                 getSetAttributes,
                                                                                 t,
                                                                                 Type.EmptyTypes)

            Dim getIL As ILGenerator = getPropertyBuilder.GetILGenerator()
            ' Getter IL loads this (argument 0), reads the private field from it and returns the
            ' value.
            getIL.Emit(OpCodes.Ldarg_0)
            getIL.Emit(OpCodes.Ldfld, myFieldBuilder)
            getIL.Emit(OpCodes.Ret)

            'Define PROPERTY's SET method (setProperty)
            Dim setPropertyBuilder As MethodBuilder = myTypeBuilder.DefineMethod("set_" & sReplace,
                                                                                 getSetAttributes, Nothing,
                                                                                 New Type() {t})


            Dim setIL As ILGenerator = setPropertyBuilder.GetILGenerator()
            ' Setter IL loads this and the incoming value (argument 1), stores the value into the
            ' field and returns.
            setIL.Emit(OpCodes.Ldarg_0)
            setIL.Emit(OpCodes.Ldarg_1)
            setIL.Emit(OpCodes.Stfld, myFieldBuilder)
            setIL.Emit(OpCodes.Ret)

            'Define PROPERTY
            propertyBuilder.SetGetMethod(getPropertyBuilder)
            ' Without these two calls the property would have no accessors, and InvokeMember with
            ' SetProperty would fail for it.
            propertyBuilder.SetSetMethod(setPropertyBuilder)

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "MeasuredFeatureDataFactory - BuildProperty", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try


    End Sub

    ''' <summary>
    ''' Right-aligns numeric text by padding the part before the first '.' or ',' to at least seven
    ''' characters, keeping the fraction exactly as written. For example, '12.5' becomes five spaces
    ''' plus '12.5', and '1234' becomes three spaces plus '1234'. Nothing, empty or non-numeric
    ''' input comes back unchanged.
    ''' </summary>
    Public Shared Function FormatDoubleNumbers(ByVal sValue As String) As String

        Dim sFormattedValue As String = sValue

        Try

            If String.IsNullOrEmpty(sValue) Then
                Return sValue
            End If

            ' Wert parsen
            Dim dValue As Double = 0.0
            ' Parsing uses the current culture and only decides whether to pad; dValue is not used
            ' afterwards. Integer parts longer than seven characters stay whole, because PadLeft
            ' never shortens.
            If Not Double.TryParse(sValue, dValue) = True Then
                Return sValue
            End If

            ' Dezimaltrennzeichen finden (, oder .)
            Dim index As Integer = sValue.IndexOfAny(New Char() {"."c, ","c})

            ' Only the first separator counts, so for '1,234.5' the integer part is just '1'.
            If index >= 0 Then
                ' Vorkommateil (links des Trennzeichens)
                Dim sIntegerPart As String = sValue.Substring(0, index)
                ' Alles ab dem Trennzeichen (Originalzustand)
                Dim sFractionalPart As String = sValue.Substring(index)

                ' Textfeld rechts ausrichten
                sFormattedValue = sIntegerPart.PadLeft(7) & sFractionalPart

            Else
                ' Keine Dezimalstelle: rechtsbündig auf 7 Zeichen füllen
                sFormattedValue = sValue.PadLeft(7)

            End If

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "MeasuredFeatureDataFactory - FormatDouble", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return sFormattedValue

    End Function

    ''' <summary>
    ''' Exact, case-insensitive match on the raw dotted key: 'ipe.origin.y' matches, but
    ''' 'IPE__Origin__Y' does not.
    ''' </summary>
    Private Shared Function IsOriginColumn(ByVal sKey As String) As Boolean

        Return String.Equals(sKey, "IPE.Origin.X", StringComparison.OrdinalIgnoreCase) OrElse
               String.Equals(sKey, "IPE.Origin.Y", StringComparison.OrdinalIgnoreCase) OrElse
               String.Equals(sKey, "IPE.Origin.Z", StringComparison.OrdinalIgnoreCase)

    End Function

    ''' <summary>
    ''' Rounds text to iDecimals digits after the first '.' or ',' only when it has more than that,
    ''' and keeps the separator the input used. With 4 decimals, '1,234567' is normalized to
    ''' '1.234567', rounded to 1.2346, formatted as '1.2346' and returned as '1,2346'. '1.23' is
    ''' returned unchanged.
    ''' </summary>
    Private Shared Function ReduceDecimalPlaces(ByVal sValue As String, ByVal iDecimals As Integer) As String

        Dim sReducedValue As String = sValue

        Try

            If String.IsNullOrEmpty(sValue) Then
                Return sValue
            End If

            ' Dezimaltrennzeichen finden (. oder ,)
            Dim iSeparatorIndex As Integer = sValue.IndexOfAny(New Char() {"."c, ","c})

            If iSeparatorIndex < 0 Then
                Return sValue
            End If

            ' Counts every character after the separator, including any exponent or trailing text.
            Dim iDecimalsFound As Integer = sValue.Length - iSeparatorIndex - 1

            If iDecimalsFound <= iDecimals Then
                Return sValue
            End If

            Dim cSeparator As Char = sValue(iSeparatorIndex)

            ' Runden (kulturinvariant, immer Punkt als Trennzeichen)
            Dim sNormalized As String = sValue.Replace(","c, "."c)
            Dim dValue As Double = 0.0

            ' Parsing with the invariant culture after turning ',' into '.' makes the result
            ' independent of the UI culture. Text that still fails, such as '1,234.56789' with two
            ' separators, is returned unchanged.
            If Not Double.TryParse(sNormalized, NumberStyles.Float, CultureInfo.InvariantCulture, dValue) Then
                Return sValue
            End If

            ' Without a MidpointRounding argument, Math.Round sends exact midpoints to the even
            ' neighbour.
            Dim dRounded As Double = Math.Round(dValue, iDecimals)

            ' The "F" format always yields exactly iDecimals digits, and Replace then restores the
            ' input's own separator character.
            sReducedValue = dRounded.ToString("F" & CStr(iDecimals), CultureInfo.InvariantCulture).Replace("."c, cSeparator)

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "MeasuredFeatureDataFactory - ReduceDecimalPlaces", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return sReducedValue

    End Function

End Class

End Namespace
