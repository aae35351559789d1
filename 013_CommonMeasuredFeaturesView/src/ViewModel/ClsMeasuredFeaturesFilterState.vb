' Holds the column-visibility flags, header rotation angle and manually hidden column names of a
' measured-features filter, shaped for XmlSerializer under the root element
' MeasuredFeaturesFilter.
Imports System.Xml.Serialization

Namespace ViewModel

<Serializable>
<XmlRoot("MeasuredFeaturesFilter")>
Public Class ClsMeasuredFeaturesFilterState
    Public Property Name As String
    Public Property IsHideTolColumns As Boolean
    Public Property IsHideCalculationNominalElementColumns As Boolean
    Public Property IsHideEmptyColumns As Boolean
    Public Property IsHideIPEGroupColumns As Boolean
    Public Property HeaderRotationAngle As Double = 90

    ''' <summary>
    ''' Written as a ManuallyHiddenColumns element with one Column child per entry; a new instance
    ''' starts with an empty list rather than Nothing.
    ''' </summary>
    <XmlArray("ManuallyHiddenColumns")>
    <XmlArrayItem("Column")>
    Public Property ManuallyHiddenColumns As List(Of String) = New List(Of String)
End Class

End Namespace
