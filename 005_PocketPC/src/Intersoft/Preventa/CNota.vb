Imports PocketPC.Intersoft.Database
Imports PocketPC.Intersoft.Database.Tablas.Configuracion
Imports PocketPC.Intersoft.Database.Tablas.Importacion
Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.Tools
Imports PocketPC.Intersoft.Preventa.Config
Imports Temporales = PocketPC.Intersoft.Database.Tablas.Temporales
Imports Exportacion = PocketPC.Intersoft.Database.Tablas.Exportacion

Namespace Intersoft.Preventa
''' <summary>
''' The sales note being entered on the sale screen (frmVenta): its header row in the working
''' header table (Temporales.CNotaCabeceraData, NCT&lt;emp&gt;.TMP), its own line table
''' (Temporales.CNotaLineaData, kept open while the note lives), the note type row it follows, its
''' client and supplier rows, and the screen mode of its note type.
''' </summary>
Public Class CNota

    Private m_drCabecera As CFileRow
    Private m_objLineas As Temporales.CNotaLineaData
    Private m_drTipoNota As CFileRow
    Private m_drCliente As CFileRow
    Private m_drProveedor As CFileRow
    Private m_objModoPresentacion As CModoDatoGrupo

#Region "Propiedades"

    ''' <summary>
    ''' The note type row (CTipoNotaData) of the note.
    ''' </summary>
    Public ReadOnly Property ConfigTipoNota() As CFileRow
        Get
            Return m_drTipoNota
        End Get
    End Property

    ''' <summary>
    ''' The client row (CClienteData).
    ''' </summary>
    Public ReadOnly Property Cliente() As CFileRow
        Get
            Return m_drCliente
        End Get
    End Property

    ''' <summary>
    ''' The supplier row (CProveedorData) of an indirect note; Nothing for the other notes.
    ''' </summary>
    Public ReadOnly Property Proveedor() As CFileRow
        Get
            Return m_drProveedor
        End Get
    End Property

    ''' <summary>
    ''' The screen mode of the note type (labels, visible and editable fields).
    ''' </summary>
    Public ReadOnly Property ModoPresentacion() As CModoDatoGrupo
        Get
            Return m_objModoPresentacion
        End Get
    End Property

    ''' <summary>
    ''' The note's line table, open; NumRegistros is the number of lines.
    ''' </summary>
    Public ReadOnly Property Lineas() As Temporales.CNotaLineaData
        Get
            Return m_objLineas
        End Get
    End Property

    ''' <summary>
    ''' The note's header row in the working header table (Temporales.CNotaCabeceraData): ID, number,
    ''' type and, as ActualizarTotales leaves them, the amounts by VAT type and the total.
    ''' </summary>
    Public ReadOnly Property Cabecera() As CFileRow
        Get
            Return m_drCabecera
        End Get
    End Property

#End Region

#Region "Constructores"

    ''' <summary>
    ''' Starts a new note of type objTipoNota for the client (and, on indirect notes, the supplier):
    ''' the header gets the next note ID, the next number of the type's counter and the client,
    ''' type, supplier and order data, and is added to the working header table; the note's line
    ''' table is created empty. A failure throws.
    ''' </summary>
    Public Sub New(ByVal objTipoNota As CFileRow, _
                   ByVal drCliente As CFileRow, _
                   ByVal drProveedor As CFileRow, _
                   ByVal NumPedido As String, _
                   ByVal SuPedido As String, _
                   ByVal SuProveedor As String)
        Dim oError As IErrorDesc
        Const cFunctionName As String = "CNota::New()"

        m_drTipoNota = objTipoNota
        m_drCliente = drCliente
        m_drProveedor = drProveedor

        oError = CrearCabecera(NumPedido, SuPedido, SuProveedor)
        If oError.IsError Then Throw New Exception(cFunctionName, oError.InnerException)

        oError = Inicializar()
        If oError.IsError Then Throw New Exception(cFunctionName, oError.InnerException)
    End Sub

    ''' <summary>
    ''' Loads the stored note with this ID: its header, note type, client, supplier (when the header
    ''' names one) and line table. A failure, or a note, type or client that is not found, throws.
    ''' </summary>
    Public Sub New(ByVal IDNota As Integer)
        Dim oError As IErrorDesc
        Const cFunctionName As String = "CNota::New(IDNota)"

        oError = CargarCabecera(IDNota)
        If oError.IsError Then Throw New Exception(cFunctionName, oError.InnerException)

        oError = Inicializar()
        If oError.IsError Then Throw New Exception(cFunctionName, oError.InnerException)
    End Sub

    ''' <summary>
    ''' Closes the line table. The note stays stored.
    ''' </summary>
    Public Sub Dispose()
        If Not m_objLineas Is Nothing Then
            m_objLineas.Dispose()
            m_objLineas = Nothing
        End If
    End Sub

#End Region

#Region "Metodos"

    ''' <summary>
    ''' Whether the note's supplier may sell to the note's client (CExclusividad: only indirect
    ''' notes are restricted).
    ''' </summary>
    Public Function SePuedeVenderACliente(ByRef bPuedeVender As Boolean) As IErrorDesc
        Dim oError As IErrorDesc = New CErrorDesc
        Const cFunctionName As String = "CNota::SePuedeVenderACliente()"
        Dim objExclusividad As CExclusividad

        Try
            objExclusividad = New CExclusividad(m_drProveedor, m_drTipoNota, m_drCliente)
            oError = objExclusividad.SePuedeVenderACliente(bPuedeVender)
        Catch ex As Exception
            oError.Publish(ex, cFunctionName)
        End Try

        Return oError
    End Function

    ''' <summary>
    ''' Deletes the note: its header record and its line and lot files. The line table is closed.
    ''' </summary>
    Public Function Borrar() As IErrorDesc
        Dim oError As IErrorDesc = New CErrorDesc
        Const cFunctionName As String = "CNota::Borrar()"
        Dim objCabecera As Temporales.CNotaCabeceraData = Nothing
        Dim objLotes As Temporales.CNotaLoteLineaData = Nothing
        Dim dr As CFileRow = Nothing
        Dim iIDNota As Integer

        Try
            iIDNota = CInt(m_drCabecera.Value(Temporales.CNotaCabeceraData.CampoIndex.c_IDNOTA))

            objCabecera = New Temporales.CNotaCabeceraData
            ' BuscarPorID closes the file, so it is opened again for the delete.
            oError = objCabecera.BuscarPorID(iIDNota, dr, True)
            If oError.IsError Then Return oError
            If Not dr Is Nothing Then
                oError = objCabecera.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
                If oError.IsError Then Return oError
                oError = objCabecera.Borrar(dr)
                If oError.IsError Then Return oError
            End If

            If m_objLineas Is Nothing Then
                m_objLineas = New Temporales.CNotaLineaData(iIDNota)
            End If
            oError = m_objLineas.BorrarFichero()
            If oError.IsError Then Return oError

            objLotes = New Temporales.CNotaLoteLineaData(iIDNota)
            oError = objLotes.BorrarFichero()
            If oError.IsError Then Return oError
        Catch ex As Exception
            oError.Publish(ex, cFunctionName)
        Finally
            If Not objCabecera Is Nothing Then
                objCabecera.Dispose()
                objCabecera = Nothing
            End If
            If Not objLotes Is Nothing Then
                objLotes.Dispose()
                objLotes = Nothing
            End If
        End Try

        Return oError
    End Function

    ''' <summary>
    ''' Whether the print file of a note exists. The note's document is kept in the temporary folder
    ''' as "NV" + company code + the digits of the note number + the note type + ".INF" (the load
    ''' notes of frmVerNotasCarga use "NC" the same way); FicheroImpresion returns its full path and
    ''' NombreFichero its name. drCabeceraNota is a header of the finished notes
    ''' (Exportacion.CNotaCabeceraData: number 1, type 2), or with bTemporales = True a working
    ''' header (Temporales.CNotaCabeceraData: number 4, type 5). Any failure counts as no file.
    ''' </summary>
    Public Shared Function ExisteFicheroTemporalImpresion(ByVal drCabeceraNota As CFileRow, _
                                                          Optional ByVal bTemporales As Boolean = False, _
                                                          Optional ByRef FicheroImpresion As String = Nothing, _
                                                          Optional ByRef NombreFichero As String = Nothing, _
                                                          Optional ByRef TipoNota As String = Nothing) As Boolean
        Dim NumNota As String
        Dim Buffer As New System.Text.StringBuilder(20)
        Dim i As Integer

        Try
            If bTemporales Then
                NumNota = CStr(drCabeceraNota.Value(Temporales.CNotaCabeceraData.CampoIndex.c_NUM_NOTA)).Trim
                TipoNota = CStr(drCabeceraNota.Value(Temporales.CNotaCabeceraData.CampoIndex.c_COD_TIPO_NOTA)).Trim
            Else
                NumNota = CStr(drCabeceraNota.Value(Exportacion.CNotaCabeceraData.CampoIndex.c_NUM_NOTA)).Trim
                TipoNota = CStr(drCabeceraNota.Value(Exportacion.CNotaCabeceraData.CampoIndex.c_COD_TIPO_NOTA)).Trim
            End If

            ' Only the digits of the number go into the name: note "A-0012" gives "0012".
            For i = 0 To NumNota.Length - 1
                If Char.IsDigit(NumNota.Chars(i)) Then
                    Buffer.Append(NumNota.Chars(i))
                End If
            Next

            NombreFichero = "NV" & CEmpresaData.CodigoEmpresa & Buffer.ToString() & TipoNota _
                          & "." & CConfigExtension.GetExtension(CConfigExtension.eCodExtension.c_DIR_INFORME)
            FicheroImpresion = CConfigDir.GetDirectorio(CConfigDir.eCodDir.c_DIR_TEMP) & NombreFichero

            Return System.IO.File.Exists(FicheroImpresion)
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Works the note's totals out from its saved lines and writes them into its header, in the
    ''' row (Cabecera) and in the working header table: the line amounts are added up by the line's
    ''' VAT type ("1" to "5", any other type counts as "1") into BRUTOn and B_IMPONIBLEn, the VAT of
    ''' that type (CIVAData percentage; none when the note type's c_IVA is "N") into IVAn, and bases
    ''' plus VAT into IMPORTE. Amounts are rounded to the company's first number of decimals. The
    ''' sale screen runs it after each line saved or deleted.
    ''' </summary>
    Public Function ActualizarTotales() As IErrorDesc
        Dim oError As IErrorDesc = New CErrorDesc
        Const cFunctionName As String = "CNota::ActualizarTotales()"
        Dim objCabecera As Temporales.CNotaCabeceraData = Nothing
        Dim objIVA As CIVAData = Nothing
        Dim dr As CFileRow = Nothing
        Dim drIVA As CFileRow = Nothing
        Dim Bases(5) As Decimal
        Dim Cuota As Decimal
        Dim Total As Decimal = 0
        Dim iTipo As Integer
        Dim strTipo As String
        Dim bConIVA As Boolean
        Dim i As Integer

        Try
            For i = 0 To CInt(m_objLineas.NumRegistros) - 1
                oError = m_objLineas.LeerAleatorio(i, dr)
                If oError.IsError Then Return oError
                If Not dr Is Nothing Then
                    strTipo = CStr(dr.Value(Temporales.CNotaLineaData.CampoIndex.c_TIPO_IVA)).Trim
                    If strTipo.Length = 1 AndAlso "12345".IndexOf(strTipo) >= 0 Then iTipo = CInt(strTipo) Else iTipo = 1
                    Bases(iTipo) += CDec(dr.Value(Temporales.CNotaLineaData.CampoIndex.c_IMPORTE))
                End If
            Next

            bConIVA = CStr(m_drTipoNota.Value(CTipoNotaData.CampoIndex.c_IVA)).Trim.ToUpper <> "N"
            objIVA = New CIVAData
            oError = objIVA.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
            If oError.IsError Then Return oError

            For iTipo = 1 To 5
                oError = CTools.Redondear(Bases(iTipo), CEmpresaData.CampoIndex.c_NUM_DECIMALES_1, Bases(iTipo))
                If oError.IsError Then Return oError

                Cuota = 0
                If bConIVA AndAlso Bases(iTipo) <> 0 Then
                    oError = objIVA.BuscarPorCodigo(iTipo.ToString, drIVA)
                    If oError.IsError Then Return oError
                    If Not drIVA Is Nothing Then
                        oError = CTools.Redondear(Bases(iTipo) * CDec(drIVA.Value(CIVAData.CampoIndex.c_PORCENTAJE)) / 100, _
                                                  CEmpresaData.CampoIndex.c_NUM_DECIMALES_1, Cuota)
                        If oError.IsError Then Return oError
                    End If
                End If

                m_drCabecera.Value(Temporales.CNotaCabeceraData.CampoIndex.c_BRUTO1 + iTipo - 1) = CDbl(Bases(iTipo))
                m_drCabecera.Value(Temporales.CNotaCabeceraData.CampoIndex.c_B_IMPONIBLE1 + iTipo - 1) = CDbl(Bases(iTipo))
                m_drCabecera.Value(Temporales.CNotaCabeceraData.CampoIndex.c_IVA1 + iTipo - 1) = CDbl(Cuota)
                m_drCabecera.Value(Temporales.CNotaCabeceraData.CampoIndex.c_RECARGO1 + iTipo - 1) = CDbl(0)
                Total += Bases(iTipo) + Cuota
            Next

            m_drCabecera.Value(Temporales.CNotaCabeceraData.CampoIndex.c_IMPORTE) = CDbl(Total)

            ' The header is found again by its ID, as its record may have moved since it was added.
            objCabecera = New Temporales.CNotaCabeceraData
            oError = objCabecera.BuscarPorID(CInt(m_drCabecera.Value(Temporales.CNotaCabeceraData.CampoIndex.c_IDNOTA)), dr, True)
            If oError.IsError Then Return oError
            If dr Is Nothing Then Throw New Exception("No se encontro la cabecera de la nota")
            m_drCabecera.Posicion = dr.Posicion
            oError = objCabecera.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
            If oError.IsError Then Return oError
            oError = objCabecera.Modificar(m_drCabecera)
        Catch ex As Exception
            oError.Publish(ex, cFunctionName)
        Finally
            If Not objIVA Is Nothing Then
                objIVA.Dispose()
                objIVA = Nothing
            End If
            If Not objCabecera Is Nothing Then
                objCabecera.Dispose()
                objCabecera = Nothing
            End If
        End Try

        Return oError
    End Function

    ''' <summary>
    ''' Finishes the note: its totals (ActualizarTotales) are written into its working header, and the
    ''' header and the lines are added to the tables of finished notes that the office receives and
    ''' frmVerNotas lists (Exportacion.CNotaCabeceraData NOC, Exportacion.CNotaLineaData NOL, the
    ''' lines of the note one after another). Unless the note type's c_STOCK is "N", the units of
    ''' each line go into the van's stock (CStockData.IncrementarUnidades) as sold, or as returned,
    ''' faulty, expired or credited after the line's type. The working header and lines stay for the
    ''' notes plug-in.
    ''' </summary>
    Public Function Finalizar() As IErrorDesc
        Dim oError As IErrorDesc = New CErrorDesc
        Const cFunctionName As String = "CNota::Finalizar()"
        Dim objCabeceraExp As Exportacion.CNotaCabeceraData = Nothing
        Dim objLineasExp As Exportacion.CNotaLineaData = Nothing
        Dim objStock As Temporales.CStockData = Nothing
        Dim eTipoStock As Temporales.CStockData.eTipoStock
        Dim dr As CFileRow = Nothing
        Dim drExp As CFileRow = Nothing
        Dim strNumNota As String
        Dim strTipoNota As String
        Dim i As Integer

        Try
            oError = ActualizarTotales()
            If oError.IsError Then Return oError

            strNumNota = CStr(m_drCabecera.Value(Temporales.CNotaCabeceraData.CampoIndex.c_NUM_NOTA)).Trim
            strTipoNota = CStr(m_drCabecera.Value(Temporales.CNotaCabeceraData.CampoIndex.c_COD_TIPO_NOTA)).Trim

            objCabeceraExp = New Exportacion.CNotaCabeceraData
            oError = objCabeceraExp.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
            If oError.IsError Then Return oError
            oError = objCabeceraExp.CrearFileRow(drExp)
            If oError.IsError Then Return oError

            drExp.Value(Exportacion.CNotaCabeceraData.CampoIndex.c_COD_CLIENTE) = CStr(m_drCabecera.Value(Temporales.CNotaCabeceraData.CampoIndex.c_CODCLIENTE)).Trim
            drExp.Value(Exportacion.CNotaCabeceraData.CampoIndex.c_NUM_NOTA) = strNumNota
            drExp.Value(Exportacion.CNotaCabeceraData.CampoIndex.c_COD_TIPO_NOTA) = strTipoNota
            drExp.Value(Exportacion.CNotaCabeceraData.CampoIndex.c_NUM_PEDIDO) = CStr(m_drCabecera.Value(Temporales.CNotaCabeceraData.CampoIndex.c_NUM_PEDIDO)).Trim
            drExp.Value(Exportacion.CNotaCabeceraData.CampoIndex.c_SU_PEDIDO) = CStr(m_drCabecera.Value(Temporales.CNotaCabeceraData.CampoIndex.c_SU_PEDIDO)).Trim
            drExp.Value(Exportacion.CNotaCabeceraData.CampoIndex.c_SU_PROVEEDOR) = CStr(m_drCabecera.Value(Temporales.CNotaCabeceraData.CampoIndex.c_SU_PROVEEDOR)).Trim
            ' Discounts and the amounts by VAT type are the same fields in the same order in both.
            For i = 0 To Exportacion.CNotaCabeceraData.CampoIndex.c_RECARGO5 - Exportacion.CNotaCabeceraData.CampoIndex.c_DESC1
                drExp.Value(Exportacion.CNotaCabeceraData.CampoIndex.c_DESC1 + i) = CDbl(m_drCabecera.Value(Temporales.CNotaCabeceraData.CampoIndex.c_DESC1 + i))
            Next
            drExp.Value(Exportacion.CNotaCabeceraData.CampoIndex.c_IMPORTE) = CDbl(m_drCabecera.Value(Temporales.CNotaCabeceraData.CampoIndex.c_IMPORTE))
            drExp.Value(Exportacion.CNotaCabeceraData.CampoIndex.c_COBRADO) = CDbl(m_drCabecera.Value(Temporales.CNotaCabeceraData.CampoIndex.c_COBRADO))
            drExp.Value(Exportacion.CNotaCabeceraData.CampoIndex.c_COD_FPAGO1) = CStr(m_drCabecera.Value(Temporales.CNotaCabeceraData.CampoIndex.c_COD_FPAGO1)).Trim
            drExp.Value(Exportacion.CNotaCabeceraData.CampoIndex.c_COD_FPAGO2) = CStr(m_drCabecera.Value(Temporales.CNotaCabeceraData.CampoIndex.c_COD_FPAGO2)).Trim
            drExp.Value(Exportacion.CNotaCabeceraData.CampoIndex.c_FECHA) = CDate(m_drCabecera.Value(Temporales.CNotaCabeceraData.CampoIndex.c_FECHA))
            drExp.Value(Exportacion.CNotaCabeceraData.CampoIndex.c_REPARTIDOR) = CStr(m_drCabecera.Value(Temporales.CNotaCabeceraData.CampoIndex.c_REPARTIDOR)).Trim
            drExp.Value(Exportacion.CNotaCabeceraData.CampoIndex.c_OBSERVACIONES) = CStr(m_drCabecera.Value(Temporales.CNotaCabeceraData.CampoIndex.c_OBSERVACIONES)).Trim

            oError = objCabeceraExp.AgregarAlFinal(drExp)
            If oError.IsError Then Return oError

            objLineasExp = New Exportacion.CNotaLineaData
            oError = objLineasExp.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
            If oError.IsError Then Return oError

            For i = 0 To CInt(m_objLineas.NumRegistros) - 1
                oError = m_objLineas.LeerAleatorio(i, dr)
                If oError.IsError Then Return oError
                If Not dr Is Nothing Then
                    oError = objLineasExp.CrearFileRow(drExp)
                    If oError.IsError Then Return oError
                    drExp.Value(Exportacion.CNotaLineaData.CampoIndex.c_NUM_NOTA) = strNumNota
                    drExp.Value(Exportacion.CNotaLineaData.CampoIndex.c_COD_TIPO_NOTA) = strTipoNota
                    drExp.Value(Exportacion.CNotaLineaData.CampoIndex.c_COD_ARTICULO) = CStr(dr.Value(Temporales.CNotaLineaData.CampoIndex.c_COD_ARTICULO)).Trim
                    drExp.Value(Exportacion.CNotaLineaData.CampoIndex.c_PRECIO) = CDbl(dr.Value(Temporales.CNotaLineaData.CampoIndex.c_PRECIO))
                    drExp.Value(Exportacion.CNotaLineaData.CampoIndex.c_DESC1) = CDbl(dr.Value(Temporales.CNotaLineaData.CampoIndex.c_DESC1))
                    drExp.Value(Exportacion.CNotaLineaData.CampoIndex.c_DESC2) = CDbl(dr.Value(Temporales.CNotaLineaData.CampoIndex.c_DESC2))
                    drExp.Value(Exportacion.CNotaLineaData.CampoIndex.c_DESC3) = CDbl(dr.Value(Temporales.CNotaLineaData.CampoIndex.c_DESC3))
                    drExp.Value(Exportacion.CNotaLineaData.CampoIndex.c_UNIDADES1) = CDec(dr.Value(Temporales.CNotaLineaData.CampoIndex.c_UNIDADES1))
                    drExp.Value(Exportacion.CNotaLineaData.CampoIndex.c_UNIDADES2) = CDec(dr.Value(Temporales.CNotaLineaData.CampoIndex.c_UNIDADES2))
                    drExp.Value(Exportacion.CNotaLineaData.CampoIndex.c_UNIDADES3) = CDec(dr.Value(Temporales.CNotaLineaData.CampoIndex.c_UNIDADES3))
                    drExp.Value(Exportacion.CNotaLineaData.CampoIndex.c_TIPO_LINEA) = CStr(dr.Value(Temporales.CNotaLineaData.CampoIndex.c_TIPO_LINEA)).Trim
                    drExp.Value(Exportacion.CNotaLineaData.CampoIndex.c_TIPO_IVA) = CStr(dr.Value(Temporales.CNotaLineaData.CampoIndex.c_TIPO_IVA)).Trim
                    drExp.Value(Exportacion.CNotaLineaData.CampoIndex.c_OBSERVACIONES) = CStr(dr.Value(Temporales.CNotaLineaData.CampoIndex.c_OBSERVACIONES)).Trim
                    oError = objLineasExp.AgregarAlFinal(drExp)
                    If oError.IsError Then Return oError
                End If
            Next

            If CStr(m_drTipoNota.Value(CTipoNotaData.CampoIndex.c_STOCK)).Trim.ToUpper <> "N" Then
                objStock = New Temporales.CStockData
                oError = objStock.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
                If oError.IsError Then Return oError

                For i = 0 To CInt(m_objLineas.NumRegistros) - 1
                    oError = m_objLineas.LeerAleatorio(i, dr)
                    If oError.IsError Then Return oError
                    If Not dr Is Nothing Then
                        Select Case Temporales.CNotaLineaData.StringToTipoLinea(CStr(dr.Value(Temporales.CNotaLineaData.CampoIndex.c_TIPO_LINEA)))
                            Case Temporales.CNotaLineaData.eNotaLineaTipo.eNLT_Devolucion
                                eTipoStock = Temporales.CStockData.eTipoStock.c_Devolucion
                            Case Temporales.CNotaLineaData.eNotaLineaTipo.eNLT_Defectuoso
                                eTipoStock = Temporales.CStockData.eTipoStock.c_Defectuoso
                            Case Temporales.CNotaLineaData.eNotaLineaTipo.eNLT_Caducado
                                eTipoStock = Temporales.CStockData.eTipoStock.c_Caducado
                            Case Temporales.CNotaLineaData.eNotaLineaTipo.eNLT_Abono
                                eTipoStock = Temporales.CStockData.eTipoStock.c_Abono
                            Case Else
                                eTipoStock = Temporales.CStockData.eTipoStock.c_Venta
                        End Select
                        oError = objStock.IncrementarUnidades(CStr(dr.Value(Temporales.CNotaLineaData.CampoIndex.c_COD_ARTICULO)).Trim, eTipoStock, _
                                                              CDec(dr.Value(Temporales.CNotaLineaData.CampoIndex.c_UNIDADES1)), _
                                                              CDec(dr.Value(Temporales.CNotaLineaData.CampoIndex.c_UNIDADES2)), _
                                                              CDec(dr.Value(Temporales.CNotaLineaData.CampoIndex.c_UNIDADES3)))
                        If oError.IsError Then Return oError
                    End If
                Next
            End If
        Catch ex As Exception
            oError.Publish(ex, cFunctionName)
        Finally
            If Not objCabeceraExp Is Nothing Then objCabeceraExp.Dispose()
            If Not objLineasExp Is Nothing Then objLineasExp.Dispose()
            If Not objStock Is Nothing Then objStock.Dispose()
        End Try

        Return oError
    End Function

#End Region

#Region "Privados"

    ''' <summary>
    ''' Opens the note's line table and builds the screen mode of its note type.
    ''' </summary>
    Private Function Inicializar() As IErrorDesc
        Dim oError As IErrorDesc = New CErrorDesc
        Const cFunctionName As String = "CNota::Inicializar()"
        Dim iIDNota As Integer

        Try
            iIDNota = CInt(m_drCabecera.Value(Temporales.CNotaCabeceraData.CampoIndex.c_IDNOTA))

            m_objLineas = New Temporales.CNotaLineaData(iIDNota)
            oError = m_objLineas.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
            If oError.IsError Then Return oError

            oError = CModoDatoGrupo.CrearPorTipoNota(m_drTipoNota, m_objModoPresentacion)
            If oError.IsError Then Return oError
        Catch ex As Exception
            oError.Publish(ex, cFunctionName)
        End Try

        Return oError
    End Function

    ''' <summary>
    ''' Writes the header of a new note at the end of the working header table (IDs grow with the
    ''' file, as CNotaCabeceraData.ObtenerNuevoID expects).
    ''' </summary>
    Private Function CrearCabecera(ByVal NumPedido As String, ByVal SuPedido As String, ByVal SuProveedor As String) As IErrorDesc
        Dim oError As IErrorDesc = New CErrorDesc
        Const cFunctionName As String = "CNota::CrearCabecera()"
        Dim objCabecera As Temporales.CNotaCabeceraData = Nothing
        Dim dr As CFileRow = Nothing
        Dim iIDNota As Integer
        Dim strNumNota As String = ""
        Dim bValorada As Boolean = True

        Try
            oError = CTipoNotaData.EsNotaValorada(CStr(m_drTipoNota.Value(CTipoNotaData.CampoIndex.c_CODIGO)).Trim, m_drCliente, bValorada)
            If oError.IsError Then Return oError

            oError = SiguienteNumeroNota(strNumNota)
            If oError.IsError Then Return oError

            objCabecera = New Temporales.CNotaCabeceraData
            ' ObtenerNuevoID closes the file, so it is opened again to add the header.
            oError = objCabecera.ObtenerNuevoID(iIDNota, True)
            If oError.IsError Then Return oError
            oError = objCabecera.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
            If oError.IsError Then Return oError

            oError = objCabecera.CrearFileRow(dr)
            If oError.IsError Then Return oError

            dr.Value(Temporales.CNotaCabeceraData.CampoIndex.c_IDNOTA) = iIDNota
            dr.Value(Temporales.CNotaCabeceraData.CampoIndex.c_CODCLIENTE) = CStr(m_drCliente.Value(CClienteData.CampoIndex.c_CODIGO)).Trim
            dr.Value(Temporales.CNotaCabeceraData.CampoIndex.c_NOMBRE_COMERCIAL) = CStr(m_drCliente.Value(CClienteData.CampoIndex.c_NOMBRE)).Trim
            dr.Value(Temporales.CNotaCabeceraData.CampoIndex.c_RAZON_SOCIAL) = CStr(m_drCliente.Value(CClienteData.CampoIndex.c_RAZON_SOCIAL)).Trim
            dr.Value(Temporales.CNotaCabeceraData.CampoIndex.c_NUM_NOTA) = strNumNota
            dr.Value(Temporales.CNotaCabeceraData.CampoIndex.c_COD_TIPO_NOTA) = CStr(m_drTipoNota.Value(CTipoNotaData.CampoIndex.c_CODIGO)).Trim
            dr.Value(Temporales.CNotaCabeceraData.CampoIndex.c_NOM_TIPO_NOTA) = CStr(m_drTipoNota.Value(CTipoNotaData.CampoIndex.c_DESCRIPCION)).Trim
            If Not m_drProveedor Is Nothing Then
                dr.Value(Temporales.CNotaCabeceraData.CampoIndex.c_COD_PROVEEDOR) = CStr(m_drProveedor.Value(CProveedorData.CampoIndex.c_CODIGO)).Trim
                dr.Value(Temporales.CNotaCabeceraData.CampoIndex.c_NOM_PROVEEDOR) = CStr(m_drProveedor.Value(CProveedorData.CampoIndex.c_RAZON_SOCIAL)).Trim
            End If
            dr.Value(Temporales.CNotaCabeceraData.CampoIndex.c_NUM_PEDIDO) = NumPedido
            dr.Value(Temporales.CNotaCabeceraData.CampoIndex.c_SU_PEDIDO) = SuPedido
            dr.Value(Temporales.CNotaCabeceraData.CampoIndex.c_SU_PROVEEDOR) = SuProveedor
            dr.Value(Temporales.CNotaCabeceraData.CampoIndex.c_FECHA) = Date.Now
            ' notas.inf.vb prints the note without prices when this is "N".
            dr.Value(Temporales.CNotaCabeceraData.CampoIndex.c_VALORAR_NOTA) = CConversion.FromBoolToChar(bValorada)

            oError = objCabecera.AgregarAlFinal(dr)
            If oError.IsError Then Return oError

            m_drCabecera = dr
        Catch ex As Exception
            oError.Publish(ex, cFunctionName)
        Finally
            If Not objCabecera Is Nothing Then
                objCabecera.Dispose()
                objCabecera = Nothing
            End If
        End Try

        Return oError
    End Function

    ''' <summary>
    ''' Takes the next number of the note type's counter (c_COD_CONTADOR in CContadorData, CNT):
    ''' the last number plus one, stored at once so no other note gets it. The text is the
    ''' counter's series followed by the number, "A" and 12 giving "A12". A counter not yet in the
    ''' table is added, starting at 1.
    ''' </summary>
    Private Function SiguienteNumeroNota(ByRef strNumNota As String) As IErrorDesc
        Dim oError As IErrorDesc = New CErrorDesc
        Const cFunctionName As String = "CNota::SiguienteNumeroNota()"
        Dim objContador As CContadorData = Nothing
        Dim dr As CFileRow = Nothing
        Dim strCodContador As String
        Dim iNumero As Integer
        Dim strSerie As String = ""

        Try
            strCodContador = CStr(m_drTipoNota.Value(CTipoNotaData.CampoIndex.c_COD_CONTADOR)).Trim

            objContador = New CContadorData
            oError = objContador.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
            If oError.IsError Then Return oError

            oError = objContador.BuscarPorCodigo(strCodContador, dr)
            If oError.IsError Then Return oError

            If dr Is Nothing Then
                iNumero = 1
                oError = objContador.CrearFileRow(dr)
                If oError.IsError Then Return oError
                dr.Value(CContadorData.iIdContador) = strCodContador
                dr.Value(CContadorData.iNumero) = iNumero
                objContador.ObjetoBusquedaDicotomica.Valor = strCodContador
                oError = objContador.InsertarOrdenado(dr, objContador.ObjetoBusquedaDicotomica, False)
                If oError.IsError Then Return oError
            Else
                iNumero = CInt(dr.Value(CContadorData.iNumero)) + 1
                strSerie = CStr(dr.Value(CContadorData.iSerie)).Trim
                dr.Value(CContadorData.iNumero) = iNumero
                oError = objContador.Modificar(dr)
                If oError.IsError Then Return oError
            End If

            strNumNota = strSerie & iNumero.ToString
        Catch ex As Exception
            oError.Publish(ex, cFunctionName)
        Finally
            If Not objContador Is Nothing Then
                objContador.Dispose()
                objContador = Nothing
            End If
        End Try

        Return oError
    End Function

    ''' <summary>
    ''' Reads the header of a stored note and the rows it refers to.
    ''' </summary>
    Private Function CargarCabecera(ByVal IDNota As Integer) As IErrorDesc
        Dim oError As IErrorDesc = New CErrorDesc
        Const cFunctionName As String = "CNota::CargarCabecera()"
        Dim objCabecera As Temporales.CNotaCabeceraData = Nothing
        Dim objTipoNota As CTipoNotaData = Nothing
        Dim objCliente As CClienteData = Nothing
        Dim objProveedor As CProveedorData = Nothing
        Dim strCodigo As String

        Try
            objCabecera = New Temporales.CNotaCabeceraData
            oError = objCabecera.BuscarPorID(IDNota, m_drCabecera, True)
            If oError.IsError Then Return oError
            If m_drCabecera Is Nothing Then Throw New Exception("No se encontro la nota con id: '" & IDNota & "'")

            strCodigo = CStr(m_drCabecera.Value(Temporales.CNotaCabeceraData.CampoIndex.c_COD_TIPO_NOTA)).Trim
            objTipoNota = New CTipoNotaData
            oError = objTipoNota.BuscarPorCodigo(strCodigo, m_drTipoNota, True)
            If oError.IsError Then Return oError
            If m_drTipoNota Is Nothing Then Throw New Exception("No se encontro el tipo de nota con codigo: '" & strCodigo & "'")

            strCodigo = CStr(m_drCabecera.Value(Temporales.CNotaCabeceraData.CampoIndex.c_CODCLIENTE)).Trim
            objCliente = New CClienteData
            oError = objCliente.BuscarPorCodigo(strCodigo, m_drCliente, True)
            If oError.IsError Then Return oError
            If m_drCliente Is Nothing Then Throw New Exception("No se encontro el cliente con codigo: '" & strCodigo & "'")

            m_drProveedor = Nothing
            strCodigo = CStr(m_drCabecera.Value(Temporales.CNotaCabeceraData.CampoIndex.c_COD_PROVEEDOR)).Trim
            If strCodigo.Length > 0 Then
                objProveedor = New CProveedorData
                oError = objProveedor.BuscarPorCodigo(strCodigo, m_drProveedor, True)
                If oError.IsError Then Return oError
            End If
        Catch ex As Exception
            oError.Publish(ex, cFunctionName)
        Finally
            If Not objCabecera Is Nothing Then objCabecera.Dispose()
            If Not objTipoNota Is Nothing Then objTipoNota.Dispose()
            If Not objCliente Is Nothing Then objCliente.Dispose()
            If Not objProveedor Is Nothing Then objProveedor.Dispose()
        End Try

        Return oError
    End Function

#End Region

End Class
End Namespace
