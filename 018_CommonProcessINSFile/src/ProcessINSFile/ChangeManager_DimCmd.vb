' Wraps one dimensioning activity that is built from a list of PCD commands. The list is copied
' into the base collection, and its first command becomes the primary command. Every command whose
' type passes the location-dimension-axis check is then gathered into a separate collection.
' ChangeManager_DimCmds holds these wrappers, finds one by its primary command's ID, and reaches
' the alignment commands through the shared ChangeManager_VWFeatureInPCD. Errors in constructors,
' lookups and comparisons are shown in a warning message box and are not rethrown, so the caller
' gets the default result.
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports System.Drawing
Imports System.Windows
Imports System.Windows.Ink
Imports Common.ProcessINSFile.ProcessINSFile

Imports Common.PCDWrapper
Imports Common.ProcessThePPCommands.ProcessThePPCommands

Imports <xmlns:ns="INS.xsd">


Namespace ProcessINSFile

  ''' <summary>
  ''' Fields without NonSerialized (the owning collection, the hits and the point data) are written
  ''' with an instance; the rest come back as Nothing after deserialization, since no constructor or
  ''' initializer runs then.
  ''' </summary>
  <Serializable()>
  Public Class ChangeManager_DimCmd
    Inherits PCDCommandClass
    Implements IEquatable(Of ChangeManager_DimCmd)
    Implements IChangeManagerCommand

    ''' <summary>
    ''' Back reference to the feature, passed in by the caller; the owning ChangeManager_DimCmds
    ''' holds its own copy of the same reference.
    ''' </summary>
    <NonSerialized()> Protected _CM_VWFeatureInPCD As ChangeManager_VWFeatureInPCD
    Protected _CM_DimCmds As ChangeManager_DimCmds

    ' this line divides PCD commands and INS Information
    <NonSerialized()> Protected _DimensionAxis As PCDCommandClass
    <NonSerialized()> Protected _TraceFields As PCDCommandClass
    ' following variables are filled form command 297 or from VWParameters of Dimensioning Activity
    <NonSerialized()> Protected _KFieldsFromPP As ClsKFieldsPerFeature
    ''' <summary>
    ''' This is the only K-field holder created up front; _KFieldsFromPP stays Nothing until it is
    ''' assigned through its property.
    ''' </summary>
    <NonSerialized()> Protected _KFieldsFromCSV As New ClsKFieldsPerFeature

    Protected _CM_Hits As ChangeManager_Hits

    <NonSerialized()>
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _PCDCmd As PCDLRN.Command  '443 

    Protected _TheoCenter As PCDLRN.PointData
    Protected _TheoVector As PCDLRN.PointData

    Protected _AngleVector As PCDLRN.PointData

    Protected _SlotVector As PCDLRN.PointData

    ''' <summary>
    ''' Leaves every reference Nothing except _KFieldsFromCSV, so PCDCmd and DimensionAxis must be
    ''' assigned before comparing or looking up this instance.
    ''' </summary>
    Public Sub New()

    End Sub
    Public Sub New(ListOfPCDCommands As PCDCommandClass,
                   ByRef _ChangeManager_VWFeatureInPCD As ChangeManager_VWFeatureInPCD,
                   ByRef _ChangeManager_DimCmds As ChangeManager_DimCmds)

      Try
        _CM_VWFeatureInPCD = _ChangeManager_VWFeatureInPCD
        _CM_DimCmds = _ChangeManager_DimCmds

        ' command 443 describes the Dimensioning Process Step

        _CommandType = ENUM_VWCMD_TYPE.DIMENSIONING_ACTIVITY

        ' copy the list commands in parent collection class 

        For Each _item In ListOfPCDCommands
          ' The copy must come first, because GetDimensionAxis scans Me rather than the incoming
          ' list.
          Me.Add(_item)
        Next

        '  _PCDCmd  is equivalent to  _CmdThePP_443  

        If ListOfPCDCommands.Count > 0 Then
          ' An empty list leaves _PCDCmd as Nothing, and FindByFeatureID then skips this entry.
          _PCDCmd = ListOfPCDCommands(0)
        End If

        _DimensionAxis = GetDimensionAxis()

      Catch ex As Exception
        Dim strErrormessage As String = ex.Message
        ' Any exception skips the remaining steps; for example, a failure while copying leaves
        ' _PCDCmd and _DimensionAxis unset.
        MessageBox.Show(strErrormessage, "ChangeManager_DimCmd  - Sub New()", MessageBoxButton.OK, MessageBoxImage.Warning)
      End Try
    End Sub
    Public Property CM_VWFeatureInPCD As ChangeManager_VWFeatureInPCD Implements IChangeManagerCommand.CM_VWFeatureInPCD
      Get
        Return _CM_VWFeatureInPCD
      End Get
      Set(value As ChangeManager_VWFeatureInPCD)
        _CM_VWFeatureInPCD = value
      End Set
    End Property
    Public Property CM_DimCmds As ChangeManager_DimCmds
      Get
        Return _CM_DimCmds
      End Get
      Set(value As ChangeManager_DimCmds)
        _CM_DimCmds = value
      End Set
    End Property
    Public Property DimensionAxis As PCDCommandClass
      ' this property holds commands 2, 62-85, 149-151, 175-189 from  MELLETOR ParameterData
      Get
        Return _DimensionAxis
      End Get
      Set(value As PCDCommandClass)
        _DimensionAxis = value
      End Set
    End Property
    Public Property TraceFields As PCDCommandClass
      Get
        Return _TraceFields
      End Get
      Set(value As PCDCommandClass)
        _TraceFields = value
      End Set
    End Property

    Public Property KFieldsFromPP As ClsKFieldsPerFeature
      Get
        Return _KFieldsFromPP
      End Get
      Set(value As ClsKFieldsPerFeature)
        _KFieldsFromPP = value
      End Set
    End Property
    Public Property KFieldsFromCSV As ClsKFieldsPerFeature
      Get
        Return _KFieldsFromCSV
      End Get
      Set(value As ClsKFieldsPerFeature)
        _KFieldsFromCSV = value
      End Set
    End Property
    Public Property CM_Hits As ChangeManager_Hits
      Get
        Return _CM_Hits
      End Get
      Set(value As ChangeManager_Hits)
        _CM_Hits = value
      End Set
    End Property
    Public Property PCDCmd As PCDLRN.Command
      Get
        Return _PCDCmd
      End Get
      Set(value As PCDLRN.Command)
        _PCDCmd = value
      End Set
    End Property
    Public Property TheoCenter As PCDLRN.PointData
      Get
        Return _TheoCenter
      End Get
      Set(value As PCDLRN.PointData)
        _TheoCenter = value
      End Set
    End Property
    Public Property TheoVector As PCDLRN.PointData
      Get
        Return _TheoVector
      End Get
      Set(value As PCDLRN.PointData)
        _TheoVector = value
      End Set
    End Property
    Public Property AngleVector As PCDLRN.PointData
      Get
        Return _AngleVector
      End Get
      Set(value As PCDLRN.PointData)
        _AngleVector = value
      End Set
    End Property
    Public Property SlotVector As PCDLRN.PointData
      Get
        Return _SlotVector
      End Get
      Set(value As PCDLRN.PointData)
        _SlotVector = value
      End Set
    End Property

    ''' <summary>
    ''' Walks Me in order and keeps each command whose type passes
    ''' VerifyIf.IsPCDLocationDimensionAxis. It returns an empty collection when nothing matches,
    ''' and Nothing only when an exception is caught.
    ''' </summary>
    Private Function GetDimensionAxis() As PCDCommandClass
      Dim _CmpPCDCommands As PCDCommandClass = Nothing

      Try
        '  Return all commands from command List which are in POINT AXIS RANGE
        Dim ReturnPCDCommands As New PCDCommandClass()

        'FROM COMMAND LIST SELECT ALL COMMANDS 
        For Each _cmd In Me
          If VerifyIf.IsPCDLocationDimensionAxis(_cmd.Type) Then
            ' This is overwritten on every match, so the result keeps the type text of the last
            ' matching command; for commands of types A, C and B where only A and B match, it ends
            ' as B's text.
            ReturnPCDCommands.ToStringForCommand = _cmd.Type.ToString()
            ReturnPCDCommands.Add(_cmd)
          End If
        Next
        _CmpPCDCommands = ReturnPCDCommands

      Catch ex As Exception
        Dim strErrormessage As String = ex.Message
        MessageBox.Show(strErrormessage, "ChangeManager_DimCmd - GetDimensionAxis()", MessageBoxButton.OK, MessageBoxImage.Warning)
      End Try

      Return _CmpPCDCommands
    End Function
    ''' <summary>
    ''' Nothing or an object of another type gives False; anything else is handed to the typed
    ''' overload below.
    ''' </summary>
    Public Overrides Function Equals(obj As Object) As Boolean
      Dim bEquals As Boolean = False

      Try
        If obj Is Nothing Then
          bEquals = False
          Return bEquals
        End If

        Dim headerObj As ChangeManager_DimCmd = TryCast(obj, ChangeManager_DimCmd)

        If headerObj Is Nothing Then
          bEquals = False
          Return bEquals
        Else
          bEquals = Me.Equals(headerObj)
        End If
      Catch ex As Exception
        Dim strErrormessage As String = ex.Message
        MessageBox.Show(strErrormessage, "ChangeManager_AlignCmd - Equals()", MessageBoxButton.OK, MessageBoxImage.Warning)
      End Try
      Return bEquals
    End Function
    Public Overloads Function Equals(other As ChangeManager_DimCmd) As Boolean Implements IEquatable(Of ChangeManager_DimCmd).Equals
      Dim bEquals As Boolean = False

      Try
        If other Is Nothing Then
          bEquals = False
          Return bEquals
        End If
        ' Two wrappers are equal exactly when their primary command IDs are equal; the other
        ' commands, hits and vectors are not compared. If either PCDCmd is Nothing, the catch
        ' block runs and the result stays False.
        bEquals = Me.PCDCmd.ID.Equals(other.PCDCmd.ID)
      Catch ex As Exception
        Dim strErrormessage As String = ex.Message
        MessageBox.Show(strErrormessage, "ChangeManager_AlignCmd - Equals()", MessageBoxButton.OK, MessageBoxImage.Warning)
      End Try
      Return bEquals
    End Function

  End Class

  ''' <summary>
  ''' Ordered list of dimensioning wrappers that belong to one feature; the feature reference is not
  ''' serialized.
  ''' </summary>
  <Serializable()>
  Public Class ChangeManager_DimCmds
    Inherits Collection(Of ChangeManager_DimCmd)

    <NonSerialized()> Protected _CM_VWFeatureInPCD As ChangeManager_VWFeatureInPCD
    Public Sub New(ByRef _ChangeManager_VWFeatureInPCD As ChangeManager_VWFeatureInPCD)
      Try
        _CM_VWFeatureInPCD = _ChangeManager_VWFeatureInPCD
      Catch ex As Exception
        Dim strErrormessage As String = ex.Message
        MessageBox.Show(strErrormessage, "ChangeManager_DimCmds - New()", MessageBoxButton.OK, MessageBoxImage.Warning)
      End Try
    End Sub
    ''' <summary>
    ''' Both overrides only pass through to the base collection, so Add, Insert and Remove keep the
    ''' standard Collection behaviour.
    ''' </summary>
    Protected Overrides Sub InsertItem(index As Integer,
                                       item As ChangeManager_DimCmd)
      MyBase.InsertItem(index, item)

    End Sub
    Protected Overrides Sub RemoveItem(index As Integer)

      MyBase.RemoveItem(index)

    End Sub
    ''' <summary>
    ''' Linear scan in insertion order that returns the first entry whose primary command ID matches
    ''' the given string exactly, with a case-sensitive ordinal comparison. Entries with no primary
    ''' command are skipped, and Nothing comes back when nothing matches or the list is empty.
    ''' </summary>
    Public Function FindByFeatureID(sAlignmentID As String) As ChangeManager_DimCmd
      Dim _AlignCmd As ChangeManager_DimCmd = Nothing

      Try

        ' Check if the key in 297 is equal to Feature   
        For Each _DimCmd In Me

          If _DimCmd.PCDCmd IsNot Nothing AndAlso String.Equals(sAlignmentID, _DimCmd.PCDCmd.ID) Then
            _AlignCmd = _DimCmd
            Exit For
          End If
        Next

      Catch ex As Exception
        Dim strErrormessage As String = ex.Message
        MessageBox.Show(strErrormessage, "ChangeManager_DimCmds - FindByFeatureID()", MessageBoxButton.OK, MessageBoxImage.Warning)
      End Try
      Return _AlignCmd
    End Function
    Public Property CM_VWFeatureInPCD As ChangeManager_VWFeatureInPCD
      Get
        Return _CM_VWFeatureInPCD
      End Get
      Set(value As ChangeManager_VWFeatureInPCD)
        _CM_VWFeatureInPCD = value
      End Set
    End Property
    ReadOnly Property CM_AlignCmds As ChangeManager_AlignCmds
      Get
        ' Reads through the stored feature, so this throws if CM_VWFeatureInPCD is Nothing.
        Return CM_VWFeatureInPCD.CM_AlignCmds
      End Get
    End Property
    ''' <summary>
    ''' Returns Nothing on an empty collection instead of throwing; with three entries it returns
    ''' Items(2).
    ''' </summary>
    ReadOnly Property LastItem As ChangeManager_DimCmd

      Get
        Dim _ChangeManager_DimCmd As ChangeManager_DimCmd = Nothing

        If Count > 0 Then
          _ChangeManager_DimCmd = Items(Count - 1)
        End If
        Return _ChangeManager_DimCmd
      End Get
    End Property
    ''' <summary>
    ''' Same empty-collection rule as LastItem, returning Items(0) otherwise.
    ''' </summary>
    ReadOnly Property FirstItem As ChangeManager_DimCmd
      Get
        Dim _ChangeManager_DimCmd As ChangeManager_DimCmd = Nothing

        If Count > 0 Then
          _ChangeManager_DimCmd = Items(0)
        End If
        Return _ChangeManager_DimCmd
      End Get
    End Property

  End Class
End Namespace
