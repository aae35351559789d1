Namespace UserControls
    ''' <summary>
    ''' No members are added here; the rest of the class comes from UcMeasuredFeatures.xaml.
    ''' </summary>
    Public Class UcMeasuredFeatures
    End Class
End Namespace
