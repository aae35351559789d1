Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text.Json
Imports System.Text.Json.Serialization
Imports System.Text.Json.Serialization.Metadata
Imports System.Windows

Namespace ProcessINSFile

    ''' <summary>
    ''' ViewModel-safe JSON type info resolver.
    ''' Returns null for any type whose property graph cannot be introspected by
    ''' System.Text.Json (COM interop types, ViewModel-layer types, PCDLRN runtime
    ''' callable wrappers) so the serializer treats them as unit types and
    ''' skips them silently instead of crashing.
    ''' </summary>
    Friend Class ComSafeTypeInfoResolver_MELBEREN
        Implements IJsonTypeInfoResolver

        ''' <summary>
        ''' One default resolver serves every type that passes the checks below; its result is then
        ''' pruned or, if it throws, replaced.
        ''' </summary>
        Private Shared ReadOnly s_default As New DefaultJsonTypeInfoResolver()

        ''' <summary>
        ''' Returning Nothing gives System.Text.Json no metadata for the type, and the serializer
        ''' throws NotSupportedException when it reaches it. ADObjectCloner catches that exception
        ''' separately.
        ''' </summary>
        Public Function GetTypeInfo(type As Type, options As JsonSerializerOptions) As JsonTypeInfo Implements IJsonTypeInfoResolver.GetTypeInfo
            ' Skip marshal-by-ref / unsafe-to-introspect types entirely.
            If type.IsByRef OrElse type.IsPointer OrElse type.IsByRefLike Then
                Return Nothing
            End If
            If type.IsGenericType AndAlso type.ContainsGenericParameters Then
                Return Nothing
            End If
            ' Ordinal prefix match, so every namespace starting with PCDLRN is rejected. Types in
            ' the global namespace have a Namespace of Nothing, hence the guard.
            If type.Namespace IsNot Nothing AndAlso type.Namespace.StartsWith("PCDLRN", StringComparison.Ordinal) Then
                Return Nothing
            End If

            Dim info As JsonTypeInfo
            Try
                ' If this throws, reflection-built metadata is used instead. If that also throws,
                ' the type gets Nothing.
                info = s_default.GetTypeInfo(type, options)
            Catch
                ' Some types crash the default resolver outright (e.g. RCW types whose
                ' COM interface throws during reflection). Build a safe name/value-only
                ' info via GetType().GetProperties().
                Try
                    Return BuildSafeTypeInfo(type, options)
                Catch
                    Return Nothing
                End Try
            End Try

            ' Remove sub-properties that can't be introspected (COM interop or PCDLRN types)
            ' so the serializer skips them silently instead of throwing.
            If info IsNot Nothing AndAlso info.Kind = JsonTypeInfoKind.Object Then
                ' Only Object-kind metadata has a property list to prune. Matches are collected
                ' with ToList first, because removing from info.Properties while enumerating it
                ' would break the loop.
                Dim propsToRemove = info.Properties _
                    .Where(Function(p) p.PropertyType IsNot Nothing AndAlso
                                        (p.PropertyType.IsByRef OrElse
                                         p.PropertyType.IsPointer OrElse
                                         p.PropertyType.IsByRefLike OrElse
                                         (p.PropertyType.Namespace IsNot Nothing AndAlso
                                          p.PropertyType.Namespace.StartsWith("PCDLRN", StringComparison.Ordinal)))) _
                    .ToList()
                For Each prop In propsToRemove
                    info.Properties.Remove(prop)
                Next
            End If

            Return info
        End Function

        ''' <summary>
        ''' Builds a JsonTypeInfo for <paramref name="type"/> using GetType().GetProperties().
        ''' Properties whose declared type cannot be introspected are skipped.
        ''' </summary>
        Private Shared Function BuildSafeTypeInfo(type As Type, options As JsonSerializerOptions) As JsonTypeInfo
            Dim info = JsonTypeInfo.CreateJsonTypeInfo(type, options)

            ' Public instance properties only. Fields are not added here, even though the options
            ' set IncludeFields.
            For Each prop In type.GetProperties(Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance)
                If Not prop.CanRead Then Continue For

                Dim pt = prop.PropertyType
                ' Skip COM interop/, generic parameters, or PCDLRN types
                If pt.IsByRef OrElse pt.IsPointer OrElse pt.IsByRefLike Then Continue For
                If pt.IsGenericType AndAlso pt.ContainsGenericParameters Then Continue For
                If pt.Namespace IsNot Nothing AndAlso pt.Namespace.StartsWith("PCDLRN", StringComparison.Ordinal) Then Continue For

                Try
                    Dim pi = prop ' capture for lambda
                    Dim jpi = info.CreateJsonPropertyInfo(pt, prop.Name)
                    jpi.Get = Function(obj) pi.GetValue(obj)
                    If prop.CanWrite Then jpi.Set = Sub(obj, value) pi.SetValue(obj, value)
                    info.Properties.Add(jpi)
                Catch
                    ' Skip properties whose value type cannot be resolved
                End Try
            Next

            Return info
        End Function
    End Class

    ''' <summary>
    ''' Every member is Shared and nothing is rethrown. NotSupportedException goes to Trace,
    ''' anything else to a message box, and the input is returned unchanged.
    ''' </summary>
    Public Class ADObjectCloner

        ' Shared JSON options used by all cloning / serialization operations below.
        ' WriteIndented = False   – compact output
        ' IncludeFields = True    – many of our classes expose key data as public fields
        '                           rather than properties.
        Private Shared ReadOnly s_opts As New JsonSerializerOptions With {
            .WriteIndented = False,
            .IncludeFields = True,
            .TypeInfoResolver = New ComSafeTypeInfoResolver_MELBEREN()
        }

        ''' <summary>
        ''' Previously, there were problems with the cloning of object using the BinaryFormatter
        ''' In the case that the Object was deserialized from another assembly!!!
        ''' System.Runtime.Serialization.SerializationException: Unable to get the Errors values. The Serialization Name For This Error Could not be found.
        '''   at System.Runtime.Serialization.Formatters.Binary.SerializationEventsCache.GetError(SerializationInfo info)
        ''' System.ArgumentNullException: Value cannot be null. Parameter name: entity
        '''   at System.Data.Entity.Utilities.Check.NotNull[T](T value, String parameterName)
        ''' However, the JSON deep copy cloning technique resolves these things. only if POCO entities and such are not present 
        ''' </summary>
        Public Shared Function DeepCopy(ByVal [Object] As Object) As Object
            ' Starts as the input reference, so after any failure the caller gets the same object
            ' back, not a copy.
            Dim CopyOfObject As Object = [Object]

            ' The round-trip uses the runtime type in both directions, so the result has the
            ' input's type. Instances shared inside the graph come back as separate copies.
            Try
                If [Object] Is Nothing Then
                    CopyOfObject = Nothing
                    Exit Try
                End If

                ' JSON round-trip: serialize to JSON, deserialize into the original runtime type.
                CopyOfObject = JsonSerializer.Deserialize(
                    JsonSerializer.Serialize([Object], [Object].GetType(), s_opts),
                    [Object].GetType(), s_opts)

            Catch notSupported As NotSupportedException
                ' A COM type survived to runtime (e.g. PCDLRN.SortedPoint at apply time).
                Trace.WriteLine("ADObjectCloner.DeepCopy fallback (COM type): " & notSupported.Message)
            Catch ex As Exception
                ' This covers other failures, including the JsonException raised when a
                ' back-reference cycle exceeds the default depth of 64.
                MessageBox.Show(ex.Message, "ADObjectCloner - DeepCopy()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
            Return CopyOfObject

        End Function

        ''' <summary>
        ''' Previously the method was implemented using the BinaryFormmater, and which success varies depending on the object type and the assembly from it was derived
        ''' </summary>
        Public Shared Function SerializeToByteArray(ByVal [Object] As Object) As Object
            ' On success this holds a Byte() of UTF-8 text: the type's assembly-qualified name, a line
            ' feed, then the JSON. On failure it stays the input object, so callers must check the type.
            Dim byteArray As Object = [Object]

            Try

                ' A Nothing input throws at GetType, which is shown in the message box, and
                ' Nothing is returned.
                byteArray = System.Text.Encoding.UTF8.GetBytes([Object].GetType().AssemblyQualifiedName & vbLf &
                    JsonSerializer.Serialize([Object], [Object].GetType(), s_opts))

            Catch notSupported As NotSupportedException
                ' A COM type survived to runtime (e.g. PCDLRN.SortedPoint at apply time).
                Trace.WriteLine("ADObjectCloner.SerializeToByteArray fallback (COM type): " & notSupported.Message)
            Catch ex As Exception
                MessageBox.Show(ex.Message, "ADObjectCloner - SerializeToByteArray()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
            Return byteArray

        End Function

        ''' <summary>
        ''' Previously the method was implemented using the BinaryFormmater, and which success varies depending on the object type and the assembly from it was derived
        ''' </summary>
        Public Shared Function DeserializeFromByteArray(ByVal by() As Byte) As Object
            Dim DeserializedObject As Object = by
            Try
                ' The type named on the first line is read back from the JSON after it. A Nothing
                ' array fails and returns Nothing.
                Dim content As String = System.Text.Encoding.UTF8.GetString(by)
                DeserializedObject = JsonSerializer.Deserialize(content.Substring(content.IndexOf(vbLf) + 1),
                    Type.GetType(content.Substring(0, content.IndexOf(vbLf)), True), s_opts)
            Catch ex As Exception
                MessageBox.Show(ex.Message, "ADObjectCloner - DeserializeFromByteArray()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
            Return DeserializedObject
        End Function


        ''' <summary>
        ''' Clone a special object which implements the AbstractFeature class
        ''' </summary>
        Public Shared Function Clone(ByVal [Object] As Object) As Object
            ' Any other type is returned as the same reference, not copied. The first matching
            ' branch wins.
            Dim CopyOfObject As Object = [Object]

            Try
                If [Object] Is Nothing Then
                    CopyOfObject = Nothing
                ElseIf TypeOf [Object] Is ICSVFeatures Then
                    CopyOfObject = CloneICSVFeatures(DirectCast([Object], ICSVFeatures))
                ElseIf TypeOf [Object] Is List(Of ClsCSVFeature) Then
                    ' Overload!
                    CopyOfObject = CloneCSVFeatureList(DirectCast([Object], List(Of ClsCSVFeature)))
                ElseIf TypeOf [Object] Is List(Of CSV_OPR) Then
                    ' Overload!
                    CopyOfObject = CloneOPRList(DirectCast([Object], List(Of CSV_OPR)))
                End If

            Catch notSupported As NotSupportedException
                ' A COM type survived to runtime – should not happen after extraction.
                Trace.WriteLine("ADObjectCloner.Clone fallback (COM type): " & notSupported.Message)
            Catch ex As Exception
                MessageBox.Show(ex.Message, "ADObjectCloner - Clone()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
            Return CopyOfObject

        End Function


        ''' <summary>
        ''' the ICSVFeatures list contains both the CSV_OPR items and the ClsCSVFeature items, which have to be cloned in two steps.
        ''' the CSV_OPR.CSVFeature.Clone() method produces a completely NEW ClsCSVFeature instance, which does not allow assigning the CSV_OPR.CloneFeature to the following ClsCSVFeature item.
        ''' </summary>
        ''' <param name="source">The source features collection to clone.</param>
        ''' <returns>A deep-cloned ICSVFeatures collection with preserved object relationships.</returns>
        Private Shared Function CloneICSVFeatures(ByVal source As ICSVFeatures) As ICSVFeatures
            ' Dictionary to map original ClsCSVFeature items to their clones
            Dim cloneMap As New Dictionary(Of ClsCSVFeature, ClsCSVFeature)(System.Collections.Generic.ReferenceEqualityComparer.Instance)


            ' Step 1: Clone all ClsCSVFeature items
            For Each feature As ICSVFeature In source
                If TypeOf feature Is ClsCSVFeature Then
                    Dim csvFeature As ClsCSVFeature = TryCast(feature, ClsCSVFeature)
                    ' The map compares by reference, so features that are distinct but Equal are
                    ' each cloned. A feature listed twice is cloned twice, and both positions get
                    ' the later clone.
                    cloneMap(csvFeature) = CloneCSVFeatureItem(csvFeature)
                End If
            Next

            ' Step 2: Build the cloned ICSVFeatures collection
            Dim result As New ICSVFeatures()
            ' Every feature is cloned before any operation is copied. This lets an operation link
            ' to a feature placed after it in the list.
            For Each feature As ICSVFeature In source
                If TypeOf feature Is ClsCSVFeature Then
                    Dim csvFeature As ClsCSVFeature = TryCast(feature, ClsCSVFeature)
                    result.Add(cloneMap(csvFeature))
                ElseIf TypeOf feature Is CSV_OPR Then
                    Dim oprItem As CSV_OPR = TryCast(feature, CSV_OPR)

                    ' Clone the operation item and re-link CSVFeature and CloneFeature 
                    result.Add(CloneOPR(oprItem, cloneMap))

                Else
                    ' Add other types directly (if any)
                    result.Add(feature)
                End If
            Next

            Return result

        End Function


        Private Shared Function CloneCSVFeatureList(ByVal source As List(Of ClsCSVFeature)) As List(Of ClsCSVFeature)
            ' No map is used, so the same instance listed twice becomes two separate clones.
            ' Nothing items stay Nothing.
            Dim result As New List(Of ClsCSVFeature)(source.Count)

            For Each item In source

                ' Clone the CSVFeature item
                result.Add(CloneCSVFeatureItem(item))

            Next

            Return result

        End Function

        Private Shared Function CloneOPRList(ByVal source As List(Of CSV_OPR)) As List(Of CSV_OPR)
            Dim result As New List(Of CSV_OPR)(source.Count)

            For Each item In source

                ' With no map, each operation gets its own clones of CSVFeature and
                ' CONSTorDISTFeature. This holds even when two operations, or both links of one
                ' operation, point at the same feature.
                result.Add(CloneOPR(item, Nothing))

            Next

            Return result

        End Function


        ''' <summary>
        ''' Clones a ClsCSVFeature item by copying scalar properties via Clone()
        ''' and deep-copying nullable complex objects (TG, TXT, MST).
        ''' Ensures that MST.CSVFeature points to the clone.
        ''' </summary>
        Private Shared Function CloneCSVFeatureItem(ByVal source As ClsCSVFeature) As ClsCSVFeature
            If source Is Nothing Then Return Nothing

            ' Clone scalar members (via existing ICloneable implementation)
            Dim clone As ClsCSVFeature = DirectCast(source.Clone(), ClsCSVFeature)

            ' Deep-copy nullable complex items so cloning works at any processing stage
            ' (before TG/TXT/MST are extracted from the INS file)
            clone.TG = CloneTG(source.TG)
            clone.TXT = CloneTXT(source.TXT)
            ' The clone is passed, not the source, so the MST back-reference points at the new
            ' feature.
            clone.MST = CloneMST(source.MST, clone)

            Return clone
        End Function


        ''' <summary>
        ''' Clones a CSV_OPR item and links it to the cloned ClsCSVFeature in the features collection.
        ''' CloneFeature is preserved if it equals CSVFeature.
        ''' </summary>
        Private Shared Function CloneOPR(ByVal source As CSV_OPR, ByVal cloneMap As Dictionary(Of ClsCSVFeature, ClsCSVFeature)) As CSV_OPR
            If source Is Nothing Then Return Nothing

            ' 1. Clone the CSV_OPR itself
            Dim clonedOPR As CSV_OPR = TryCast(source.Clone(), CSV_OPR)
            If clonedOPR Is Nothing Then Return Nothing

            ' 2. Re-link CSVFeature (resolve to the corresponding clone from the map, otherwise clone again)
            If source.CSVFeature IsNot Nothing Then
                Dim clonedCsvFeature As ClsCSVFeature = Nothing
                If cloneMap IsNot Nothing AndAlso cloneMap.TryGetValue(source.CSVFeature, clonedCsvFeature) Then
                    clonedOPR.CSVFeature = clonedCsvFeature
                Else
                    ' When there is no map (as from CloneOPRList), or the feature is outside it, a
                    ' new clone is made and shared with nothing else.
                    clonedOPR.CSVFeature = CloneCSVFeatureItem(source.CSVFeature)
                End If
            End If

            ' 2b. Re-link CONSTorDISTFeature
            If source.CONSTorDISTFeature IsNot Nothing Then
                Dim cloned As ClsCSVFeature = Nothing
                If cloneMap IsNot Nothing AndAlso cloneMap.TryGetValue(source.CONSTorDISTFeature, cloned) Then
                    clonedOPR.CONSTorDISTFeature = cloned
                Else
                    clonedOPR.CONSTorDISTFeature = CloneCSVFeatureItem(source.CONSTorDISTFeature)
                End If
            End If

            ' 3. Propagate cloned TG/TXT/MST into the FeatureInExecutionOrder items
            For i As Integer = 0 To System.Math.Min(source.FeatureInExecutionOrder.Count, clonedOPR.FeatureInExecutionOrder.Count) - 1
                ' Items are paired by index over the shorter list, which relies on Clone() keeping
                ' FeatureInExecutionOrder in source order. Items beyond that length are left
                ' untouched.
                Dim srcItem As ClsCSVFeature = source.FeatureInExecutionOrder(i)
                Dim cloneItem As ClsCSVFeature = clonedOPR.FeatureInExecutionOrder(i)
                If srcItem IsNot Nothing AndAlso cloneItem IsNot Nothing Then
                    cloneItem.TG = CloneTG(srcItem.TG)
                    cloneItem.TXT = CloneTXT(srcItem.TXT)
                    cloneItem.MST = CloneMST(srcItem.MST, cloneItem)
                End If
            Next

            Return clonedOPR

        End Function


        Friend Shared Function CloneTG(ByVal source As CSV_TG) As CSV_TG
            If source Is Nothing Then Return Nothing
            ' Items and TolItems must not be Nothing, or the List constructor or the loop throws.
            ' Strings are immutable, so copying the list copies it fully.
            Dim copy As New CSV_TG With {
                .Name = source.Name,
                .CSVInputLine = source.CSVInputLine,
                .NumberOfItems = source.NumberOfItems,
                .IndexOfLineInCSVFile = source.IndexOfLineInCSVFile,
                .IsMirroredAlready = source.IsMirroredAlready,
                .Items = New List(Of String)(source.Items)
            }
            For Each tol In source.TolItems
                copy.TolItems.Add(DirectCast(tol.Clone(), CSV_TOL))
            Next
            Return copy
        End Function

        Friend Shared Function CloneTXT(ByVal source As CSV_TXT) As CSV_TXT
            If source Is Nothing Then Return Nothing
            Return New CSV_TXT With {
                .Name = source.Name,
                .CSVInputLine = source.CSVInputLine,
                .IndexOfLineInCSVFile = source.IndexOfLineInCSVFile,
                .NumberOfItems = source.NumberOfItems,
                .IsMirroredAlready = source.IsMirroredAlready,
                .Items = New List(Of String)(source.Items),
                .AllItems = New List(Of String)(source.AllItems)
            }
        End Function

        ''' <summary>
        ''' Clones a oCSV_MST item by explicitly copying all scalar/data properties.
        ''' The CSVFeature back-reference and ParamPairs collection are NOT copied by reflection.
        ''' Instead: parentFeature is wired as the back-reference for the cloned MST,
        ''' and ParamPairs is re-created for the cloned MST.
        ''' </summary>
        Friend Shared Function CloneMST(ByVal source As oCSV_MST, ByVal parentFeature As ClsCSVFeature) As oCSV_MST
            If source Is Nothing Then Return Nothing

            ' 1. Create the clone and explicitly assign scalar properties only
            '    (suppress the parameterised ic(i) indexer and all back-reference/collection properties)
            Dim clone As New oCSV_MST
            ' Only public instance properties are copied, not fields. Values are assigned as the
            ' getter returns them with no deep copy, so other reference-typed properties are
            ' shared.
            Dim props = GetType(oCSV_MST).GetProperties(Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance)
            For Each pi In props
                ' GetValue on an indexed property would need index arguments. The ClsCSVFeature
                ' and oParamPairs properties are rewired below. These type tests are exact.
                If pi.CanRead AndAlso pi.CanWrite AndAlso pi.GetIndexParameters().Length <= 0 AndAlso
                   pi.PropertyType IsNot GetType(ClsCSVFeature) AndAlso
                   pi.PropertyType IsNot GetType(oParamPairs) Then
                    Try
                        pi.SetValue(clone, pi.GetValue(source))
                    Catch
                        ' Ignore properties that cannot be value-copied
                    End Try
                End If
            Next

            ' 2. Wire the parent feature back-reference to the cloned parent
            clone.CSVFeature = parentFeature

            ' 3. Re-create the collection and re-wire each pair to the cloned MST
            clone.ParamPairs = New oParamPairs(clone)
            ' Pairs are rebuilt from name and value, so the clone holds no pair object from the
            ' source.
            For Each pair In source.ParamPairs
                clone.ParamPairs.Add(New oParamPair(pair.ParamName, pair.ParamValue))
            Next

            Return clone

        End Function


    End Class

    ''' <summary>
    ''' Reads and writes XML files with XmlSerializer. Unlike ADObjectCloner, nothing is caught
    ''' here, so exceptions reach the caller.
    ''' </summary>
    Public Class ADSoapSerializer

        ''' <summary>
        ''' Serializes the object to a file
        ''' </summary>
        Public Shared Sub SerializeToFile(ByVal FileInfo As System.IO.FileInfo, ByVal [Object] As Object)

            ' The serializer is built before the file is opened, so a type it rejects throws
            ' before an existing file is truncated. A Nothing object also throws here.
            Dim serializer As New System.Xml.Serialization.XmlSerializer([Object].GetType)

            Using stream As New System.IO.FileStream(FileInfo.FullName,
                          System.IO.FileMode.Create)
                serializer.Serialize(stream, [Object])
            End Using

        End Sub

        ''' <summary>
        ''' Deserializes the object from a file
        ''' </summary>
        Public Shared Function DeserializeFromFile(ByVal FileInfo As System.IO.FileInfo) As Object

            Dim obj As Object

            Using stream As New System.IO.FileStream(FileInfo.FullName,
                          System.IO.FileMode.Open)
                ' With GetType(Object) the serializer expects an anyType root element, so only
                ' files with that root are read.
                Dim serializer As New System.Xml.Serialization.XmlSerializer(GetType(Object))

                obj = serializer.Deserialize(stream)
            End Using

            Return obj

        End Function

        ''' <summary>
        ''' Deserializes the object from a file
        ''' </summary>
        Public Shared Function DeserializeFromFile(Of T)(ByVal FileInfo As System.IO.FileInfo) As T

            Dim obj As T

            Using stream As New System.IO.FileStream(FileInfo.FullName,
                          System.IO.FileMode.Open)
                Dim serializer As New System.Xml.Serialization.XmlSerializer(GetType(T))

                ' Deserialize returns Object, and this assignment converts it to T at run time. A
                ' root element that does not match T throws InvalidOperationException.
                obj = serializer.Deserialize(stream)
            End Using

            Return obj
        End Function

    End Class
End Namespace
