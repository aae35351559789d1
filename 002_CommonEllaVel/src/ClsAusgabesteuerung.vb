' Reads the "QC.GeoObjectDetail" entry of an import dictionary and splits it on "/". Each
' recognised token (X, Y, Z, 1 to 6) turns on the matching Boolean flag, and the raw text is kept
' in Value.
Imports System.Windows

Public Class ClsAusgabesteuerung

	''' <summary>
	''' X/Y/Z/1/2/3/4/5/6
	''' </summary>
	Property Value As String

	Property Is_X As Boolean
	Property Is_Y As Boolean
	Property Is_Z As Boolean

	Property Is_1 As Boolean
	Property Is_2 As Boolean
	Property Is_3 As Boolean
	Property Is_4 As Boolean
	Property Is_5 As Boolean
	Property Is_6 As Boolean


	Sub New(_ImportDictionary As IDictionary(Of String, String))
		Try
			' A missing key throws here, and a Nothing value throws at Split; either error is
			' shown in a message box and every flag stays False.
			Me.Value = _ImportDictionary("QC.GeoObjectDetail")
			Dim elements = Me.Value.Split("/"c)
			For Each element In elements
				' Tokens match exactly and case-sensitively; unknown or repeated tokens are
				' ignored, so "X/Z/3" sets Is_X, Is_Z and Is_3.
				If String.Equals(element, "X") Then Me.Is_X = True
				If String.Equals(element, "Y") Then Me.Is_Y = True
				If String.Equals(element, "Z") Then Me.Is_Z = True
				If String.Equals(element, "1") Then Me.Is_1 = True
				If String.Equals(element, "2") Then Me.Is_2 = True
				If String.Equals(element, "3") Then Me.Is_3 = True
				If String.Equals(element, "4") Then Me.Is_4 = True
				If String.Equals(element, "5") Then Me.Is_5 = True
				If String.Equals(element, "6") Then Me.Is_6 = True
			Next
		Catch ex As Exception
			MessageBox.Show(ex.Message, "ClsAusgabesteuerung - Sub New()")
		End Try
	End Sub

End Class
