Imports PocketPC.Intersoft.Database
Imports PocketPC.Intersoft.Database.Tablas.Importacion
Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.Preventa.Config
Imports PocketPC.Intersoft.Database.Tablas.Configuracion
Imports Temporales = PocketPC.Intersoft.Database.Tablas.Temporales

Namespace Intersoft.Preventa
''' <summary>
''' One line of the note on the sale screen (frmVenta): the article typed or chosen, decoded into
''' the line's working values (DecodificadorCodArticulo.NotaLineaInfo) with its price, offers and
''' screen mode.
''' </summary>
Public Class CLineaNota

    ''' <summary>
    ''' Decodes an article code for one note: finds the article, checks that the note's supplier may
    ''' sell it to the note's client (CExclusividad), reads its screen mode and works out its price
    ''' and discounts (the CCalculoPrecio it extends: selected offer, special price, client tariff).
    ''' </summary>
    Public Class CDecodificadorCodArticulo
        Inherits CCalculoPrecio

        Private m_objNotaLineaInfo As New CNotaLineaInfo

        Friend Sub New(ByVal objNota As CNota, ByVal drArticulo As CFileRow)
            MyBase.New(objNota.ConfigTipoNota, drArticulo, objNota.Cliente)
        End Sub

        ''' <summary>
        ''' The line's working values. Articulo is Nothing when the code matched no article.
        ''' </summary>
        Public ReadOnly Property NotaLineaInfo() As CNotaLineaInfo
            Get
                Return m_objNotaLineaInfo
            End Get
        End Property

        ''' <summary>
        ''' The offers that apply to the article and client (empty when the note type takes no
        ''' offers or prices were not worked out).
        ''' </summary>
        Public ReadOnly Property ListaOfertas() As COfertaInfoList
            Get
                Return OfertaInfoList
            End Get
        End Property

        ''' <summary>
        ''' Fills NotaLineaInfo for the article (m_drArticulo) or, when there is none, for the
        ''' typed code. Prices are worked out only with bCalcularPrecio (the caller brings its own
        ''' price otherwise) and only for an article that may be sold; they may ask the user for
        ''' an offer (frmOfertas) or a tariff (frmTarifas) and fill cmbPrecios and txtPrecio.
        ''' Price and discounts stay -1 where nothing gives a value.
        ''' </summary>
        Friend Function Decodificar(ByVal frmParent As Form, _
                                    ByVal objNota As CNota, _
                                    ByVal CodArticulo As String, _
                                    ByVal cmbPrecios As ComboBox, _
                                    ByVal txtPrecio As TextBox, _
                                    ByVal bCalcularPrecio As Boolean) As IErrorDesc
            Dim oError As IErrorDesc = New CErrorDesc
            Dim cFunctionName As String = "CDecodificadorCodArticulo::Decodificar('" & CodArticulo & "')"
            Dim bSePuedeVender As Boolean = True
            Dim bOfertaOk As Boolean
            Dim objModo As CModoDatoGrupo
            Dim objExclusividad As CExclusividad

            Try
                m_objNotaLineaInfo.Articulo = m_drArticulo

                If m_drArticulo Is Nothing Then
                    m_objNotaLineaInfo.CodArticulo = CodArticulo.Trim
                    m_objNotaLineaInfo.SePuedeVender = False
                    Return oError
                End If

                m_objNotaLineaInfo.CodArticulo = CStr(m_drArticulo.Value(CArticuloData.CampoIndex.c_CODIGO)).Trim

                ' Exclusivities are per supplier: a note without supplier (not indirect) sells
                ' every article.
                If Not objNota.Proveedor Is Nothing Then
                    objExclusividad = New CExclusividad(objNota.Proveedor, objNota.ConfigTipoNota, objNota.Cliente)
                    oError = objExclusividad.SePuedeVenderArticulo(m_drArticulo, bSePuedeVender)
                    If oError.IsError Then Return oError
                End If
                m_objNotaLineaInfo.SePuedeVender = bSePuedeVender

                oError = CModoDatoGrupo.CrearPorArticulo(m_drArticulo, objModo)
                If oError.IsError Then Return oError
                m_objNotaLineaInfo.ModoGrupo = objModo

                If bSePuedeVender AndAlso bCalcularPrecio Then
                    oError = RecalcularOfertas()
                    If oError.IsError Then Return oError

                    oError = SeleccionarOferta(frmParent, 0, bOfertaOk)
                    If oError.IsError Then Return oError

                    oError = ActualizarValores(frmParent, cmbPrecios, txtPrecio)
                    If oError.IsError Then Return oError

                    m_objNotaLineaInfo.Precio = FinalPrecio
                    m_objNotaLineaInfo.Desc1 = FinalDesc1
                    m_objNotaLineaInfo.Desc2 = FinalDesc2
                    m_objNotaLineaInfo.Desc3 = FinalDesc3
                End If
            Catch ex As Exception
                oError.Publish(ex, cFunctionName)
            End Try

            Return oError
        End Function
    End Class

    Private m_objNota As CNota
    Private m_objDecodificador As CDecodificadorCodArticulo
    ''' <summary>
    ''' Record of the line in the note's line table; -1 while the line has not been saved.
    ''' </summary>
    Private m_iPosLinea As Integer = -1

#Region "Constructores"

    ''' <summary>
    ''' A new line for the article row drArticulo. bCalcularPrecio False when the caller sets the
    ''' price itself. A failure throws.
    ''' </summary>
    Public Sub New(ByVal frmParent As Form, _
                   ByVal objNota As CNota, _
                   ByVal drArticulo As CFileRow, _
                   ByVal cmbPrecios As ComboBox, _
                   ByVal txtPrecio As TextBox, _
                   ByVal bCalcularPrecio As Boolean)
        Dim oError As IErrorDesc
        Const cFunctionName As String = "CLineaNota::New()"

        m_objNota = objNota
        oError = CargarArticulo(frmParent, drArticulo, "", cmbPrecios, txtPrecio, bCalcularPrecio)
        If oError.IsError Then Throw New Exception(cFunctionName, oError.InnerException)
    End Sub

    ''' <summary>
    ''' A new line for the typed article code. A code that matches no article still gives a line,
    ''' whose NotaLineaInfo.Articulo is Nothing. A failure throws.
    ''' </summary>
    Public Sub New(ByVal frmParent As Form, _
                   ByVal objNota As CNota, _
                   ByVal CodArticulo As String, _
                   ByVal cmbPrecios As ComboBox, _
                   ByVal txtPrecio As TextBox, _
                   ByVal bCalcularPrecio As Boolean)
        Dim oError As IErrorDesc
        Const cFunctionName As String = "CLineaNota::New()"

        m_objNota = objNota
        oError = CargarArticulo(frmParent, Nothing, CodArticulo, cmbPrecios, txtPrecio, bCalcularPrecio)
        If oError.IsError Then Throw New Exception(cFunctionName, oError.InnerException)
    End Sub

    ''' <summary>
    ''' The saved line at record PosLinea of the note's line table (Grabar's counterpart): its
    ''' article decoded again without working out prices, its price, discounts, units, remarks and
    ''' type as saved, and the article's tariffs in cmbPrecios. A failure throws.
    ''' </summary>
    Public Sub New(ByVal frmParent As Form, _
                   ByVal objNota As CNota, _
                   ByVal PosLinea As Integer, _
                   ByVal cmbPrecios As ComboBox, _
                   ByVal txtPrecio As TextBox)
        Dim oError As IErrorDesc
        Const cFunctionName As String = "CLineaNota::New(PosLinea)"
        Dim dr As CFileRow = Nothing

        m_objNota = objNota
        oError = m_objNota.Lineas.LeerAleatorio(PosLinea, dr)
        If oError.IsError Then Throw New Exception(cFunctionName, oError.InnerException)
        If dr Is Nothing Then Throw New Exception("No existe la linea: " & PosLinea.ToString)

        oError = CargarArticulo(frmParent, Nothing, CStr(dr.Value(Temporales.CNotaLineaData.CampoIndex.c_COD_ARTICULO)), cmbPrecios, txtPrecio, False)
        If oError.IsError Then Throw New Exception(cFunctionName, oError.InnerException)

        With m_objDecodificador.NotaLineaInfo
            .Precio = CDec(dr.Value(Temporales.CNotaLineaData.CampoIndex.c_PRECIO))
            .Desc1 = CDec(dr.Value(Temporales.CNotaLineaData.CampoIndex.c_DESC1))
            .Desc2 = CDec(dr.Value(Temporales.CNotaLineaData.CampoIndex.c_DESC2))
            .Desc3 = CDec(dr.Value(Temporales.CNotaLineaData.CampoIndex.c_DESC3))
            .Unidades1 = CDec(dr.Value(Temporales.CNotaLineaData.CampoIndex.c_UNIDADES1))
            .Unidades2 = CDec(dr.Value(Temporales.CNotaLineaData.CampoIndex.c_UNIDADES2))
            .Unidades3 = CDec(dr.Value(Temporales.CNotaLineaData.CampoIndex.c_UNIDADES3))
            .Observaciones = CStr(dr.Value(Temporales.CNotaLineaData.CampoIndex.c_OBSERVACIONES)).Trim
            .TipoLinea = Temporales.CNotaLineaData.StringToTipoLinea(CStr(dr.Value(Temporales.CNotaLineaData.CampoIndex.c_TIPO_LINEA)))
        End With

        If Not m_objDecodificador.NotaLineaInfo.Articulo Is Nothing Then
            oError = m_objDecodificador.LlenarComboTarifas(cmbPrecios)
            If oError.IsError Then Throw New Exception(cFunctionName, oError.InnerException)
        End If

        m_iPosLinea = PosLinea
    End Sub

#End Region

#Region "Propiedades"

    Public ReadOnly Property DecodificadorCodArticulo() As CDecodificadorCodArticulo
        Get
            Return m_objDecodificador
        End Get
    End Property

    ''' <summary>
    ''' The article's photo: "&lt;company&gt;&lt;article code&gt;.JPG" in the images folder, the
    ''' name the communications give the photos they receive.
    ''' </summary>
    Public ReadOnly Property RutaImagen() As String
        Get
            Return CConfigDir.GetDirectorio(CConfigDir.eCodDir.c_DIR_IMAGES) _
                   & CEmpresaData.CodigoEmpresa _
                   & m_objDecodificador.NotaLineaInfo.CodArticulo.Trim _
                   & ".JPG"
        End Get
    End Property

    ''' <summary>Whether the article has a photo (RutaImagen exists).</summary>
    Public ReadOnly Property TieneImagen() As Boolean
        Get
            Try
                If m_objDecodificador Is Nothing OrElse m_objDecodificador.NotaLineaInfo.Articulo Is Nothing Then Return False
                Return System.IO.File.Exists(RutaImagen)
            Catch ex As Exception
                Return False
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Whether the line is already in the note's line table.
    ''' </summary>
    Public ReadOnly Property EstaGrabada() As Boolean
        Get
            Return m_iPosLinea >= 0
        End Get
    End Property

#End Region

#Region "Metodos"

    ''' <summary>
    ''' Puts another article (row) on the line, with its prices worked out again. The line type is
    ''' kept.
    ''' </summary>
    Public Function CambiarArticulo(ByVal frmParent As Form, _
                                    ByVal drArticulo As CFileRow, _
                                    ByVal cmbPrecios As ComboBox, _
                                    ByVal txtPrecio As TextBox) As IErrorDesc
        Return CargarArticulo(frmParent, drArticulo, "", cmbPrecios, txtPrecio, True)
    End Function

    ''' <summary>
    ''' Puts another article (typed code) on the line, with its prices worked out again. The line
    ''' type is kept.
    ''' </summary>
    Public Function CambiarArticulo(ByVal frmParent As Form, _
                                    ByVal CodArticulo As String, _
                                    ByVal cmbPrecios As ComboBox, _
                                    ByVal txtPrecio As TextBox) As IErrorDesc
        Return CargarArticulo(frmParent, Nothing, CodArticulo, cmbPrecios, txtPrecio, True)
    End Function

    ''' <summary>
    ''' Saves the line's working values (NotaLineaInfo, the screen's values once copied in) into the
    ''' note's line table: a new line is added at the end with the next line number, a saved one is
    ''' rewritten in place. The article gives the name, the VAT type and the sale units (its
    ''' c_UNIDAD_VENTA, the note type's when "D"); the amount is CTools.ImporteLinea's, rounded to
    ''' the company's first number of decimals. A price or discount with no value (-1) is saved as 0.
    ''' </summary>
    Public Function Grabar() As IErrorDesc
        Dim oError As IErrorDesc = New CErrorDesc
        Const cFunctionName As String = "CLineaNota::Grabar()"
        Dim objLineas As Temporales.CNotaLineaData = m_objNota.Lineas
        Dim objInfo As CNotaLineaInfo = m_objDecodificador.NotaLineaInfo
        Dim drArticulo As CFileRow = objInfo.Articulo
        Dim dr As CFileRow = Nothing
        Dim drUltima As CFileRow = Nothing
        Dim iNumLinea As Integer = 1
        Dim strUnidadVenta As String
        Dim Precio As Decimal = Math.Max(objInfo.Precio, 0)
        Dim Desc1 As Decimal = Math.Max(objInfo.Desc1, 0)
        Dim Desc2 As Decimal = Math.Max(objInfo.Desc2, 0)
        Dim Desc3 As Decimal = Math.Max(objInfo.Desc3, 0)
        Dim Unidades() As Decimal = {objInfo.Unidades1, objInfo.Unidades2, objInfo.Unidades3}
        Dim Importe As Double
        Dim ImporteRedondeado As Decimal

        Try
            ' A return line (every type but the normal sale) counts against the note: negative units.
            If Temporales.CNotaLineaData.EsDevolucion(objInfo.TipoLinea) Then
                For i As Integer = 0 To 2 : Unidades(i) = -Math.Abs(Unidades(i)) : Next
            End If
            If m_iPosLinea >= 0 Then
                oError = objLineas.LeerAleatorio(m_iPosLinea, dr)
                If oError.IsError Then Return oError
            Else
                ' Lines are only added at the end, so the last one has the highest number.
                If CInt(objLineas.NumRegistros) > 0 Then
                    oError = objLineas.LeerAleatorio(CInt(objLineas.NumRegistros) - 1, drUltima)
                    If oError.IsError Then Return oError
                    iNumLinea = CInt(drUltima.Value(Temporales.CNotaLineaData.CampoIndex.c_NUM_LINEA)) + 1
                End If
                oError = objLineas.CrearFileRow(dr)
                If oError.IsError Then Return oError
                dr.Value(Temporales.CNotaLineaData.CampoIndex.c_IDNOTA) = CInt(m_objNota.Cabecera.Value(Temporales.CNotaCabeceraData.CampoIndex.c_IDNOTA))
                dr.Value(Temporales.CNotaLineaData.CampoIndex.c_NUM_LINEA) = iNumLinea
            End If

            strUnidadVenta = CStr(drArticulo.Value(CArticuloData.CampoIndex.c_UNIDAD_VENTA)).Trim
            If strUnidadVenta.ToUpper = "D" Then strUnidadVenta = CStr(m_objNota.ConfigTipoNota.Value(CTipoNotaData.CampoIndex.c_UNIDAD_VENTA)).Trim
            If strUnidadVenta = "0" Then strUnidadVenta = "2"

            oError = CTools.ImporteLinea(m_objNota.ConfigTipoNota, drArticulo, _
                                         Unidades(0).ToString, Unidades(1).ToString, Unidades(2).ToString, _
                                         Precio, Desc1, Desc2, Desc3, Importe)
            If oError.IsError Then Return oError
            oError = CTools.Redondear(CDec(Importe), CEmpresaData.CampoIndex.c_NUM_DECIMALES_1, ImporteRedondeado)
            If oError.IsError Then Return oError

            dr.Value(Temporales.CNotaLineaData.CampoIndex.c_COD_ARTICULO) = objInfo.CodArticulo.Trim
            dr.Value(Temporales.CNotaLineaData.CampoIndex.c_NOMBRE) = CStr(drArticulo.Value(CArticuloData.CampoIndex.c_NOMBRE)).Trim
            dr.Value(Temporales.CNotaLineaData.CampoIndex.c_PRECIO) = CDbl(Precio)
            dr.Value(Temporales.CNotaLineaData.CampoIndex.c_DESC1) = CDbl(Desc1)
            dr.Value(Temporales.CNotaLineaData.CampoIndex.c_DESC2) = CDbl(Desc2)
            dr.Value(Temporales.CNotaLineaData.CampoIndex.c_DESC3) = CDbl(Desc3)
            dr.Value(Temporales.CNotaLineaData.CampoIndex.c_UNIDADES1) = Unidades(0)
            dr.Value(Temporales.CNotaLineaData.CampoIndex.c_UNIDADES2) = Unidades(1)
            dr.Value(Temporales.CNotaLineaData.CampoIndex.c_UNIDADES3) = Unidades(2)
            dr.Value(Temporales.CNotaLineaData.CampoIndex.c_UNIDAD_VENTA) = CInt(strUnidadVenta)
            dr.Value(Temporales.CNotaLineaData.CampoIndex.c_TIPO_LINEA) = CInt(objInfo.TipoLinea).ToString
            dr.Value(Temporales.CNotaLineaData.CampoIndex.c_TIPO_IVA) = CStr(drArticulo.Value(CArticuloData.CampoIndex.c_TIPO_IVA)).Trim
            dr.Value(Temporales.CNotaLineaData.CampoIndex.c_OBSERVACIONES) = objInfo.Observaciones
            dr.Value(Temporales.CNotaLineaData.CampoIndex.c_IMPORTE) = CDbl(ImporteRedondeado)

            If m_iPosLinea >= 0 Then
                oError = objLineas.Modificar(dr)
            Else
                oError = objLineas.AgregarAlFinal(dr)
                If Not oError.IsError Then m_iPosLinea = dr.Posicion
            End If
        Catch ex As Exception
            oError.Publish(ex, cFunctionName)
        End Try

        Return oError
    End Function

    ''' <summary>
    ''' Deletes the saved line from the note's line table; the lines after it move up one record.
    ''' A line not saved has nothing to delete.
    ''' </summary>
    Public Function Borrar() As IErrorDesc
        Dim oError As IErrorDesc = New CErrorDesc
        Const cFunctionName As String = "CLineaNota::Borrar()"
        Dim dr As CFileRow = Nothing

        Try
            If m_iPosLinea < 0 Then Return oError
            oError = m_objNota.Lineas.LeerAleatorio(m_iPosLinea, dr)
            If oError.IsError Then Return oError
            If Not dr Is Nothing Then
                oError = m_objNota.Lineas.Borrar(dr)
                If oError.IsError Then Return oError
            End If
            m_iPosLinea = -1
        Catch ex As Exception
            oError.Publish(ex, cFunctionName)
        End Try

        Return oError
    End Function

    ''' <summary>
    ''' Looks the code up when no row is given and decodes the article into a new decoder, which
    ''' replaces the line's previous one only when decoding succeeds.
    ''' </summary>
    Private Function CargarArticulo(ByVal frmParent As Form, _
                                    ByVal drArticulo As CFileRow, _
                                    ByVal CodArticulo As String, _
                                    ByVal cmbPrecios As ComboBox, _
                                    ByVal txtPrecio As TextBox, _
                                    ByVal bCalcularPrecio As Boolean) As IErrorDesc
        Dim oError As IErrorDesc = New CErrorDesc
        Dim cFunctionName As String = "CLineaNota::CargarArticulo('" & CodArticulo & "')"
        Dim objArticulos As CArticuloData = Nothing
        Dim objDecodificador As CDecodificadorCodArticulo

        Try
            If drArticulo Is Nothing Then
                objArticulos = New CArticuloData
                oError = objArticulos.BuscarPorCodigo(CodArticulo, drArticulo, True)
                If oError.IsError Then Return oError
            End If

            objDecodificador = New CDecodificadorCodArticulo(m_objNota, drArticulo)
            If Not m_objDecodificador Is Nothing Then
                objDecodificador.NotaLineaInfo.TipoLinea = m_objDecodificador.NotaLineaInfo.TipoLinea
            End If

            oError = objDecodificador.Decodificar(frmParent, m_objNota, CodArticulo, cmbPrecios, txtPrecio, bCalcularPrecio)
            If oError.IsError Then Return oError

            m_objDecodificador = objDecodificador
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

#End Region

End Class
End Namespace
