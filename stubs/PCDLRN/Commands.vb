' Stand-in for PC-DMIS's automation interface (PCDLRN): the ordered commands of one routine,
' held in memory, with an insertion point that new commands go after. A Command object is a
' cursor on one command of the routine: Next and Prev move it to the neighbouring command.

Public Interface ICommands
    ReadOnly Property Parent As PartProgram
    ReadOnly Property CurrentCommand As Command
End Interface

Public Interface ICommand
    Property ID As String
    ReadOnly Property Type As OBTYPE
    ReadOnly Property Parent As Commands
    ReadOnly Property IsTraceField As Boolean
    Function GetText(FieldType As ENUM_FIELD_TYPES, TypeIndex As Integer) As String
    Function GetToolkitData(Key As String) As Object
    Function SolveExpression(Expression As String) As Variable
End Interface

Partial Public Class Commands
    Implements ICommands, IEnumerable

    Private ReadOnly m_Parent As PartProgram
    Friend ReadOnly m_List As New List(Of CommandData)
    ' Nothing: new commands are appended at the end, or go first while m_AtStart is set.
    Private m_InsertAfter As CommandData
    Private m_AtStart As Boolean

    Friend Sub New(parent As PartProgram)
        m_Parent = parent
    End Sub

    Public ReadOnly Property Parent As PartProgram Implements ICommands.Parent
        Get
            Return m_Parent
        End Get
    End Property

    Public ReadOnly Property Application As Application
        Get
            Return m_Parent.Application
        End Get
    End Property

    Public ReadOnly Property Count As Integer
        Get
            Return m_List.Count
        End Get
    End Property

    Private Function Cursor(d As CommandData) As Command
        If d Is Nothing Then Return Nothing
        Threading.Interlocked.Increment(m_Parent.Application.m_LockObjectCount)
        Return New Command(Me, d)
    End Function

    ''' <summary>Adds a command of Type at the insertion point; AutoPosition moves the point behind it.</summary>
    Public Function Add(Type As OBTYPE, AutoPosition As Boolean) As Command
        Dim d As New CommandData(Type)
        Dim at As Integer = If(m_AtStart, 0, If(m_InsertAfter Is Nothing, m_List.Count, m_List.IndexOf(m_InsertAfter) + 1))
        m_List.Insert(at, d)
        If AutoPosition Then
            m_InsertAfter = d
            m_AtStart = False
        End If
        Dim c As Command = Cursor(d)
        Dim letters As String = c.IDLetters
        If letters <> "" Then
            Dim n As Integer
            m_IDNumbers.TryGetValue(letters, n)
            m_IDNumbers(letters) = n + 1
            d.ID = letters & (n + 1)
        End If
        Return c
    End Function

    ' The running numbers of the default IDs, by their letters.
    Private ReadOnly m_IDNumbers As New Dictionary(Of String, Integer)

    ''' <summary>Adds a toolkit command, made by the add-in that CreationGuid names, as Add does.</summary>
    Public Function AddByCreationGuid(CreationGuid As String, AutoPosition As Boolean) As Command
        Dim c As Command = Add(OBTYPE.OB_TYPE_USERDEF, AutoPosition)
        c.m_Data.CreationGuid = CreationGuid
        Return c
    End Function

    ''' <summary>The command's number (1-based, as Item takes it); 0 when it is not in the routine.</summary>
    Public Function IndexOf(Cmd As Command) As Integer
        Return m_List.IndexOf(Cmd.m_Data) + 1
    End Function

    ''' <summary>Removes the commands from FromCmd to ToCmd, both included.</summary>
    Public Function RemoveCommandRange(FromCmd As Command, ToCmd As Command) As Boolean
        Dim a As Integer = m_List.IndexOf(FromCmd.m_Data), b As Integer = m_List.IndexOf(ToCmd.m_Data)
        If a < 0 OrElse b < a Then Return False
        For Each d In m_List.GetRange(a, b - a + 1)
            RemoveData(d)
        Next
        Return True
    End Function

    ''' <summary>By number (1-based) or by ID; Nothing when none matches.</summary>
    Public Function Item(NameOrNum As Object) As Command
        If TypeOf NameOrNum Is String Then
            Dim s As String = CStr(NameOrNum)
            Return Cursor(m_List.FirstOrDefault(Function(c) String.Equals(c.ID, s, StringComparison.OrdinalIgnoreCase)))
        End If
        Dim n As Integer = CInt(NameOrNum)
        If n < 1 OrElse n > m_List.Count Then Return Nothing
        Return Cursor(m_List(n - 1))
    End Function

    ''' <summary>The command with the numbers that Command.GetUniqueID gives; Nothing when gone.</summary>
    Public Function FindByUniqueID(SequenceNumber As Integer, PackageNumber As Integer) As Command
        If PackageNumber <> PackageNo Then Return Nothing
        Return Cursor(m_List.FirstOrDefault(Function(c) c.UniqueID = SequenceNumber))
    End Function

    Friend ReadOnly Property PackageNo As Integer
        Get
            Return m_Parent.Parent.Cast(Of PartProgram).ToList().IndexOf(m_Parent) + 1
        End Get
    End Property

    ''' <summary>New commands then go behind Cmd; for Nothing, in front of the first command.</summary>
    Public Function InsertionPointAfter(Cmd As Command) As Boolean
        If Cmd Is Nothing Then
            m_InsertAfter = Nothing
            m_AtStart = True
            Return True
        End If
        If Not m_List.Contains(Cmd.m_Data) Then Return False
        m_InsertAfter = Cmd.m_Data
        m_AtStart = False
        Return True
    End Function

    Public ReadOnly Property LastCommand As Command
        Get
            Return Cursor(m_List.LastOrDefault())
        End Get
    End Property

    ''' <summary>The command at the insertion point; Nothing in front of the first command.</summary>
    Public ReadOnly Property CurrentCommand As Command Implements ICommands.CurrentCommand
        Get
            If m_AtStart Then Return Nothing
            Return Cursor(If(m_InsertAfter, m_List.LastOrDefault()))
        End Get
    End Property

    ''' <summary>The alignment in force at the insertion point.</summary>
    Public ReadOnly Property CurrentAlignment As Command
        Get
            Dim cur As CommandData = If(m_InsertAfter, m_List.LastOrDefault())
            If cur Is Nothing OrElse m_AtStart Then Return Nothing
            For n = m_List.IndexOf(cur) To 0 Step -1
                If m_List(n).Type = OBTYPE.START_ALIGN Then Return Cursor(m_List(n))
            Next
            Return Nothing
        End Get
    End Property

    Friend Function IndexOfData(d As CommandData) As Integer
        Return m_List.IndexOf(d)
    End Function

    Friend Sub RemoveData(d As CommandData)
        Dim n As Integer = m_List.IndexOf(d)
        If n < 0 Then Return
        If m_InsertAfter Is d Then
            m_InsertAfter = If(n > 0, m_List(n - 1), Nothing)
            m_AtStart = n = 0
        End If
        m_List.RemoveAt(n)
    End Sub

    ''' <summary>
    ''' Works out an expression as it stands before command number upTo (0-based): a number, a
    ''' quoted text, a variable that an assignment above gave a value, the prehit or retract
    ''' distance in force (GetSetting) and the probe's tip diameter (PROBEDATA("TDIAM")). Other
    ''' expressions are not worked out in memory.
    ''' </summary>
    Friend Function Evaluate(Expression As String, upTo As Integer) As Variable
        Dim e As String = Expression.Trim()
        Dim d As Double
        Dim fn As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(e, "^(\w+)\(\s*""(\w+)""\s*\)$")
        If fn.Success Then Return EvaluateSetting(fn.Groups(1).Value.ToUpperInvariant() & "|" & fn.Groups(2).Value.ToUpperInvariant(), upTo)
        If e.Length >= 2 AndAlso e.StartsWith("""") AndAlso e.EndsWith("""") Then
            Return New Variable(VARIABLE_TYPE_TYPES.VARIABLE_TYPE_STRING, e.Substring(1, e.Length - 2))
        End If
        If Double.TryParse(e, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, d) Then
            Dim isLong As Boolean = Not e.Contains(".") AndAlso Not e.ToUpperInvariant().Contains("E")
            Return New Variable(If(isLong, VARIABLE_TYPE_TYPES.VARIABLE_TYPE_LONG, VARIABLE_TYPE_TYPES.VARIABLE_TYPE_DOUBLE), d)
        End If
        For n = System.Math.Min(upTo, m_List.Count) - 1 To 0 Step -1
            Dim f As FlowControlCmd = m_List(n).FlowControl
            If f IsNot Nothing AndAlso String.Equals(f.GetLeftSideOfExpression(), e, StringComparison.OrdinalIgnoreCase) Then
                Return Evaluate(f.GetRightSideOfExpression(), n)
            End If
        Next
        Return Nothing
    End Function

    ' A prehit or retract distance is the one that the last such command above (the command at
    ' upTo included) sets, else the routine's own; the tip diameter is the routine's probe's.
    Private Function EvaluateSetting(nameAndKey As String, upTo As Integer) As Variable
        Dim type As OBTYPE
        Select Case nameAndKey
            Case "PROBEDATA|TDIAM"
                Return New Variable(VARIABLE_TYPE_TYPES.VARIABLE_TYPE_DOUBLE, m_Parent.ProbeTipDiameter)
            Case "GETSETTING|PREHIT"
                type = OBTYPE.OB_MODAL_PREHIT
            Case "GETSETTING|RETRACT"
                type = OBTYPE.OB_MODAL_RETRACT
            Case Else
                Return Nothing
        End Select
        Dim value As Double = If(type = OBTYPE.OB_MODAL_PREHIT, m_Parent.Prehit, m_Parent.Retract)
        Dim s As String = Nothing
        For n = System.Math.Min(upTo, m_List.Count - 1) To 0 Step -1
            If m_List(n).Type = type AndAlso m_List(n).Texts.TryGetValue($"{CInt(ENUM_FIELD_TYPES.FLD_PREHIT_DIST_VALUE)}|0", s) Then
                value = Double.Parse(s)
                Exit For
            End If
        Next
        Return New Variable(VARIABLE_TYPE_TYPES.VARIABLE_TYPE_DOUBLE, value)
    End Function

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return m_List.Select(Function(d) Cursor(d)).ToList().GetEnumerator()
    End Function

End Class

''' <summary>What one command holds: type, ID, fields and its typed views.</summary>
Friend Class CommandData

    Private Shared s_NextUniqueID As Integer

    Friend Sub New(type As OBTYPE)
        Me.Type = type
        UniqueID = Threading.Interlocked.Increment(s_NextUniqueID)
    End Sub

    Friend ReadOnly Type As OBTYPE
    Friend ReadOnly UniqueID As Integer
    Friend ID As String = ""
    Friend Marked As Boolean
    ' Set for a toolkit command (AddByCreationGuid).
    Friend CreationGuid As String
    Friend Arm As ENUM_ARMASSIGNMENT = ENUM_ARMASSIGNMENT.NOTDEFINED
    Friend ReadOnly Texts As New Dictionary(Of String, String)
    Friend ReadOnly Toggles As New Dictionary(Of String, Integer)
    Friend ReadOnly Expressions As New Dictionary(Of String, String)
    ' Names in the host ignore case.
    Friend ReadOnly ToolkitData As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
    Friend Feature As FeatCmd
    Friend Alignment As AlignCmnd
    Friend Dimension As DimensionCmd
    Friend FlowControl As FlowControlCmd
    Friend Comment As Comment
    Friend Move As MoveCmd
    Friend BasicScan As BasicScanCmd

End Class

''' <summary>A command of the routine, with the typed view that fits its type.</summary>
Partial Public Class Command
    Implements ICommand

    Private ReadOnly m_Parent As Commands
    Friend m_Data As CommandData

    Friend Sub New(parent As Commands, data As CommandData)
        m_Parent = parent
        m_Data = data
    End Sub

    ''' <summary>A command that stands for the one Cmd is on (for wrappers of a command).</summary>
    Protected Sub New(Cmd As Command)
        If Cmd Is Nothing Then Return
        m_Parent = Cmd.m_Parent
        m_Data = Cmd.m_Data
    End Sub

    Public ReadOnly Property Application As Application
        Get
            Return m_Parent.Application
        End Get
    End Property

    ''' <summary>The command before this one; Nothing at the start.</summary>
    Public Function GetCommandBefore() As Command
        Dim c As Command = Fixed()
        Return If(c.Prev(), c, Nothing)
    End Function

    Public Sub SetMasterArm()
        m_Data.Arm = ENUM_ARMASSIGNMENT.ARM1
    End Sub

    Public Sub SetSlaveArm()
        m_Data.Arm = ENUM_ARMASSIGNMENT.ARM2
    End Sub

    Public Sub SetBothArms()
        m_Data.Arm = ENUM_ARMASSIGNMENT.BOTHARMS
    End Sub

    Public ReadOnly Property MasterArm As Boolean
        Get
            Return m_Data.Arm = ENUM_ARMASSIGNMENT.ARM1
        End Get
    End Property

    Public ReadOnly Property SlaveArm As Boolean
        Get
            Return m_Data.Arm = ENUM_ARMASSIGNMENT.ARM2
        End Get
    End Property

    Public ReadOnly Property BothArms As Boolean
        Get
            Return m_Data.Arm = ENUM_ARMASSIGNMENT.BOTHARMS
        End Get
    End Property

    Public ReadOnly Property Parent As Commands Implements ICommand.Parent
        Get
            Return m_Parent
        End Get
    End Property

    Public ReadOnly Property Type As OBTYPE Implements ICommand.Type
        Get
            Return m_Data.Type
        End Get
    End Property

    Public Property ID As String Implements ICommand.ID
        Get
            Return m_Data.ID
        End Get
        Set(value As String)
            m_Data.ID = value
        End Set
    End Property

    Public Property Marked As Boolean
        Get
            Return m_Data.Marked
        End Get
        Set(value As Boolean)
            m_Data.Marked = value
        End Set
    End Property

    ''' <summary>Moves this object on to the next command; False at the end.</summary>
    Public Function [Next]() As Boolean
        Dim n As Integer = m_Parent.IndexOfData(m_Data)
        If n < 0 OrElse n + 1 >= m_Parent.m_List.Count Then Return False
        m_Data = m_Parent.m_List(n + 1)
        Return True
    End Function

    ''' <summary>Moves this object back to the previous command; False at the start.</summary>
    Public Function Prev() As Boolean
        Dim n As Integer = m_Parent.IndexOfData(m_Data)
        If n <= 0 Then Return False
        m_Data = m_Parent.m_List(n - 1)
        Return True
    End Function

    ''' <summary>Sequence number unique in this session; the package is the routine's place.</summary>
    Public Sub GetUniqueID(ByRef SequenceNumber As Integer, ByRef PackageNumber As Integer)
        SequenceNumber = m_Data.UniqueID
        PackageNumber = m_Parent.PackageNo
    End Sub

    Private Shared Function Key(FieldType As ENUM_FIELD_TYPES, TypeIndex As Integer) As String
        Return $"{CInt(FieldType)}|{TypeIndex}"
    End Function

    Public Function PutText(Text As String, FieldType As ENUM_FIELD_TYPES, TypeIndex As Integer) As Boolean
        m_Data.Texts(Key(FieldType, TypeIndex)) = Text
        Return True
    End Function

    ''' <summary>The text put into the field; an empty string when none was.</summary>
    Public Function GetText(FieldType As ENUM_FIELD_TYPES, TypeIndex As Integer) As String Implements ICommand.GetText
        Dim s As String = Nothing
        Return If(m_Data.Texts.TryGetValue(Key(FieldType, TypeIndex), s), s, "")
    End Function

    ''' <summary>Selects the ToggleIndex-th choice of a toggle field.</summary>
    Public Function SetToggleString(ToggleIndex As Integer, FieldType As ENUM_FIELD_TYPES, TypeIndex As Integer) As Boolean
        m_Data.Toggles(Key(FieldType, TypeIndex)) = ToggleIndex
        Return True
    End Function

    Public Function GetToggleValue(FieldType As ENUM_FIELD_TYPES, TypeIndex As Integer) As Integer
        Dim n As Integer
        Return If(m_Data.Toggles.TryGetValue(Key(FieldType, TypeIndex), n), n, 0)
    End Function

    Public Function SetExpression(Expression As String, FieldType As ENUM_FIELD_TYPES, TypeIndex As Integer) As Boolean
        m_Data.Expressions(Key(FieldType, TypeIndex)) = Expression
        Return True
    End Function

    Public Function GetExpression(FieldType As ENUM_FIELD_TYPES, TypeIndex As Integer) As String
        Dim s As String = Nothing
        Return If(m_Data.Expressions.TryGetValue(Key(FieldType, TypeIndex), s), s, "")
    End Function

    Public Function PutToolkitData(Value As Object, Key As String) As Boolean
        m_Data.ToolkitData(Key) = Value
        Return True
    End Function

    ''' <summary>The value put under Key; Nothing when none was.</summary>
    Public Function GetToolkitData(Key As String) As Object Implements ICommand.GetToolkitData
        Dim v As Object = Nothing
        Return If(m_Data.ToolkitData.TryGetValue(Key, v), v, Nothing)
    End Function

    ''' <summary>Works the expression out at this command (see Commands.Evaluate).</summary>
    Public Function SolveExpression(Expression As String) As Variable Implements ICommand.SolveExpression
        Dim v As Variable = m_Parent.Evaluate(Expression, m_Parent.IndexOfData(m_Data))
        If v Is Nothing Then Throw New NotSupportedException($"The PC-DMIS stand-in cannot work out '{Expression}'.")
        Return v
    End Function

    Private ReadOnly Property InRoutine As Boolean
        Get
            Return m_Parent.IndexOfData(m_Data) >= 0
        End Get
    End Property

    ''' <summary>Redraws the command in the edit window; nothing is drawn in memory.</summary>
    Public Function ReDraw() As Boolean
        Return InRoutine
    End Function

    ''' <summary>Recomputes the command; in memory it stays as put, so only its place is checked.</summary>
    Public Function Compute() As Boolean
        Return InRoutine
    End Function

    Public Function Remove() As Boolean
        m_Parent.RemoveData(m_Data)
        Return True
    End Function

    ' Which typed view a command has follows from its type: the names this stand-in gives, and
    ' for types the parts only give as numbers, the number ranges they use (12 is the iterative
    ' alignment).
    Private ReadOnly Property TypeName As String
        Get
            Return If([Enum].GetName(GetType(OBTYPE), m_Data.Type), "")
        End Get
    End Property

    Public ReadOnly Property IsAlignment As Boolean
        Get
            Return TypeName.Contains("ALIGN") OrElse TypeName.StartsWith("ot") OrElse m_Data.Type = 12
        End Get
    End Property

    Public ReadOnly Property IsDimension As Boolean
        Get
            Dim n As String = TypeName
            If n = "" Then Return m_Data.Type >= 1000 AndAlso m_Data.Type < 1100
            Return n.Contains("DIM")
        End Get
    End Property

    Public ReadOnly Property IsFeature As Boolean
        Get
            Dim n As String = TypeName
            Dim t As Integer = m_Data.Type
            ' 104, 202 and 207 are the hits, the measured circle and the measured plane that the
            ' VW hole measurement writes feature data into; OB_MERS its generic points and lines.
            If n = "" Then Return (t >= 500 AndAlso t < 700) OrElse (t >= 1100 AndAlso t < 1200) OrElse t = 9235 OrElse t = 104 OrElse t = 202 OrElse t = 207
            Return t = OBTYPE.OB_MERS OrElse (n.StartsWith("OB_TYPE_") OrElse n.StartsWith("OBTYPE_")) AndAlso Not IsDimension AndAlso
                   t <> OBTYPE.OB_TYPE_NO_TYPE AndAlso Not n.Contains("GRP") AndAlso Not n.Contains("EV_RESULTS")
        End Get
    End Property

    ''' <summary>
    ''' The letters of the default ID that a new feature, dimension or alignment gets (a running
    ''' number follows): LOC for a location dimension, PNT for a point, else the first three
    ''' letters of its type name without prefix, AUTO_ or CONS_; for features and alignments known
    ''' only by number FEAT or ALN. The end of an alignment or dimension and the lines of a location
    ''' dimension (other dimensions known by number) get no ID, nor do other commands.
    ''' </summary>
    Friend ReadOnly Property IDLetters As String
        Get
            Dim t As OBTYPE = m_Data.Type
            If t = OBTYPE.DIMENSION_START_LOCATION Then Return "LOC"
            If Not (IsFeature OrElse IsAlignment OrElse IsDimension AndAlso TypeName <> "") OrElse TypeName.Contains("END") Then Return ""
            If t = OBTYPE.OBTYPE_POINT OrElse t = OBTYPE.OB_TYPE_PT OrElse t = OBTYPE.OB_TYPE_CONS_POINT OrElse t = OBTYPE.OB_TYPE_VECTOR Then Return "PNT"
            If TypeName = "" Then Return If(IsAlignment, "ALN", "FEAT")
            Dim n As String = Text.RegularExpressions.Regex.Replace(TypeName.ToUpperInvariant(), "^(OBTYPE_|OB_TYPE_|OB_)?((AUTO|CONS)_)?|[^A-Z]", "")
            Return n.Substring(0, System.Math.Min(3, n.Length))
        End Get
    End Property

    ''' <summary>An auto feature, measured by the machine on its own.</summary>
    Public ReadOnly Property IsDCCFeature As Boolean
        Get
            Return IsFeature AndAlso TypeName.Contains("AUTO")
        End Get
    End Property

    Public ReadOnly Property IsMove As Boolean
        Get
            Return TypeName.Contains("MOVE")
        End Get
    End Property

    Public ReadOnly Property IsToolkitCommand As Boolean
        Get
            Return m_Data.CreationGuid IsNot Nothing
        End Get
    End Property

    Public ReadOnly Property IsTraceField As Boolean Implements ICommand.IsTraceField
        Get
            Return m_Data.Type = OBTYPE.TRACEFIELD
        End Get
    End Property

    Public ReadOnly Property IsComment As Boolean
        Get
            Return m_Data.Type = OBTYPE.COMMENT
        End Get
    End Property

    Private ReadOnly Property IsOther As Boolean
        Get
            Return Not (IsFeature OrElse IsDimension OrElse IsAlignment OrElse IsComment)
        End Get
    End Property

    Private Function Fixed() As Command
        Return New Command(m_Parent, m_Data)
    End Function

    Public ReadOnly Property FeatureCommand As FeatCmd
        Get
            If Not IsFeature Then Return Nothing
            If m_Data.Feature Is Nothing Then m_Data.Feature = New FeatCmd(Fixed())
            Return m_Data.Feature
        End Get
    End Property

    ''' <summary>The scan settings; a scan is a feature.</summary>
    Public ReadOnly Property BasicScanCommand As BasicScan
        Get
            If Not IsFeature Then Return Nothing
            If m_Data.BasicScan Is Nothing Then m_Data.BasicScan = New BasicScanCmd()
            Return m_Data.BasicScan
        End Get
    End Property

    Public ReadOnly Property AlignmentCommand As AlignCmnd
        Get
            If Not IsAlignment Then Return Nothing
            If m_Data.Alignment Is Nothing Then m_Data.Alignment = New AlignCmnd(Fixed())
            Return m_Data.Alignment
        End Get
    End Property

    Public ReadOnly Property DimensionCommand As DimensionCmd
        Get
            If Not IsDimension Then Return Nothing
            If m_Data.Dimension Is Nothing Then m_Data.Dimension = New DimensionCmd(Fixed())
            Return m_Data.Dimension
        End Get
    End Property

    Public ReadOnly Property FlowControlCommand As FlowControlCmd
        Get
            If Not IsOther Then Return Nothing
            If m_Data.FlowControl Is Nothing Then m_Data.FlowControl = New FlowControlCmd(Fixed())
            Return m_Data.FlowControl
        End Get
    End Property

    Public ReadOnly Property MoveCommand As MoveCmd
        Get
            If Not IsOther Then Return Nothing
            If m_Data.Move Is Nothing Then m_Data.Move = New MoveCmd(Fixed())
            Return m_Data.Move
        End Get
    End Property

    Public ReadOnly Property CommentCommand As Comment
        Get
            If Not IsComment Then Return Nothing
            If m_Data.Comment Is Nothing Then m_Data.Comment = New Comment(Fixed())
            Return m_Data.Comment
        End Get
    End Property

End Class

''' <summary>The value of a variable or expression.</summary>
Partial Public Class Variable

    Friend Sub New(type As VARIABLE_TYPE_TYPES, value As Object)
        VariableType = type
        m_Value = value
    End Sub

    Private ReadOnly m_Value As Object

    Public ReadOnly Property VariableType As VARIABLE_TYPE_TYPES

    Public ReadOnly Property StringValue As String
        Get
            Return Convert.ToString(m_Value, Globalization.CultureInfo.InvariantCulture)
        End Get
    End Property

    Public ReadOnly Property DoubleValue As Double
        Get
            Return Convert.ToDouble(m_Value, Globalization.CultureInfo.InvariantCulture)
        End Get
    End Property

    Public ReadOnly Property LongValue As Integer
        Get
            Return CInt(Convert.ToDouble(m_Value, Globalization.CultureInfo.InvariantCulture))
        End Get
    End Property

End Class
