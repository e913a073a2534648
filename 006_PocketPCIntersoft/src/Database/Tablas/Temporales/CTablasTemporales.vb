' Builds a temporary index file that records, for each run of consecutive route records sharing a
' code, the first and last record positions of that run. The constructor defines three fixed-width
' columns, a clustered index and a search object on the code column, then calls ActualizarRutas.
' ActualizarRutas rebuilds the index only when the temporary file is missing or older than the
' route file. Regenerar deletes the file first, which forces that rebuild. The constructor and
' Regenerar turn any error from the rebuild into an exception.
Option Strict Off

Imports PocketPC.Intersoft.IO
Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.Database.Busqueda
Imports PocketPC.Intersoft.Database.Tablas.Importacion
Imports PocketPC.Intersoft.Preventa.Config

Namespace Database.Tablas.Temporales

Public Class CTablasTemporales
    Public Shared ReadOnly Property Dir() As String
        Get
            Return CConfigDir.GetDirectorio(CConfigDir.eCodDir.c_DIR_TEMP)
        End Get
    End Property

    Public Shared Function Inicializar() As IErrorDesc
        Dim errReturn As New CErrorDesc
        Dim ex As Exception
        Try
        Catch ex
            errReturn.Publish(ex, Nothing)
        End Try
        Return errReturn
    End Function
End Class

Public Class CRutaTempData : Inherits CFileTable
#Region " Variables "
    ''' <summary>
    ''' eClienIni and eClienFin are aliases that share the values 1 and 2 with c_POS_INICIO and
    ''' c_POS_FIN.
    ''' </summary>
    Public Enum CampoIndex
        c_CODIGO = 0
        c_POS_INICIO
        c_POS_FIN
        eClienIni = c_POS_INICIO
        eClienFin = c_POS_FIN
    End Enum

    Protected m_BusquedaCodigo As CBusquedaCampo

    Protected Shared m_ExtensionFichero As String = "TMP"
    Protected Shared m_NombreFichero As String = "RTM"
    Protected Shared m_colListaRutas As Microsoft.VisualBasic.Collection = Nothing

#End Region
#Region " Propiedades "
    Public Shared ReadOnly Property Directorio() As String
        Get
            Return CTablasTemporales.Dir
        End Get
    End Property
    Public Shared ReadOnly Property NombreFichero() As String
        Get
            Return CConfigDir.NombreFichero(m_NombreFichero, False)
        End Get
    End Property
    Public Shared ReadOnly Property Rutas() As Microsoft.VisualBasic.Collection
        Get
            Return m_colListaRutas
        End Get
    End Property

    Public ReadOnly Property ObjetoBusquedaDicotomica() As CBusquedaCampo
        Get
            Return m_BusquedaCodigo
        End Get
    End Property
#End Region
#Region " Funciones Sobrecargadas "
    Public Sub New()
        MyBase.New(Directorio, NombreFichero, m_ExtensionFichero, False)
        Dim errReturn As New CErrorDesc

        ReDim m_Columnas(3)
        ' The second and third arguments chain so that each column starts where the previous one
        ' ends: code at 0 for 3, start at 3 (0+3) for 6, end at 9 (3+6) for 6.
        m_Columnas(CampoIndex.c_CODIGO) = New CFileColumn(CampoIndex.c_CODIGO, 0, 3, DbType.String, True, "", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_POS_INICIO) = New CFileColumn(CampoIndex.c_POS_INICIO, 3, 6, DbType.Int32, True, "", CFileColumn.eAlineacion.Izquierda)
        m_Columnas(CampoIndex.c_POS_FIN) = New CFileColumn(CampoIndex.c_POS_FIN, 9, 6, DbType.Int32, True, "", CFileColumn.eAlineacion.Izquierda)

        Me.TamanoRegistro(m_TamanoReg)

        ReDim m_DBIndex(1)
        m_DBIndex(0) = New CClusteredIndex(Me)

        ' ActualizarRutas sets this object's Valor to the current code before each sorted insert.
        m_BusquedaCodigo = New CBusquedaCampo(m_Columnas(CampoIndex.c_CODIGO))

        ' Creating an instance can therefore rewrite the temporary file on disk, and a failed
        ' rebuild makes the constructor throw.
        errReturn = ActualizarRutas()
        If errReturn.IsError Then
            Throw New Exception(errReturn.ToString)
        End If
    End Sub

    ''' <summary>
    ''' Deleting first means ActualizarRutas finds no temporary file and rebuilds it, provided the
    ''' route file exists; if the route file is missing, no temporary file is left.
    ''' </summary>
    Public Sub Regenerar()
        Dim errReturn As New CErrorDesc
        errReturn = BorrarFichero()
        If errReturn.IsError Then
            Throw New Exception(errReturn.ToString)
        End If

        errReturn = ActualizarRutas()
        If errReturn.IsError Then
            Throw New Exception(errReturn.ToString)
        End If
    End Sub
#End Region
#Region " Funciones Privadas "
    ''' <summary>
    ''' Reads the route file in position order and writes one sorted row per code change, with the
    ''' end position filled in once the next code or the end of the file is reached.
    ''' </summary>
    Private Function ActualizarRutas() As IErrorDesc
        Dim errReturn As New CErrorDesc
        Dim strFuncion As String = "CRutaData::Inicializado()"
        Dim objRutaData As New CRutaData
        Dim reg As CFileRow
        Dim regR As CFileRow
        Dim regRAnterior As CFileRow
        Dim intPosR As Integer
        Dim intRepartPos As Integer
        Dim dteFecha As Date
        Dim blnModificar As Boolean
        Dim blnAbierto As Boolean
        Dim blnAbiertoR As Boolean
        Dim ex As Exception
        Try
            ' With no route file there is nothing to index, so this returns a non-error result and
            ' leaves the temporary file untouched.
            If System.IO.File.Exists(objRutaData.Ruta) = False Then
                Return errReturn
            End If

            If System.IO.File.Exists(Me.Ruta) = False Then
                blnModificar = True
            ElseIf Date.Compare(System.IO.File.GetLastWriteTime(objRutaData.Ruta), System.IO.File.GetLastWriteTime(Me.Ruta)) > 0 Then
                blnModificar = True
                errReturn = BorrarFichero()
                If errReturn.IsError Then Return errReturn
            End If

            If blnModificar Then
                errReturn = AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
                If errReturn.IsError Then Return errReturn
                blnAbierto = True
                errReturn = objRutaData.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
                If errReturn.IsError Then Return errReturn
                blnAbiertoR = True

                intRepartPos = 0
                intPosR = 0
                Do
                    ' regR comes back as Nothing once no record is left, and that ends the loop.
                    errReturn = objRutaData.LeerAleatorio(intRepartPos, regR)
                    If errReturn.IsError Then Return errReturn
                    If regR Is Nothing = False Then
                        If regRAnterior Is Nothing = False Then
                            If regR.Value(CRutaData.CampoIndex.c_CODIGO) <> regRAnterior.Value(CRutaData.CampoIndex.c_CODIGO) Then
                                ' intRepartPos is one past the previous record, so this closes the
                                ' previous range at that record. Example: code A at 0 to 4 and B
                                ' at 5 gives A the end 4.
                                reg.Value(CampoIndex.c_POS_FIN) = intRepartPos - 1
                                errReturn = Modificar(reg)
                                If errReturn.IsError Then Return errReturn
                                reg = New CFileRow(Me.NombreFichero, Columnas)
                                reg.Value(CampoIndex.c_CODIGO) = regR.Value(CRutaData.CampoIndex.c_CODIGO)
                                reg.Value(CampoIndex.c_POS_INICIO) = regR.Posicion
                                ' Placeholder end, overwritten when the code next changes or after
                                ' the loop.
                                reg.Value(CampoIndex.c_POS_FIN) = 0
                                m_BusquedaCodigo.Valor = regR.Value(CRutaData.CampoIndex.c_CODIGO)
                                errReturn = InsertarOrdenado(reg, m_BusquedaCodigo, False)
                                If errReturn.IsError Then Return errReturn
                            End If
                        Else
                            reg = New CFileRow(Me.NombreFichero, Columnas)
                            reg.Value(CampoIndex.c_CODIGO) = regR.Value(CRutaData.CampoIndex.c_CODIGO)
                            reg.Value(CampoIndex.c_POS_INICIO) = regR.Posicion
                            reg.Value(CampoIndex.c_POS_FIN) = 0
                            m_BusquedaCodigo.Valor = regR.Value(CRutaData.CampoIndex.c_CODIGO)
                            errReturn = InsertarOrdenado(reg, m_BusquedaCodigo, False)
                            If errReturn.IsError Then Return errReturn
                        End If
                        regRAnterior = regR

                        ' The next read starts right after the record just returned.
                        intRepartPos = regR.Posicion + 1
                    End If
                Loop Until regR Is Nothing
                ' After the loop, intRepartPos - 1 is the last record read. An empty route file
                ' leaves reg as Nothing, so no row is written.
                If reg Is Nothing = False Then
                    reg.Value(CampoIndex.c_POS_FIN) = intRepartPos - 1
                    errReturn = Modificar(reg)
                    If errReturn.IsError Then Return errReturn
                End If
                errReturn = objRutaData.CerrarFichero()
                blnAbiertoR = False
                If errReturn.IsError Then Return errReturn
                errReturn = CerrarFichero()
                blnAbierto = False
                If errReturn.MsgBoxError Then Return errReturn

                ' Stamping the index one minute after the route file's write time makes the
                ' Date.Compare check treat it as current until the route file is written again.
                dteFecha = System.IO.File.GetLastWriteTime(objRutaData.Ruta)
                dteFecha = dteFecha.AddMinutes(1)
                errReturn = SetFecha(dteFecha, CFileReg.eFechaFile.eFechaEscritura)
            End If
        Catch ex
            errReturn.Publish(ex, strFuncion)
        Finally
            ' blnAbierto is still True only if the code left before the normal close, so a partly
            ' built index is closed and deleted and the next call rebuilds it.
            If blnAbiertoR Then objRutaData.CerrarFichero()
            If blnAbierto Then
                CerrarFichero()
                BorrarFichero()
            End If
        End Try
        Return errReturn
    End Function
#End Region
End Class

End Namespace
