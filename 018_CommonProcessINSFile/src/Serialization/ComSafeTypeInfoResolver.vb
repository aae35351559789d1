Option Explicit On
Option Strict On
Imports System.Linq
Imports System.Text.Json
Imports System.Text.Json.Serialization.Metadata
Imports System.Windows
Namespace Serialization

  Friend Class ComSafeTypeInfoResolver
    Implements IJsonTypeInfoResolver

    Private Shared ReadOnly s_default As New DefaultJsonTypeInfoResolver()

    Public Function GetTypeInfo(type As Type, options As JsonSerializerOptions) As JsonTypeInfo Implements IJsonTypeInfoResolver.GetTypeInfo
      Dim typeInfo = s_default.GetTypeInfo(type, options)

      If typeInfo.Kind = JsonTypeInfoKind.Object Then

        ' Properties of by-ref, pointer or PCDLRN types are dropped, so copies hold default values
        ' for them. ToList keeps Properties from changing while it is enumerated.
        Dim propertiesToRemove = (From p In typeInfo.Properties
                                  Where p.PropertyType IsNot Nothing AndAlso
                                     (p.PropertyType.IsByRef OrElse p.PropertyType.IsPointer OrElse (p.PropertyType.Namespace IsNot Nothing AndAlso p.PropertyType.Namespace.StartsWith("PCDLRN", StringComparison.Ordinal)))
                                  ).ToList()

        For Each prop In propertiesToRemove
          typeInfo.Properties.Remove(prop)
        Next

      End If

      Return typeInfo
    End Function
  End Class

  ''' <summary>
  ''' Class with 3 functions to make a DeepCopy, a copy as ByteArray or an object from a ByteArray
  ''' </summary>
  Public Class ADObjectCloner
    ''' <summary>
    ''' IncludeFields copies public fields as well as properties.
    ''' </summary>
    Private Shared ReadOnly s_options As New JsonSerializerOptions With {
  .WriteIndented = False,
  .IncludeFields = True,
  .TypeInfoResolver = New ComSafeTypeInfoResolver()
}

    ''' <summary>
    ''' A simple generic Deep Copy function
    ''' </summary>
    ''' <param name="Object">Object to DeepCopy</param>
    Public Shared Function DeepCopy([Object] As Object) As Object
      ' On any failure the input itself is returned, so the caller gets the same instance rather
      ' than a copy.
      Dim ObjectCopy = [Object]

      Try
        If [Object] Is Nothing Then
          ObjectCopy = Nothing
        Else
          ' The runtime type is used, so members of a derived type are copied too.
          Dim json As String = JsonSerializer.Serialize([Object], [Object].GetType(), s_options)
          ObjectCopy = JsonSerializer.Deserialize(json, [Object].GetType(), s_options)
        End If
      Catch ex As NotSupportedException
        ' This is only traced, with no message box.
        System.Diagnostics.Trace.WriteLine("ADObjectCloner.DeepCopy fallback (COM type): " & ex.Message)
      Catch ex As Exception
        MessageBox.Show(ex.Message, "ADObjectCloner - DeepCopy()", MessageBoxButton.OK, MessageBoxImage.Warning)
      End Try

      Return ObjectCopy
    End Function

    ''' <summary>
    ''' A simple generic Deep Copy function to ByteArray
    ''' </summary>
    ''' <param name="Object">Object to DeepCopy as ByteArray</param>
    Public Shared Function SerializeToByteArray([Object] As Object) As Object
      Dim ObjectCopy = [Object]

      Try
        ' A Nothing input throws on GetType, shows the warning and returns Nothing.
        ' The bytes name the type on their first line, so DeserializeFromByteArray can rebuild it.
        ObjectCopy = Text.Encoding.UTF8.GetBytes([Object].GetType().AssemblyQualifiedName & vbLf & JsonSerializer.Serialize([Object], [Object].GetType(), s_options))
      Catch ex As NotSupportedException
        System.Diagnostics.Trace.WriteLine("ADObjectCloner.SerializeToByteArray fallback (COM type): " & ex.Message)
      Catch ex As Exception
        MessageBox.Show(ex.Message, "ADObjectCloner - SerializeToByteArray()", MessageBoxButton.OK, MessageBoxImage.Warning)
      End Try

      Return ObjectCopy
    End Function

    ''' <summary>
    ''' A generic Deep Copy from ByteArray 
    ''' </summary>
    ''' <param name="by">Save object as ByteArry in Memory</param>
    Public Shared Function DeserializeFromByteArray(by As Byte()) As Object
      Dim ObjectCopy As Object = by

      Try
        ' The first line names the type that the JSON after it is read back as.
        Dim content As String = Text.Encoding.UTF8.GetString(by)
        ObjectCopy = JsonSerializer.Deserialize(content.Substring(content.IndexOf(vbLf) + 1), Type.GetType(content.Substring(0, content.IndexOf(vbLf)), True), s_options)
      Catch ex As Exception
        MessageBox.Show(ex.Message, "ADObjectCloner - DeserializeFromByteArray()", MessageBoxButton.OK, MessageBoxImage.Warning)
      End Try

      Return ObjectCopy
    End Function
  End Class

End Namespace
