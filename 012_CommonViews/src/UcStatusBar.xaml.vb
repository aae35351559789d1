' A status bar user control that exposes two bindable progress bar widths and creates its own
' message listener. Both widths are dependency properties, so XAML bindings, styles and animations
' can set them as well as code.
Imports System.Windows
Imports System.Windows.Controls

Partial Public Class UcStatusBar
    Inherits UserControl

    Private MessageListener As ClsMessageListener

    ''' <summary>
    ''' Each default applies until something sets a value: 150 for this property and 70 for
    ''' ProgressBarTwoWidth.
    ''' </summary>
    Public Shared ReadOnly ProgressBarWidthProperty As DependencyProperty = DependencyProperty.Register(NameOf(ProgressBarWidth), GetType(Double), GetType(UcStatusBar), New PropertyMetadata(150.0R))
    Public Shared ReadOnly ProgressBarTwoWidthProperty As DependencyProperty = DependencyProperty.Register(NameOf(ProgressBarTwoWidth), GetType(Double), GetType(UcStatusBar), New PropertyMetadata(70.0R))

    Public Property ProgressBarWidth As Double
        Get
            Return CType(GetValue(ProgressBarWidthProperty), Double)
        End Get
        Set(ByVal Value As Double)
            SetValue(ProgressBarWidthProperty, Value)
        End Set
    End Property

    Public Property ProgressBarTwoWidth As Double
        Get
            Return CType(GetValue(ProgressBarTwoWidthProperty), Double)
        End Get
        Set
            SetValue(ProgressBarTwoWidthProperty, Value)
        End Set
    End Property

    Public Sub New()
        InitializeComponent()
        ' Each control instance creates its own listener after its XAML content is loaded.
        MessageListener = New ClsMessageListener()
    End Sub

End Class
