Imports System.ComponentModel.DataAnnotations
Imports System.Runtime.CompilerServices
Imports ExportToIXVIVANIpp.Presentation.Models

Public Class Part009Tests

    ' The header model's constructor reports failures through a WPF message box, so the model is
    ' taken uninitialised: the rules are the annotations of its properties, checked as the model
    ' checks them, each property by name.
    Private Shared Function Errors(member As String, value As String) As List(Of String)
        Dim model = RuntimeHelpers.GetUninitializedObject(GetType(IXVIVANIppHeaderModel))
        Dim results As New List(Of ValidationResult)
        Validator.TryValidateProperty(value, New ValidationContext(model) With {.MemberName = member}, results)
        Return results.Select(Function(r) r.ErrorMessage).ToList()
    End Function

    ' Part number and inspection category are required, with their own messages; the optional
    ' fields and the category are limited to 20 characters, the part number to 80.
    <Fact>
    Public Sub HeaderModelRequiresPartnumberAndCategoryAndLimitsTheirLength()
        Assert.Empty(Errors("Partnumber", "4711"))
        Assert.Empty(Errors("ComponentVariant", Nothing))
        Assert.Equal({"The part number must not be empty"}, Errors("Partnumber", " "))
        Assert.Equal({"The inspection category must not be empty"}, Errors("InspectionCategory", Nothing))
        Assert.Equal({"Maximum of 20 characters"}, Errors("InspectionCategory", New String("C"c, 21)))
        Assert.Empty(Errors("Partnumber", New String("P"c, 80)))
        Assert.Equal({"Maximum of 20 characters"}, Errors("InspectionOrder", New String("O"c, 21)))
    End Sub

End Class
