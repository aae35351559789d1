' Models K-fields: named entries, each holding a list of candidate values and the index of the
' selected one. A collection of them can be searched and saved as XML. KFields is an
' ObservableCollection, so bound views see items being added and removed. Every lookup scans the
' items in order and returns the first match, or Nothing. The shared XML methods read and write
' the whole collection to a file and log failures to Trace instead of throwing.
Imports System.Diagnostics.CodeAnalysis
Imports System.IO
Imports System.Xml.Serialization
Imports System.Collections.ObjectModel
Imports System.Windows
Imports Common.ProcessINSFile.ProcessINSFile

Namespace ProcessINSFile

  Public Class KField
    Implements ICloneable

#Region "Fields"
    'Base K-Field definition:
    'Format: K0000
      Protected _Name As String
      ''' <summary>
      ''' Index into Values. Nothing here checks it against the list's count.
      ''' </summary>
      Protected _SelectedValueIndex As Integer = 0
      Protected _Values As List(Of String)
#End Region


#Region "Constructors"
      Public Sub New()

        Try
          _Values = New List(Of String)

        Catch ex As Exception
          MessageBox.Show(ex.Message,
                          "KFields" & " - " & "New()",
                          MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

      End Sub

#End Region


#Region "Properties"
      Public Property Name As String
        Get
          Return _Name
        End Get
        Set(ByVal Value As String)
          _Name = Value
        End Set
      End Property

      Property SelectedValueIndex As Integer
        Get
          Return _SelectedValueIndex
        End Get
        Set(ByVal Value As Integer)
          _SelectedValueIndex = Value
        End Set
      End Property

      Property Values As List(Of String)
        Get
          Return _Values
        End Get
        Set(ByVal Value As List(Of String))
          _Values = Value
        End Set
      End Property

      ''' <summary>
      ''' MemberwiseClone is shallow: the clone shares the same Values list, so adding a value
      ''' through one is seen by the other.
      ''' </summary>
      Public Function Clone() As Object Implements ICloneable.Clone
        Return MemberwiseClone()
      End Function
#End Region

    End Class

    Public Class KFields
      Inherits ObservableCollection(Of KField)
      Implements ICloneable

      ''' <summary>
      ''' Compares Name with the ID exactly and case-sensitively. Returns the first match, or
      ''' Nothing when nothing matches or the collection is empty.
      ''' </summary>
      Public Function FindByID(sID As String) As KField
        Dim oKField As KField = Nothing

        Try

          For Each item As KField In Me
            If String.Equals(item.Name, sID) Then
              oKField = item
              ' Exit Try leaves both the loop and the Try block and goes straight to the Return.
              Exit Try
            End If
          Next

        Catch ex As Exception
          MessageBox.Show(ex.Message,
                          "KFields" & " - " & "FindByID()",
                          MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return oKField

      End Function

      ''' <summary>
      ''' Scans every value of every field and returns the matching value itself, so the result is
      ''' either equal to sID or Nothing. It works as an existence check. A field whose Values is
      ''' Nothing throws inside the loop, which ends in the message box with Nothing returned.
      ''' </summary>
      Public Function FindValueByID(sID As String) As String
        Dim sRetVal As String = Nothing

        Try

          For Each item As KField In Me
            For Each sValue In item.Values
              If String.Equals(sValue, sID) Then
                sRetVal = sValue
                Exit Try
              End If
            Next
          Next

        Catch ex As Exception
          MessageBox.Show(ex.Message,
                          "KFields" & " - " & "FindValueByID()",
                          MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return sRetVal

      End Function
      ''' <summary>
      ''' Same scan as FindValueByID, but returns the field that owns the value. If several fields
      ''' hold it, the first in collection order wins.
      ''' </summary>
      Public Function FindKFieldByUniqueValue(sUniqueValue As String) As KField
        Dim oKField As KField = Nothing

        Try
          For Each item As KField In Me
            For Each sValue In item.Values
              If String.Equals(sValue, sUniqueValue) Then
                oKField = item
                Exit Try
              End If
            Next
          Next
        Catch ex As Exception
          MessageBox.Show(ex.Message,
                          "KFields" & " - " & "FindKFieldByUniqueValue()",
                          MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return oKField
      End Function


#Region "ICloneable implementation"
      ''' <summary>
      ''' A shallow copy: the clone shares the underlying item storage with the original, so adding
      ''' or removing items through one affects both.
      ''' </summary>
      Public Function Clone() As Object Implements ICloneable.Clone
        Return Me.MemberwiseClone()
      End Function
#End Region

      ''' <summary>
      ''' Returns Nothing on any failure, such as a missing file or malformed XML, and writes the
      ''' message to Trace. The Object returned by Deserialize is converted implicitly to KFields.
      ''' </summary>
      Public Shared Function XMLDeserializeFromFile(Dateiname As String) As KFields
        Dim oKFelder As KFields = Nothing
        Dim serializer As XmlSerializer = Nothing
        Dim reader As StreamReader = Nothing

        Try
          Dim KFieldsType As Type = GetType(KFields)
          serializer = New XmlSerializer(GetType(KFields))
          reader = New StreamReader(Dateiname)
          oKFelder = serializer.Deserialize(reader)
        Catch ex As Exception
          Trace.WriteLine(ex.Message)
        Finally
          If serializer IsNot Nothing Then
            serializer = Nothing
          End If
          If reader IsNot Nothing Then
            ' Runs in Finally, so the file is released even when deserialization throws.
            reader.Close()
            reader = Nothing
          End If
        End Try

        Return oKFelder

      End Function

      ''' <summary>
      ''' StreamWriter overwrites an existing file. Errors are only traced, so a caller cannot tell
      ''' a failed write from a successful one.
      ''' </summary>
      Public Shared Sub XMLSerializeToFile(Dateiname As String, KFelder As KFields)

        Dim writer As StreamWriter = Nothing

        Try

          Dim serializer As New XmlSerializer(GetType(KFields))
          writer = New StreamWriter(Dateiname)
          serializer.Serialize(writer, KFelder)

        Catch ex As Exception
          Trace.WriteLine(ex.Message)
        Finally
          ' Runs even after an exception, so the file handle is always released.
          If writer IsNot Nothing Then
            writer.Flush()
            writer.Close()
          End If
        End Try

      End Sub
    End Class

End Namespace
