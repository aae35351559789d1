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
                    resourceMan = New Global.System.Resources.ResourceManager("Common.EllaVel.Resources", GetType(Resources).Assembly)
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

        Friend ReadOnly Property Message_ProcessMeasuredFeatures() As String
            Get
                Return ResourceManager.GetString("Message_ProcessMeasuredFeatures", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReportProgress_ReadingFeature() As String
            Get
                Return ResourceManager.GetString("ReportProgress_ReadingFeature", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
