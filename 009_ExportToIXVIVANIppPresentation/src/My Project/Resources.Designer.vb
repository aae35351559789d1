Option Strict On
Option Explicit On

Imports System

Namespace My.Resources

    '''<summary>
    '''Strongly typed access to the part's own strings (Resources.resx).
    '''</summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("ExportToIXVIVANIpp.Presentation.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property Header_MeasuredFeatures() As String
            Get
                Return ResourceManager.GetString("Header_MeasuredFeatures", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TooltipFirstnameNotEmpty() As String
            Get
                Return ResourceManager.GetString("TooltipFirstnameNotEmpty", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TooltipInspectionCategoryNotEmpty() As String
            Get
                Return ResourceManager.GetString("TooltipInspectionCategoryNotEmpty", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TooltipLastnameNotEmpty() As String
            Get
                Return ResourceManager.GetString("TooltipLastnameNotEmpty", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TooltipPartnumberNotEmpty() As String
            Get
                Return ResourceManager.GetString("TooltipPartnumberNotEmpty", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Tooltip_AddExternalCommandToMR() As String
            Get
                Return ResourceManager.GetString("Tooltip_AddExternalCommandToMR", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Tooltip_ExportToIXVIVANIpp() As String
            Get
                Return ResourceManager.GetString("Tooltip_ExportToIXVIVANIpp", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Tooltip_HeaderInformationIsMissing() As String
            Get
                Return ResourceManager.GetString("Tooltip_HeaderInformationIsMissing", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Tooltip_ReadHeaderFromMeasurementRoutine() As String
            Get
                Return ResourceManager.GetString("Tooltip_ReadHeaderFromMeasurementRoutine", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Tooltip_SelectOutputFile() As String
            Get
                Return ResourceManager.GetString("Tooltip_SelectOutputFile", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Tooltip_WriteHeaderInformationToMR() As String
            Get
                Return ResourceManager.GetString("Tooltip_WriteHeaderInformationToMR", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
