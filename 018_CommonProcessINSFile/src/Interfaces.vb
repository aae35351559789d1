' Contracts for plan features: IPlanBasicFeature carries the label, layer selection, image and
' reference flag, and IPlanFeature adds position, direction and thickness.
Imports PCDLRN
Imports System.Windows.Media.Imaging

Public Interface IPlanFeature
    Inherits IPlanBasicFeature

    ''' <summary>
    ''' Coordinates and direction components are strings, so callers that need numbers must parse
    ''' them.
    ''' </summary>
    Property X As String
    Property Y As String
    Property Z As String
    Property I As String
    Property J As String
    Property K As String

    Property Thicknessvalue As String

End Interface

Public Interface IPlanBasicFeature
    Property Label As String
    Property RMEAS As String

    Property Layer As String
    Property IsCheckedForLayer As Boolean

    Property Image As BitmapImage
    Property IsReferenceForLocationDimension As Boolean
    Property FeatureType As String
End Interface
