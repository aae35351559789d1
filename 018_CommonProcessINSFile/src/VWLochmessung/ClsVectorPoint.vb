Namespace VWLochmessung
''' <summary>
''' 'Ein VW_Loch_Messung ist kein Konturpunkt und greift KEINE Kontur an!!
''' Punkte, die an der Vorderen Ebene angreifen holen sich den "Schnittebene"-Code von dieser Ebene
''' </summary>
Public Class ClsVectorPoint
    Inherits Common.Math.SOLLETIX.VectorPoint

    Implements ICloneable

    Private _Center As Common.Math.SOLLETIX.Point, _VP As Common.Math.SOLLETIX.VectorPoint, _Schnittebene As ClsSchnittebene

    ''' <summary>
    ''' Vectorpoint eines Punktes + Norimalenvektor
    ''' </summary>
    Public Sub New(ByVal _P As Common.Math.SOLLETIX.Point, ByVal _V As Common.Math.SOLLETIX.Vektor3, Optional ByVal _ID As String = Nothing)
        ' Vector and Point are stored on the base; ID is replaced only when _ID is given,
        ' otherwise the base keeps its own.
        MyBase.Vector = _V
        MyBase.Point = _P
        Me.Center = _Center
        If _ID IsNot Nothing Then MyBase.ID = _ID
    End Sub

    ''' <summary>
    ''' VectorPoint übernehmen
    ''' </summary>
    ''' <param name="_ID">Objekt-ID aus zB VW_Lochmessung</param>
    Public Sub New(ByVal _VP As Common.Math.SOLLETIX.VectorPoint, Optional ByVal _ID As String = Nothing)
        MyBase.Vector = _VP.Vector
        MyBase.Point = _VP.Point
        ' VP keeps the passed object itself, while Vector and Point are read from it once here.
        ' Its ID is not taken over unless _ID is given.
        Me.VP = _VP
        Me.Center = _Center
        If _ID IsNot Nothing Then MyBase.ID = _ID
    End Sub


    Public Property Center As Common.Math.SOLLETIX.Point
        Get
            Return _Center
        End Get
        Set(value As Common.Math.SOLLETIX.Point)
            _Center = value
        End Set
    End Property

    Public Property VP As Common.Math.SOLLETIX.VectorPoint
        Get
            Return _VP
        End Get
        Set(value As Common.Math.SOLLETIX.VectorPoint)
            _VP = value
        End Set
    End Property

    ''' <summary>
    ''' Schnittebene dieses Punktes (kann innen umgewendet sein, aussen nie)
    ''' </summary>
    Public Property Schnittebene() As ClsSchnittebene
        Get
            Return _Schnittebene
        End Get
        Set(value As ClsSchnittebene)
            _Schnittebene = value
        End Set
    End Property

 
    Public Overrides Function ToString() As String
        ' Formatted with CurrentCulture, so number separators in the base text follow the user's
        ' locale.
        Return String.Format(Globalization.CultureInfo.CurrentCulture, "{0} ({1})", MyBase.ID, MyBase.ToString())
    End Function


    ''' <summary>
    ''' MemberwiseClone is shallow, so the clone shares Center, VP and Schnittebene with the
    ''' original.
    ''' </summary>
    Public Function Clone() As ClsVectorPoint
        Return MyBase.MemberwiseClone()
    End Function

    Private Function ICloneable_Clone() As Object Implements ICloneable.Clone
        Return Me.Clone()
    End Function
End Class

End Namespace
