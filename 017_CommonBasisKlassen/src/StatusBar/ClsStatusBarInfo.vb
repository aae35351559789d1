Imports System.ComponentModel
Imports System.Windows

''' <summary>
''' Progress report of a running operation, passed through IProgress(Of ClsStatusBarInfo), a
''' BackgroundWorker or an UpdateStatusBarMessage to the status bar.
''' </summary>
Public Class ClsStatusBarInfo

    Public Enum ENUM_PROGRESSBAR
        One
        Two
    End Enum

    Public Enum ENUM_MODE_PROGRESSBAR
        CALCULATE_BY_PERCENT
        CALCULATE_BY_VALUE
    End Enum

    Public Sub New()
    End Sub

    Public Sub New(_PGBMaximum As Integer, _HasAllDefined As Boolean, _IsIndeterminate As Boolean)
        PGBMaximum = _PGBMaximum
        HasAllDefined = _HasAllDefined
        IsIndeterminate = _IsIndeterminate
    End Sub

    ''' <summary>Main activity text.</summary>
    Public Property Message As String
    ''' <summary>Count text such as "3 of 10".</summary>
    Public Property ProgressMessage As String
    Public Property Text As String
    Public Property Hauptaktivität As String
    Public Property Operation As Object
    Public Property ID_FeatOrPR As String
    Public Property Value As Integer
    ''' <summary>Maximum of the first progress bar: the same value as ProgressbarOne.Maximum.</summary>
    Public Property PGBMaximum As Integer
        Get
            Return ProgressbarOne.Maximum
        End Get
        Set(value As Integer)
            ProgressbarOne.Maximum = value
        End Set
    End Property
    Public Property IsIndeterminate As Boolean
    ''' <summary>True when the sender has set the values it means the receiver to use.</summary>
    Public Property HasAllDefined As Boolean
    Public Property Visibility As Visibility = Visibility.Visible
    Public Property ForProgressbar As ENUM_PROGRESSBAR = ENUM_PROGRESSBAR.One
    Public Property ValueMode As ENUM_MODE_PROGRESSBAR = ENUM_MODE_PROGRESSBAR.CALCULATE_BY_PERCENT

    Public ReadOnly Property ProgressbarOne As New ClsProgressbar
    Public ReadOnly Property ProgressbarTwo As New ClsProgressbar

    ' Second progress bar, for the inner loop of a two-level operation: the Two_* properties
    ' are the values of ProgressbarTwo, as PGBMaximum is ProgressbarOne.Maximum.
    ''' <summary>True when ProgressbarTwo is shown (Visible); False collapses it.</summary>
    Public Property Two_IsActive As Boolean
        Get
            Return ProgressbarTwo.Visibility = Visibility.Visible
        End Get
        Set(value As Boolean)
            ProgressbarTwo.Visibility = If(value, Visibility.Visible, Visibility.Collapsed)
        End Set
    End Property
    Public Property Two_Maximum As Integer
        Get
            Return ProgressbarTwo.Maximum
        End Get
        Set(value As Integer)
            ProgressbarTwo.Maximum = value
        End Set
    End Property
    Public Property Two_Value As Integer
        Get
            Return ProgressbarTwo.Value
        End Get
        Set(value As Integer)
            ProgressbarTwo.Value = value
        End Set
    End Property
    Public Property Two_Text As String
        Get
            Return ProgressbarTwo.Text
        End Get
        Set(value As String)
            ProgressbarTwo.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Sets Value and PGBMaximum and reports this info to the worker about once per hundredth of
    ''' the total and at the last step, as a percentage.
    ''' </summary>
    Public Sub ReportProgressAbsoluteInUpdateInterval(Worker As BackgroundWorker, _Value As Integer, _Maximum As Integer)
        Value = _Value
        PGBMaximum = _Maximum
        If Worker Is Nothing OrElse _Maximum <= 0 Then Return
        Dim Interval As Integer = System.Math.Max(1, _Maximum \ 100)
        If _Value Mod Interval = 0 OrElse _Value = _Maximum Then
            Worker.ReportProgress(CInt(_Value * 100L \ _Maximum), Me)
        End If
    End Sub

End Class
