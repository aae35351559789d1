Namespace SharedPattern
Public Class SharedStrings

    Public Shared Property CSVFidesLineIndicator As String = "FIDES:"
    Public Shared Property IXVIVANIppFeatureCommentIndicator As String = "BMWIPP:" '-- additional info about the different facets of a feature
    Public Shared Property IXVIVANIppImportLabelIndicator As String = "BMWIPP_IMPORT" 'was created with Ippstuff via ippCADImport
    ''' <summary>
    ''' BMWIPP_IMPORT also starts with this, so a prefix test alone cannot separate them.
    ''' </summary>
    Public Shared Property IXVIVANIppFeatureLabelIndicator As String = "BMWIPP_" 'Featurelevel elements
    Public Shared Property IXVIVANIppFileAttributesIndicator As String = "BMWIPP." 'Filelevel elements
    Public Shared Property IXVIVANIppDimensionPrefix As String() = {"X_", "Y_", "Z_", "XY_", "YZ_", "ZX_", "3D_", "DA_"} 'all dimensionprefixes
    ''' <summary>
    ''' Lists the same prefixes as IXVIVANIppDimensionPrefix; keep both in step.
    ''' </summary>
    Public Shared Property IXVIVANIppDistanceDimensionPrefix As String = "BMWIPP_(?:[XYZ]|XY|YZ|ZX|3D|DA)_"

End Class
End Namespace
