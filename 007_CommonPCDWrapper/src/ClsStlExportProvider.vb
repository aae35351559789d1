''' <summary>
''' Vermittelt STL-Exporte ohne harte Abhängigkeit zu WpfCustomControlLib
''' </summary>
Public Module ClsStlExportProvider

#Region "Constructors"

#End Region

#Region "Properties, Attributes"

    ''' <summary>
    ''' Module-level, so one delegate is shared by every caller in the process; it stays Nothing
    ''' until Register is called, and until then Export only returns False.
    ''' </summary>
    Private _exportAction As Action(Of IEnumerable(Of ClsWrapperCadPointOnSurface), String)

#End Region

#Region "Methods, Functions"

    ''' <summary>
    ''' Registriert den konkreten Exportpfad
    ''' </summary>
    Public Sub Register(exportAction As Action(Of IEnumerable(Of ClsWrapperCadPointOnSurface), String))
        ' A later call replaces the earlier delegate, and passing Nothing clears it, so
        ' IsRegistered turns False again.
        _exportAction = exportAction
    End Sub

    ''' <summary>
    ''' Liefert True, wenn ein externer Provider registriert ist
    ''' </summary>
    Public ReadOnly Property IsRegistered As Boolean
        Get
            Return _exportAction IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' Ruft die registrierte STL-Export-Funktion auf
    ''' </summary>
    Public Function Export(points As IEnumerable(Of ClsWrapperCadPointOnSurface), outputPath As String) As Boolean
        Dim msgbxtitle As String = String.Format("{0} - {1}", "ClsStlExportProvider", "Export")

        Try
            ' Checked before the arguments, so with no delegate even null points or an empty path
            ' return False without raising anything.
            If _exportAction Is Nothing Then
                Trace.WriteLine($"{msgbxtitle} - Kein STL-Export-Delegate registriert. Aufruf wird ignoriert.")
                Return False
            End If

            If points Is Nothing Then
                Throw New ArgumentNullException(NameOf(points))
            End If

            If String.IsNullOrWhiteSpace(outputPath) Then
                Throw New ArgumentException("outputPath darf nicht leer sein.", NameOf(outputPath))
            End If

            ' The argument exceptions above and any exception from the delegate are all caught
            ' below, so the caller only sees True or False, with the message written to Trace.
            _exportAction(points, outputPath)
            Return True

        Catch ex As Exception
            Trace.WriteLine($"{msgbxtitle} - {ex.Message}")
            Return False
        End Try
    End Function

#End Region

End Module
