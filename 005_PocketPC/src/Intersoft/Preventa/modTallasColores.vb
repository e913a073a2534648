Imports PocketPC.Intersoft.Database
Imports PocketPC.Intersoft.Errors

Namespace Intersoft.Preventa
''' <summary>
''' BuscarSeries under the plain name frmVenta.CargarNuevoArticulo calls it by. frmVenta calls it only
''' while CTallasColores.GlobalTallasColores is set.
''' </summary>
Public Module modTallasColores

    Public Function BuscarSeries(ByRef drArticuloTC As CFileRow, _
                                 ByVal CodArticulo As String, _
                                 ByRef bNoEncontrado As Boolean) As IErrorDesc
        Return CTallasColores.GlobalTallasColores.BuscarSeries(drArticuloTC, CodArticulo, bNoEncontrado)
    End Function

End Module
End Namespace
