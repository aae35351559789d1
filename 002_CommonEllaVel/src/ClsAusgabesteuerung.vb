Imports System.Windows

Public Class ClsAusgabesteuerung

	''' <summary>
	''' X/Y/Z/1/2/3/4/5/6
	''' </summary>
	Property Value As String

	Property IsX As Boolean
	Property IsY As Boolean
	Property IsZ As Boolean

	Property IsDetail1 As Boolean
	Property IsDetail2 As Boolean
	Property IsDetail3 As Boolean
	Property IsDetail4 As Boolean
	Property IsDetail5 As Boolean
	Property IsDetail6 As Boolean


	''' <summary>
	''' A missing key or a null dictionary throws; the message is shown and every flag stays False.
	''' </summary>
	Sub New(_ImportDictionary As IDictionary(Of String, String))
		Try
			Me.Value = _ImportDictionary("QC.GeoObjectDetail")
			Dim elements = Me.Value.Split("/"c)
			For Each element In elements
				' Tokens match exactly and case-sensitively; unknown or repeated tokens are
				' ignored, so "X/Z/3" sets IsX, IsZ and IsDetail3.
				If String.Equals(element, "X") Then Me.IsX = True
				If String.Equals(element, "Y") Then Me.IsY = True
				If String.Equals(element, "Z") Then Me.IsZ = True
				If String.Equals(element, "1") Then Me.IsDetail1 = True
				If String.Equals(element, "2") Then Me.IsDetail2 = True
				If String.Equals(element, "3") Then Me.IsDetail3 = True
				If String.Equals(element, "4") Then Me.IsDetail4 = True
				If String.Equals(element, "5") Then Me.IsDetail5 = True
				If String.Equals(element, "6") Then Me.IsDetail6 = True
			Next
		Catch ex As Exception
			MessageBox.Show(ex.Message, "ClsAusgabesteuerung - Sub New()")
		End Try
	End Sub

End Class
