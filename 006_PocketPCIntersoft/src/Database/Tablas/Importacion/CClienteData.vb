Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.Database.Busqueda
Imports PocketPC.Intersoft.Preventa.Config

Namespace Database.Tablas.Importacion

''' <summary>
''' Column numbers of CClienteData under the names CCalculoPrecio reads them by
''' (m_drCliente.Value(eClientesCampos.CodClient) and so on). CCalculoPrecio names this enum
''' without its class, so it stands in the namespace and not inside the table class.
''' </summary>
Public Enum eClientesCampos
    CodClient = CClienteData.CampoIndex.c_CODIGO
    Poblacion = CClienteData.CampoIndex.c_POBLACION
    idTauxArt = CClienteData.CampoIndex.c_TARIFA
End Enum

''' <summary>
''' Clients, CLI&lt;emp&gt;.DAT sent by the office, kept in code order (10 characters, right-aligned).
''' Most callers read the columns by number: the name, company name, address, town and CIF
''' (1 to 5) in the client lists, receipts, settlement and note reports, the telephone (6), the
''' contact (7) and the group (15) in the notes, the pricing rule (11) in
''' CTipoNotaData.EsNotaValorada, the fixed note type (18, 19) in frmSelTipoNota, and the group
''' (15) and the exclusivity code (22) in CExclusividad. The c_SIN_USAR_nn fields are read by no
''' caller in this tree; they only keep the numbering of the fields after them.
''' </summary>
Public Class CClienteData
    Inherits CFileTable

    Public Enum CampoIndex
        c_CODIGO = 0                'Codigo del cliente
        c_NOMBRE = 1                'Nombre comercial
        c_RAZON_SOCIAL = 2          'Razon social
        c_DIRECCION = 3             'Direccion
        c_POBLACION = 4             'Poblacion (tambien codigo de ofertas y precios especiales)
        c_CIF = 5                   'CIF / NIF
        c_TELEFONO = 6              'Telefono
        c_CONTACTO = 7              'Persona de contacto
        c_TARIFA = 8                'Tarifa del cliente: 1 a 10, 0 = sin tarifa (se pide el precio)
        c_SIN_USAR_9 = 9
        c_SIN_USAR_10 = 10
        c_VALORAR_NOTAS = 11        'D/0 = segun tipo de nota, S, N o mascara de tipos no valorados
        c_SIN_USAR_12 = 12
        c_SIN_USAR_13 = 13
        c_SIN_USAR_14 = 14
        c_GRUPO = 15                'Grupo / categoria del cliente (exclusividades tipo 3)
        c_SIN_USAR_16 = 16
        c_SIN_USAR_17 = 17
        c_COD_TIPO_NOTA = 18        'Tipo de nota del cliente ("0" = ninguno)
        c_TIPO_NOTA_OBLIGATORIO = 19 '"0" = libre eleccion, "1" = tipo de nota fijo
        c_SIN_USAR_20 = 20
        c_SIN_USAR_21 = 21
        c_EXCLUSIVIDAD = 22         'D = segun tipo de nota, 0 a 5
    End Enum

    Protected m_BusquedaCodigo As CBusquedaCampo
    Protected Shared m_ExtensionFichero As String = "DAT"
    Protected Shared m_NombreFichero As String = "CLI"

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

    Public Sub New()
        MyBase.New(Directorio, NombreFichero, m_ExtensionFichero, False)

        ReDim m_Columnas(23)
        ' Fields are packed end to end: each offset is the previous offset plus its width.
        m_Columnas(CampoIndex.c_CODIGO) = New CFileColumn(CampoIndex.c_CODIGO, 0, 10, DbType.String, True, "", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_NOMBRE) = New CFileColumn(CampoIndex.c_NOMBRE, 10, 30, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
        m_Columnas(CampoIndex.c_RAZON_SOCIAL) = New CFileColumn(CampoIndex.c_RAZON_SOCIAL, 40, 30, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
        m_Columnas(CampoIndex.c_DIRECCION) = New CFileColumn(CampoIndex.c_DIRECCION, 70, 30, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
        m_Columnas(CampoIndex.c_POBLACION) = New CFileColumn(CampoIndex.c_POBLACION, 100, 30, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
        m_Columnas(CampoIndex.c_CIF) = New CFileColumn(CampoIndex.c_CIF, 130, 15, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
        m_Columnas(CampoIndex.c_TELEFONO) = New CFileColumn(CampoIndex.c_TELEFONO, 145, 15, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
        m_Columnas(CampoIndex.c_CONTACTO) = New CFileColumn(CampoIndex.c_CONTACTO, 160, 30, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
        ' Read as Integer and Long by CCalculoPrecio, compared with the tariff number 1 to 10.
        m_Columnas(CampoIndex.c_TARIFA) = New CFileColumn(CampoIndex.c_TARIFA, 190, 2, DbType.Int32, True, "0", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_SIN_USAR_9) = New CFileColumn(CampoIndex.c_SIN_USAR_9, 192, 8, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
        m_Columnas(CampoIndex.c_SIN_USAR_10) = New CFileColumn(CampoIndex.c_SIN_USAR_10, 200, 8, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
        ' One character: EsNotaValorada compares the untrimmed value with "D", "0", "S" and "N".
        m_Columnas(CampoIndex.c_VALORAR_NOTAS) = New CFileColumn(CampoIndex.c_VALORAR_NOTAS, 208, 1, DbType.String, True, "D", CFileColumn.eAlineacion.Izquierda)
        m_Columnas(CampoIndex.c_SIN_USAR_12) = New CFileColumn(CampoIndex.c_SIN_USAR_12, 209, 8, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
        m_Columnas(CampoIndex.c_SIN_USAR_13) = New CFileColumn(CampoIndex.c_SIN_USAR_13, 217, 8, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
        m_Columnas(CampoIndex.c_SIN_USAR_14) = New CFileColumn(CampoIndex.c_SIN_USAR_14, 225, 8, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
        ' As wide as the client code: the exclusivity tables keep either in the same field.
        m_Columnas(CampoIndex.c_GRUPO) = New CFileColumn(CampoIndex.c_GRUPO, 233, 10, DbType.String, False, "", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_SIN_USAR_16) = New CFileColumn(CampoIndex.c_SIN_USAR_16, 243, 8, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
        m_Columnas(CampoIndex.c_SIN_USAR_17) = New CFileColumn(CampoIndex.c_SIN_USAR_17, 251, 8, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
        m_Columnas(CampoIndex.c_COD_TIPO_NOTA) = New CFileColumn(CampoIndex.c_COD_TIPO_NOTA, 259, 1, DbType.String, True, "0", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_TIPO_NOTA_OBLIGATORIO) = New CFileColumn(CampoIndex.c_TIPO_NOTA_OBLIGATORIO, 260, 1, DbType.String, True, "0", CFileColumn.eAlineacion.Izquierda)
        m_Columnas(CampoIndex.c_SIN_USAR_20) = New CFileColumn(CampoIndex.c_SIN_USAR_20, 261, 8, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
        m_Columnas(CampoIndex.c_SIN_USAR_21) = New CFileColumn(CampoIndex.c_SIN_USAR_21, 269, 8, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
        ' One character: CExclusividad compares the untrimmed value with "D" and "0" to "5".
        m_Columnas(CampoIndex.c_EXCLUSIVIDAD) = New CFileColumn(CampoIndex.c_EXCLUSIVIDAD, 277, 1, DbType.String, True, "D", CFileColumn.eAlineacion.Izquierda)
        TamanoRegistro(m_TamanoReg)

        ReDim m_DBIndex(1)
        m_DBIndex(0) = New CClusteredIndex(Me)
        m_BusquedaCodigo = New CBusquedaCampo(m_Columnas(CampoIndex.c_CODIGO))
    End Sub

    ''' <summary>
    ''' The client with this code, or dr = Nothing. The whole file is searched whatever row dr held
    ''' before (frmMantRuta passes the previous client back in). The code is trimmed and aligned to
    ''' the column, so a padded code read from another table matches.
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
            ErrRet.Publish(ex, "CClienteData::BuscarPorCodigo('" & Codigo & "')")
        Finally
            If bAbrirFichero Then CerrarFichero()
        End Try
        Return ErrRet
    End Function
End Class

End Namespace
