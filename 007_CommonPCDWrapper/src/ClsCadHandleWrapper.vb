' Wraps a PCDLRN CadHandle and implements the same interface by forwarding each property read and
' write to the wrapped handle. Only the interface's Collection getter guards against failure,
' returning -1 instead of throwing. Every other member throws while no handle is set, as after the
' parameterless constructor.
Imports System.ComponentModel

<DebuggerDisplay("{ToString}")>
Public Class ClsCadHandleWrapper
    Implements PCDLRN.CadHandle

    Private _CadHandle As PCDLRN.CadHandle

    Public Sub New()
    End Sub

    ''' <summary>
    ''' A failing assignment is reported in a warning box rather than passed to the caller.
    ''' </summary>
    Public Sub New(_pCadHandle As PCDLRN.CadHandle)
        Try
            CadHandle = _pCadHandle
        Catch ex As Exception
            System.Windows.MessageBox.Show(ex.Message, "ClsWrapperCADPolyLinesOnSurface", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
        End Try
    End Sub

    <Browsable(False)>
    Public Property CadHandle As PCDLRN.CadHandle
        Get
            Return _CadHandle
        End Get
        Set(value As PCDLRN.CadHandle)
            _CadHandle = value
        End Set
    End Property

    Public Overrides Function ToString() As String
        ' Prints PartInstanceId, SubCadId, CadSequence and then Collection twice, e.g.
        ' (1,0,42,3,3); the DebuggerDisplay attribute shows this text.
        Return String.Format("({0},{1},{2},{3},{4})", PartInstanceId, SubCadId, CadSequence, Collection, Collection)
    End Function

    Public Property Collection As Integer
        Get
            Return CadHandle.Collection
        End Get
        Set(value As Integer)
            CadHandle.Collection = value
        End Set
    End Property

    ''' <summary>
    ''' Private interface implementation: callers going through ICadHandle get -1 when the handle is
    ''' missing or its read fails, while the public Collection property throws instead.
    ''' </summary>
    Private Property CadHandle_Collection As Integer Implements PCDLRN.ICadHandle.Collection
        Get
            Dim result As Integer = -1
            Try
                result = CadHandle.Collection
            Catch ex As Exception
            End Try
            Return result
        End Get
        Set(value As Integer)
            CadHandle.Collection = value
        End Set
    End Property

    Public Property PartInstanceId As Integer Implements PCDLRN.ICadHandle.PartInstanceId
        Get
            Return CadHandle.PartInstanceId
        End Get
        Set(value As Integer)
            CadHandle.PartInstanceId = value
        End Set
    End Property

    Public Property SubCadId As Integer Implements PCDLRN.ICadHandle.SubCadId
        Get
            Return CadHandle.SubCadId
        End Get
        Set(value As Integer)
            CadHandle.SubCadId = value
        End Set
    End Property

    Public Property CadSequence As Integer Implements PCDLRN.ICadHandle.CadSequence
        Get
            Return CadHandle.CadSequence
        End Get
        Set(value As Integer)
            CadHandle.CadSequence = value
        End Set
    End Property
End Class
