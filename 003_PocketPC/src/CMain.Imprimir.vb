Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.Database
Imports PocketPC.Intersoft.Database.Tablas.Configuracion
Imports PocketPC.Intersoft.Preventa.Config
Imports PocketPC.Intersoft.Print
Imports PocketPC.Intersoft.Tools.PocketPC

Partial Public Class CMain

    ''' <summary>
    ''' Prints a document of type TipoDoc for the company the user picks: the report and printer
    ''' come from its DOC.CFG row (frmSelInforme), the report plug-in writes a temporary file from
    ''' the arguments {AppPath, file, company, document code, Param1, Param2}, and that file is sent
    ''' to the printer. With no report or no printer configured nothing is printed and no error
    ''' is returned, as in the other printing screens.
    ''' </summary>
    Public Shared Function Imprimir(ByVal frmParent As Form, ByVal TipoDoc As CDocImprimirData.eTipoDocumento, _
                                    ByVal Param1 As Object, ByVal Param2 As Object) As IErrorDesc
        Dim Err As New CErrorDesc
        Const ClassName As String = "CMain::Imprimir"
        Dim bOk As Boolean
        Dim drDoc As CFileRow
        Dim strInforme As String
        Dim strImpresora As String
        Dim strFichero As String

        Try
            Err = frmSelEmpresa.SeleccionarEmpresa(frmParent, bOk)
            If Err.IsError() Or Not bOk Then Return Err

            CWaitCursor.ShowWaitCursor(True)

            ' vemos que informe quiere generar
            Err = frmSelInforme.SelInforme(frmParent, TipoDoc, drDoc, bOk)
            If Err.IsError() Or Not bOk Then Return Err

            strInforme = CStr(drDoc.Value(CDocImprimirData.CampoIndex.c_FICHERO)).Trim
            strImpresora = CStr(drDoc.Value(CDocImprimirData.CampoIndex.c_IMPRESORA)).Trim
            If strInforme.Length = 0 Or strImpresora.Length = 0 Then Return Err

            ' obtenemos un fichero temporal
            Err = CConfigDir.FicheroTemporal(CConfigDir.eCodDir.c_DIR_TEMP, strFichero)
            If Err.IsError() Then Return Err

            ' hacemos el documento
            Dim aTags() As Object = New Object() {CConfigDir.AppPath, strFichero, CEmpresaData.CodigoEmpresa, _
                                                  CDocImprimirData.GetCodigoDocPorTipo(TipoDoc), Param1, Param2}
            Err = CImpresoraEngine.GenerarDocumento(CConfigDir.GetDirectorio(CConfigDir.eCodDir.c_DIR_INFORME) & strInforme, _
                                                    strFichero, New Object() {aTags})
            If Err.IsError() Then Return Err

            Err = CImpresoraEngine.ImprimirDocumento(strImpresora, strFichero, 1, True, True)
        Catch e As Exception
            Err.Publish(e, ClassName)
        Finally
            CWaitCursor.ShowWaitCursor(False)
        End Try

        Return Err
    End Function

    ''' <summary>The documents' reports and printers (DOC.CFG of the company): frmMantDocImprimir.</summary>
    Public Shared Function ConfiguracionDocImprimir(ByVal frmParent As Form) As IErrorDesc
        Return frmMantDocImprimir.Mantener(frmParent)
    End Function

End Class
