Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.Preventa.Config

Namespace Database.Tablas.Exportacion

''' <summary>
''' No-sale reasons (incidencias), INC&lt;emp&gt;.DES in the sales folder, sent to the office with
''' the other sales files. One record per visit without a sale, appended by frmIncidencia; the
''' settlement report reads them all and filters on the date.
''' </summary>
Public Class CIncidenciaData
    Inherits CFileTable

    Public Enum CampoIndex
        c_COD_CLIENTE = 0           'Cliente visitado
        c_COD_INCIDENCIA = 1        'Tipo de incidencia (codigo de CTipoIncidenciasData)
        c_FECHA = 2                 'Fecha y hora de la visita
        c_OBSERVACIONES = 3         'Observaciones
    End Enum

    Protected Shared m_ExtensionFichero As String = CConfigExtension.GetExtension(CConfigExtension.eCodExtension.c_DIR_VENTA)
    Protected Shared m_NombreFichero As String = "INC"

    Public Shared ReadOnly Property Directorio() As String
        Get
            Return CConfigDir.GetDirectorio(CConfigDir.eCodDir.c_DIR_VENTA)
        End Get
    End Property

    Public Shared ReadOnly Property NombreFichero() As String
        Get
            Return CConfigDir.NombreFichero(m_NombreFichero, False)
        End Get
    End Property

    Public Sub New()
        MyBase.New(Directorio, NombreFichero, m_ExtensionFichero, False)

        ReDim m_Columnas(4)
        m_Columnas(CampoIndex.c_COD_CLIENTE) = New CFileColumn(CampoIndex.c_COD_CLIENTE, 0, 10, DbType.String, True, "", CFileColumn.eAlineacion.Derecha)
        ' The settlement report looks the type up in CTipoIncidenciasData with the untrimmed
        ' field, so this width and alignment must be those of that table's code.
        m_Columnas(CampoIndex.c_COD_INCIDENCIA) = New CFileColumn(CampoIndex.c_COD_INCIDENCIA, 10, 3, DbType.String, True, "", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_FECHA) = New CFileColumn(CampoIndex.c_FECHA, 13, 16, DbType.DateTime, True, CFileColumn.FechaToString(Nothing, 16), CFileColumn.eAlineacion.Izquierda)
        ' 60, the MaxLength of frmIncidencia's remarks box. The record ends at 29 + 60 = 89.
        m_Columnas(CampoIndex.c_OBSERVACIONES) = New CFileColumn(CampoIndex.c_OBSERVACIONES, 29, 60, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
        TamanoRegistro(m_TamanoReg)

        ReDim m_DBIndex(1)
        m_DBIndex(0) = New CClusteredIndex(Me)
    End Sub

    ''' <summary>
    ''' Appends one no-sale reason for the client, dated now.
    ''' </summary>
    Public Shared Function GuardarIncidencia(ByVal CodCliente As String, ByVal CodIncidencia As String, ByVal Observaciones As String) As IErrorDesc
        Dim ErrRet As New CErrorDesc
        Dim Tabla As CIncidenciaData = Nothing
        Dim Dr As CFileRow = Nothing
        Try
            Tabla = New CIncidenciaData
            ErrRet = Tabla.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
            If ErrRet.IsError Then Return ErrRet

            ErrRet = Tabla.CrearFileRow(Dr)
            If ErrRet.IsError Then Return ErrRet

            Dr.Value(CampoIndex.c_COD_CLIENTE) = CodCliente
            Dr.Value(CampoIndex.c_COD_INCIDENCIA) = CodIncidencia
            Dr.Value(CampoIndex.c_FECHA) = Date.Now
            Dr.Value(CampoIndex.c_OBSERVACIONES) = Observaciones

            ErrRet = Tabla.AgregarAlFinal(Dr)
        Catch ex As Exception
            ErrRet.Publish(ex, "CIncidenciaData::GuardarIncidencia('" & CodCliente & "')")
        Finally
            If Tabla IsNot Nothing Then Tabla.Dispose()
        End Try
        Return ErrRet
    End Function
End Class

End Namespace
