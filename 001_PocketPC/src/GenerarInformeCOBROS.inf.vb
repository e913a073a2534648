' Builds printed collection reports. GenerarInforme reads its arguments from an object array and
' calls Inicializar, which loads the agent, the company and, if its file exists, the license. It
' then picks a report class by document code and calls Generar on it. CInformePendiente lists
' pending collections by reading rows from the pending-collection data file and rendering each one
' through the XML template sections that cConfig finds. Totals are summed in Linea and printed by
' Pie, so a footer shows only the rows rendered before it.
Imports PocketPC.Intersoft.Preventa.Config
Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.Database
Imports PocketPC.Intersoft.Print
Imports PocketPC.Intersoft.Database.Tablas.Configuracion
Imports PocketPC.Intersoft.Database.Tablas.Importacion
Imports PocketPC.Intersoft.Crypto.Licencia
Imports System.Xml

Public Class CMain

	''' <summary>
	''' Sets the application path, then loads the agent, then the company, and stops at the first
	''' step whose result is an error. If there is no license file, that is not an error. Exceptions
	''' are published into the result and returned rather than thrown.
	''' </summary>
	Private Shared Function Inicializar(ByVal RutaAplicacion As String, _
										ByVal CodEmpresa As String) As IErrorDesc

		Dim res As New CErrorDesc
		Dim strMetodo As String = "CMain::Inicializar"

        Try

            CConfigDir.AppPath = RutaAplicacion
            res = CAgenteData.CargarAgente()
            If res.IsError Then Return res

            res = CargarEmpresa(CodEmpresa)
            If res.IsError Then Return res

            If System.IO.File.Exists(CLicencia.LicFilePath) Then
                Dim type As Int32
                Dim prd, ver As String
                Dim expir As Date
                Dim user As String

                ' Only the returned result is checked here. An error while loading an existing
                ' license file aborts initialization.
                res = CLicencia.CargarLicencia(CLicencia.LicFilePath, type, prd, ver, expir, user)
                If res.IsError Then Return res
            End If


        Catch ex As Exception
            res.Publish(ex, strMetodo)
        End Try

		Return res

	End Function

	''' <summary>
	''' Looks up the company row by code. If no row is found, an exception is thrown so it gets
	''' published like any other failure. On success the row is stored in the shared
	''' CEmpresaData.Empresa for later use.
	''' </summary>
	Private Shared Function CargarEmpresa(ByVal CodEmpresa As String) As IErrorDesc

		Dim res As New CErrorDesc
		Dim strMetodo As String = "CMain::CargarEmpresa"
        Dim td As CEmpresaData = Nothing
        Dim row As CFileRow = Nothing

        Try

            td = New CEmpresaData


            res = td.BuscarPorCodigo(CodEmpresa, row, True)
            If res.IsError Then Return res

            If row Is Nothing Then
                Throw New Exception("Empresa con codigo: '" & CodEmpresa & "' no encontrada")
            End If

            CEmpresaData.Empresa = row

        Catch ex As Exception
            res.Publish(ex, strMetodo)
        Finally
            ' Finally also runs after the early Return above, so the lookup object is disposed
            ' even when BuscarPorCodigo reports an error.
            If Not td Is Nothing Then td.Dispose() : td = Nothing
        End Try

		Return res

	End Function

    ''' <summary>
    ''' Returns report metadata by index. 0 is the name text, 1 describes each objCol position
    ''' expected by GenerarInforme, 2 lists the accepted document codes, 3 is "Star" and 4 is "60",
    ''' matching the column count in the name. Any other index matches no Case, so res stays
    ''' Nothing.
    ''' </summary>
    Public Shared Function Descripcion(ByVal i As Integer) As String

		Dim res As String

		Select Case i
			Case 0
				res = ""
				res += "Cobros 60 col. 48 lin."
			Case 1
				res = "0 - Ruta del ejecutable" & vbCrLf
				res += "1 - Fichero de salida" & vbCrLf
				res += "2 - Codigo de la empresa" & vbCrLf
                res += "3 - Codigo del documento" & vbCrLf
                res += "4 - Si CodDoc=01 -> Numero de Recibo" & vbCrLf
                res += "4 - Si CodDoc=02 -> Codigo de cliente" & vbCrLf
                res += "5 - Si CodDoc=01 -> Posicion del primer registro de los cobros" & vbCrLf
			Case 2
                res = "01,02"
			Case 3
				res = "Star"
			Case 4
				res = "60"
		End Select

		Return res

	End Function

	''' <summary>
	''' Returns 0 on success and -1 on any failure. For the whole call, Debug output is also written
	''' to a file listener, which is removed in Finally.
	''' </summary>
	Public Shared Function GenerarInforme(ByVal objCol As Object()) As Integer

        Dim res As New CErrorDesc
        Dim IDX, FilePath, CodEmpresa As String

		Dim objInf As CPrintDocBase = Nothing
		Dim dbg As PocketPC.Intersoft.Errors.FileListener = Nothing

            Try

                dbg = New PocketPC.Intersoft.Errors.FileListener("\My Documents\dbg_inf.txt")
                System.Diagnostics.Debug.Listeners.Add(dbg)

                ' The argument positions follow Descripcion(1): 0 is the path, 1 the output file,
                ' 2 the company, 3 the document code, then the code-specific values.
                FilePath = CType(objCol(1), String)
                CodEmpresa = CType(objCol(2), String)
                IDX = CType(objCol(3), String)
                res = Inicializar(CType(objCol(0), String), CType(objCol(2), String))
				' A true result from MsgBoxError ends the call with -1 before any report object is
				' created.
				If res.MsgBoxError Then Return -1

                ' Only "01" and "02" create a report. Any other code leaves objInf Nothing, so the
                ' Generar call below throws, and the Catch turns that into -1.
                Select Case IDX

                    Case "01"
                        Dim NumRec As String = CType(objCol(4), String)
                        ' Code "01" needs six array elements, up to this index 5. Code "02" needs
                        ' only five.
                        Dim PrimerCobro As Integer = CType(objCol(5), Integer)
                        objInf = New CInformeRecibo(FilePath, CodEmpresa, NumRec, PrimerCobro)

                    Case "02"
                        Dim CodCliente As String = CType(objCol(4), String)
                        objInf = New CInformePendiente(FilePath, CodEmpresa, CodCliente)

                End Select

                res = objInf.Generar()
                If res.MsgBoxError Then Return -1

                Return 0

			Catch ex As Exception
				res.Publish(ex)
				Return -1
			Finally
				If Not objInf Is Nothing Then objInf.Dispose() : objInf = Nothing
				' The listener is detached from Debug.Listeners before it is closed, so nothing is
				' written to it after Close.
				If Not dbg Is Nothing Then System.Diagnostics.Debug.Listeners.Remove(dbg) : dbg.Close() : dbg = Nothing
			End Try

	End Function

End Class

''' <summary>
''' Pending-collection report. An empty client code lists every row of the pending file; otherwise
''' only rows for that client are printed and added to the totals.
''' </summary>
Public Class CInformePendiente

    Inherits CPrintDocBase

	''' <summary>
	''' Shadows hides the base fields of the same name, so base-class code that uses these names
	''' reads its own copies, not the values set here.
	''' </summary>
	Protected Shadows m_CodEmpresa As String

    Protected Shadows m_CodCliente As String

	Private m_db As CPendienteCobroData
	Private m_TotalImporte As Decimal
	Private m_TotalPendiente As Decimal

	Private m_objConfig As cConfig

    Public Sub New(ByVal FilePath As String, _
 ByVal CodEmpresa As String, _
 ByVal CodCliente As String)

		' The StarEncoding and line counts passed here are replaced below once the "Pendiente"
		' template is found.
		MyBase.New(FilePath, New Intersoft.Text.StarEncoding, 48, 40, 40)

		Dim res As New CErrorDesc
		Dim strMetodo As String = "Pendiente"
		Try

			m_CodEmpresa = CodEmpresa
			m_CodCliente = CodCliente

			m_db = New CPendienteCobroData
			' If any later step in this constructor fails, the Catch disposes this open file and
			' rethrows, so no half-built report reaches the caller.
			res = m_db.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
			If res.IsError Then Throw New System.Exception("Informe (Error al abrir el fichero): " & res.ToString)

			'Buscamos la definicion de la plantilla del documento
			m_objConfig = New cConfig(Me.m_CodEmpresa)
            m_objConfig.BuscarDocumento(strMetodo)
            If (Not m_objConfig.objXMLDocumento Is Nothing) Then

                'Configurar el encoding en funcion del tipo XML
                Dim TipoXML As String = m_objConfig.Encoding.ToUpper()
                ' The template's encoding is upper-cased before the check, so "star" in any case
                ' selects StarEncoding. Any other value selects FileEncoding.
                If TipoXML = "STAR" Then
                    Me.m_encod = New Intersoft.Text.StarEncoding()
                Else
                    Me.m_encod = New Intersoft.Text.FileEncoding()
                End If

                'Configurar numero de lineas equivalente al tamaño de la pantalla
                Me.m_iNumLineasPorPagina = CInt(m_objConfig.LineasPagina)
                Me.m_iNumLineasHastaPie = CInt(m_objConfig.LineasHastaPie)
                Me.m_iNumLineasSaltoPagina = CInt(m_objConfig.LineasSaltoPagina)

            Else
                Throw New Exception("Informe (No existe la plantilla: " & strMetodo & " )")
            End If


        Catch ex As Exception
            If Not m_db Is Nothing Then m_db.Dispose() : m_db = Nothing
            Throw
        End Try
	End Sub

	''' <summary>
	''' The report header uses page number 0. A template without this section gives an empty header.
	''' </summary>
	Protected Overrides Function CabeceraInforme() As String

		m_objConfig.BuscarSeccion(cConfig.eTipoSeccion.CabeceraInforme)
		If m_objConfig.objXMLSeccion Is Nothing Then Return ""

		Return Cabecera(0)

	End Function

	Protected Overrides Function CabeceraPagina(ByVal NumPagina As Integer) As String

		m_objConfig.BuscarSeccion(cConfig.eTipoSeccion.CabeceraPagina)
		If m_objConfig.objXMLSeccion Is Nothing Then Return ""

		Return Cabecera(NumPagina)

	End Function

    Protected Overrides Function Linea(ByVal NumLinea As Integer, ByRef bFinal As Boolean) As String

        Dim res As New Intersoft.Errors.CErrorDesc
        Try

            m_objConfig.BuscarSeccion(cConfig.eTipoSeccion.Linea)
            If m_objConfig.objXMLSeccion Is Nothing Then
                bFinal = True
                Return ""
            End If

            'Obtener la linea
            Dim CurRow As CFileRow = Nothing
            res = m_db.LeerAleatorio(NumLinea - 1, CurRow)
            If res.MsgBoxError Then
                Return vbNewLine
            End If
            If CurRow Is Nothing Then
                bFinal = True
                Return ""
            End If


            'Datos del cliente
            Dim CodCliente As String = CType(CurRow.Value(idxPendiente.CodCliente), String).Trim()
            ' With m_CodCliente "" every row passes. With "123", a row passes if its code is "123"
            ' once trimmed. Only the row value is trimmed, not m_CodCliente.
            If ((m_CodCliente.Length = 0) OrElse (m_CodCliente = CodCliente)) Then

                Dim TipoNota As String = CStr(CurRow.Value(idxPendiente.CodTipoNota))
                Dim DescTipoNota As String
                CTipoNotaData.NombreTipoNota(TipoNota, DescTipoNota)
                Dim Pendiente As Decimal = CDec(CurRow.Value(idxPendiente.Pendiente))
                Dim Importe As Decimal = CDec(CurRow.Value(idxPendiente.Importe))

                ' Totals grow once per matching row, before formatting. Pie reads them, so a page
                ' footer shows the running totals up to that page.
                m_TotalPendiente += Pendiente
                m_TotalImporte += Importe

                Dim Tmp As String
                Dim FechaAux As Date

                Dim sb As New Text.StringBuilder(500)

                ' Template children are output in template order. Element names that match no Case
                ' add nothing.
                For Each ElemXML As XmlElement In m_objConfig.objXMLSeccion.SelectNodes("*")

                    If ElemXML.NodeType = XmlNodeType.Element Then
                        Select Case ElemXML.Name

                            Case "ITEM"
                                sb.Append(m_objConfig.ProcesarElementoItem(ElemXML))

                            Case "COD_CLIENTE"
                                sb.Append(m_objConfig.ProcesarElementoDato(ElemXML, CodCliente))

                            Case "FECHA"
                                FechaAux = CDate(CurRow.Value(idxPendiente.Fecha))
                                sb.Append(m_objConfig.ProcesarElementoDato(ElemXML, FechaAux))

                            Case "NUM_NOTA"
                                Tmp = CStr(CurRow.Value(idxPendiente.NumNota))
                                sb.Append(m_objConfig.ProcesarElementoDato(ElemXML, Tmp))

                            Case "REMESA"
                                Tmp = CStr(CurRow.Value(idxPendiente.Remesa))
                                sb.Append(m_objConfig.ProcesarElementoDato(ElemXML, Tmp))

                            Case "TIPO_NOMBRE"
                                sb.Append(m_objConfig.ProcesarElementoDato(ElemXML, DescTipoNota))

                            Case "IMPORTE"
                                sb.Append(m_objConfig.ProcesarElementoDato(ElemXML, Importe))

                            Case "PENDIENTE"
                                sb.Append(m_objConfig.ProcesarElementoDato(ElemXML, Pendiente))
                        End Select
                    End If
                Next

                Return sb.ToString()

            End If

            Return ""

        Catch ex As Exception
            ' On an exception the text is shown to the user and an empty line is returned. bFinal
            ' is left unchanged.
            MsgBox(ex.ToString())
            Return ""
        End Try

    End Function

    Protected Overrides Function PieInforme() As String

        m_objConfig.BuscarSeccion(cConfig.eTipoSeccion.PieInforme)
        If m_objConfig.objXMLSeccion Is Nothing Then Return ""

        Return Pie()

    End Function

	Protected Overrides Function PiePagina(ByVal NumPagina As Integer) As String

		m_objConfig.BuscarSeccion(cConfig.eTipoSeccion.PiePagina)
		If m_objConfig.objXMLSeccion Is Nothing Then Return ""

		Return Pie()

	End Function

	''' <summary>
	''' Fills the agent fields from CAgenteData and the date from the current clock each time it is
	''' called. NUM_PAGINA prints the number passed in, which is 0 for the report header.
	''' </summary>
	Private Function Cabecera(ByVal NumPagina As Integer) As String

        Try

            Dim sb As New Text.StringBuilder(1000)
            For Each ElemXML As XmlElement In m_objConfig.objXMLSeccion.SelectNodes("*")

                If ElemXML.NodeType = XmlNodeType.Element Then
                    Select Case ElemXML.Name

                        Case "ITEM"
                            sb.Append(m_objConfig.ProcesarElementoItem(ElemXML))

                        Case "CODIGO_AGENTE"
                            sb.Append(m_objConfig.ProcesarElementoDato(ElemXML, CAgenteData.CodigoAgente))

                        Case "NOMBRE_AGENTE"
                            sb.Append(m_objConfig.ProcesarElementoDato(ElemXML, CAgenteData.NombreAgente))

                        Case "FECHA"
                            sb.Append(m_objConfig.ProcesarElementoDato(ElemXML, Date.Now))

                        Case "NUM_PAGINA"
                            sb.Append(m_objConfig.ProcesarElementoDato(ElemXML, NumPagina))
                    End Select
                End If
            Next

            Return sb.ToString()

        Catch ex As Exception
            MsgBox(ex.ToString())
            Return ""
        End Try

	End Function

	''' <summary>
	''' Page footer and report footer share this method. Each prints the totals accumulated so far,
	''' so the report footer shows the grand totals of all matching rows.
	''' </summary>
	Private Function Pie() As String

        Try

            Dim sb As New Text.StringBuilder(200)
            For Each ElemXML As XmlElement In m_objConfig.objXMLSeccion.SelectNodes("*")

                If ElemXML.NodeType = XmlNodeType.Element Then
                    Select Case ElemXML.Name

                        Case "ITEM"
                            sb.Append(m_objConfig.ProcesarElementoItem(ElemXML))

                        Case "IMPORTE"
                            sb.Append(m_objConfig.ProcesarElementoDato(ElemXML, Me.m_TotalImporte))

                        Case "PENDIENTE"
                            sb.Append(m_objConfig.ProcesarElementoDato(ElemXML, Me.m_TotalPendiente))
                    End Select
                End If
            Next

            Return sb.ToString()

        Catch ex As Exception
            MsgBox(ex.ToString())
            Return ""
        End Try

	End Function

	Public Overrides Sub Dispose()
		' Releases only the pending data file. A second call does nothing because the field is
		' cleared.
		If Not m_db Is Nothing Then m_db.Dispose() : m_db = Nothing
	End Sub


End Class
