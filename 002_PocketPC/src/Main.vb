' Builds fixed-width text reports chosen by a two-digit code. CMain.GenerarInforme unpacks an
' object array and calls Inicializar, which sets the application path and loads the agent, the
' company and, when its file exists, the licence. It then creates one report object for the code
' and calls its Generar. Each report class derives from CPrintDocBase, opens its import data file
' in the constructor and overrides the report header, page header, line, report footer and page
' footer; Linea reads one record per call and sets bFinal when no row comes back. Report objects
' and a debug file listener are released in GenerarInforme's Finally block.
Option Strict Off
Option Explicit On 

Imports PocketPC.Intersoft.Preventa.Config
Imports PocketPC.Intersoft.Crypto.Licencia
Imports PocketPC.Intersoft.Database
Imports PocketPC.Intersoft.Database.Tablas
Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.Print
Imports PocketPC.Intersoft.Text
Imports PocketPC.Intersoft.Database.Tablas.Configuracion
Imports PocketPC.Intersoft.Database.Tablas.Temporales
Imports PocketPC.Intersoft.Database.Tablas.Importacion

Imports System.IO

Public Class CMain

#Region " Inicializar "
    ''' <summary>
    ''' Sets CConfigDir.AppPath first, then loads the agent, then the company, stopping at the first
    ''' error. The licence is read only when its file exists, and the values it returns go into
    ''' locals that are then dropped, so only a load error changes the result. Exceptions are
    ''' published into Err and returned, not rethrown.
    ''' </summary>
    Private Shared Function Inicializar(ByVal RutaAplicacion As String, ByVal CodEmpresa As String) As IErrorDesc
        Dim Err As New CErrorDesc
        Const cMethodName As String = "CMain::Inicializar"

        Try
            CConfigDir.AppPath = RutaAplicacion
            Err = CAgenteData.CargarAgente
            If Err.IsError Then Return Err

            Err = CargarEmpresa(CodEmpresa)
            If Err.IsError Then Return Err

            ' With no licence file this step is skipped and Inicializar still succeeds.
            If IO.File.Exists(CLicencia.LicFilePath) Then
                Dim NumUsers As Integer, Usuar As String, Empr As String
                Dim VigenciaVersion As Date, Key As String
                Err = CLicencia.CargarLicencia(CLicencia.LicFilePath, NumUsers, Usuar, Empr, VigenciaVersion, Key)
                If Err.IsError Then Return Err
            End If


        Catch e As Exception
            Err.Publish(e, cMethodName)
        End Try
        Return Err

    End Function
#End Region

#Region " CargarEmpresa "
    ''' <summary>
    ''' Finds the company row by code and stores it in the shared field CEmpresaData.Empresa. An
    ''' unknown code leaves RowEmpresa as Nothing; that is turned into an exception, which the Catch
    ''' publishes, so the caller gets an error instead of a Nothing company.
    ''' </summary>
    Private Shared Function CargarEmpresa(ByVal CodEmpresa As String) As IErrorDesc
        Dim Data As CEmpresaData
        Dim Err As New CErrorDesc
        Const cMethodName As String = "CMain::CargarEmpresa"

        Try
            Data = New CEmpresaData
            Dim RowEmpresa As CFileRow
            Err = Data.BuscarPorCodigo(CodEmpresa, RowEmpresa, True)
            If Err.IsError Then Return Err

            If RowEmpresa Is Nothing Then _
                Throw New Exception("Empresa con codigo: '" & CodEmpresa & "' no encontrada")
            CEmpresaData.Empresa = RowEmpresa
        Catch e As Exception
            Err.Publish(e, cMethodName)
        Finally
            If Not (Data Is Nothing) Then
                Data.Dispose()
                Data = Nothing
            End If
        End Try
        Return Err
    End Function
#End Region

#Region " Descripcion "
    ''' <summary>
    ''' Returns fixed metadata strings by index. Any index outside 0 to 4 matches no Case, so c is
    ''' never assigned and Nothing is returned.
    ''' </summary>
    Public Shared Function Descripcion(ByVal i As Integer) As String
        Dim c As String
        Select Case i
            Case 0
                c = ""
                c &= "Varios 60 col. 48 lin."
            Case 1
                ' Index 1 describes the meaning of each argument position.
                c = "0 - Ruta del ejecutable" & vbCrLf
                c &= "1 - Fichero de salida" & vbCrLf
                c &= "3 - Codigo de la empresa" & vbCrLf
                c &= "4 - Codigo del documento" & vbCrLf
            Case 2
                ' These are the same codes that GenerarInforme's Select handles; keep both lists
                ' in step when a report is added.
                c = "03,04,05,06,07,08,09,21,22,23,24,25,26,27"
            Case 3
                c = "Star"
            Case 4
                ' Matches the 60-character dash rules used in the report headers.
                c = "60"
        End Select
        Return c
    End Function
#End Region

#Region " GenerarInforme "
    ''' <summary>
    ''' objCol(0) is the application path, (1) the output file, (2) the company code, (3) the report
    ''' code and (4) the document code, read only for codes 21 to 24. Returns 0 on success. Returns
    ''' -1 when Err.MsgBoxError is True after initialisation or generation, or when any exception is
    ''' thrown; exceptions are swallowed here without being published.
    ''' </summary>
    Public Shared Function GenerarInforme(ByVal objCol() As Object) As Integer
        Dim Err As New CErrorDesc
        Dim FilePath, CodEmpresa, CodInforme As String
        Dim InformeArticulo As CInformeArticulo
        Dim InformeCliente As CInformeCliente
        Dim InformeFamilia As CInformeFamilia
        Dim InformeNotaCarga As CInformeNotaCarga
        Dim InformeProveedor As CInformeProveedor
        Dim InformeStock As CInformeStock
        Dim audit As PocketPC.Intersoft.Errors.FileListener

        Try
            FilePath = CStr(objCol(1))
            CodEmpresa = CStr(objCol(2))
            ' Assigned without CStr; Option Strict Off allows the implicit conversion from Object.
            CodInforme = objCol(3)

            ' Para inicializar la aplicacion
            Err = Inicializar(CStr(objCol(0)), CStr(objCol(2)))
            ' Initialisation runs before the listener is created, so an init failure returns -1
            ' with audit still Nothing, and the Finally skips it.
            If Err.MsgBoxError Then Return -1

            ' The listener goes into the process-wide Debug.Listeners collection; the Finally
            ' removes and closes it, so repeated calls do not pile up listeners on the same file.
            audit = New PocketPC.Intersoft.Errors.FileListener("\My Documents\debug_dll.txt")
            Debug.Listeners.Add(audit)

            ' En funcion del tipo de informe creamos el informe
            ' correspondiente y lo generamos.
            Select Case CodInforme
                Case "03" 'Clientes
                    InformeCliente = New CInformeCliente(FilePath, CodEmpresa)
                    Err = InformeCliente.Generar()
                Case "04" ' Articulos
                    InformeArticulo = New CInformeArticulo(FilePath, CodEmpresa)
                    Err = InformeArticulo.Generar()
                Case "05" ' Proveedores
                    InformeProveedor = New CInformeProveedor(FilePath, CodEmpresa)
                    Err = InformeProveedor.Generar()
                Case "06" ' Familias
                    InformeFamilia = New CInformeFamilia(FilePath, CodEmpresa)
                    Err = InformeFamilia.Generar()
                Case "07" ' Stock
                    ' Codes 07, 08, 09, 25, 26 and 27 all use CInformeStock and differ only in the
                    ' mode string passed.
                    InformeStock = New CInformeStock(FilePath, CodEmpresa, "Stock")
                    Err = InformeStock.Generar()
                Case "08" ' Carga
                    InformeStock = New CInformeStock(FilePath, CodEmpresa, "Carga")
                    Err = InformeStock.Generar()
                Case "09" ' Devoluciones
                    InformeStock = New CInformeStock(FilePath, CodEmpresa, "Devolucion")
                    Err = InformeStock.Generar()
                Case "21" ' Carga
                    ' Codes 21 to 24 use CInformeNotaCarga with a load-type value and the document
                    ' code. objCol needs at least five items for these codes; otherwise indexing
                    ' throws and the call returns -1.
                    InformeNotaCarga = New CInformeNotaCarga(FilePath, CodEmpresa, CCargaLineaData.eTipoCarga.c_Carga, CStr(objCol(4)))
                    Err = InformeNotaCarga.Generar()
                Case "22" ' Descarga
                    InformeNotaCarga = New CInformeNotaCarga(FilePath, CodEmpresa, CCargaLineaData.eTipoCarga.c_Descarga, CStr(objCol(4)))
                    Err = InformeNotaCarga.Generar()
                Case "23" ' Pedido Almacen
                    InformeNotaCarga = New CInformeNotaCarga(FilePath, CodEmpresa, CCargaLineaData.eTipoCarga.c_Pedido_Almacen, CStr(objCol(4)))
                    Err = InformeNotaCarga.Generar()
                Case "24" ' Inventario
                    InformeNotaCarga = New CInformeNotaCarga(FilePath, CodEmpresa, CCargaLineaData.eTipoCarga.c_Inventario, CStr(objCol(4)))
                    Err = InformeNotaCarga.Generar()
                Case "25" ' Varios
                    InformeStock = New CInformeStock(FilePath, CodEmpresa, "Inventario")
                    Err = InformeStock.Generar()
                Case "26" ' Varios
                    InformeStock = New CInformeStock(FilePath, CodEmpresa, "Diferencias")
                    Err = InformeStock.Generar()
                Case "27" ' Varios
                    InformeStock = New CInformeStock(FilePath, CodEmpresa, "Stock2")
                    Err = InformeStock.Generar()
            End Select

            If Err.MsgBoxError Then Return -1
            Return 0
        Catch e As Exception
            Return -1

        Finally
            If Not (InformeCliente Is Nothing) Then
                InformeCliente.Dispose()
                InformeCliente = Nothing
            End If
            If Not (InformeArticulo Is Nothing) Then
                InformeArticulo.Dispose()
                InformeArticulo = Nothing
            End If
            If Not (InformeProveedor Is Nothing) Then
                InformeProveedor.Dispose()
                InformeProveedor = Nothing
            End If
            If Not (InformeFamilia Is Nothing) Then
                InformeFamilia.Dispose()
                InformeFamilia = Nothing
            End If
            If Not (InformeStock Is Nothing) Then
                InformeStock.Dispose()
                InformeStock = Nothing
            End If
            If Not (InformeNotaCarga Is Nothing) Then
                InformeNotaCarga.Dispose()
                InformeNotaCarga = Nothing
            End If
            If Not (audit Is Nothing) Then
                Debug.Listeners.Remove(audit)
                audit.Close()
            End If
        End Try

    End Function
#End Region
End Class

#Region " CInformeCliente "
''' <summary>
''' Client list: a title block printed once, a six-line block per record of the client import file,
''' and a total.
''' </summary>
Public Class CInformeCliente
    Inherits CPrintDocBase

    Protected m_CodEmpresa As String
    Dim m_db As Importacion.CClienteData

#Region " New / Dispose "
    ''' <summary>
    ''' Opens the data file before any output. On failure it disposes the data object and throws, so
    ''' construction fails rather than yielding a report with no file. The message carries Err's
    ''' text; if AbrirFichero itself throws, Err is still the fresh CErrorDesc.
    ''' </summary>
    Public Sub New(ByVal FilePath As String, ByVal CodEmpresa As String)
        MyBase.New(FilePath, New StarEncoding, 48, 40, 40)
        Dim Err As New CErrorDesc
        Try
            m_CodEmpresa = CodEmpresa

            m_db = New Importacion.CClienteData
            Err = m_db.AbrirFichero(True, IO.FileMode.Open)
            If Err.IsError Then Throw New Exception("Informe (Error al abrir el fichero): " & Err.ToString)
        Catch e As Exception
            If Not (m_db Is Nothing) Then
                m_db.Dispose()
                m_db = Nothing
            End If
            Throw New Exception("Informe (Error al abrir el fichero): " & Err.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Setting the field to Nothing makes a second Dispose call do nothing.
    ''' </summary>
    Public Overrides Sub Dispose()
        If Not (m_db Is Nothing) Then
            m_db.Dispose()
            m_db = Nothing
        End If
    End Sub
#End Region

#Region " CabeceraInforme "
    Protected Overrides Function CabeceraInforme() As String
        Dim wCab As New System.Text.StringBuilder(300)
        wCab.Append("                    LISTADO DE ClIENTES" & vbCrLf)
        wCab.Append(New String("-"c, 60) & vbCrLf)
        ' Agent code and name come from the shared CAgenteData loaded in Inicializar; the
        ' timestamp is 16 characters.
        wCab.Append("       " & _
            Configuracion.CAgenteData.CodigoAgente & "  " & _
            Configuracion.CAgenteData.NombreAgente & "        " & _
            Format(Now, "dd/MM/yyyy HH:mm") & vbCrLf)
        wCab.Append(New String("-"c, 60) & vbCrLf)

        Return wCab.ToString
    End Function
#End Region

#Region " CabeceraPagina "
    Protected Overrides Function CabeceraPagina(ByVal NumPagina As Integer) As String
        Return ""
    End Function
#End Region

#Region " Linea "
    Protected Overrides Function Linea(ByVal NumLinea As Integer, ByRef bFinal As Boolean) As String
        Dim wLinea As New System.Text.StringBuilder(300)
        Dim Err As New CErrorDesc
        Dim RowCliente As CFileRow

        Err = m_db.LeerAleatorio(NumLinea - 1, RowCliente)
        If Err.MsgBoxError Then Return vbCrLf

        ' No row means the end of the file: bFinal is set and the empty string adds nothing to the
        ' output.
        If RowCliente Is Nothing Then
            bFinal = True
            Return ""
        End If

        wLinea.Length = 0
        ' Row fields 1 to 5 appear under their labels and field 0, the code, goes at the end of
        ' the CIF line; the trailing blank line separates clients.
        wLinea.Append("NOMBRE    :" & RowCliente.Value(1) & vbCrLf)
        wLinea.Append("RAZON     :" & RowCliente.Value(2) & vbCrLf)
        wLinea.Append("DIRECCION :" & RowCliente.Value(3) & vbCrLf)
        wLinea.Append("POBLACION :" & RowCliente.Value(4) & vbCrLf)
        wLinea.Append("CIF/NIF   :" & RowCliente.Value(5) & "   COD.:" & RowCliente.Value(0) & vbCrLf)
        wLinea.Append(vbCrLf)

        Return wLinea.ToString
    End Function
#End Region

#Region " PieInforme "
    Protected Overrides Function PieInforme() As String
        ' The total is m_db.NumRegs, not a count of Linea calls, and three extra line breaks
        ' follow it.
        Dim PieInf As String = vbCrLf & _
                               "TOTAL CLIENTES: " & m_db.NumRegs.ToString & vbCrLf & vbCrLf & vbCrLf

        Return PieInf
    End Function
#End Region

#Region " PiePagina "
    Protected Overrides Function PiePagina(ByVal NumPagina As Integer) As String
        Return ""
    End Function
#End Region

End Class
#End Region

#Region " CInformeArticulo "
''' <summary>
''' Article list: the report header is empty and the title and column heads come from
''' CabeceraPagina; each article takes two lines.
''' </summary>
Public Class CInformeArticulo
    Inherits CPrintDocBase

    Protected m_CodEmpresa As String
    Dim m_db As Importacion.CArticuloData

#Region " New / Dispose "
    Public Sub New(ByVal FilePath As String, ByVal CodEmpresa As String)
        MyBase.New(FilePath, New StarEncoding, 48, 40, 40)
        Dim Err As New CErrorDesc
        Try
            m_CodEmpresa = CodEmpresa

            m_db = New Importacion.CArticuloData
            Err = m_db.AbrirFichero(True, IO.FileMode.Open)
            If Err.IsError Then Throw New Exception("Informe (Error al abrir el fichero): " & Err.ToString)
        Catch e As Exception
            If Not (m_db Is Nothing) Then
                m_db.Dispose()
                m_db = Nothing
            End If
            Throw New Exception("Informe (Error al abrir el fichero): " & Err.ToString)
        End Try
    End Sub

    Public Overrides Sub Dispose()
        If Not (m_db Is Nothing) Then
            m_db.Dispose()
            m_db = Nothing
        End If
    End Sub
#End Region

#Region " CabeceraInforme "
    Protected Overrides Function CabeceraInforme() As String
        Return ""
    End Function
#End Region

#Region " CabeceraPagina "
    ''' <summary>
    ''' NumPagina is ignored, so every call returns the same title and column-head block.
    ''' </summary>
    Protected Overrides Function CabeceraPagina(ByVal NumPagina As Integer) As String
        Dim wCab As New System.Text.StringBuilder(300)
        wCab.Append("           LISTADO DE ARTICULOS" & vbCrLf)
        wCab.Append(New String("-"c, 60) & vbCrLf)
        wCab.Append("  " & _
            Configuracion.CAgenteData.CodigoAgente & " " & _
            Configuracion.CAgenteData.NombreAgente & "    " & _
            Format(Now, "dd/MM/yyyy HH:mm") & vbCrLf)
        wCab.Append(New String("-"c, 60) & vbCrLf)
        ' Each column head is 7 characters plus a space, which lines up with the PadLeft(8) fields
        ' in Linea.
        wCab.Append("FAMILIA TARIFA1 TARIFA2 TARIFA3 TARIFA4 TARIFA5 P.COSTE  TI." & vbCrLf)
        wCab.Append("------- ------- ------- ------- ------- ------- -------  ---" & vbCrLf)
        Return wCab.ToString
    End Function
#End Region

#Region " Linea "
    Protected Overrides Function Linea(ByVal NumLinea As Integer, ByRef bFinal As Boolean) As String
        Dim wLinea As New System.Text.StringBuilder(300)
        Dim Err As New CErrorDesc
        Dim RowArticulo As CFileRow

        ' Same index mapping and end-of-file handling as the client report.
        Err = m_db.LeerAleatorio(NumLinea - 1, RowArticulo)
        If Err.MsgBoxError Then Return vbCrLf

        If RowArticulo Is Nothing Then
            bFinal = True
            Return ""
        End If

        ' The first line holds Value(0) and Value(2), separated by one space.
        wLinea.Append(RowArticulo.Value(0) & " ")
        wLinea.Append(RowArticulo.Value(2))

        wLinea.Append(vbCrLf)

        ' Value(1) is printed unpadded under FAMILIA. Fields 3 to 7 and 13 are right-aligned in 8
        ' columns and field 14 in 5, so "12.50" becomes three spaces plus "12.50". With a
        ' seven-character Value(1) the line is 7 + 6×8 + 5 = 60 characters, the width of the dash
        ' rules.
        wLinea.Append(RowArticulo.Value(1))

        wLinea.Append(CStr(RowArticulo.Value(3)).PadLeft(8))
        wLinea.Append(CStr(RowArticulo.Value(4)).PadLeft(8))
        wLinea.Append(CStr(RowArticulo.Value(5)).PadLeft(8))
        wLinea.Append(CStr(RowArticulo.Value(6)).PadLeft(8))
        wLinea.Append(CStr(RowArticulo.Value(7)).PadLeft(8))
        wLinea.Append(CStr(RowArticulo.Value(13)).PadLeft(8))
        wLinea.Append(CStr(RowArticulo.Value(14)).PadLeft(5))
        wLinea.Append(vbCrLf)

        Return wLinea.ToString
    End Function
#End Region

#Region " PieInforme "
    Protected Overrides Function PieInforme() As String
        ' Unlike the other footers, this one ends without a line break after the total.
        Dim PieInf As String = vbCrLf & _
                               "TOTAL ARTICULOS: " & m_db.NumRegs.ToString

        Return PieInf
    End Function
#End Region

#Region " PiePagina "
    Protected Overrides Function PiePagina(ByVal NumPagina As Integer) As String
        Return ""
    End Function
#End Region

End Class
#End Region

#Region " CInformeFamilia "
''' <summary>
''' Family list: the title and column heads are printed once, then one line per family record.
''' </summary>
Public Class CInformeFamilia
    Inherits CPrintDocBase

    Protected m_CodEmpresa As String
    Dim m_db As Importacion.CFamiliaData

#Region " New / Dispose "
    Public Sub New(ByVal FilePath As String, ByVal CodEmpresa As String)
        MyBase.New(FilePath, New StarEncoding, 48, 40, 40)
        Dim Err As New CErrorDesc
        Try
            m_CodEmpresa = CodEmpresa

            m_db = New Importacion.CFamiliaData
            Err = m_db.AbrirFichero(True, IO.FileMode.Open)
            If Err.IsError Then Throw New Exception("Informe (Error al abrir el fichero): " & Err.ToString)
        Catch e As Exception
            If Not (m_db Is Nothing) Then
                m_db.Dispose()
                m_db = Nothing
            End If
            Throw New Exception("Informe (Error al abrir el fichero): " & Err.ToString)
        End Try
    End Sub

    Public Overrides Sub Dispose()
        If Not (m_db Is Nothing) Then
            m_db.Dispose()
            m_db = Nothing
        End If
    End Sub
#End Region

#Region " CabeceraInforme "
    Protected Overrides Function CabeceraInforme() As String
        Dim wCab As New System.Text.StringBuilder(300)
        wCab.Append("                    LISTADO DE FAMILIAS" & vbCrLf)
        wCab.Append(New String("-"c, 60) & vbCrLf)
        wCab.Append("       " & _
            Configuracion.CAgenteData.CodigoAgente & "  " & _
            Configuracion.CAgenteData.NombreAgente & "        " & _
            Format(Now, "dd/MM/yyyy HH:mm") & vbCrLf)
        wCab.Append(New String("-"c, 60) & vbCrLf)
        wCab.Append("CODIGO              DESCRIPCION" & vbCrLf)
        wCab.Append("------- -------------------------------" & vbCrLf)

        Return wCab.ToString
    End Function
#End Region

#Region " CabeceraPagina "
    Protected Overrides Function CabeceraPagina(ByVal NumPagina As Integer) As String
        Return ""
    End Function
#End Region

#Region " Linea "
    Protected Overrides Function Linea(ByVal NumLinea As Integer, ByRef bFinal As Boolean) As String
        Dim wLinea As New System.Text.StringBuilder(300)
        Dim Err As New CErrorDesc
        Dim RowFamilia As CFileRow

        ' The record index is NumLinea minus one; a missing row sets bFinal to end the list.
        Err = m_db.LeerAleatorio(NumLinea - 1, RowFamilia)
        If Err.MsgBoxError Then Return vbCrLf

        If RowFamilia Is Nothing Then
            bFinal = True
            Return ""
        End If

        ' Code and description are joined by a single space and not padded to the 7-character
        ' CODIGO column.
        wLinea.Append(RowFamilia.Value(0) & " " & RowFamilia.Value(1) & vbCrLf)

        Return wLinea.ToString
    End Function
#End Region

#Region " PieInforme "
    Protected Overrides Function PieInforme() As String
        Dim PieInf As String = vbCrLf & _
                               "TOTAL FAMILIAS: " & m_db.NumRegs.ToString & vbCrLf

        Return PieInf
    End Function
#End Region

#Region " PiePagina "
    Protected Overrides Function PiePagina(ByVal NumPagina As Integer) As String
        Return ""
    End Function
#End Region

End Class
#End Region

#Region " CInformeProveedor "
''' <summary>
''' Supplier list, built like the client report but with four labelled lines per record: field 0 is
''' the code and fields 1 to 4 are shown under RAZON, DIRECCION, POBLACION and CIF/NIF.
''' </summary>
Public Class CInformeProveedor
    Inherits CPrintDocBase

    Protected m_CodEmpresa As String
    Dim m_db As Importacion.CProveedorData

#Region " New / Dispose "
    ''' <summary>
    ''' On an open failure the data object is disposed and a new exception is thrown, as in the
    ''' other reports.
    ''' </summary>
    Public Sub New(ByVal FilePath As String, ByVal CodEmpresa As String)
        MyBase.New(FilePath, New StarEncoding, 48, 40, 40)
        Dim Err As New CErrorDesc
        Try
            m_CodEmpresa = CodEmpresa

            m_db = New Importacion.CProveedorData
            Err = m_db.AbrirFichero(True, IO.FileMode.Open)
            If Err.IsError Then Throw New Exception("Informe (Error al abrir el fichero): " & Err.ToString)
        Catch e As Exception
            If Not (m_db Is Nothing) Then
                m_db.Dispose()
                m_db = Nothing
            End If
            Throw New Exception("Informe (Error al abrir el fichero): " & Err.ToString)
        End Try
    End Sub

    Public Overrides Sub Dispose()
        If Not (m_db Is Nothing) Then
            m_db.Dispose()
            m_db = Nothing
        End If
    End Sub
#End Region

#Region " CabeceraInforme "
    Protected Overrides Function CabeceraInforme() As String
        Dim wCab As New System.Text.StringBuilder(300)
        wCab.Append("                  LISTADO DE PROVEEDORES" & vbCrLf)
        wCab.Append(New String("-"c, 60) & vbCrLf)
        wCab.Append("       " & _
            Configuracion.CAgenteData.CodigoAgente & "  " & _
            Configuracion.CAgenteData.NombreAgente & "        " & _
            Format(Now, "dd/MM/yyyy HH:mm") & vbCrLf)
        wCab.Append(New String("-"c, 60) & vbCrLf)

        Return wCab.ToString
    End Function
#End Region

#Region " CabeceraPagina "
    Protected Overrides Function CabeceraPagina(ByVal NumPagina As Integer) As String
        Return ""
    End Function
#End Region

#Region " Linea "
    Protected Overrides Function Linea(ByVal NumLinea As Integer, ByRef bFinal As Boolean) As String
        Dim wLinea As New System.Text.StringBuilder(300)
        Dim Err As New CErrorDesc
        Dim RowProveedor As CFileRow

        Err = m_db.LeerAleatorio(NumLinea - 1, RowProveedor)
        If Err.MsgBoxError Then Return vbCrLf

        If RowProveedor Is Nothing Then
            bFinal = True
            Return ""
        End If

        wLinea.Append("RAZON    :" & RowProveedor.Value(1) & vbCrLf)
        wLinea.Append("DIRECCION:" & RowProveedor.Value(2) & vbCrLf)
        wLinea.Append("POBLACION:" & RowProveedor.Value(3) & vbCrLf)
        wLinea.Append("CIF/NIF  :" & RowProveedor.Value(4) & "         COD.:" & RowProveedor.Value(0) & vbCrLf)
        wLinea.Append(vbCrLf)

        Return wLinea.ToString
    End Function
#End Region

#Region " PieInforme "
    Protected Overrides Function PieInforme() As String
        ' The total is m_db.NumRegs, the record count reported by the data object.
        Dim PieInf As String = vbCrLf & _
                               "TOTAL PROVEEDORES: " & m_db.NumRegs.ToString & vbCrLf

        Return PieInf
    End Function
#End Region

#Region " PiePagina "
    Protected Overrides Function PiePagina(ByVal NumPagina As Integer) As String
        Return ""
    End Function
#End Region

End Class
#End Region
