' Declares a search criterion that compares a given text and returns an Integer result.
Namespace Database.Busqueda
Public Interface IBusqueda
    Function Comparar(ByVal Texto As String) As Integer
End Interface
End Namespace
