Imports Common.BasisKlassen
Imports Common.SerializableCommentClasses

Namespace ProcessINSFile
    ''' <summary>
    ''' One status entry per feature: status, type, description and optional extra text.
    ''' </summary>
    <Serializable>
    Public Class ClsStatusFeature

        ''' <summary>
        ''' Auto-implemented, so unlike the other values it has no Protected backing field that a
        ''' subclass could write directly.
        ''' </summary>
        Public Property OPR As CSV_OPR

        ''' <summary>
        ''' These Protected fields are hidden from the debugger. The public properties below read
        ''' and write exactly these fields, so a subclass writing a field changes what the property
        ''' returns.
        ''' </summary>
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _CSVFeature As ClsCSVFeature

        ''' <summary>
        ''' Both constructors assign _Status from their Status argument, so this STATUS_OK
        ''' initializer never survives construction.
        ''' </summary>
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _Status As ENUM_STATUS = ENUM_STATUS.STATUS_OK

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _Type As ENUM_STATUS_TYPE

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _Description As String

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _AdditionalInformation As String

        ''' <summary>
        ''' Leaves OPR unset. AdditionalInformation defaults to an empty string, not Nothing.
        ''' </summary>
        Public Sub New(CSVFeature As ClsCSVFeature, Status As ENUM_STATUS, Type As ENUM_STATUS_TYPE, Optional Description As String = "", Optional AdditionalInformation As String = "")

            _CSVFeature = CSVFeature

            _Status = Status

            _Type = Type

            _Description = Description

            _AdditionalInformation = AdditionalInformation

        End Sub

        ''' <summary>
        ''' Same as the other constructor, and also sets OPR.
        ''' </summary>
        Public Sub New(_OPR As CSV_OPR, CSVFeature As ClsCSVFeature, Status As ENUM_STATUS, Type As ENUM_STATUS_TYPE, Optional Description As String = "", Optional AdditionalInformation As String = "")

            ' The parameter's leading underscore keeps it apart from the property. VB is
            ' case-insensitive, so a parameter named OPR would shadow the property and this line
            ' would assign the parameter to itself.
            OPR = _OPR

            _CSVFeature = CSVFeature

            _Status = Status

            _Type = Type

            _Description = Description

            _AdditionalInformation = AdditionalInformation

        End Sub

        ''' <summary>
        ''' The setters do no checks, so any value, including Nothing, is stored as given.
        ''' </summary>
        Public Property CSVFeature As ClsCSVFeature

            Get

                Return _CSVFeature

            End Get

            Set(ByVal value As ClsCSVFeature)

                _CSVFeature = value

            End Set

        End Property

        ''' <summary>
        ''' Only the constructors and this setter change the status after creation. No other member
        ''' reads or derives from it.
        ''' </summary>
        Public Property Status As ENUM_STATUS

            Get

                Return _Status

            End Get

            Set(ByVal value As ENUM_STATUS)

                _Status = value

            End Set

        End Property

        Public Property Type As ENUM_STATUS_TYPE

            Get

                Return _Type

            End Get

            Set(ByVal value As ENUM_STATUS_TYPE)

                _Type = value

            End Set

        End Property

        ''' <summary>
        ''' The optional parameter only supplies an empty string when the argument is omitted. An
        ''' explicit Nothing passed to a constructor or to this setter is stored as Nothing.
        ''' </summary>
        Public Property Description As String

            Get

                Return _Description

            End Get

            Set(ByVal value As String)

                _Description = value

            End Set

        End Property

        ''' <summary>
        ''' After construction this can hold Nothing if it is set that way, so callers cannot rely
        ''' on the empty-string default remaining.
        ''' </summary>
        Public Property AdditionalInformation As String

            Get

                Return _AdditionalInformation

            End Get

            Set(value As String)

                _AdditionalInformation = value

            End Set

        End Property
    End Class
End Namespace
