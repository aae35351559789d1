Namespace Models
''' <summary>
''' A row of PersonsView, the current item that MainViewModel.PersonModel gets and sets.
''' </summary>
Public Class PersonModel
End Class
End Namespace
