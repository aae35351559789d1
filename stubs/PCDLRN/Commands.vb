' Stand-in for PC-DMIS's automation interface (PCDLRN): the ordered commands of one routine,
' held in memory, with an insertion point that new commands go after.

Partial Public Class Commands
    Implements IEnumerable

    Private ReadOnly m_Parent As PartProgram
    Private ReadOnly m_List As New List(Of Command)
    ' Nothing: new commands are appended at the end.
    Private m_InsertAfter As Command

    Friend Sub New(parent As PartProgram)
        m_Parent = parent
    End Sub

    Public ReadOnly Property Parent As PartProgram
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

    ''' <summary>Adds a command of Type at the insertion point; AutoPosition moves the point behind it.</summary>
    Public Function Add(Type As OBTYPE, AutoPosition As Boolean) As Command
        Dim cmd As New Command(Me, Type)
        Dim at As Integer = If(m_InsertAfter Is Nothing, m_List.Count, m_List.IndexOf(m_InsertAfter) + 1)
        m_List.Insert(at, cmd)
        If AutoPosition Then m_InsertAfter = cmd
        Return cmd
    End Function

    ''' <summary>By number (1-based) or by ID; Nothing when none matches.</summary>
    Public Function Item(NameOrNum As Object) As Command
        If TypeOf NameOrNum Is String Then
            Dim s As String = CStr(NameOrNum)
            Return m_List.FirstOrDefault(Function(c) String.Equals(c.ID, s, StringComparison.OrdinalIgnoreCase))
        End If
        Dim n As Integer = CInt(NameOrNum)
        If n < 1 OrElse n > m_List.Count Then Return Nothing
        Return m_List(n - 1)
    End Function

    Public Function InsertionPointAfter(Cmd As Command) As Boolean
        If Cmd IsNot Nothing AndAlso Not m_List.Contains(Cmd) Then Return False
        m_InsertAfter = Cmd
        Return True
    End Function

    Public ReadOnly Property LastCommand As Command
        Get
            Return m_List.LastOrDefault()
        End Get
    End Property

    ''' <summary>The command at the insertion point.</summary>
    Public ReadOnly Property CurrentCommand As Command
        Get
            Return If(m_InsertAfter, LastCommand)
        End Get
    End Property

    ''' <summary>The alignment in force at the insertion point.</summary>
    Public ReadOnly Property CurrentAlignment As Command
        Get
            Dim cur As Command = CurrentCommand
            If cur Is Nothing Then Return Nothing
            For n = m_List.IndexOf(cur) To 0 Step -1
                If m_List(n).Type = OBTYPE.START_ALIGN Then Return m_List(n)
            Next
            Return Nothing
        End Get
    End Property

    Friend Function IndexOf(cmd As Command) As Integer
        Return m_List.IndexOf(cmd)
    End Function

    Friend Sub Remove(cmd As Command)
        Dim n As Integer = m_List.IndexOf(cmd)
        If n < 0 Then Return
        If m_InsertAfter Is cmd Then m_InsertAfter = If(n > 0, m_List(n - 1), Nothing)
        m_List.RemoveAt(n)
    End Sub

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return m_List.ToList().GetEnumerator()
    End Function

End Class

''' <summary>One command: its type, ID, fields, and the typed view that fits its type.</summary>
Partial Public Class Command

    Private Shared s_NextUniqueID As Integer
    Private ReadOnly m_Parent As Commands
    Private ReadOnly m_Type As OBTYPE
    Private ReadOnly m_UniqueID As Integer
    Private ReadOnly m_Texts As New Dictionary(Of String, String)
    Private ReadOnly m_Toggles As New Dictionary(Of String, Integer)
    Private ReadOnly m_Expressions As New Dictionary(Of String, String)
    Private m_Feature As FeatCmd
    Private m_Alignment As AlignCmnd
    Private m_Dimension As DimensionCmd
    Private m_FlowControl As FlowControlCmd
    Private m_Comment As Comment
    Private m_Move As MoveCmd
    Private m_BasicScan As BasicScanCmd

    Friend Sub New(parent As Commands, type As OBTYPE)
        m_Parent = parent
        m_Type = type
        m_UniqueID = Threading.Interlocked.Increment(s_NextUniqueID)
    End Sub

    Public ReadOnly Property Parent As Commands
        Get
            Return m_Parent
        End Get
    End Property

    Public ReadOnly Property Type As OBTYPE
        Get
            Return m_Type
        End Get
    End Property

    Public ReadOnly Property TypeDescription As String
        Get
            Return m_Type.ToString()
        End Get
    End Property

    Public Property ID As String = ""
    Public Property Marked As Boolean

    ''' <summary>Sequence number unique in this session; the package is the routine's place.</summary>
    Public Sub GetUniqueID(ByRef SequenceNumber As Integer, ByRef PackageNumber As Integer)
        SequenceNumber = m_UniqueID
        PackageNumber = m_Parent.Parent.Parent.Cast(Of PartProgram).ToList().IndexOf(m_Parent.Parent) + 1
    End Sub

    Private Shared Function Key(FieldType As ENUM_FIELD_TYPES, TypeIndex As Integer) As String
        Return $"{CInt(FieldType)}|{TypeIndex}"
    End Function

    Public Function PutText(Text As String, FieldType As ENUM_FIELD_TYPES, TypeIndex As Integer) As Boolean
        m_Texts(Key(FieldType, TypeIndex)) = Text
        Return True
    End Function

    ''' <summary>The text put into the field; an empty string when none was.</summary>
    Public Function GetText(FieldType As ENUM_FIELD_TYPES, TypeIndex As Integer) As String
        Dim s As String = Nothing
        Return If(m_Texts.TryGetValue(Key(FieldType, TypeIndex), s), s, "")
    End Function

    ''' <summary>Selects the ToggleIndex-th choice of a toggle field.</summary>
    Public Function SetToggleString(ToggleIndex As Integer, FieldType As ENUM_FIELD_TYPES, TypeIndex As Integer) As Boolean
        m_Toggles(Key(FieldType, TypeIndex)) = ToggleIndex
        Return True
    End Function

    Public Function GetToggleValue(FieldType As ENUM_FIELD_TYPES, TypeIndex As Integer) As Integer
        Dim n As Integer
        Return If(m_Toggles.TryGetValue(Key(FieldType, TypeIndex), n), n, 0)
    End Function

    Public Function SetExpression(Expression As String, FieldType As ENUM_FIELD_TYPES, TypeIndex As Integer) As Boolean
        m_Expressions(Key(FieldType, TypeIndex)) = Expression
        Return True
    End Function

    Public Function GetExpression(FieldType As ENUM_FIELD_TYPES, TypeIndex As Integer) As String
        Dim s As String = Nothing
        Return If(m_Expressions.TryGetValue(Key(FieldType, TypeIndex), s), s, "")
    End Function

    ''' <summary>Redraws the command in the edit window; nothing is drawn in memory.</summary>
    Public Function ReDraw() As Boolean
        Return m_Parent.IndexOf(Me) >= 0
    End Function

    ''' <summary>Recomputes the command; in memory it stays as put, so only its place is checked.</summary>
    Public Function Compute() As Boolean
        Return m_Parent.IndexOf(Me) >= 0
    End Function

    Public Function Remove() As Boolean
        m_Parent.Remove(Me)
        Return True
    End Function

    ' Which typed view a command has follows from its type: the names this stand-in gives, and
    ' for types the parts only give as numbers, the number ranges they use.
    Private ReadOnly Property TypeName As String
        Get
            Return If([Enum].GetName(GetType(OBTYPE), m_Type), "")
        End Get
    End Property

    Public ReadOnly Property IsAlignment As Boolean
        Get
            Return TypeName.Contains("ALIGN") OrElse TypeName.StartsWith("ot")
        End Get
    End Property

    Public ReadOnly Property IsDimension As Boolean
        Get
            Dim n As String = TypeName
            If n = "" Then Return m_Type >= 1000 AndAlso m_Type < 1100
            Return n.Contains("DIM") OrElse n.Contains("_DIS")
        End Get
    End Property

    Public ReadOnly Property IsFeature As Boolean
        Get
            Dim n As String = TypeName
            If n = "" Then Return (m_Type >= 500 AndAlso m_Type < 700) OrElse (m_Type >= 1100 AndAlso m_Type < 1200) OrElse m_Type = 9235
            Return (n.StartsWith("OB_TYPE_") OrElse n.StartsWith("OBTYPE_")) AndAlso Not IsDimension AndAlso m_Type <> OBTYPE.OB_TYPE_NO_TYPE AndAlso
                   Not n.Contains("GRP") AndAlso Not n.Contains("EV_RESULTS")
        End Get
    End Property

    Public ReadOnly Property FeatureCommand As FeatCmd
        Get
            If Not IsFeature Then Return Nothing
            If m_Feature Is Nothing Then m_Feature = New FeatCmd(Me)
            Return m_Feature
        End Get
    End Property

    Public ReadOnly Property AlignmentCommand As AlignCmnd
        Get
            If Not IsAlignment Then Return Nothing
            If m_Alignment Is Nothing Then m_Alignment = New AlignCmnd(Me)
            Return m_Alignment
        End Get
    End Property

    Public ReadOnly Property DimensionCommand As DimensionCmd
        Get
            If Not IsDimension Then Return Nothing
            If m_Dimension Is Nothing Then m_Dimension = New DimensionCmd(Me)
            Return m_Dimension
        End Get
    End Property

    Public ReadOnly Property FlowControlCommand As FlowControlCmd
        Get
            If IsFeature OrElse IsDimension OrElse IsAlignment Then Return Nothing
            If m_FlowControl Is Nothing Then m_FlowControl = New FlowControlCmd(Me)
            Return m_FlowControl
        End Get
    End Property

    ''' <summary>The scan settings; a scan is a feature.</summary>
    Public ReadOnly Property BasicScanCommand As BasicScan
        Get
            If Not IsFeature Then Return Nothing
            If m_BasicScan Is Nothing Then m_BasicScan = New BasicScanCmd()
            Return m_BasicScan
        End Get
    End Property

    Public ReadOnly Property MoveCommand As MoveCmd
        Get
            If IsFeature OrElse IsDimension OrElse IsAlignment Then Return Nothing
            If m_Move Is Nothing Then m_Move = New MoveCmd(Me)
            Return m_Move
        End Get
    End Property

    Public ReadOnly Property CommentCommand As Comment
        Get
            If IsFeature OrElse IsDimension OrElse IsAlignment Then Return Nothing
            If m_Comment Is Nothing Then m_Comment = New Comment(Me)
            Return m_Comment
        End Get
    End Property

End Class
