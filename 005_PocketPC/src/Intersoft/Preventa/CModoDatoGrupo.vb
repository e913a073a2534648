Imports PocketPC.Intersoft.Database
Imports PocketPC.Intersoft.Database.Tablas.Configuracion
Imports PocketPC.Intersoft.Database.Tablas.Importacion
Imports PocketPC.Intersoft.Errors

Namespace Intersoft.Preventa
''' <summary>
''' How the sale screen shows each field of a line: the label text, whether the box is visible and
''' whether it can be typed in. A note holds the mode of its note type (CNota.ModoPresentacion), a
''' line the mode of its article (CNotaLineaInfo.ModoGrupo); GetModoDatoGrupoFinal joins both.
''' </summary>
Public Class CModoDatoGrupo

    ''' <summary>
    ''' One field of the screen. Defecto marks a field the article leaves to the note type ("D").
    ''' </summary>
    Public Class CModoDato
        Private m_Text As String
        Private m_Visible As Boolean
        Private m_Enabled As Boolean
        Private m_Defecto As Boolean

        Friend Sub New(ByVal Text As String, ByVal Visible As Boolean, ByVal Enabled As Boolean, ByVal Defecto As Boolean)
            m_Text = Text
            m_Visible = Visible
            m_Enabled = Enabled
            m_Defecto = Defecto
        End Sub

        Public ReadOnly Property Text() As String
            Get
                Return m_Text
            End Get
        End Property

        Public ReadOnly Property Visible() As Boolean
            Get
                Return m_Visible
            End Get
        End Property

        Public ReadOnly Property Enabled() As Boolean
            Get
                Return m_Enabled
            End Get
        End Property

        Friend ReadOnly Property Defecto() As Boolean
            Get
                Return m_Defecto
            End Get
        End Property

        Friend Function Copia() As CModoDato
            Return New CModoDato(m_Text, m_Visible, m_Enabled, m_Defecto)
        End Function

        ''' <summary>
        ''' A price or discount rule of the note type (c_MOD_PRECIO, c_MOD_LINEA_DESC_n) or of the
        ''' article (c_USA_PRECIO, c_USA_DESCUENTO_n): "M" shows the box and lets it be changed, "I"
        ''' hides it (the value is ignored: frmVenta stores 0), "D" (article only) takes the note
        ''' type's rule, and any other value shows the box read-only.
        ''' </summary>
        Friend Shared Function DesdeRegla(ByVal Text As String, ByVal Regla As String) As CModoDato
            Select Case Regla.Trim.ToUpper
                Case "D"
                    Return New CModoDato(Text, True, True, True)
                Case "M"
                    Return New CModoDato(Text, True, True, False)
                Case "I"
                    Return New CModoDato(Text, False, False, False)
                Case Else
                    Return New CModoDato(Text, True, False, False)
            End Select
        End Function
    End Class

    Private m_Precio As CModoDato
    Private m_Desc1 As CModoDato
    Private m_Desc2 As CModoDato
    Private m_Desc3 As CModoDato
    Private m_Unidad1 As CModoDato
    Private m_Unidad2 As CModoDato
    Private m_Unidad3 As CModoDato
    Private m_Unidad4 As CModoDato
    Private m_Existencias1 As CModoDato
    Private m_Existencias2 As CModoDato
    Private m_Existencias3 As CModoDato

    Private Sub New()
    End Sub

    Public ReadOnly Property Precio() As CModoDato
        Get
            Return m_Precio
        End Get
    End Property

    Public ReadOnly Property Desc1() As CModoDato
        Get
            Return m_Desc1
        End Get
    End Property

    Public ReadOnly Property Desc2() As CModoDato
        Get
            Return m_Desc2
        End Get
    End Property

    Public ReadOnly Property Desc3() As CModoDato
        Get
            Return m_Desc3
        End Get
    End Property

    Public ReadOnly Property Unidad1() As CModoDato
        Get
            Return m_Unidad1
        End Get
    End Property

    Public ReadOnly Property Unidad2() As CModoDato
        Get
            Return m_Unidad2
        End Get
    End Property

    Public ReadOnly Property Unidad3() As CModoDato
        Get
            Return m_Unidad3
        End Get
    End Property

    ''' <summary>
    ''' The extra unit shares price, stock and discounts with unit 3. No note type or article field
    ''' turns it on, so it is always hidden.
    ''' </summary>
    Public ReadOnly Property Unidad4() As CModoDato
        Get
            Return m_Unidad4
        End Get
    End Property

    Public ReadOnly Property Existencias1() As CModoDato
        Get
            Return m_Existencias1
        End Get
    End Property

    Public ReadOnly Property Existencias2() As CModoDato
        Get
            Return m_Existencias2
        End Get
    End Property

    Public ReadOnly Property Existencias3() As CModoDato
        Get
            Return m_Existencias3
        End Get
    End Property

    Private Function Copia() As CModoDatoGrupo
        Dim objCopia As New CModoDatoGrupo
        objCopia.m_Precio = m_Precio.Copia()
        objCopia.m_Desc1 = m_Desc1.Copia()
        objCopia.m_Desc2 = m_Desc2.Copia()
        objCopia.m_Desc3 = m_Desc3.Copia()
        objCopia.m_Unidad1 = m_Unidad1.Copia()
        objCopia.m_Unidad2 = m_Unidad2.Copia()
        objCopia.m_Unidad3 = m_Unidad3.Copia()
        objCopia.m_Unidad4 = m_Unidad4.Copia()
        objCopia.m_Existencias1 = m_Existencias1.Copia()
        objCopia.m_Existencias2 = m_Existencias2.Copia()
        objCopia.m_Existencias3 = m_Existencias3.Copia()
        Return objCopia
    End Function

    ''' <summary>
    ''' The mode of a note type row (CTipoNotaData): labels from c_L_PRECIO, c_L_DESC_n and
    ''' c_L_UNID_n, price and discount rules from c_MOD_PRECIO and c_MOD_LINEA_DESC_n, the units
    ''' shown from the flags of c_UNID_VENTA (1, 2, 4; "0" counts as 2, as in CTools), and the
    ''' stock of unit n when c_STOCK is not "N" and the company shows stock for that unit
    ''' (CDatosConfigData.MostrarUnidadStock).
    ''' </summary>
    Friend Shared Function CrearPorTipoNota(ByVal drTipoNota As CFileRow, ByRef objModo As CModoDatoGrupo) As IErrorDesc
        Dim oError As IErrorDesc = New CErrorDesc
        Const cFunctionName As String = "CModoDatoGrupo::CrearPorTipoNota()"
        Dim objNuevo As CModoDatoGrupo
        Dim strUnidades As String
        Dim iUnidades As Integer
        Dim bStock As Boolean
        Dim bMostrar As Boolean

        Try
            objNuevo = New CModoDatoGrupo

            objNuevo.m_Precio = CModoDato.DesdeRegla(CStr(drTipoNota.Value(CTipoNotaData.CampoIndex.c_L_PRECIO)).Trim, CStr(drTipoNota.Value(CTipoNotaData.CampoIndex.c_MOD_PRECIO)))
            objNuevo.m_Desc1 = CModoDato.DesdeRegla(CStr(drTipoNota.Value(CTipoNotaData.CampoIndex.c_L_DESC_1)).Trim, CStr(drTipoNota.Value(CTipoNotaData.CampoIndex.c_MOD_LINEA_DESC_1)))
            objNuevo.m_Desc2 = CModoDato.DesdeRegla(CStr(drTipoNota.Value(CTipoNotaData.CampoIndex.c_L_DESC_2)).Trim, CStr(drTipoNota.Value(CTipoNotaData.CampoIndex.c_MOD_LINEA_DESC_2)))
            objNuevo.m_Desc3 = CModoDato.DesdeRegla(CStr(drTipoNota.Value(CTipoNotaData.CampoIndex.c_L_DESC_3)).Trim, CStr(drTipoNota.Value(CTipoNotaData.CampoIndex.c_MOD_LINEA_DESC_3)))

            strUnidades = CStr(drTipoNota.Value(CTipoNotaData.CampoIndex.c_UNID_VENTA)).Trim
            iUnidades = Convert.ToInt32(strUnidades)
            If iUnidades = 0 Then iUnidades = CTools.eUnidadVenta.UV_Unidad_2

            objNuevo.m_Unidad1 = New CModoDato(CStr(drTipoNota.Value(CTipoNotaData.CampoIndex.c_L_UNID_1)).Trim, CTools.TieneUnidadVenta(iUnidades, CTools.eUnidadVenta.UV_Unidad_1), True, False)
            objNuevo.m_Unidad2 = New CModoDato(CStr(drTipoNota.Value(CTipoNotaData.CampoIndex.c_L_UNID_2)).Trim, CTools.TieneUnidadVenta(iUnidades, CTools.eUnidadVenta.UV_Unidad_2), True, False)
            objNuevo.m_Unidad3 = New CModoDato(CStr(drTipoNota.Value(CTipoNotaData.CampoIndex.c_L_UNID_3)).Trim, CTools.TieneUnidadVenta(iUnidades, CTools.eUnidadVenta.UV_Unidad_3), True, False)
            objNuevo.m_Unidad4 = New CModoDato("", False, True, False)

            ' Same test as frmVenta.ActualizarPantallaConNotaLineaInfo: only "N" turns stock off.
            bStock = (CStr(drTipoNota.Value(CTipoNotaData.CampoIndex.c_STOCK)).Trim.ToUpper <> "N")

            bMostrar = False
            oError = CDatosConfigData.MostrarUnidadStock(1, bMostrar)
            If oError.IsError Then Return oError
            objNuevo.m_Existencias1 = New CModoDato("", bStock And bMostrar, False, False)

            bMostrar = False
            oError = CDatosConfigData.MostrarUnidadStock(2, bMostrar)
            If oError.IsError Then Return oError
            objNuevo.m_Existencias2 = New CModoDato("", bStock And bMostrar, False, False)

            bMostrar = False
            oError = CDatosConfigData.MostrarUnidadStock(3, bMostrar)
            If oError.IsError Then Return oError
            objNuevo.m_Existencias3 = New CModoDato("", bStock And bMostrar, False, False)

            objModo = objNuevo
        Catch ex As Exception
            oError.Publish(ex, cFunctionName)
        End Try

        Return oError
    End Function

    ''' <summary>
    ''' The mode of an article row (CArticuloData): rules c_USA_PRECIO and c_USA_DESCUENTO_n, and
    ''' the units of c_UNIDAD_VENTA ("D" leaves the units to the note type). Labels and stock always
    ''' come from the note type.
    ''' </summary>
    Friend Shared Function CrearPorArticulo(ByVal drArticulo As CFileRow, ByRef objModo As CModoDatoGrupo) As IErrorDesc
        Dim oError As IErrorDesc = New CErrorDesc
        Const cFunctionName As String = "CModoDatoGrupo::CrearPorArticulo()"
        Dim objNuevo As CModoDatoGrupo
        Dim strUnidades As String
        Dim iUnidades As Integer

        Try
            objNuevo = New CModoDatoGrupo

            objNuevo.m_Precio = CModoDato.DesdeRegla("", CStr(drArticulo.Value(CArticuloData.CampoIndex.c_USA_PRECIO)))
            objNuevo.m_Desc1 = CModoDato.DesdeRegla("", CStr(drArticulo.Value(CArticuloData.CampoIndex.c_USA_DESCUENTO_1)))
            objNuevo.m_Desc2 = CModoDato.DesdeRegla("", CStr(drArticulo.Value(CArticuloData.CampoIndex.c_USA_DESCUENTO_2)))
            objNuevo.m_Desc3 = CModoDato.DesdeRegla("", CStr(drArticulo.Value(CArticuloData.CampoIndex.c_USA_DESCUENTO_3)))

            strUnidades = CStr(drArticulo.Value(CArticuloData.CampoIndex.c_UNIDAD_VENTA)).Trim
            If strUnidades.ToUpper = "D" Then
                objNuevo.m_Unidad1 = New CModoDato("", True, True, True)
                objNuevo.m_Unidad2 = New CModoDato("", True, True, True)
                objNuevo.m_Unidad3 = New CModoDato("", True, True, True)
            Else
                iUnidades = Convert.ToInt32(strUnidades)
                If iUnidades = 0 Then iUnidades = CTools.eUnidadVenta.UV_Unidad_2
                objNuevo.m_Unidad1 = New CModoDato("", CTools.TieneUnidadVenta(iUnidades, CTools.eUnidadVenta.UV_Unidad_1), True, False)
                objNuevo.m_Unidad2 = New CModoDato("", CTools.TieneUnidadVenta(iUnidades, CTools.eUnidadVenta.UV_Unidad_2), True, False)
                objNuevo.m_Unidad3 = New CModoDato("", CTools.TieneUnidadVenta(iUnidades, CTools.eUnidadVenta.UV_Unidad_3), True, False)
            End If
            objNuevo.m_Unidad4 = New CModoDato("", False, True, True)
            objNuevo.m_Existencias1 = New CModoDato("", False, False, True)
            objNuevo.m_Existencias2 = New CModoDato("", False, False, True)
            objNuevo.m_Existencias3 = New CModoDato("", False, False, True)

            objModo = objNuevo
        Catch ex As Exception
            oError.Publish(ex, cFunctionName)
        End Try

        Return oError
    End Function

    ''' <summary>
    ''' The mode the screen uses for one line: the note's mode, with the price, discount and unit
    ''' rules of the article where the article does not say "D". When the note is not priced for this
    ''' client (CTipoNotaData.EsNotaValorada) the price and the discounts are hidden.
    ''' ModoGrupo Nothing (no article mode) leaves the note's mode.
    ''' </summary>
    Public Shared Function GetModoDatoGrupoFinal(ByVal ModoPresentacion As CModoDatoGrupo, _
                                                 ByVal ModoGrupo As CModoDatoGrupo, _
                                                 ByRef objModoFinal As CModoDatoGrupo, _
                                                 ByVal ConfigTipoNota As CFileRow, _
                                                 ByVal Cliente As CFileRow) As IErrorDesc
        Dim oError As IErrorDesc = New CErrorDesc
        Const cFunctionName As String = "CModoDatoGrupo::GetModoDatoGrupoFinal()"
        Dim objFinal As CModoDatoGrupo
        Dim bValorada As Boolean = True

        Try
            objFinal = ModoPresentacion.Copia()

            If Not ModoGrupo Is Nothing Then
                objFinal.m_Precio = Unir(objFinal.m_Precio, ModoGrupo.m_Precio)
                objFinal.m_Desc1 = Unir(objFinal.m_Desc1, ModoGrupo.m_Desc1)
                objFinal.m_Desc2 = Unir(objFinal.m_Desc2, ModoGrupo.m_Desc2)
                objFinal.m_Desc3 = Unir(objFinal.m_Desc3, ModoGrupo.m_Desc3)
                objFinal.m_Unidad1 = Unir(objFinal.m_Unidad1, ModoGrupo.m_Unidad1)
                objFinal.m_Unidad2 = Unir(objFinal.m_Unidad2, ModoGrupo.m_Unidad2)
                objFinal.m_Unidad3 = Unir(objFinal.m_Unidad3, ModoGrupo.m_Unidad3)
            End If

            oError = CTipoNotaData.EsNotaValorada(CStr(ConfigTipoNota.Value(CTipoNotaData.CampoIndex.c_CODIGO)).Trim, Cliente, bValorada)
            If oError.IsError Then Return oError

            If Not bValorada Then
                objFinal.m_Precio = New CModoDato(objFinal.m_Precio.Text, False, False, False)
                objFinal.m_Desc1 = New CModoDato(objFinal.m_Desc1.Text, False, False, False)
                objFinal.m_Desc2 = New CModoDato(objFinal.m_Desc2.Text, False, False, False)
                objFinal.m_Desc3 = New CModoDato(objFinal.m_Desc3.Text, False, False, False)
            End If

            objModoFinal = objFinal
        Catch ex As Exception
            oError.Publish(ex, cFunctionName)
        End Try

        Return oError
    End Function

    ''' <summary>
    ''' The note's field with the article's visibility and edit state, unless the article says "D".
    ''' The label is always the note's.
    ''' </summary>
    Private Shared Function Unir(ByVal objNota As CModoDato, ByVal objArticulo As CModoDato) As CModoDato
        If objArticulo.Defecto Then Return objNota
        Return New CModoDato(objNota.Text, objArticulo.Visible, objArticulo.Enabled, False)
    End Function

End Class
End Namespace
