' Presents the header fields of an export object for editing with data-annotation validation.
' HeaderPresent reads and writes the wrapped export object directly. The other seven fields are
' copied into local backing fields at construction and by Update, so edits to them stay in this
' model. The nested attributes look up their error texts in the resource manager by key. After
' errors are collected, a change notice for IsOk is raised, and IsOk also decides whether
' OkCommand can run.
Imports Common.EllaVel
Imports System.ComponentModel.DataAnnotations
Imports System.Windows
Imports Common.WpfCustomControlLib
Imports AvalonDock.Presentation.RelayCommand
Imports ExportToIXVIVANIpp.Presentation.BaseTypes

Namespace Models

Public Class IXVIVANIppHeaderModel

Inherits BaseModelTwo

  Private IXVIVANIppExport As IXVIVANIppExport

  ''' <summary>
  ''' The HeaderPresent line reads the export's value and stores it back into the same object,
  ''' raising its change notice. The other lines go through the setters, so each raises
  ''' PropertyChanged. If any line throws, the error is shown in a message box and the fields after
  ''' it stay unset.
  ''' </summary>
  Sub New(ByRef _IXVIVANIppExport As IXVIVANIppExport)

    Try
      IXVIVANIppExport = _IXVIVANIppExport
      Me.HeaderPresent = _IXVIVANIppExport.HeaderPresent
      Me.InspectionCategory = _IXVIVANIppExport.InspectionCategory
      Me.Partnumber = _IXVIVANIppExport.Partnumber
      Me.ComponentVariant = _IXVIVANIppExport.ComponentVariant
      Me.InspectionGroup = _IXVIVANIppExport.InspectionGroup
      Me.ProductionState = _IXVIVANIppExport.ProductionState
      Me.InspectionOrder = _IXVIVANIppExport.InspectionOrder
      Me.ProductionDevice = _IXVIVANIppExport.ProductionDevice
    Catch ex As Exception
      CustomMessageBox.Show(ex.Message, "IXVIVANIppHeaderModel - Sub New()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
    End Try

  End Sub

  Protected Overrides Sub InitCommands()
    MyBase.InitCommands()
    ' The action only writes a trace line; CanExecute returns IsOk, so the command is enabled only
    ' while IsOk is true.
    OkCommand = New RelayCommand(Sub() Trace.WriteLine("OK"), Function() IsOk)
  End Sub

  Protected Overrides Sub OnErrorsCollected()
    MyBase.OnErrorsCollected()
    ' The IsOk notice is raised after the base class gathers errors, so bindings re-read IsOk once
    ' validation has settled.
    OnPropertyChanged("IsOk")
  End Sub

  ''' <summary>
  ''' Refreshes the seven copied fields from another export object. HeaderPresent is not touched
  ''' here and keeps reading from the export given at construction.
  ''' </summary>
  Public Sub Update(ixvivanIppExport As IXVIVANIppExport)
    Me.InspectionCategory = ixvivanIppExport.InspectionCategory
    Me.Partnumber = ixvivanIppExport.Partnumber
    Me.ComponentVariant = ixvivanIppExport.ComponentVariant
    Me.InspectionGroup = ixvivanIppExport.InspectionGroup
    Me.ProductionState = ixvivanIppExport.ProductionState
    Me.InspectionOrder = ixvivanIppExport.InspectionOrder
    Me.ProductionDevice = ixvivanIppExport.ProductionDevice
  End Sub

  ''' <summary>
  ''' Each of these attributes resolves its ErrorMessage once, when it is constructed, using the
  ''' passed text as a resource key; ResourceManager.GetString returns Nothing for a key it does not
  ''' find.
  ''' </summary>
  <AttributeUsage(AttributeTargets.Property)>
  Public Class LocHeaderPresent
    Inherits MaxLengthAttribute

    Public Sub New(ByVal length As Integer, ByVal ErrorMessage As String)
      MyBase.New(length)
      Me.ErrorMessage = My.Resources.Resources.ResourceManager.GetString(ErrorMessage)
    End Sub
  End Class

  ''' <summary>
  ''' Unlike the other fields, this property has no backing field of its own; it reads from and
  ''' writes to the export object directly.
  ''' </summary>
  <LocHeaderPresent(0, "Tooltip_HeaderInformationIsMissing")>
  Public Property HeaderPresent As String
    Get
      Return IXVIVANIppExport.HeaderPresent
    End Get
    Set(ByVal Value As String)
      IXVIVANIppExport.HeaderPresent = Value
      OnPropertyChanged("HeaderPresent")
    End Set
  End Property

  <AttributeUsage(AttributeTargets.Property)>
  Public Class LocRequiredAttribute
    Inherits RequiredAttribute

    Public Sub New(ByVal AllowEmptyStrings As Boolean, ByVal ErrorMessage As String)
      Me.AllowEmptyStrings = AllowEmptyStrings
      Me.ErrorMessage = My.Resources.Resources.ResourceManager.GetString(ErrorMessage)
    End Sub
  End Class

  <AttributeUsage(AttributeTargets.Property)>
  Public Class LocMaxLength
    Inherits MaxLengthAttribute

    Public Sub New(ByVal length As Integer, ByVal ErrorMessage As String)
      MyBase.New(length)
      Me.ErrorMessage = My.Resources.Resources.ResourceManager.GetString(ErrorMessage)
    End Sub
  End Class

  Private _InspectionCategory As String
  ''' <summary>
  ''' With AllowEmptyStrings False, Required rejects Nothing, empty text and whitespace-only text.
  ''' The second attribute caps the length, so 20 characters pass and 21 fail.
  ''' </summary>
  <LocRequired(False, "Tooltip_InspectionCategoryNotEmpty")>
  <LocMaxLength(20, "Tooltip_MaximumOfTwentycharacters")>
  Public Property InspectionCategory As String
    Get
      Return _InspectionCategory
    End Get
    Set(ByVal Value As String)
      _InspectionCategory = Value
      OnPropertyChanged("InspectionCategory")
    End Set
  End Property

  Private _Partnumber As String
  ''' <summary>
  ''' The cap here is 80 characters: an 80-character part number passes and 81 characters fail.
  ''' </summary>
  <LocRequired(False, "Tooltip_PartnumberNotEmpty")>
  <LocMaxLength(80, "Tooltip_MaximumOfTwentycharacters")>
  Public Property Partnumber As String
    Get
      Return _Partnumber
    End Get
    Set(ByVal Value As String)
      _Partnumber = Value
      OnPropertyChanged("Partnumber")
    End Set
  End Property

  Private _ComponentVariant As String
  ''' <summary>
  ''' This field and the ones after it carry no Required attribute, so Nothing or empty text passes
  ''' and only the 20-character limit applies.
  ''' </summary>
  <LocMaxLength(20, "Tooltip_MaximumOfTwentycharacters")>
  Public Property ComponentVariant As String
    Get
      Return _ComponentVariant
    End Get
    Set(ByVal Value As String)
      _ComponentVariant = Value
      OnPropertyChanged("ComponentVariant")
    End Set
  End Property

  Private _InspectionGroup As String
  <LocMaxLength(20, "Tooltip_MaximumOfTwentycharacters")>
  Public Property InspectionGroup As String
    Get
      Return _InspectionGroup
    End Get
    Set(ByVal Value As String)
      _InspectionGroup = Value
      OnPropertyChanged("InspectionGroup")
    End Set
  End Property

  Private _ProductionState As String
  <LocMaxLength(20, "Tooltip_MaximumOfTwentycharacters")>
  Public Property ProductionState As String
    Get
      Return _ProductionState
    End Get
    Set(ByVal Value As String)
      _ProductionState = Value
      OnPropertyChanged("ProductionState")
    End Set
  End Property

  Private _ProductionDevice As String
  <LocMaxLength(20, "Tooltip_MaximumOfTwentycharacters")>
  Public Property ProductionDevice As String
    Get
      Return _ProductionDevice
    End Get
    Set(ByVal Value As String)
      _ProductionDevice = Value
      OnPropertyChanged("ProductionDevice")
    End Set
  End Property

  Private _InspectionOrder As String
  <LocMaxLength(20, "Tooltip_MaximumOfTwentycharacters")>
  Public Property InspectionOrder As String
    Get
      Return _InspectionOrder
    End Get
    Set(ByVal Value As String)
      _InspectionOrder = Value
      OnPropertyChanged("InspectionOrder")
    End Set
  End Property

  ''' <summary>
  ''' Set only in InitCommands.
  ''' </summary>
  Public Property OkCommand As RelayCommand

End Class

End Namespace
