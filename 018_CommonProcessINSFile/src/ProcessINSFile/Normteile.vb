' Declares plain parameter classes with Double properties and a Normteil that holds an ID, a
' NORMTEILTYP and one parameter object per kind. It also declares NormteilBenoetigt, a Normteil
' tied to a CSV feature ID, and Normteile, an observable list of Normteil that is saved to and
' loaded from an XML file. VerifyIfNormteilIsSupported decides from Typ and the write mode whether
' a part can be written. NormteilBenoetigt takes ID, Typ, Kegel, Kugel and Zylinder from a
' Normteil by reference, so both share those parameter objects.
Option Explicit On
Imports System.Collections.ObjectModel
Imports System.IO
Imports System.Windows
Imports System.Xml.Serialization
Imports Common.ProcessThePPCommands


Namespace ProcessINSFile


<Serializable()> _
Public Class Gewindestift
    Public Property T() As Double
    Public Property DA() As Double
    Public Property D() As Double
    Public Property H() As Double
    Public Property Pitch() As Double
End Class

<Serializable()> _
Public Class Kegel
    Public Property D1() As Double
    Public Property D2() As Double
    Public Property H() As Double
    Public Property DA() As Double
    Public Property T() As Double
    Public Property R() As Double
    Public Property IsMeasureBasePlane() As Boolean
End Class

<Serializable()> _
Public Class Kugel
    Public Property D() As Double
    Public Property DA() As Double
    Public Property T() As Double
End Class

<Serializable()> _
Public Class Normteil
    Implements ICloneable

    ''' <summary>
    ''' Eine eindeutige Kennung des Normteils
    ''' </summary>
    ''' <remarks></remarks>
    Protected _ID As String

    ''' <summary>
    ''' Typ des Normteils.
    ''' </summary>
    ''' <remarks></remarks>
    Protected _Type As NORMTEILTYP = NORMTEILTYP.UNBEKANNT

    ''' <summary>
    ''' Die Parameter der einzelnen Normteiletypen.
    ''' </summary>
    ''' <remarks></remarks>
    Protected _Gewinde As Gewinde
    Protected _Gewindestift As Gewindestift
    Protected _Zylinder As Zylinder
    Protected _Kegel As Kegel
    Protected _Kugel As Kugel
    Public Property TBolt As TBolt
    Public Property Hutmutter As Hutmutter
    ''' <summary>
    ''' NonSerialized affects only runtime binary serialization; XmlSerializer in Normteile works
    ''' from public read/write properties, so FuerCSVFeature, MissingParameter and IsReadyForPCDmis
    ''' still go into the XML file.
    ''' </summary>
    <NonSerialized()> Private _FuerCSVFeature As String
    <NonSerialized()> Protected _MissingParameter As List(Of String)
    <NonSerialized()> Protected _IsReadyForPCDmis As Boolean

    Public Sub New()

    End Sub


    ''' <summary>
    ''' Sets only the ID; Typ stays UNBEKANNT and all parameter objects stay Nothing.
    ''' </summary>
    Public Sub New(ByVal NormteilID As String)
        ID = NormteilID
    End Sub


    Public Property ID() As String
        Get
            Return _ID
        End Get
        Set(ByVal Value As String)
            _ID = Value
        End Set
    End Property

    Public Property Typ() As NORMTEILTYP
        Get
            Return _Type
        End Get
        Set(ByVal Value As NORMTEILTYP)
            _Type = Value
        End Set
    End Property


    Public Property Gewinde() As Gewinde
        Get
            Return _Gewinde
        End Get
        Set(ByVal Value As Gewinde)
            _Gewinde = Value
        End Set
    End Property


    Public Property Gewindestift() As Gewindestift
        Get
            Return _Gewindestift
        End Get
        Set(ByVal Value As Gewindestift)
            _Gewindestift = Value
        End Set
    End Property

    Public Property Zylinder() As Zylinder
        Get
            Return _Zylinder
        End Get
        Set(ByVal Value As Zylinder)
            _Zylinder = Value
        End Set
    End Property

    Public Property Kegel() As Kegel
        Get
            Return _Kegel
        End Get
        Set(ByVal Value As Kegel)
            _Kegel = Value
        End Set
    End Property

    Public Property Kugel() As Kugel
        Get
            Return _Kugel
        End Get
        Set(ByVal Value As Kugel)
            _Kugel = Value
        End Set
    End Property
    Public Property FuerCSVFeature As String
        Get
            Return _FuerCSVFeature
        End Get
        Set(value As String)
            _FuerCSVFeature = value
        End Set
    End Property
    Public Property MissingParameter As List(Of String)
        Get
            Return _MissingParameter
        End Get
        Set(value As List(Of String))
            _MissingParameter = value
        End Set
    End Property
    Public Property IsReadyForPCDmis As Boolean
        Get
            Return _IsReadyForPCDmis
        End Get
        Set(value As Boolean)
            _IsReadyForPCDmis = value
        End Set
    End Property
    Public Overrides Function ToString() As String
        ' Example: ID "X1" with Typ TBOLT is shown as "X1 (TBOLT)".
        Return $"{ID} ({Typ})"
    End Function

    Public Function Clone() As Object Implements System.ICloneable.Clone
        ' Shallow copy: the clone shares the parameter objects and the MissingParameter list with
        ' the original.
        Return MemberwiseClone()
    End Function

    ''' <summary>
    ''' Starts at True, and only TBOLT and HUTMUTTER can turn it False: TBOLT always, and HUTMUTTER
    ''' in every listed write mode except EINZELSCHRITT_TACTILE. Other types and any write mode not
    ''' listed stay supported. The function name serves as the return variable, so an exception
    ''' after a False assignment still returns False.
    ''' </summary>
    Public Function VerifyIfNormteilIsSupported(ByVal _WriteMode As ClsWriteMode) As Boolean
        Dim Unterprogrammname As String = String.Format("{0} - {1}", NameOf(Normteil), NameOf(VerifyIfNormteilIsSupported))

        VerifyIfNormteilIsSupported = True
        Try

            Select Case Me.Typ
                Case NORMTEILTYP.TBOLT
                    VerifyIfNormteilIsSupported = False
                Case NORMTEILTYP.HUTMUTTER
                    Select Case _WriteMode.IsWrittenAS
                        Case ClsWriteMode.ENUM_WRITTEN_AS.EINZELSCHRITT_OPTICAL
                            VerifyIfNormteilIsSupported = False

                        Case ClsWriteMode.ENUM_WRITTEN_AS.EINZELSCHRITT_TACTILE
                            VerifyIfNormteilIsSupported = True

                        Case ClsWriteMode.ENUM_WRITTEN_AS.ESF_OPTICAL
                            VerifyIfNormteilIsSupported = False

                        Case ClsWriteMode.ENUM_WRITTEN_AS.ESF_TACTILE
                            VerifyIfNormteilIsSupported = False

                    End Select
            End Select
        Catch ex As Exception
            MessageBox.Show(ex.Message, Unterprogrammname, MessageBoxButton.OK, MessageBoxImage.Warning)

        End Try
    End Function

End Class

<Serializable()> _
Public Class NormteilBenoetigt
    Inherits Normteil

#Region "Constructor"

    ''' <summary>
    ''' Konstruktor
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Parameter objects are shared, not copied; Gewinde, Gewindestift, TBolt and Hutmutter are not
    ''' taken over and stay Nothing.
    ''' </summary>
    Public Sub New(ByVal sCSVFeatureID As String, ByVal curNormTeil As Normteil)
        With curNormTeil
            Me.FuerCSVFeature = sCSVFeatureID
            Me.ID = .ID
            Me.Typ = .Typ
            Me.Kegel = .Kegel
            Me.Kugel = .Kugel
            Me.Zylinder = .Zylinder
        End With
    End Sub

#End Region


#Region "Methods"

    ''' <summary>
    ''' Copies the same members as the constructor except FuerCSVFeature, which keeps its value; the
    ''' result is always True.
    ''' </summary>
    Public Function SetNormteil(ByVal Normteil As Normteil) As Boolean
        Me.ID = Normteil.ID
        Me.Typ = Normteil.Typ
        Me.Kegel = Normteil.Kegel
        Me.Kugel = Normteil.Kugel
        Me.Zylinder = Normteil.Zylinder
        Return True
    End Function


    ''' <summary>
    ''' Builds a plain Normteil without the CSV feature link, sharing the Kegel, Kugel and Zylinder
    ''' objects with this instance.
    ''' </summary>
    Public Function GetNormteil() As Normteil
        GetNormteil = New Normteil
        GetNormteil.ID = Me.ID
        GetNormteil.Typ = Me.Typ
        GetNormteil.Kegel = Me.Kegel
        GetNormteil.Kugel = Me.Kugel
        GetNormteil.Zylinder = Me.Zylinder
    End Function

#End Region

End Class

<Serializable()> _
Public Class Normteile
    Inherits ObservableCollection(Of Normteil)

    ''' <summary>
    ''' Sucht drin Normteil in der Liste nach der Normteil ID
    ''' </summary>
    ''' <param name="curNormteil"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function FindByID(ByVal curNormteil As Normteil) As Normteil
        ' Returns the first entry whose ID equals curNormteil.ID by ordinal comparison, or
        ' Nothing; two Nothing IDs count as equal.
        Dim Normteil As Normteil = Nothing
        For Each crntNormteil As Normteil In Me
            If String.Equals(crntNormteil.ID, curNormteil.ID) Then
                Return crntNormteil
            End If
        Next

        Return Normteil
    End Function

    Sub New()

    End Sub

    Sub New(ByVal collection As ObservableCollection(Of Normteil))
        MyBase.New(collection)
    End Sub

    Public Sub XMLSerializeToFile(ByVal Dateiname As String)
        Dim XMLWriter As StreamWriter = Nothing
        Try
            ' StreamWriter overwrites an existing file; errors are shown in a message box and not
            ' passed on to the caller.
            XMLWriter = New StreamWriter(Dateiname)
            Dim dwXml As New XmlSerializer(GetType(Normteile))
            dwXml.Serialize(XMLWriter, Me)
        Catch ex As Exception
            MessageBox.Show(ex.Message + vbCrLf + vbCrLf + Dateiname, "Normteile - XMLSerializeToFile()", MessageBoxButton.OK, MessageBoxImage.Warning)
        Finally
            ' Flush and Close run on success and on failure alike, so the file handle is released
            ' either way.
            If Not XMLWriter Is Nothing Then
                XMLWriter.Flush()
                XMLWriter.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Returns Nothing when the file does not exist, when reading fails, or when the root element
    ''' does not deserialize to Normteile.
    ''' </summary>
    Public Shared Function XmlDeserializeFromFile(ByVal Dateiname As String) As Normteile
        Dim Normteile As Normteile = Nothing
        Dim xmlReader As StreamReader = Nothing
        Try
            If New FileInfo(Dateiname).Exists Then
                xmlReader = New StreamReader(Dateiname)
                Dim srXml As New XmlSerializer(GetType(Normteile))
                Normteile = TryCast(srXml.Deserialize(xmlReader), Normteile)
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message + vbCrLf + vbCrLf + Dateiname, "Normteile - XmlDeserializeFromFile()", MessageBoxButton.OK, MessageBoxImage.Warning)
            Normteile = Nothing
        Finally
            If xmlReader IsNot Nothing Then
                xmlReader.Close()
            End If
        End Try
        Return Normteile
    End Function

End Class
End Namespace
