Imports PocketPC.Intersoft.Database
Imports PocketPC.Intersoft.Database.Tablas.Importacion
Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.Preventa.Config
Imports PocketPC.Intersoft.Database.Tablas.Configuracion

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

#End Region

#Region "Propiedades"

    Public ReadOnly Property DecodificadorCodArticulo() As CDecodificadorCodArticulo
        Get
            Return m_objDecodificador
        End Get
    End Property

    ''' <summary>
    ''' Whether the article has a photo: "&lt;company&gt;&lt;article code&gt;.JPG" in the images
    ''' folder, the name the communications give the photos they receive.
    ''' </summary>
    Public ReadOnly Property TieneImagen() As Boolean
        Get
            Try
                If m_objDecodificador Is Nothing OrElse m_objDecodificador.NotaLineaInfo.Articulo Is Nothing Then Return False
                Return System.IO.File.Exists(CConfigDir.GetDirectorio(CConfigDir.eCodDir.c_DIR_IMAGES) _
                                             & CEmpresaData.CodigoEmpresa _
                                             & m_objDecodificador.NotaLineaInfo.CodArticulo.Trim _
                                             & ".JPG")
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
