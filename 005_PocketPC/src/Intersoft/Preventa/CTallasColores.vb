Imports PocketPC.Intersoft.Database
Imports PocketPC.Intersoft.Database.Tablas.Configuracion
Imports PocketPC.Intersoft.Database.Tablas.Importacion
Imports PocketPC.Intersoft.Errors

Namespace Intersoft.Preventa
''' <summary>
''' Sales by sizes and colours ("Tallas/Colores", company setting "TC" of CDatosConfigData). When
''' the company works with them, GlobalTallasColores holds the loaded settings and the sale screen
''' resolves every typed code into one article of the series (BuscarSeries); when it does not,
''' GlobalTallasColores is Nothing and codes are used as typed.
''' </summary>
Public Class CTallasColores

    Public Shared GlobalTallasColores As CTallasColores

    ''' <summary>
    ''' Second flag of "TC": whether the articles of a series are offered for choosing when a code
    ''' matches several of them.
    ''' </summary>
    Private m_bMostrarSeries As Boolean

    ''' <summary>
    ''' Loads the settings of the company just selected (frmSelEmpresa). GlobalTallasColores is
    ''' Nothing unless the first flag of "TC" is on.
    ''' </summary>
    Public Shared Function CargarTallasColores() As IErrorDesc
        Dim oError As IErrorDesc = New CErrorDesc
        Const cFunctionName As String = "CTallasColores::CargarTallasColores()"
        Dim bActivo As Boolean = False
        Dim objTallasColores As CTallasColores

        Try
            GlobalTallasColores = Nothing

            oError = CDatosConfigData.GetTallasColores(bActivo)
            If oError.IsError Then Return oError
            If Not bActivo Then Return oError

            objTallasColores = New CTallasColores
            oError = CDatosConfigData.GetMostrarSeries(objTallasColores.m_bMostrarSeries)
            If oError.IsError Then Return oError

            GlobalTallasColores = objTallasColores
        Catch ex As Exception
            oError.Publish(ex, cFunctionName)
        End Try

        Return oError
    End Function

    ''' <summary>
    ''' Resolves a typed code into the article of its series. An article with exactly that code is
    ''' taken as it is. Otherwise the code is the start of the series: the articles whose code begins
    ''' with it are looked for. One such article is taken. With several, a series must be chosen:
    ''' when the series are shown (flag 2 of "TC") drArticuloTC is left Nothing and bNoEncontrado
    ''' False, otherwise, as with none, bNoEncontrado is True and the sale is refused.
    ''' </summary>
    Public Function BuscarSeries(ByRef drArticuloTC As CFileRow, _
                                 ByVal CodArticulo As String, _
                                 ByRef bNoEncontrado As Boolean) As IErrorDesc
        Dim oError As IErrorDesc = New CErrorDesc
        Dim cFunctionName As String = "CTallasColores::BuscarSeries('" & CodArticulo & "')"
        Dim objArticulos As CArticuloData = Nothing
        Dim dr As CFileRow = Nothing
        Dim drSerie As CFileRow = Nothing
        Dim strCodigo As String
        Dim iEncontrados As Integer = 0
        Dim i As Integer = 0

        Try
            drArticuloTC = Nothing
            bNoEncontrado = False
            strCodigo = CodArticulo.Trim.ToUpper

            objArticulos = New CArticuloData
            oError = objArticulos.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
            If oError.IsError Then Return oError

            oError = objArticulos.BuscarPorCodigo(strCodigo, dr)
            If oError.IsError Then Return oError
            If Not dr Is Nothing Then
                drArticuloTC = dr
                Return oError
            End If

            If strCodigo.Length > 0 Then
                ' The file is in code order, but codes are right-aligned, so the articles of a
                ' series are not next to each other: the whole file is read.
                Do
                    oError = objArticulos.LeerAleatorio(i, dr)
                    If oError.IsError Then Return oError
                    If Not dr Is Nothing Then
                        If CStr(dr.Value(CArticuloData.CampoIndex.c_CODIGO)).Trim.ToUpper.StartsWith(strCodigo) Then
                            iEncontrados += 1
                            drSerie = dr
                        End If
                    End If
                    i += 1
                Loop While Not dr Is Nothing
            End If

            Select Case iEncontrados
                Case 0
                    bNoEncontrado = True
                Case 1
                    drArticuloTC = drSerie
                Case Else
                    bNoEncontrado = Not m_bMostrarSeries
            End Select
        Catch ex As Exception
            oError.Publish(ex, cFunctionName)
        Finally
            If Not objArticulos Is Nothing Then
                objArticulos.Dispose()
                objArticulos = Nothing
            End If
        End Try

        Return oError
    End Function

End Class
End Namespace
