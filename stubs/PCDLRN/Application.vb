' Stand-in for PC-DMIS's automation interface (PCDLRN): the host program with its open
' measurement routines, held in memory. No COM here: New Application is the connection.

Public Interface IApplication
    ReadOnly Property ActivePartProgram As PartProgram
    ReadOnly Property PartPrograms As PartPrograms
End Interface

Partial Public Class Application
    Implements IApplication

    Private ReadOnly m_PartPrograms As PartPrograms
    Friend m_ActivePartProgram As PartProgram

    Public Sub New()
        m_PartPrograms = New PartPrograms(Me)
    End Sub

    Public ReadOnly Property PartPrograms As PartPrograms Implements IApplication.PartPrograms
        Get
            Return m_PartPrograms
        End Get
    End Property

    ''' <summary>The routine last opened or activated; Nothing when none is open.</summary>
    Public ReadOnly Property ActivePartProgram As PartProgram Implements IApplication.ActivePartProgram
        Get
            Return m_ActivePartProgram
        End Get
    End Property

    ''' <summary>
    ''' In PC-DMIS, setting Visible shows or hides the program's main window; in this stub it is
    ''' only a stored flag and changes nothing on screen.
    ''' </summary>
    Public Property Visible As Boolean

    ''' <summary>The host's version, as the client that starts it sets it; 0.0 until then.</summary>
    Public Property MajorVersion As Integer
    Public Property MinorVersion As Integer

    Friend m_LockObjectCount As Integer

    ''' <summary>How many command objects this application has handed out.</summary>
    Public ReadOnly Property LockObjectCount As Integer
        Get
            Return m_LockObjectCount
        End Get
    End Property

End Class

Public Interface IPartPrograms
    Sub CloseAll()
    Function Item(NameorNum As Object) As PartProgram
    Function Open(FileName As String, MachineName As String) As PartProgram
    Function Add(Name As String, Units As UNITTYPE, Machine As String, ProbeFile As String) As PartProgram
    Function OpenRoutine(FileName As String, CadFileName As String, MachineName As String) As PartProgram
    Function OpenInspectionPlan(FileName As String, CadFileName As String, PlanFileName As String) As PartProgram
    Function CreateRoutine(FileName As String, CadFileName As String, MachineName As String, ProbeFile As String) As PartProgram
    Function CreateRoutineFromInspectionPlan(FileName As String, CadFileName As String, PlanFileName As String, MachineName As String) As PartProgram
    Function CreateInspectionPlan(FileName As String, CadFileName As String) As PartProgram
    Function CreateInspectionPlanFromPlanXml(FileName As String, CadFileName As String, PlanXmlFile As String) As PartProgram
    Function OpenEx(FileName As String, MachineName As String, IncludeCAD As Boolean, ByRef out_StatusCode As OpenRoutineStatus) As PartProgram
    Function OpenRoutineEx(FileName As String, CadFileName As String, MachineName As String, ByRef out_StatusCode As OpenRoutineStatus) As PartProgram
    Function GetMiniRoutineInfoList(RoutineFullPath As String) As MiniroutineInfoList
    Function GetMarkedSetInfoList(RoutineFullPath As String) As MarkedSetInfoList
    Function _Item(NameorNum As Object) As PartProgram
    ReadOnly Property Count As Integer
    ReadOnly Property Application As Application
    ReadOnly Property Parent As Application
    Property NewEnum As Object
    Function MigrateRoutine(FileName As String, MachineName As String, MigratedWithReportPath As String, MigratedWithoutReportPath As String, ByRef out_StatusCode As OpenRoutineStatus) As Integer
    Function Add2(Name As String, Units As UNITTYPE, STANDARD As GDTTYPE, Machine As String, ProbeFile As String) As PartProgram
End Interface

Partial Public Class MiniroutineInfoList
End Class

Partial Public Class MarkedSetInfoList
End Class

''' <summary>The open routines, 1-based in the order they were opened.</summary>
Partial Public Class PartPrograms
    Implements IPartPrograms, IEnumerable

    Private ReadOnly m_Application As Application
    Private ReadOnly m_List As New List(Of PartProgram)

    Friend Sub New(app As Application)
        m_Application = app
    End Sub

    Public ReadOnly Property Count As Integer Implements IPartPrograms.Count
        Get
            Return m_List.Count
        End Get
    End Property

    Public ReadOnly Property Application As Application Implements IPartPrograms.Application
        Get
            Return m_Application
        End Get
    End Property

    Public ReadOnly Property Parent As Application Implements IPartPrograms.Parent
        Get
            Return m_Application
        End Get
    End Property

    ''' <summary>By number (1-based) or by name or full name; Nothing when none matches.</summary>
    Public Function Item(NameorNum As Object) As PartProgram Implements IPartPrograms.Item
        If TypeOf NameorNum Is String Then
            Dim s As String = CStr(NameorNum)
            Return m_List.FirstOrDefault(Function(p) String.Equals(p.Name, s, StringComparison.OrdinalIgnoreCase) OrElse
                                                     String.Equals(p.FullName, s, StringComparison.OrdinalIgnoreCase))
        End If
        Dim n As Integer = CInt(NameorNum)
        If n < 1 OrElse n > m_List.Count Then Return Nothing
        Return m_List(n - 1)
    End Function

    Public Function _Item(NameorNum As Object) As PartProgram Implements IPartPrograms._Item
        Return Item(NameorNum)
    End Function

    ''' <summary>Starts a new, empty routine (with its startup alignment) and makes it active.</summary>
    Public Function Add(Name As String, Units As UNITTYPE, Machine As String, ProbeFile As String) As PartProgram Implements IPartPrograms.Add
        ' Units, Machine and ProbeFile are ignored in this stub, unlike PC-DMIS, which builds the
        ' new routine in the given units with the given machine and probe file; only Name is kept,
        ' as FullName.
        Dim pp As New PartProgram(Me, Name)
        m_List.Add(pp)
        m_Application.m_ActivePartProgram = pp
        Return pp
    End Function

    Public Function Add2(Name As String, Units As UNITTYPE, STANDARD As GDTTYPE, Machine As String, ProbeFile As String) As PartProgram Implements IPartPrograms.Add2
        ' STANDARD is ignored too, unlike PC-DMIS, where it picks the routine's GD&T standard;
        ' this stub treats Add2 exactly as Add.
        Return Add(Name, Units, Machine, ProbeFile)
    End Function

    Friend Sub RemoveProgram(pp As PartProgram)
        m_List.Remove(pp)
        If m_Application.m_ActivePartProgram Is pp Then m_Application.m_ActivePartProgram = m_List.LastOrDefault()
    End Sub

    Public Sub CloseAll() Implements IPartPrograms.CloseAll
        For Each pp In m_List.ToList()
            pp.Close()
        Next
    End Sub

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return m_List.ToList().GetEnumerator()
    End Function

    Public Property NewEnum As Object Implements IPartPrograms.NewEnum
        Get
            Return GetEnumerator()
        End Get
        Set(value As Object)
            Throw New NotSupportedException()
        End Set
    End Property

    ' Routine files are PC-DMIS's own format; the in-memory stand-in opens and converts none.
    Private Shared Function NoFiles() As Exception
        Return New NotSupportedException("The PC-DMIS stand-in holds routines in memory only and reads no routine files.")
    End Function

    ''' <summary>
    ''' PC-DMIS's Open loads a routine file from disk and returns it, but this stub opens nothing.
    ''' Every file-based member, from Open down to MigrateRoutine, throws NotSupportedException
    ''' here.
    ''' </summary>
    Public Function Open(FileName As String, MachineName As String) As PartProgram Implements IPartPrograms.Open
        Throw NoFiles()
    End Function

    Public Function OpenRoutine(FileName As String, CadFileName As String, MachineName As String) As PartProgram Implements IPartPrograms.OpenRoutine
        Throw NoFiles()
    End Function

    Public Function OpenInspectionPlan(FileName As String, CadFileName As String, PlanFileName As String) As PartProgram Implements IPartPrograms.OpenInspectionPlan
        Throw NoFiles()
    End Function

    Public Function CreateRoutine(FileName As String, CadFileName As String, MachineName As String, ProbeFile As String) As PartProgram Implements IPartPrograms.CreateRoutine
        Throw NoFiles()
    End Function

    Public Function CreateRoutineFromInspectionPlan(FileName As String, CadFileName As String, PlanFileName As String, MachineName As String) As PartProgram Implements IPartPrograms.CreateRoutineFromInspectionPlan
        Throw NoFiles()
    End Function

    Public Function CreateInspectionPlan(FileName As String, CadFileName As String) As PartProgram Implements IPartPrograms.CreateInspectionPlan
        Throw NoFiles()
    End Function

    Public Function CreateInspectionPlanFromPlanXml(FileName As String, CadFileName As String, PlanXmlFile As String) As PartProgram Implements IPartPrograms.CreateInspectionPlanFromPlanXml
        Throw NoFiles()
    End Function

    Public Function OpenEx(FileName As String, MachineName As String, IncludeCAD As Boolean, ByRef out_StatusCode As OpenRoutineStatus) As PartProgram Implements IPartPrograms.OpenEx
        Throw NoFiles()
    End Function

    Public Function OpenRoutineEx(FileName As String, CadFileName As String, MachineName As String, ByRef out_StatusCode As OpenRoutineStatus) As PartProgram Implements IPartPrograms.OpenRoutineEx
        Throw NoFiles()
    End Function

    Public Function GetMiniRoutineInfoList(RoutineFullPath As String) As MiniroutineInfoList Implements IPartPrograms.GetMiniRoutineInfoList
        Throw NoFiles()
    End Function

    Public Function GetMarkedSetInfoList(RoutineFullPath As String) As MarkedSetInfoList Implements IPartPrograms.GetMarkedSetInfoList
        Throw NoFiles()
    End Function

    Public Function MigrateRoutine(FileName As String, MachineName As String, MigratedWithReportPath As String, MigratedWithoutReportPath As String, ByRef out_StatusCode As OpenRoutineStatus) As Integer Implements IPartPrograms.MigrateRoutine
        Throw NoFiles()
    End Function

End Class

Public Interface IPartProgram
    ReadOnly Property FullName As String
    ReadOnly Property Commands As Commands
End Interface

''' <summary>One measurement routine: its name and its ordered commands.</summary>
Partial Public Class PartProgram
    Implements IPartProgram

    Private ReadOnly m_Parent As PartPrograms
    Private ReadOnly m_Commands As Commands

    Friend Sub New(parent As PartPrograms, name As String)
        m_Parent = parent
        FullName = name
        m_Commands = New Commands(Me)
        ' Every routine starts with its startup alignment.
        m_Commands.Add(OBTYPE.START_ALIGN, True).ID = "A0"
        m_Commands.Add(OBTYPE.END_ALIGN, True)
    End Sub

    ''' <summary>Path and file name as given when the routine was made.</summary>
    Public ReadOnly Property FullName As String Implements IPartProgram.FullName

    Public ReadOnly Property Name As String
        Get
            Return IO.Path.GetFileName(FullName)
        End Get
    End Property

    Public ReadOnly Property Commands As Commands Implements IPartProgram.Commands
        Get
            Return m_Commands
        End Get
    End Property

    Public ReadOnly Property Parent As PartPrograms
        Get
            Return m_Parent
        End Get
    End Property

    Public ReadOnly Property Application As Application
        Get
            Return m_Parent.Application
        End Get
    End Property

    ''' <summary>
    ''' The probe's tip diameter (0 for a laser probe) and the prehit and retract distances where
    ''' no prehit or retract command sets them, as the client sets them; 0 until then.
    ''' </summary>
    Public Property ProbeTipDiameter As Double
    Public Property Prehit As Double
    Public Property Retract As Double

    ''' <summary>The arm (1 or 2) that new commands are measured with on a two-arm machine.</summary>
    Public Property CurrentArm As Integer = 1

    Private m_CadModel As CadModel

    Public ReadOnly Property CadModel As CadModel
        Get
            If m_CadModel Is Nothing Then m_CadModel = New CadModel(Me)
            Return m_CadModel
        End Get
    End Property

    ''' <summary>The value the routine's last assignment to Name gives; Nothing when there is none.</summary>
    Public Function GetVariableValue(Name As String) As Variable
        Return m_Commands.Evaluate(Name, m_Commands.Count)
    End Function

    Public Function Activate() As Boolean
        m_Parent.Application.m_ActivePartProgram = Me
        Return True
    End Function

    Public Function Close() As Boolean
        m_Parent.RemoveProgram(Me)
        Return True
    End Function

End Class
