Imports PocketPC.Intersoft.Database
Imports PocketPC.Intersoft.Database.Tablas.Importacion
Imports PocketPC.Intersoft.Database.Tablas.Configuracion
Imports PocketPC.Intersoft.Errors

Namespace Intersoft.Preventa
	''' <summary>
	''' Decides, for one client, note type and supplier, whether a product or the client may go on
	''' an order. It uses exclusivity codes 0/1/2, plus 3 to 5 on indirect notes, or "D" to take the
	''' code from the note type.
	''' </summary>
	Public Class CExclusividad
		''--------------------------------------------------------------------------------
		''  Miembros
		''--------------------------------------------------------------------------------
		Protected m_drProveedor As CFileRow					' drProveedor
		Protected m_drCliente As CFileRow					' drCliente
		Protected m_objTipoNota As CFileRow					' NotaTipo
		Protected m_drExcl2 As CFileRow						' drExclusividad2
		Protected m_CodAlternativo As String	' Para controlar la exclusividad 3 y si existe, ponermos el codigo alternativo

		''--------------------------------------------------------------------------------
		''  Propiedades
		''--------------------------------------------------------------------------------
		Public ReadOnly Property CodAlternativo() As String
			Get
				' Set only by SePuedeVenderArticulo. It holds the trimmed alternate code of the
				' matching exclusivity row, is empty when none matched, and is Nothing before the
				' first call.
				Return m_CodAlternativo
			End Get
		End Property

		''--------------------------------------------------------------------------------
		''  Constructor
		''--------------------------------------------------------------------------------
		Public Sub New(ByVal drProveedor As CFileRow, ByVal objNotaTipo As CFileRow, ByVal drCliente As CFileRow)
			Dim objError As New CErrorDesc
			Dim strCodCliente As String
			Const cstMetodo As String = "CExclusividad::New()"

			Try

				m_drCliente = drCliente
				m_objTipoNota = objNotaTipo
				m_drProveedor = drProveedor
				' Buscamos Exclusividad2
				strCodCliente = m_drCliente.Value(0) 'Cliente.Codigo
				' Exclusividad2 is looked up once here and reused by every later check for this
				' client and supplier.
				objError = BuscarExclusividad2(m_drCliente, m_drProveedor, m_drExcl2)
				If (objError.IsError) Then
					' This Throw is caught just below, published and rethrown wrapped with the
					' method name, so construction fails.
					Throw New System.Exception(cstMetodo, objError.InnerException)
				End If
			Catch Err As Exception
				objError.Publish(Err, cstMetodo)
				Throw New System.Exception(cstMetodo, objError.InnerException)
			End Try

		End Sub


		''' <summary>
		''' Sets bOk for one article. Direct notes check Exclusividad3 by article and supplier;
		''' indirect notes check Exclusividad1 by client, then by client category.
		''' </summary>
		Public Function SePuedeVenderArticulo(ByVal drArticulo As CFileRow, ByRef bOk As Boolean) As IErrorDesc
			Dim objError As New CErrorDesc
			Dim strExclCliente As String, strStockTemporal As String
			Dim oExclusividad1 As CExclusividad1Data = Nothing
			Dim oExclusividad3 As CExclusividad3Data = Nothing
			Dim drExclusividad As CFileRow
			Dim strCodAlternativo As String
			Dim strCodArticulo As String, strCodCliente As String, strExclArticulo2 As String, strCodProveedor As String
			Const cstMetodo As String = "CExclusividad::SePuedeVender"
			Dim strCategoriaCliente As String

			Try

				' Default result: any path that applies no rule leaves the sale allowed.
				bOk = True

				' A) Configuracion Tipo Nota
				'********************************************************
				If (PocketPC.Intersoft.Database.Tablas.Configuracion.CTipoNotaData.EsIndirecto(m_objTipoNota) = False) Then
					' Es pedido
					' B) Exclusividad1
					' BUSCAMOS "Exclusividad1.Codigo", "Exclusividad1.Exclusividad1"

					strExclCliente = m_drCliente.Value(22).ToString  'Cliente.Exclusividad
					' Select Case does not fall through. Only "2" sets strStockTemporal to "1";
					' "0" and "1" leave it unset, so the Exclusividad3 check below is skipped for
					' them.
					Select Case strExclCliente.ToUpper
						Case "D"		' Default
							Select Case m_objTipoNota.Value(19)	'TipoNota.Exclusividad
								Case "0"			' Tienda
								Case "1"			' Mayorista
								Case "2"			' Libre
									strStockTemporal = "1"
								Case Else
									strStockTemporal = "0"
							End Select
						Case "0"		' Tienda
						Case "1"		' Mayorista
						Case "2"		' Libre
							strStockTemporal = "1"
						Case Else
							strStockTemporal = "0"
					End Select

					' When this is false, m_CodAlternativo is not touched and keeps the value from
					' the previous article.
					If strStockTemporal = "1" Then
						' C) Mirar la tabla Exclusividad3
						'********************************************************
						oExclusividad3 = New CExclusividad3Data
						objError = oExclusividad3.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
						If (objError.IsError) Then
							Return objError
						End If
						strCodArticulo = drArticulo.Value(0).ToString  'Articulo.Codigo
						strCodProveedor = m_drProveedor.Value(0).ToString  'Proveedor.Codigo
						objError = oExclusividad3.BuscarPorCodigo(strCodArticulo, strCodProveedor, drExclusividad)
						If (objError.IsError) Then
							Return objError
						End If
						If (drExclusividad Is Nothing = False) Then
							' The alternate code is column 2 in Exclusividad3 but column 3 in
							' Exclusividad1.
							strCodAlternativo = CStr(drExclusividad.Value(2)).Trim
							m_CodAlternativo = strCodAlternativo
						Else
							m_CodAlternativo = ""
						End If

						' Without an Exclusividad2 row for this client and supplier, bOk stays
						' True.
						If (m_drExcl2 Is Nothing = False) Then
							strExclArticulo2 = m_drExcl2.Value(3).ToString.Trim 'Exclusividad2.Exclusividad 
							Select Case strExclArticulo2.ToUpper
								Case "D"		' Default
									Select Case m_objTipoNota.Value(19)	'TipoNota.Exclusividad
										Case "0"			' Tienda
											' Es válido
											bOk = True
										Case "1"			' Mayorista. Encontrado (que haya stock)
											If (drExclusividad Is Nothing) Then
												bOk = False
											Else
												bOk = True
											End If
										Case "2"			' Libre        No encontrado (que no haya stock)
											If (drExclusividad Is Nothing) Then
												bOk = True
											Else
												bOk = False
											End If
										Case Else
											Throw New System.Exception("En Configuracion Tipo Nota (CodTipoNota='" & m_objTipoNota.Value(0) & "'.Exclusividad): Valor no valido: " & m_objTipoNota.Value(19))
									End Select
								Case "0"			' Tienda
									' Es válido
									bOk = True
								Case "1"			' Mayorista. Encontrado (que haya stock)
									If (drExclusividad Is Nothing) Then
										bOk = False
									Else
										bOk = True
									End If
								Case "2"			' Libre        No encontrado (que no haya stock)
									If (drExclusividad Is Nothing) Then
										bOk = True
									Else
										bOk = False
									End If
								Case Else
									Throw New System.Exception("En el campo Exclusividad2.Exclusividad (Indice: '" & CStr(3) & "'): Valor no valido: " & strExclArticulo2)
							End Select
						End If
					End If

				Else
					' Nota Indirecta
					' *********************************************************************************************

					oExclusividad1 = New CExclusividad1Data
					objError = oExclusividad1.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
					If (objError.IsError) Then
						Return objError
					End If

					' Buscamos por Codigo de Articulo y de Cliente
					strCodArticulo = drArticulo.Value(0).ToString  'Articulo.Codigo
					strCodCliente = m_drCliente.Value(0).ToString  'Cliente.Codigo
					objError = oExclusividad1.BuscarPorCodigo(1, strCodCliente, strCodArticulo, drExclusividad)
					If (objError.IsError) Then
						Return objError
					End If

					' ----------------------------------------------------
					' Buscamos por Codigo de Articulo y Categoria Cliente
					If (drExclusividad Is Nothing) Then
						strCategoriaCliente = m_drCliente.Value(15)	' Cliente.CategoriaCliente
						objError = oExclusividad1.BuscarPorCodigo(3, strCategoriaCliente, strCodArticulo, drExclusividad)
						If (objError.IsError) Then
							Return objError
						End If
					End If
					' ----------------------------------------------------

					If (drExclusividad Is Nothing = False) Then
						strCodAlternativo = CStr(drExclusividad.Value(3))
						m_CodAlternativo = strCodAlternativo.Trim
					Else
						m_CodAlternativo = ""
					End If

					strExclCliente = m_drCliente.Value(22).ToString  'Cliente.Exclusividad

					' Tienda always allows the sale, Mayorista needs an Exclusividad1 row and
					' Libre needs its absence. Codes 3, 4 and 5 behave as 0, 1 and 2, and "D"
					' takes the code from the note type.
					Select Case strExclCliente.ToUpper
						Case "D"		' Default
							Select Case m_objTipoNota.Value(19)	'TipoNota.Exclusividad
								Case "0", "3"			' (Gbl) Tienda / Tienda sin stock de Muestras
									' Es válido
									bOk = True
								Case "1", "4"			' (Gbl) Mayorista / Mayorista sin stock de Muestras
									If (drExclusividad Is Nothing) Then
										bOk = False
									Else
										bOk = True
									End If
								Case "2", "5"			' (Gbl) Libre / Libre sin stock de Muestras
									If (drExclusividad Is Nothing) Then
										bOk = True
									Else
										bOk = False
									End If
								Case Else
									Throw New System.Exception("En Configuracion Tipo Nota (CodTipoNota='" & m_objTipoNota.Value(0) & "'.Exclusividad): Valor no valido: " & m_objTipoNota.Value(19))
							End Select
						Case "0", "3"    ' Tienda / Tienda sin stock de Muestras
							' Es válido (Esto esta hecho así expresamente)
							' Si el cliente solo puede ser atendido por Tienda, NO le puede vender producto Tienda
							' Si el cliente solo puede ser atendido por Tienda sin muestras, NO le puede vender producto Tienda sin muestras
							bOk = True
						Case "1", "4"    ' Mayorista / Mayorista sin stock de Muestras
							If (drExclusividad Is Nothing) Then
								bOk = False
							Else
								bOk = True
							End If
						Case "2", "5"    ' Libre / Libre sin stock de Muestras
							If (drExclusividad Is Nothing) Then
								bOk = True
							Else
								bOk = False
							End If
						Case Else
							Throw New System.Exception("En el campo Cliente.Exclusividad (Indice: '" & CStr(22) & "'): Valor no valido: " & strExclCliente)
					End Select

				End If

			Catch Err As Exception
				' An invalid exclusivity code ends here. The error is returned and bOk keeps its
				' earlier value, normally True, so callers must check IsError before bOk.
				objError.Publish(Err, cstMetodo)
			Finally
				' Runs on every exit, including the early Returns after a failed open or lookup,
				' so both tables are always closed.
				If (oExclusividad1 Is Nothing = False) Then
					oExclusividad1.CerrarFichero()
					oExclusividad1.Dispose()
					oExclusividad1 = Nothing
				End If
				If (oExclusividad3 Is Nothing = False) Then
					oExclusividad3.CerrarFichero()
					oExclusividad3.Dispose()
					oExclusividad3 = Nothing
				End If
			End Try

			Return objError

		End Function

		''' <summary>
		''' Sets bOk for the client itself. Only indirect notes are restricted; all other note types
		''' are allowed.
		''' </summary>
		Public Function SePuedeVenderACliente(ByRef bOk As Boolean) As IErrorDesc
			Dim objError As New CErrorDesc
			Dim strExclCliente As String
			Dim strValorExclCliente As String
			Const cstMetodo As String = "CExclusividad::SePuedeVender"

			Try

				bOk = True
				If (PocketPC.Intersoft.Database.Tablas.Configuracion.CTipoNotaData.EsIndirecto(m_objTipoNota) = True) Then

					' B) Exclusividad1
					' BUSCAMOS "Cliente.Exclusividad"
					strExclCliente = m_drCliente.Value(22).ToString.Trim	'Cliente.Exclusividad

					Select Case strExclCliente.ToUpper
						Case "0", "1", "2", "3", "4", "5"
							strValorExclCliente = strExclCliente
						Case "D"
							strValorExclCliente = m_objTipoNota.Value(19).ToString.Trim	'TipoNota.Exclusividad
						Case Else
							Throw New System.Exception("Valor de Exclusividad del cliente no valido '" & strExclCliente & "'")
					End Select

					' Only m_drExcl2 is consulted here. Code 3 behaves as 0, 4 and 5 always allow,
					' while 1 needs an Exclusividad2 row and 2 needs none.
					Select Case strValorExclCliente
						Case "0", "3"    'Tienda
							bOk = True
							Return objError
						Case "4", "5"    'Mayorista / Libre sin stock de Muestras
							bOk = True
							Return objError
						Case "1"	'Mayorista. Encontrado (que haya stock)
							If (m_drExcl2 Is Nothing) Then
								bOk = False
							Else
								bOk = True
							End If
						Case "2"	'Libre       No encontrado (que no haya stock)
							If (m_drExcl2 Is Nothing) Then
								bOk = True
							Else
								bOk = False
							End If
						Case Else
							Throw New System.Exception("Valor de Exclusividad de la nota no valido: '" & strValorExclCliente & "'")
					End Select
				Else
					' Si es aubnotas entonces Si puey meter
					bOk = True
				End If

			Catch Err As Exception
				objError.Publish(Err, cstMetodo)
			End Try

			Return objError

		End Function

		''--------------------------------------------------------------------------------
		''  Funciones Privadas
		''--------------------------------------------------------------------------------
		Private Function BuscarExclusividad2(ByVal drCliente As CFileRow, ByVal drProveedor As CFileRow, ByRef drExcl2 As CFileRow) As IErrorDesc
			Dim oTabla As CExclusividad2Data = Nothing
			Dim strCodCliente As String, strCodProveedor As String
			Dim objError As New CErrorDesc
			Const cstMetodo As String = "Exclusividad::BuscarExclusividad2()"

			Try
				' Without a supplier there is nothing to look up: drExcl2 stays Nothing and no
				' error is returned.
				If (drProveedor Is Nothing) Then
					Return objError
				End If

				oTabla = New CExclusividad2Data
				objError = oTabla.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
				If (objError.IsError) Then
					Return objError
				End If

				' Buscamos por Codigo de Cliente (Tipo 1) y c.Exclusividad<>''
				strCodCliente = drCliente.Value(0).ToString  'Cliente.Codigo
				strCodProveedor = CStr(m_drProveedor.Value(0))  'Proveedor.CodProveedor
				objError = oTabla.BuscarPorCodigo(1, strCodCliente, strCodProveedor, drExcl2)
				If (objError.IsError) Then
					oTabla.CerrarFichero()
					oTabla.Dispose()
					oTabla = Nothing
					Return objError
				End If

				' Si lo hemos encontrado, nos vamos porque no es per cat
				If (drExcl2 Is Nothing = False) Then
					oTabla.CerrarFichero()
					oTabla.Dispose()
					oTabla = Nothing
					Return objError
				End If

				' Busca si tiene exclusividad 2 para la categoria
				Dim strCodCategoriaCliente As String = drCliente.Value(15).ToString  'Cliente.CodCategoriaCliente
				strCodProveedor = CStr(m_drProveedor.Value(0))  'Proveedor.CodProveedor
				objError = oTabla.BuscarPorCodigo(3, strCodCategoriaCliente, strCodProveedor, drExcl2)
				If (objError.IsError) Then
					oTabla.CerrarFichero()
					oTabla.Dispose()
					oTabla = Nothing
					Return objError
				End If

			Catch Err As Exception
				objError.Publish(Err, cstMetodo)
			Finally
				' Also runs on the early Returns above. The paths that already closed the table
				' set oTabla to Nothing, so it is not closed twice.
				If (oTabla Is Nothing = False) Then
					oTabla.CerrarFichero()
					oTabla.Dispose()
					oTabla = Nothing
				End If
			End Try

			Return objError
		End Function
	End Class
End Namespace
