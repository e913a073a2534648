Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.Database
Imports PocketPC.Intersoft.Database.Tablas.Configuracion
Imports PocketPC.Intersoft.Database.Tablas.Importacion
Imports PocketPC.Intersoft.Tools.PocketPC

Partial Public Class CMain

    ''' <summary>
    ''' "Pedido/Factura": a sales note for one client of the company the user picks. The client is
    ''' the next one of the route (CDatosConfigData route position) or one the user searches for
    ''' (frmBusca); then the note type (and, for indirect types, the supplier) is chosen
    ''' (frmSelTipoNota) and the note is entered in frmVenta, which saves, prints and numbers it and
    ''' moves the route on when it is finished. When the client gets no note the user may record
    ''' the reason (frmIncidencia); for a route client that also moves the route on.
    ''' </summary>
    Public Shared Function CmdNotas(ByVal frmParent As Form) As IErrorDesc
        Dim Err As IErrorDesc = New CErrorDesc
        Const ClassName As String = "CMain::CmdNotas"
        Dim bOk As Boolean
        Dim drCliente As CFileRow = Nothing
        Dim drTipoNota As CFileRow = Nothing
        Dim drProveedor As CFileRow = Nothing
        Dim posClienteDeRuta As Integer = -1
        Dim bNotaFinalizada As Boolean = False
        Dim frm As frmVenta = Nothing

        Try
            Err = frmSelEmpresa.SeleccionarEmpresa(frmParent, bOk)
            If Err.IsError() Or Not bOk Then Return Err

            Err = SeleccionarClienteNota(frmParent, drCliente, posClienteDeRuta, bOk)
            If Err.IsError() Or Not bOk Then Return Err

            Err = frmSelTipoNota.SeleccionarTipoNota(frmParent, drCliente, drTipoNota, drProveedor, bOk)
            If Err.IsError() Or Not bOk Then Return Err

            frm = New frmVenta
            frmVenta.g_frmVenta = frm
            If frm.Inicializar(drTipoNota, drCliente, posClienteDeRuta, , , drProveedor) Then
                frm.MostrarForm(frmParent, True)
            End If
            bNotaFinalizada = frm.NotaFinalizada
            ' Closing (not only hiding) lets the screen close the note's line table.
            frm.Close()
            frm.Dispose()
            frm = Nothing
            frmVenta.g_frmVenta = Nothing

            If Not bNotaFinalizada Then
                Err = RegistrarIncidencia(frmParent, drCliente, posClienteDeRuta)
            End If
        Catch e As Exception
            Err.Publish(e, ClassName)
        Finally
            If Not frm Is Nothing Then
                frm.Dispose()
                frmVenta.g_frmVenta = Nothing
            End If
        End Try

        Return Err
    End Function

    ''' <summary>
    ''' The client of the note. The route client at the current route position (CRutaData record,
    ''' client looked up in CClienteData) is offered first: Yes takes it (posClienteDeRuta is its
    ''' route position), No searches for another client with frmBusca (posClienteDeRuta -1), Cancel
    ''' stops. With no route client the search opens at once. bOk False when no client was chosen.
    ''' </summary>
    Private Shared Function SeleccionarClienteNota(ByVal frmParent As Form, ByRef drCliente As CFileRow, _
                                                   ByRef posClienteDeRuta As Integer, ByRef bOk As Boolean) As IErrorDesc
        Dim Err As IErrorDesc = New CErrorDesc
        Const ClassName As String = "CMain::SeleccionarClienteNota"
        Dim objRutas As CRutaData = Nothing
        Dim objClientes As CClienteData = Nothing
        Dim drRuta As CFileRow = Nothing
        Dim iPosRuta As Integer

        Try
            bOk = False
            drCliente = Nothing
            posClienteDeRuta = -1

            Err = CDatosConfigData.GetPosicionRuta(iPosRuta)
            If Err.IsError() Then Return Err

            objRutas = New CRutaData
            Err = objRutas.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
            If Err.IsError() Then Return Err
            Err = objRutas.LeerAleatorio(iPosRuta, drRuta)
            If Err.IsError() Then Return Err
            objRutas.CerrarFichero()

            If Not drRuta Is Nothing Then
                objClientes = New CClienteData
                Err = objClientes.BuscarPorCodigo(CStr(drRuta.Value(CRutaData.CampoIndex.c_CLIENTE)), drCliente, True)
                If Err.IsError() Then Return Err
            End If

            If Not drCliente Is Nothing Then
                Select Case MsgBox(CIdiomaData.TRANS("Siguiente cliente de la ruta:") & vbCrLf & _
                                   CStr(drCliente.Value(CClienteData.CampoIndex.c_CODIGO)).Trim & " " & _
                                   CStr(drCliente.Value(CClienteData.CampoIndex.c_NOMBRE)).Trim & vbCrLf & _
                                   CIdiomaData.TRANS("¿Hacer la nota a este cliente? (No: buscar otro cliente)"), _
                                   MsgBoxStyle.YesNoCancel, CIdiomaData.TRANS("Cliente"))
                    Case MsgBoxResult.Yes
                        posClienteDeRuta = iPosRuta
                        bOk = True
                        Return Err
                    Case MsgBoxResult.No
                        drCliente = Nothing
                    Case Else
                        Return Err
                End Select
            End If

            ' Another client: the search screen, shared through g_frmBusca.
            If frmBusca.g_frmBusca Is Nothing Then
                frmBusca.g_frmBusca = New frmBusca
            End If
            If Not frmBusca.g_frmBusca.Inicializado(frmBusca.FieldList.c_FL_UNKNOWN, frmBusca.eListaTablas.c_LT_Cliente) Then Return Err
            frmBusca.g_frmBusca.MostrarForm(frmParent, True)
            If frmBusca.g_frmBusca.ExitSeleccion = frmBusca.eExitSeleccion.c_ES_OK Then
                drCliente = frmBusca.g_frmBusca.drItem
                bOk = Not drCliente Is Nothing
            End If
        Catch e As Exception
            Err.Publish(e, ClassName)
        Finally
            If Not objRutas Is Nothing Then objRutas.Dispose()
            If Not objClientes Is Nothing Then objClientes.Dispose()
        End Try

        Return Err
    End Function

    ''' <summary>
    ''' A client left without a note: the user may record why (frmIncidencia, Exp.CIncidenciaData).
    ''' A recorded reason for the route client moves the route on to the next client.
    ''' </summary>
    Private Shared Function RegistrarIncidencia(ByVal frmParent As Form, ByVal drCliente As CFileRow, ByVal posClienteDeRuta As Integer) As IErrorDesc
        Dim Err As IErrorDesc = New CErrorDesc
        Const ClassName As String = "CMain::RegistrarIncidencia"
        Dim frm As frmIncidencia = Nothing
        Dim iPosRuta As Integer

        Try
            If MsgBox(CIdiomaData.TRANS("No se ha hecho nota al cliente. ¿Desea registrar una incidencia?"), _
                      MsgBoxStyle.YesNo, CIdiomaData.TRANS("Incidencia")) <> MsgBoxResult.Yes Then Return Err

            frm = New frmIncidencia
            If Not frm.Inicializar(drCliente) Then Return Err
            frm.MostrarForm(frmParent, True)

            If frm.ExitSeleccion = frmIncidencia.eExitSeleccion.c_ES_OK AndAlso posClienteDeRuta >= 0 Then
                Err = CDatosConfigData.IncrementarRutaActual(posClienteDeRuta, iPosRuta)
            End If
        Catch e As Exception
            Err.Publish(e, ClassName)
        Finally
            If Not frm Is Nothing Then frm.Dispose()
        End Try

        Return Err
    End Function

End Class
