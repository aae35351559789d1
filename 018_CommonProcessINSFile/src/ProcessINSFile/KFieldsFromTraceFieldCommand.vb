' Reads a PCDLRN trace field command and turns its value into per-axis K-field entries. The
' constructor stores the command and a dimension ID, then parses at once. It reads the field name
' and value from the command. When the name contains "QDAS_FLAG", the value is split into axis
' groups by "|", each group into axis and values by "=", and the values by ";". Each valid group
' becomes one KFieldFromTraceFieldCommandByAxis added to this collection, which FindByAxisLetter
' later searches.
Imports Common.ProcessINSFile.ProcessINSFile
Imports System.Collections.ObjectModel
Imports PCDLRN
Imports System.Text.RegularExpressions
Imports System.Windows

Namespace ProcessINSFile

  ''' <summary>
  ''' Holds one axis group: the axis text, its values in the order written, and the name of the
  ''' trace field it came from.
  ''' </summary>
  Public Class KFieldFromTraceFieldCommandByAxis

#Region "Fields"
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    <ComponentModel.Browsable(False)>
    Protected _TraceFieldName As String
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    <ComponentModel.Browsable(False)>
    Protected _Axis As String
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    <ComponentModel.Browsable(False)>
    Protected _Values As List(Of String)
#End Region

#Region "Constructors"
    Public Sub New(_sTraceFieldName As String)

      Try
        _TraceFieldName = _sTraceFieldName
        ' Values starts empty so the parser can Add to it directly. Axis stays Nothing until the
        ' parser sets it.
        _Values = New List(Of String)
      Catch ex As Exception
        MessageBox.Show(ex.Message,
                                        "KFieldFromTraceFieldCommandByAxis" & " - " & "New()",
                                        MessageBoxButton.OK, MessageBoxImage.Warning)
      End Try

    End Sub

#End Region

#Region "Properties"
    Public Property TraceFieldName As String
      Get
        Return _TraceFieldName
      End Get
      Set(ByVal Value As String)
        _TraceFieldName = Value
      End Set
    End Property

    Public Property Axis As String
      Get
        Return _Axis
      End Get
      Set(ByVal Value As String)
        _Axis = Value
      End Set
    End Property

    Public Property Values As List(Of String)
      Get
        Return _Values
      End Get
      Set(ByVal Value As List(Of String))
        _Values = Value
      End Set
    End Property
#End Region

  End Class

  'Trace command:   K8000=X1 = 1MM;2MM|Y3 = 1MM;2MM
  Public Class KFieldsFromTraceFieldCommand
    Inherits Collection(Of KFieldFromTraceFieldCommandByAxis)

#Region "Fields"

    Protected _TraceFieldName As String
    Protected _TraceFieldValue As String
    Protected _FeatureIDInTraceField As String
    ''' <summary>
    ''' Kept so callers can reach the original command after parsing.
    ''' </summary>
    Protected _TraceFieldCommandInPP As PCDLRN.Command
    Protected _DimensionID As String
#End Region


#Region "Constructors"
    Public Sub New(cmdTraceField As PCDLRN.Command, ByVal ID As String)

      Try
        _DimensionID = ID
        _TraceFieldCommandInPP = cmdTraceField
        ' Parsing runs inside the constructor and its Boolean result is discarded. A caller can
        ' learn of a failed parse only from what the collection contains.
        Read_KFieldsFromSinglePCDTraceFielsCommand(cmdTraceField)
      Catch ex As Exception
        MessageBox.Show(ex.Message,
                        "KFields" & " - " & "New()",
                        MessageBoxButton.OK, MessageBoxImage.Warning)
      End Try

    End Sub

#End Region


#Region "Properties"
    Public Property TraceFieldName As String
      Get
        Return _TraceFieldName
      End Get
      Set(ByVal value As String)
        _TraceFieldName = value
      End Set
    End Property

    Public Property TraceFieldValue As String
      Get
        Return _TraceFieldValue
      End Get
      Set(ByVal value As String)
        _TraceFieldValue = value
      End Set
    End Property

    Public Property FeatureIDInTraceField As String
      Get
        Return _FeatureIDInTraceField
      End Get
      Set(ByVal value As String)
        _FeatureIDInTraceField = value
      End Set
    End Property

    Public Property TraceFieldCommandInPP() As PCDLRN.Command
      Get
        Return _TraceFieldCommandInPP
      End Get
      Set(ByVal value As PCDLRN.Command)
        _TraceFieldCommandInPP = value
      End Set
    End Property

    Public Property DimensionID As String
      Get
        Return _DimensionID
      End Get
      Set(ByVal value As String)
        _DimensionID = value
      End Set
    End Property

#End Region

    Private Function Read_KFieldsFromSinglePCDTraceFielsCommand(cmdTraceField As PCDLRN.Command) As Boolean
      Dim bRetVal As Boolean = False

      Try

        TraceFieldValue = cmdTraceField.GetText(CType(258, ENUM_FIELD_TYPES), 0)
        TraceFieldName = cmdTraceField.GetText(CType(257, ENUM_FIELD_TYPES), 0)

        'Ermittle die im Trace Field enthaltene FEATURE_ID:
        If TraceFieldName.Contains("QDAS_FLAG") Then

          ' After the loop, FeatureIDInTraceField holds the last space-separated token of the
          ' name, because each pass overwrites it. For "FEATURE_10 11" the result is "11".
          Dim arrFeatureID As String() = TraceFieldName.Split(" "c)  '"FEATURE_10 11"

          For i = 0 To arrFeatureID.Length - 1
            FeatureIDInTraceField = arrFeatureID(i)
          Next

          Dim coll As New List(Of ClsKFieldsPerAxis)

          ' Using the format shown above the class, "X1 = 1MM;2MM|Y3 = 1MM;2MM" splits into two
          ' groups. Each group is trimmed and then split on "=".
          Dim arrAccumulated As String() = TraceFieldValue.Split("|"c)

          Dim strDelimiterAxis As Char = "="c
          For j = 0 To arrAccumulated.Length - 1
            Dim arrByAxis As String() = arrAccumulated(j).Trim.Split(strDelimiterAxis)

            ' A group without exactly one "=" gives fewer or more than two parts and is skipped
            ' silently.
            If arrByAxis.Length = 2 Then
              Dim obj As New KFieldFromTraceFieldCommandByAxis(TraceFieldName)

              Dim strAxis As String = arrByAxis(0).Trim.ToUpper
              ' The axis is upper-cased before the check and stored that way. One invalid axis
              ' ends parsing with False, but groups added before it stay in the collection.
              If Not VerifyIf.IsPCDAxisLetter(strAxis) Then
                bRetVal = False
                Exit Try
              End If

              obj.Axis = strAxis

              Dim strValues As String = arrByAxis(1).Trim
              Dim arrValues = strValues.Split(";"c)


              ' Each value is trimmed. Empty parts are kept as empty strings, so "1MM;;2MM" adds
              ' three values.
              For k = 0 To arrValues.Length - 1
                Dim strValue As String = arrValues(k).Trim
                obj.Values.Add(strValue)
              Next

              Me.Add(obj)
            End If

          Next

        End If


        Dim myRegex As Regex = New Regex("K\d\d\d\d")
        Dim matches As Integer = myRegex.Matches(TraceFieldName).Count

        ' Also reached when the name lacks "QDAS_FLAG", so True can mean that nothing was parsed.
        bRetVal = True

      Catch ex As Exception
        MessageBox.Show(ex.Message,
                        "KFieldsFromTraceFieldCommand" & " - " & "Read_KFieldsFromSinglePCDTraceFielsCommand()",
                        MessageBoxButton.OK, MessageBoxImage.Warning)
      End Try

      Return bRetVal

    End Function

    ''' <summary>
    ''' Compares with the whole stored axis text, such as "X1", exactly and case-sensitively,
    ''' against the upper-cased form saved at parse time. Returns the first match, or Nothing.
    ''' </summary>
    Public Function FindByAxisLetter(AxisLetter As String) As KFieldFromTraceFieldCommandByAxis
      Dim oKFieldByAxis As KFieldFromTraceFieldCommandByAxis = Nothing

      Try
        For Each KFieldCmd As KFieldFromTraceFieldCommandByAxis In Me

          If String.Equals(KFieldCmd.Axis, AxisLetter) Then
            oKFieldByAxis = KFieldCmd
            Exit Try
          End If

        Next

      Catch ex As Exception
        MessageBox.Show(ex.Message, "KFieldsFromTraceFieldCommand" & " - " & "FindByAxisLetter()",
                         MessageBoxButton.OK, MessageBoxImage.Warning)
      End Try

      Return oKFieldByAxis

    End Function

  End Class

End Namespace
