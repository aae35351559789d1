' Holds two lists of contour point names: the order in which the points are executed and the
' points that must be present. The parameterless constructor leaves both arrays empty. The typed
' constructor fills them only for the type code "BA", and both get the same four names. The shared
' BA_ properties give the same lists without needing an instance. An exception in the typed
' constructor is shown in a warning message box, not thrown.
Imports Common.ProcessINSFile.ProcessINSFile
Imports System.Diagnostics.CodeAnalysis
Imports Common.SerializableCommentClasses
Imports System.Windows

Namespace ProcessINSFile

    Public Class ClsContourpointsDefinition

        ''' <summary>
        ''' Starts as an empty array rather than Nothing, so callers can read Length or loop over it
        ''' when no known type was given.
        ''' </summary>
        Protected _ExecutionOrder() As String = {}
        Protected _MandatoryPoints() As String = {}

        Public Sub New()

        End Sub

        Public Sub New(sType As String)
            Try

                ' The comparison is exact and case-sensitive. Any other code, including "ba",
                ' matches no case and leaves both arrays empty.
                Select Case sType
                    Case "BA"
                        ' New String(3) sets the upper bound to 3, so the array has four elements.
                        ' Each instance gets its own new arrays, unlike the shared properties
                        ' below.
                        ExecutionOrder = New String(3) {"TELRILIN_PRE_PROBING_PT1",
                                                        "TELRILIN_PRE_PROBING_PT2",
                                                        "TELRILIN_FORM_PT1",
                                                        "TELRILIN_FORM_PT2"}
                        MandatoryPoints = New String(3) {"TELRILIN_PRE_PROBING_PT1",
                                                         "TELRILIN_PRE_PROBING_PT2",
                                                         "TELRILIN_FORM_PT1",
                                                         "TELRILIN_FORM_PT2"}

                End Select


            Catch ex As Exception
                MessageBox.Show(ex.Message,
                                "ClsKontourpointsDefinition" & " - " & "Sub New()",
                                MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        ''' <summary>
        ''' The initializer runs once, so every caller gets the same array instance. Changing an
        ''' element changes it for every later reader.
        ''' </summary>
        Shared ReadOnly Property BA_ExecutionOrder = New String(3) {"TELRILIN_PRE_PROBING_PT1",
                                                                   "TELRILIN_PRE_PROBING_PT2",
                                                                   "TELRILIN_FORM_PT1",
                                                                   "TELRILIN_FORM_PT2"}


        Shared ReadOnly Property BA_MandatoryPoints = New String(3) {"TELRILIN_PRE_PROBING_PT1",
                                                                   "TELRILIN_PRE_PROBING_PT2",
                                                                   "TELRILIN_FORM_PT1",
                                                                   "TELRILIN_FORM_PT2"}


        Public Property ExecutionOrder() As [String]()
            Get
                Return _ExecutionOrder
            End Get
            Set(ByVal Value As [String]())
                _ExecutionOrder = Value
            End Set
        End Property

        Public Property MandatoryPoints() As [String]()
            Get
                Return _MandatoryPoints
            End Get
            Set(ByVal Value As [String]())
                _MandatoryPoints = Value
            End Set
        End Property

    End Class

End Namespace
