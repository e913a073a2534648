Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.Database.Busqueda
Imports PocketPC.Intersoft.Preventa.Config

Namespace Database.Tablas.Importacion

''' <summary>
''' Column numbers of CArticuloData under the names CCalculoPrecio reads them by
''' (m_drArticulo.Value(eArticuloCampos.CodArt) and so on). CCalculoPrecio names this enum
''' without its class, so it stands in the namespace and not inside the table class.
''' </summary>
Public Enum eArticuloCampos
    CodArt = CArticuloData.CampoIndex.c_CODIGO
    Familia = CArticuloData.CampoIndex.c_FAMILIA
End Enum

''' <summary>
''' Articles, ART&lt;emp&gt;.DAT sent by the office, kept in code order (18 characters,
''' right-aligned). The article list of plug-in 002 prints code and name (0, 2), then the family
''' (1), tariffs 1 to 5 (3 to 7), the cost price (13) and the VAT type (14). Ten tariffs (3 to 12,
''' see CampoIndexTarifa) hold -1 when the article does not have that tariff. The rules 17 to 20
''' (price and discounts 1 to 3) and 21 (sale units) hold "D" to take the note type's rule, "I" to
''' refuse a typed value (frmVenta, CTools). The c_SIN_USAR_nn fields are read by no caller in this
''' tree; they only keep the numbering of the fields after them.
''' </summary>
Public Class CArticuloData
    Inherits CFileTable

    Public Enum CampoIndex
        c_CODIGO = 0                'Codigo del articulo
        c_FAMILIA = 1               'Codigo de la familia
        c_NOMBRE = 2                'Descripcion
        c_TARIFA_1 = 3              'Tarifas 1 a 10 (-1 = no tiene)
        c_TARIFA_2 = 4
        c_TARIFA_3 = 5
        c_TARIFA_4 = 6
        c_TARIFA_5 = 7
        c_TARIFA_6 = 8
        c_TARIFA_7 = 9
        c_TARIFA_8 = 10
        c_TARIFA_9 = 11
        c_TARIFA_10 = 12
        c_PRECIO_COSTE = 13         'Precio de coste
        c_TIPO_IVA = 14             'Tipo de IVA
        c_SIN_USAR_15 = 15
        c_SIN_USAR_16 = 16
        c_USA_PRECIO = 17           'D = segun tipo de nota, I = no se admite precio
        c_USA_DESCUENTO_1 = 18      'D = segun tipo de nota, I = no se admite descuento
        c_USA_DESCUENTO_2 = 19
        c_USA_DESCUENTO_3 = 20
        c_UNIDAD_VENTA = 21         'Unidades de venta (flags CTools.eUnidadVenta), D = segun tipo de nota
    End Enum

    Protected m_BusquedaCodigo As CBusquedaCampo
    Protected Shared m_ExtensionFichero As String = "DAT"
    Protected Shared m_NombreFichero As String = "ART"

    Public Shared ReadOnly Property Directorio() As String
        Get
            Return CConfigDir.GetDirectorio(CConfigDir.eCodDir.c_DIR_DATOS)
        End Get
    End Property

    Public Shared ReadOnly Property NombreFichero() As String
        Get
            Return CConfigDir.NombreFichero(m_NombreFichero, False)
        End Get
    End Property

    ''' <summary>
    ''' The column of tariff NumTarifa (1 to 10), as CCalculoPrecio and frmTarifas number them.
    ''' </summary>
    Public Shared ReadOnly Property CampoIndexTarifa(ByVal NumTarifa As Integer) As CampoIndex
        Get
            Return CType(CampoIndex.c_TARIFA_1 + NumTarifa - 1, CampoIndex)
        End Get
    End Property

    Public Sub New()
        MyBase.New(Directorio, NombreFichero, m_ExtensionFichero, False)
        Dim i As Integer

        ReDim m_Columnas(22)
        ' Fields are packed end to end: each offset is the previous offset plus its width.
        m_Columnas(CampoIndex.c_CODIGO) = New CFileColumn(CampoIndex.c_CODIGO, 0, 18, DbType.String, True, "", CFileColumn.eAlineacion.Derecha)
        ' Seven characters: the article list prints it unpadded under the 7-character FAMILIA header.
        m_Columnas(CampoIndex.c_FAMILIA) = New CFileColumn(CampoIndex.c_FAMILIA, 18, 7, DbType.String, False, "", CFileColumn.eAlineacion.Derecha)
        ' As wide as the name columns of the stock, load and note-line tables it is copied into.
        m_Columnas(CampoIndex.c_NOMBRE) = New CFileColumn(CampoIndex.c_NOMBRE, 25, 30, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
        ' Ten prices of 8 characters from position 55, the width the article list prints them at.
        For i = CampoIndex.c_TARIFA_1 To CampoIndex.c_TARIFA_10
            m_Columnas(i) = New CFileColumn(i, 55 + (i - CampoIndex.c_TARIFA_1) * 8, 8, DbType.Double, True, "-1", CFileColumn.eAlineacion.Derecha)
        Next
        m_Columnas(CampoIndex.c_PRECIO_COSTE) = New CFileColumn(CampoIndex.c_PRECIO_COSTE, 135, 8, DbType.Double, True, "0", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_TIPO_IVA) = New CFileColumn(CampoIndex.c_TIPO_IVA, 143, 1, DbType.String, False, "", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_SIN_USAR_15) = New CFileColumn(CampoIndex.c_SIN_USAR_15, 144, 8, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
        m_Columnas(CampoIndex.c_SIN_USAR_16) = New CFileColumn(CampoIndex.c_SIN_USAR_16, 152, 8, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
        ' One character each: CTools compares the untrimmed value with "D" and "I".
        m_Columnas(CampoIndex.c_USA_PRECIO) = New CFileColumn(CampoIndex.c_USA_PRECIO, 160, 1, DbType.String, True, "D", CFileColumn.eAlineacion.Izquierda)
        m_Columnas(CampoIndex.c_USA_DESCUENTO_1) = New CFileColumn(CampoIndex.c_USA_DESCUENTO_1, 161, 1, DbType.String, True, "D", CFileColumn.eAlineacion.Izquierda)
        m_Columnas(CampoIndex.c_USA_DESCUENTO_2) = New CFileColumn(CampoIndex.c_USA_DESCUENTO_2, 162, 1, DbType.String, True, "D", CFileColumn.eAlineacion.Izquierda)
        m_Columnas(CampoIndex.c_USA_DESCUENTO_3) = New CFileColumn(CampoIndex.c_USA_DESCUENTO_3, 163, 1, DbType.String, True, "D", CFileColumn.eAlineacion.Izquierda)
        ' One character: CTools converts it with Convert.ToInt32 unless it is "D".
        m_Columnas(CampoIndex.c_UNIDAD_VENTA) = New CFileColumn(CampoIndex.c_UNIDAD_VENTA, 164, 1, DbType.String, True, "D", CFileColumn.eAlineacion.Izquierda)
        TamanoRegistro(m_TamanoReg)

        ReDim m_DBIndex(1)
        m_DBIndex(0) = New CClusteredIndex(Me)
        m_BusquedaCodigo = New CBusquedaCampo(m_Columnas(CampoIndex.c_CODIGO))
    End Sub

    ''' <summary>
    ''' The article with this code, or dr = Nothing. The whole file is searched whatever row dr held
    ''' before. The code is trimmed and aligned to the column, so a padded code read from another
    ''' table matches.
    ''' </summary>
    Public Function BuscarPorCodigo(ByVal Codigo As String, ByRef dr As CFileRow, Optional ByVal bAbrirFichero As Boolean = False) As IErrorDesc
        Dim ErrRet As New CErrorDesc
        Try
            If bAbrirFichero Then
                ErrRet = AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
                If ErrRet.IsError Then Return ErrRet
            End If
            dr = Nothing
            m_BusquedaCodigo.Valor = CStr(Codigo).Trim
            ErrRet = BusquedaDicotomica(m_BusquedaCodigo, dr)
        Catch ex As Exception
            ErrRet.Publish(ex, "CArticuloData::BuscarPorCodigo('" & Codigo & "')")
        Finally
            If bAbrirFichero Then CerrarFichero()
        End Try
        Return ErrRet
    End Function
End Class

End Namespace
