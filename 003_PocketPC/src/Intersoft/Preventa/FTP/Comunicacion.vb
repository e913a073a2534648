Option Strict On
Option Explicit On
Imports System.IO
Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.Database
Imports PocketPC.Intersoft.Database.Tablas.Configuracion
Imports PocketPC.Intersoft.Database.Tablas.Temporales
Imports PocketPC.Intersoft.Preventa.Config

Namespace Intersoft.Preventa.FTP

    ''' <summary>
    ''' Direction of a transfer. The values are flags: a synchronisation is an import and an export,
    ''' and frmSelTXFiles keeps a file when (its direction And the chosen one) equals its direction.
    ''' </summary>
    Public Enum eTXDirection
        e_Unknouwn = 0
        e_Importacion = 1
        e_Exportacion = 2
        e_Sincronizacion = e_Importacion Or e_Exportacion
    End Enum

    ''' <summary>
    ''' The exchange with the office's FTP server: choose the server, then transfer through
    ''' frmTXFiles, which calls ProcesarCarga once an import has arrived.
    ''' </summary>
    Public Class Comunicacion

        ''' <summary>
        ''' Gives the FTP server row to use. A single server is taken without a dialog; among
        ''' several the user picks one in frmSelServidorFTP. bOk is True only when a server is given.
        ''' </summary>
        Public Shared Function SeleccionarServidorFTP(ByVal frmParent As Form, ByRef drServidor As CFileRow, ByRef bOk As Boolean) As CErrorDesc
            Dim Err As New CErrorDesc
            Dim drs As CFileRows = Nothing
            Dim frm As frmSelServidorFTP = Nothing
            Const cProcName As String = "Comunicacion::SeleccionarServidorFTP()"
            Try
                bOk = False
                drServidor = Nothing
                Err = CType(CServidorFTPData.BuscarServidores(drs), CErrorDesc)
                If Err.IsError Then Return Err

                If drs.Count = 1 Then
                    drServidor = drs.Item(0)
                    bOk = True
                ElseIf drs.Count > 1 Then
                    frm = New frmSelServidorFTP
                    frm.Inicializar(drs)
                    frm.MostrarForm(frmParent, True)
                    If frm.ExitSeleccion = frmSelServidorFTP.eExitSeleccion.c_ES_OK Then
                        drServidor = frm.ServidorFTP
                        bOk = True
                    End If
                End If
            Catch ex As Exception
                Err.Publish(ex, cProcName)
            Finally
                If Not frm Is Nothing Then frm.Dispose()
            End Try
            Return Err
        End Function

        ''' <summary>
        ''' Runs the transfer with drServidor in frmTXFiles, which shows its progress until the user
        ''' closes it. An export sends this company's sales files (???emp.*) and signatures (emp*.BMP)
        ''' from the sales and signature folders, or both from DirBackup when a backup is sent again;
        ''' on the server each name carries the agent code. The transfers configured for this server
        ''' in CFileTransferData (folder, local and server names) are added: its exports unless a
        ''' backup is sent, its imports always. An import fetches those, or, when the server has none
        ''' configured, every file of this company and agent that the server lists. A server of type
        ''' "S" lets the user pick the files in frmSelTXFiles first (when there are any to pick); a
        ''' server of type "Z" gets the sales files packed in one zip. bOk is True when the transfer
        ''' ended neither cancelled nor with an error, and that error is returned.
        ''' </summary>
        Public Function TransferirArchivos(ByVal frmParent As Form, ByVal drServidor As CFileRow, ByVal DirBackup As String, ByVal direccion As eTXDirection, ByRef bOk As Boolean) As CErrorDesc
            Dim Err As New CErrorDesc
            Dim frm As frmTXFiles = Nothing
            Dim frmSel As frmSelTXFiles = Nothing
            Const cProcName As String = "Comunicacion::TransferirArchivos()"
            Try
                bOk = False
                Dim objFiles As New CTXFiles
                Dim bBackup As Boolean = DirBackup.Length > 0
                Dim bImportarTodos As Boolean = False
                Dim strTipo As String = CStr(drServidor.Value(CServidorFTPData.CampoIndex.c_ASK_FILES)).Trim

                If (direccion And eTXDirection.e_Exportacion) = eTXDirection.e_Exportacion Then
                    Dim strDirVentas As String
                    Dim strDirFirmas As String
                    If bBackup Then
                        ' CTXFile joins folder and name as they are.
                        If Not (DirBackup.EndsWith("\") OrElse DirBackup.EndsWith("/")) Then
                            DirBackup &= Path.DirectorySeparatorChar
                        End If
                        strDirVentas = DirBackup
                        strDirFirmas = DirBackup
                    Else
                        strDirVentas = CConfigDir.GetDirectorio(CConfigDir.eCodDir.c_DIR_VENTA)
                        strDirFirmas = CConfigDir.GetDirectorio(CConfigDir.eCodDir.c_DIR_FIRMA)
                        Err = AgregarConfiguradas(objFiles, drServidor, eTXDirection.e_Exportacion)
                        If Err.IsError Then Return Err
                    End If
                    AgregarExportaciones(objFiles, strDirVentas, "???" & CEmpresaData.CodigoEmpresa & ".*", False)
                    AgregarExportaciones(objFiles, strDirFirmas, CEmpresaData.CodigoEmpresa & "*." & CConfigExtension.GetExtension(CConfigExtension.eCodExtension.c_DIR_FIRMA), True)
                End If

                If (direccion And eTXDirection.e_Importacion) = eTXDirection.e_Importacion Then
                    Dim iExportaciones As Integer = objFiles.Count
                    Err = AgregarConfiguradas(objFiles, drServidor, eTXDirection.e_Importacion)
                    If Err.IsError Then Return Err
                    bImportarTodos = (objFiles.Count = iExportaciones)
                End If

                If strTipo = "S" AndAlso objFiles.Count > 0 Then
                    frmSel = New frmSelTXFiles
                    If Not frmSel.Inicializar(objFiles, Not bImportarTodos, direccion) Then Return Err
                    frmSel.MostrarForm(frmParent, True)
                    If frmSel.ExitSeleccion <> frmSelTXFiles.eExitSeleccion.c_ES_OK Then Return Err
                    objFiles = frmSel.OUTTXFiles
                End If

                frm = New frmTXFiles
                frm.Inicializar(drServidor, objFiles, direccion, bImportarTodos, bBackup, strTipo = "Z")
                frm.MostrarForm(frmParent, True)

                If Not frm.ErrorObject Is Nothing Then Return frm.ErrorObject
                bOk = Not frm.Cancelar
            Catch ex As Exception
                Err.Publish(ex, cProcName)
            Finally
                If Not frmSel Is Nothing Then frmSel.Dispose()
                If Not frm Is Nothing Then frm.Dispose()
            End Try
            Return Err
        End Function

        ''' <summary>
        ''' Adds to objFiles the transfers of this direction that CFileTransferData holds for the
        ''' server's code: an export sends Directorio + origin under the destination name, an import
        ''' fetches origin into Directorio + destination.
        ''' </summary>
        Private Shared Function AgregarConfiguradas(ByVal objFiles As CTXFiles, ByVal drServidor As CFileRow, ByVal direccion As eTXDirection) As CErrorDesc
            Dim Err As New CErrorDesc
            Dim objTransferencias As CFileTransferData = Nothing
            Dim drs As CFileRows = Nothing
            Try
                Dim eDireccion As CFileTransferData.eDireccion = CFileTransferData.eDireccion.e_Exportacion
                If direccion = eTXDirection.e_Importacion Then eDireccion = CFileTransferData.eDireccion.e_Importacion
                objTransferencias = New CFileTransferData
                Err = CType(objTransferencias.BuscarPorCodigo(CStr(drServidor.Value(CServidorFTPData.CampoIndex.c_CODIGO)), eDireccion, drs, True), CErrorDesc)
                If Err.IsError Then Return Err
                For Each dr As CFileRow In drs
                    objFiles.Agregar(New CTXFile(CStr(dr.Value(CFileTransferData.CampoIndex.c_DIRECTORIO)).Trim, _
                                                 CStr(dr.Value(CFileTransferData.CampoIndex.c_FICHERO_ORIGEN)).Trim, _
                                                 CStr(dr.Value(CFileTransferData.CampoIndex.c_FICHERO_DESTINO)).Trim, direccion))
                Next
            Catch ex As Exception
                Err.Publish(ex, "Comunicacion::AgregarConfiguradas()")
            Finally
                If Not objTransferencias Is Nothing Then objTransferencias.Dispose()
            End Try
            Return Err
        End Function

        ''' <summary>
        ''' Adds to objFiles, as exports, the files of strDir that match strPatron. The server's name
        ''' carries the agent code after key and company (NOC01.DES is NOC01001.DES), or before the
        ''' extension for a signature (01X.BMP is 01X001.BMP): frmTXFiles reads the server's names
        ''' back the same way.
        ''' </summary>
        Private Shared Sub AgregarExportaciones(ByVal objFiles As CTXFiles, ByVal strDir As String, ByVal strPatron As String, ByVal bFirmas As Boolean)
            Dim strRemoto As String
            For Each objFileInfo As FileInfo In New DirectoryInfo(strDir).GetFiles(strPatron)
                strRemoto = objFileInfo.Name
                If bFirmas Then
                    strRemoto = Path.GetFileNameWithoutExtension(strRemoto) & CAgenteData.CodigoAgente & Path.GetExtension(strRemoto)
                Else
                    CAgenteData.AddCodigoToFileName(strRemoto)
                End If
                objFiles.Agregar(New CTXFile(strDir, objFileInfo.Name, strRemoto, eTXDirection.e_Exportacion))
            Next
        End Sub

        ''' <summary>
        ''' Run by frmTXFiles after an import or a synchronisation, once the received files are in
        ''' place: rebuilds the temporary route table (RTM) from the routes just received. Files
        ''' taken out of a zip may keep their old dates, so the rebuild is forced instead of left to
        ''' the date check CRutaTempData makes when it opens. frmParent may be Nothing.
        ''' </summary>
        Public Shared Function ProcesarCarga(ByVal frmParent As Form) As CErrorDesc
            Dim Err As New CErrorDesc
            Dim objRutas As CRutaTempData = Nothing
            Try
                objRutas = New CRutaTempData
                objRutas.Regenerar()
            Catch ex As Exception
                Err.Publish(ex, "Comunicacion::ProcesarCarga()")
            Finally
                If Not objRutas Is Nothing Then objRutas.Dispose()
            End Try
            Return Err
        End Function

    End Class

End Namespace
