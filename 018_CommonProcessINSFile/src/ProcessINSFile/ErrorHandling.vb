' Keeps a record of tolerance types found to be unsupported, as a dictionary from a string key to
' a Type. The constructor creates an empty dictionary so entries can be added at once.
Imports Common.ProcessINSFile.ProcessINSFile
Imports System.Diagnostics.CodeAnalysis
Imports PCDLRN
Imports System.Windows

Namespace ProcessINSFile

    Public Class ErrorHandling

#Region "Fields"

        'Found unsupported tolerance types
        Protected _UnsupportedToleranceTypeDictionary As Dictionary(Of String, Type)

        Public Sub New()

            Try
                _UnsupportedToleranceTypeDictionary = New Dictionary(Of String, Type)
            Catch ex As Exception
                MessageBox.Show(ex.Message,
                                "ErrorHandling" & " - " & "Sub New()",
                                               MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

        End Sub
#End Region

#Region "Properties"
        ''' <summary>
        ''' Returns the live dictionary, so callers that add entries change this object's record
        ''' directly. The setter can replace it, including with Nothing.
        ''' </summary>
        Public Property UnsupportedToleranceTypeDictionary As Dictionary(Of String, Type)
            Get
                Return _UnsupportedToleranceTypeDictionary
            End Get

            Set(ByVal Value As Dictionary(Of String, Type))
                _UnsupportedToleranceTypeDictionary = Value
            End Set

        End Property

#End Region

    End Class

End Namespace
