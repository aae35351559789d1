' Wraps one dimension command from the PCDLRN automation library so it can sit in an observable
' collection and be found by its first feature ID. The command constructor copies the command's
' ID, first feature ID and tolerance limits into fields. Nominal is instead read live from the
' wrapped dimension on each call. Of the fields declared here, only the tolerances and the
' referenced-features list survive serialization; everything marked NonSerialized is lost.
Imports PCDLRN
Imports Common.PCDWrapper

Namespace ProcessINSFile
<Serializable> Public Class ChangeManager_ProfileDimensionCommand
    Inherits ChangeManager_DimensionCommandBase

    ''' <summary>
    ''' Standard constructor for serialization
    ''' </summary>
    Public Sub New()

    End Sub
    ''' <summary>
    ''' Constructor taking a PCD command
    ''' </summary>
    ''' <param name="command">original pcd command</param>
    Public Sub New(command As Command)
        ' Any failure below is shown in a message box and swallowed, so the object can come back
        ' holding only the fields assigned before the failing step; for example, ID stays Nothing
        ' if reading DimensionCommand throws.
        Try
            _Cmd = command
            ' Cmd reads back the _Cmd just assigned, so that assignment must come first.
            _DimensionCmd = Cmd.DimensionCommand
            _ID = Cmd.ID
            _Uid = New ClsUID(Cmd)
            _ReferencedFeatures = New List(Of Command)
            _UpTol = DimensionCmd.Plus
            ' Minus is negated to give a signed lower limit: Plus 0.1 and Minus 0.05 give UpTol
            ' 0.1 and LoTol -0.05.
            _LoTol = -DimensionCmd.Minus
            ' This is the key that FindByFeat1 in the collection class matches on.
            _RefId1 = DimensionCmd.Feat1

        Catch ex As Exception
            System.Windows.MessageBox.Show(ex.Message, "ChangeManagerProfileDimensionCommand - Sub New()", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Exclamation)
        End Try

    End Sub

    <NonSerialized> Private _ID As String
    Public Property ID() As String
        Get
            Return _ID
        End Get
        Set(ByVal value As String)
            _ID = value
        End Set
    End Property

    <NonSerialized> Private _RefId1 As String
    Public Property RefId1() As String
        Get
            Return _RefId1
        End Get
        Set(ByVal value As String)
            _RefId1 = value
        End Set
    End Property

    <NonSerialized> Private _RefId2 As String
    Public Property RefId2() As String
        Get
            Return _RefId2
        End Get
        Set(ByVal value As String)
            _RefId2 = value
        End Set
    End Property

    <NonSerialized> Private _DimensionCmd As DimensionCmd
    Public Property DimensionCmd() As DimensionCmd
        Get
            Return _DimensionCmd
        End Get
        Set(ByVal value As DimensionCmd)
            _DimensionCmd = value
        End Set
    End Property

    <NonSerialized> Private _Cmd As Command
    Public Property Cmd() As Command
        Get
            Return _Cmd
        End Get
        Set(ByVal value As Command)
            _Cmd = value
        End Set
    End Property

    <NonSerialized> Protected _DISTANCE As DimensionCmd
    Public Property DISTANCE() As DimensionCmd
        Get
            Return _DISTANCE
        End Get
        Set(ByVal value As DimensionCmd)
            _DISTANCE = value
        End Set
    End Property

    ''' <summary>
    ''' Not cached, so it needs DimensionCmd to be set and throws NullReferenceException after the
    ''' parameterless constructor until it is.
    ''' </summary>
    Public ReadOnly Property Nominal() As Double
        Get
            Return DimensionCmd.NOMINAL
        End Get
    End Property

    ''' <summary>
    ''' Not marked NonSerialized, so the tolerance survives serialization even though the command it
    ''' came from does not.
    ''' </summary>
    Private _UpTol As Double
    Public Property UpTol() As Double
        Get
            Return _UpTol
        End Get
        Set(ByVal value As Double)
            _UpTol = value
        End Set
    End Property

    Private _LoTol As Double
    Public Property LoTol() As Double
        Get
            Return _LoTol
        End Get
        Set(ByVal value As Double)
            _LoTol = value
        End Set
    End Property

    Protected _ReferencedFeatures As List(Of PCDLRN.Command)
    Public Property ReferencedFeatures() As List(Of PCDLRN.Command)
        Get
            Return _ReferencedFeatures
        End Get
        Set(ByVal value As List(Of PCDLRN.Command))
            _ReferencedFeatures = value
        End Set
    End Property

    ''' <summary>
    ''' WithEvents lets Handles clauses in this or derived classes receive the feature command's
    ''' events, and assigning the property moves those handlers to the new object.
    ''' </summary>
    <NonSerialized> Protected WithEvents _Feat1 As PCDLRN.Command
    Public Property Feat1() As PCDLRN.Command
        Get
            Return _Feat1
        End Get
        Set(ByVal value As PCDLRN.Command)
            _Feat1 = value
        End Set
    End Property

    <NonSerialized> Protected WithEvents _Feat2 As PCDLRN.Command
    Public Property Feat2() As PCDLRN.Command
        Get
            Return _Feat2
        End Get
        Set(ByVal value As PCDLRN.Command)
            _Feat2 = value
        End Set
    End Property


    <NonSerialized> Protected WithEvents _Feat3 As PCDLRN.Command
    Public Property Feat3() As PCDLRN.Command
        Get
            Return _Feat3
        End Get
        Set(ByVal value As PCDLRN.Command)
            _Feat3 = value
        End Set
    End Property


End Class
End Namespace
