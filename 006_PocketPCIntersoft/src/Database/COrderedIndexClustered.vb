Imports PocketPC.Intersoft.Database.Busqueda
Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.IO
Imports System.IO

Namespace Database
	''' -----------------------------------------------------------------------------
	''' Class	 : COrderedIndexClustered
	''' 
	''' -----------------------------------------------------------------------------
	''''<summary>
	'''	Clase que define un fichero indexado que ordena sus registros por un campo
	'''	proporcionado por el programador donde se define un puntero (pos) al mismo fichero.
	'''	Puede ordenar cualquier tipo de campo, pero sólo permite búsquedas según su clave primaria
	'''	La clave primaria sería el campo indexado, no el dicotómico
	'''	Realiza búsquedas por el campo indexado
	'''	Tiene que estar vinculado obligatoriamente a un fichero de datos
	''' </summary>
	''' <remarks>
	'''	</remarks>
	''' <history>
	''' 	05/04/2004	Created
	''' </history>
	''' -----------------------------------------------------------------------------
	Public Class COrderedIndexClustered
		Inherits CFileTable
		Implements IFileIndexBase

		'Definición de campos que tendrá el fichero
		Public Enum CampoIndex
			''' <summary>
			''' These values are the column positions in m_Columnas built in New: 0 is the search
			''' value, 1 is the data record key. Keep both in step.
			''' </summary>
			c_CAMPO_BUSQUEDA = 0 'Campo por el cual se hace una búsqueda [Primary_Key]
			c_CLAVE = 1 'Clave del registro de datos correspondiente
		End Enum

		'Constantes Públicas
		Protected m_DirFichero As String 'Directorio del fichero
		Protected m_ExtensionFichero As String
		Protected m_NombreFichero As String
		'Busqueda
		Protected m_BusquedaCodigo As CBusquedaCampo
		Protected m_BusquedaCodigoLike As CBusquedaCampoLike

		'Campos de busqueda
		Protected m_objCampoIndexado As CFileColumn
		Protected m_objCampoDicotomico As CFileColumn

		'File de datos
		Protected m_objFileDatos As CFileTable


		Public ReadOnly Property Directorio() As String
			Get
				Return m_DirFichero
			End Get
		End Property

		Public ReadOnly Property ExtensionFichero() As String
			Get
				Return m_ExtensionFichero
			End Get
		End Property

		Public ReadOnly Property NombreFichero() As String
			Get
				Return m_NombreFichero
			End Get
		End Property

		''' -----------------------------------------------------------------------------
		''' <summary>
		'''	Objeto busqueda que utiliza la busqueda dicotómica sobre el campo indexado. Se puedeusar 
		'''	para por ejemplo: LongitudFichero / ObjeBusqDic.AnchoRegistro() para obtener
		'''	el número de registros del fichero
		''' </summary>
		''' <remarks>
		''' </remarks>
		''' <history>
		''' 	13/05/2004	Created
		''' </history>
		''' -----------------------------------------------------------------------------
		Public ReadOnly Property ObjetoBusquedaDicotomica() As CBusquedaCampo
			Get
				Return m_BusquedaCodigo
			End Get
		End Property

		''' -----------------------------------------------------------------------------
		''' <summary>
		'''	Devuelve el objeto de búsqueda Like... usado por los métodos BuscarPrimero() y BuscarSiguiente() 
		'''	Con propiedades 
		''' </summary>
		''' <remarks>
		''' </remarks>
		''' <history>
		''' 	13/05/2004	Created
		''' </history>
		''' -----------------------------------------------------------------------------
		Public ReadOnly Property ObjetoBusquedaLike() As CBusquedaCampoLike
			Get
				Return m_BusquedaCodigoLike
			End Get
		End Property


		''' -----------------------------------------------------------------------------
		''' <summary>
		'''	Creador que indica que directorio se va a utilizar y el nombre del fichero. Se le indica
		'''	además la columna de tipo Integer que contiene el puntero (posición) al fichero de datos.
		''' </summary>
		''' <remarks>
		''' </remarks>
		''' <history>
		''' 	05/04/2004	Created
		''' </history>
		''' -----------------------------------------------------------------------------
		Public Sub New(ByVal objFileDatos As CFileTable, ByVal objCampoIndexado As CFileColumn, ByVal objCampoDicotomico As CFileColumn, ByVal Directorio As String, ByVal NombreFichero As String, ByVal ExtensionFichero As String)
			MyBase.New(Directorio, NombreFichero, ExtensionFichero, False)

			Dim Err As New CErrorDesc
			m_DirFichero = Directorio
			m_NombreFichero = NombreFichero
			m_ExtensionFichero = ExtensionFichero
			m_objFileDatos = objFileDatos
			m_objCampoIndexado = objCampoIndexado
			m_objCampoDicotomico = objCampoDicotomico

			'Ahora calculamos las columnas que va a tener la tabla
			'Columna para el argumento de búsqueda
			ReDim m_Columnas(2)
			' ReDim (2) gives three slots, but only 0 and 1 are filled. The key column starts at
			' 100, right where the 100-wide search column ends, so a row carries 160 characters of
			' column data.
			m_Columnas(0) = New CFileColumn(0, 0, 100, DbType.String, True, "", CFileColumn.eAlineacion.Izquierda)
			'Columna de clave. Es un string con el número necesario de longitud
			m_Columnas(1) = New CFileColumn(1, 100, 60, DbType.String, True, "", CFileColumn.eAlineacion.Derecha)

			TamanoRegistro(m_TamanoReg)

			'La tabla sólo tiene un indice, por ordenación
			ReDim m_DBIndex(1)
			' ReDim (1) gives two slots and only slot 0 is filled. Every Buscar method below goes
			' through this one index.
			m_DBIndex(0) = New CClusteredIndex(Me)

			'Los objetos de busqueda por campos utilizan el indice en sí
			'Este módulo y obtener los objetos de búsqueda de los indices que tiene
			m_BusquedaCodigo = New CBusquedaCampo(Me.m_Columnas(0))
			'Objetos de búsqueda Like
			m_BusquedaCodigoLike = New CBusquedaCampoLike(Me.m_Columnas(0), CBusquedaCampoLike.TipoBusqueda.ComienzaPor)


			'Comprobar si los campos de fechas del fichero de datos son más actuales que las del indice
			If System.IO.File.Exists(objFileDatos.Ruta) AndAlso _
			System.IO.File.Exists(Me.Ruta) Then
				' The rebuild only runs when both files exist and the data file was written later.
				' A missing index file is not rebuilt here.
				If (System.DateTime.Compare(System.IO.File.GetLastWriteTime(objFileDatos.Ruta), _
				System.IO.File.GetLastWriteTime(Me.Ruta)) > 0) Then
					Err = Regenerar(True)
					' A failed rebuild makes construction throw with the error text, so no
					' half-built index object is returned.
					If Err.IsError Then Throw New Exception(Err.ToString)
				End If
			End If
		End Sub

		''' -----------------------------------------------------------------------------
		''' <summary>
		'''	Dada una clave, devuelve un objeto CRegistroFichero que contiene en Registro el string con la clave
		'''	y que en Clave, contiene la misma referencia que la clave original Código
		''' </summary>
		''' <param name="Codigo"></param>
		''' <param name="dr"></param>
		''' <remarks>
		''' </remarks>
		''' <history>
		''' 	15/06/2004	Created
		''' 	10/10/2004	Pasado a protected
		''' 	14/06/2010	Convertida en función privada, no se debería usar
		''' </history>
		''' -----------------------------------------------------------------------------
		Private Function BuscarPorCodigo(ByVal Codigo As String, ByRef dr As CFileRow) As IErrorDesc
			Dim Err As New CErrorDesc
			Dim nomfuncion As String = "COrderedIndex::BuscarPorCodigo('" & Codigo & "')"

			Try
				' Stored search values are trimmed in Anadir, so the lookup value is trimmed the
				' same way to match them.
				m_BusquedaCodigo.Valor = Codigo.Trim()
				Err = BusquedaDicotomica(m_BusquedaCodigo, dr)
			Catch ex As Exception
				Err.Publish(ex, nomfuncion)

			End Try
			Return Err
		End Function

		''' -----------------------------------------------------------------------------
		''' <summary>
		'''	Sobreescribimos este método porque añadimos en la interface el parámetro ModoApertura
		'''	que se va a ignorar
		''' </summary>
		''' <remarks>
		''' </remarks>
		''' <history>
		''' 	30/04/2004	Created
		''' </history>
		''' -----------------------------------------------------------------------------
		Overloads Function AbrirFichero(Optional ByVal ModoApertura As FileMode = FileMode.OpenOrCreate) As IErrorDesc Implements IFileIndexBase.AbrirFichero
			Dim Err As New CErrorDesc
			' Every defined FileMode value is between 1 and 6, so CBool always yields True. The
			' default OpenOrCreate (4) becomes True as well, so the requested mode never reaches
			' the base class.
			Err = AbrirFichero(CBool(ModoApertura))
			Return Err
		End Function

		''' -----------------------------------------------------------------------------
		''' <summary>
		'''	Nueva implementación de cerrar fichero
		''' </summary>
		''' <remarks>
		''' </remarks>
		''' <history>
		''' 	30/04/2004	Created
		''' </history>
		''' -----------------------------------------------------------------------------
		Overloads Function CerrarFichero() As IErrorDesc Implements IFileIndexBase.CerrarFichero
			Dim Err As New CErrorDesc
			Err = MyBase.CerrarFichero()
			Return Err
		End Function

		''' -----------------------------------------------------------------------------
		''' <summary>
		''' Identificamos el método a implementar
		''' Si se llama para enir un nuevo Registro Reg, comprobamos que no exista una clave con el mismo valor
		''' Si ya existe se produce un error.
		''' <param name="dr">Estructura que define la agregación de un registro al fichero</param>
		'''	</summary>
		''' <remarks>
		''' </remarks>
		''' <history>
		''' 	06/04/2004	Created
		''' 	16/06/2004	La resolución de errores, se debe hacer en esta capa
		''' </history>
		''' -----------------------------------------------------------------------------
		Overloads Function Anadir(ByVal dr As CFileRow) As IErrorDesc Implements IFileIndexBase.Anadir

			Dim dr_agregar As CFileRow
			Dim Err As New CErrorDesc

			Try
				'Crear Registro
				Err = CrearFileRow(dr_agregar)
				If Err.IsError Then Return Err

				' ID_Codigo se actualiza al registro new. Obtener el String del registro  a insertar
				Dim str As String = dr.ToString().Substring(m_objCampoIndexado.Posicion, _
				m_objCampoIndexado.Ancho).Trim
				' Both values are cut from the data row string by column position and width, then
				' trimmed. A row string shorter than Posicion + Ancho throws, and the Catch below
				' publishes it. Duplicate search values are accepted here; Borrar tells them apart
				' by the data key.
				dr_agregar.Value(CampoIndex.c_CAMPO_BUSQUEDA) = str
				'Guardar la referencia donde se ha agregado al fichero de datos
				dr_agregar.Value(CampoIndex.c_CLAVE) = _
					dr.ToString.Substring(m_objCampoDicotomico.Posicion, _
					m_objCampoDicotomico.Ancho).Trim


				' ID_Codigo se actualiza al registro añadido
				Err = AgregarAlFinal(dr_agregar)
				' AgregarAlFinal appends at the end, so rows added here are not in sorted order.
				' Only Regenerar sorts the file, through OrdenarIndice.
				If Err.IsError Then Return Err

			Catch ex As Exception
				Err.Publish(ex)

			End Try

			Return Err
		End Function

		''' -----------------------------------------------------------------------------
		''' <summary>
		'''	Modifica un registro del indice borrando el antiguo y añadiendo el nuevo
		''' </summary>
		''' <param name="drAntiguo"></param>
		''' <param name="drNuevo"></param>
		''' -----------------------------------------------------------------------------
		Overloads Function Modificar(ByVal drAntiguo As CFileRow, ByVal drNuevo As CFileRow) As IErrorDesc Implements IFileIndexBase.Modificar
			Dim Err As New CErrorDesc

			Try
				' The old row is removed before the new one is added. If Anadir then fails, the
				' old index row is already gone and is not restored.
				Err = Borrar(drAntiguo)
				If Err.IsError Then Return Err

				Err = Anadir(drNuevo)
				If Err.IsError Then Return Err

			Catch ex As Exception
				Err.Publish(ex)

			End Try
			Return Err
		End Function

		''' -----------------------------------------------------------------------------
		''' <summary>
		'''	Borra el registro contenido en la estructura CRegistroFichero
		'''	que pasamos como parámetro. 
		'''	Realiza un Borrar() como método aplicando la búsqueda dicotómica para encontrar
		'''	la clave primaria. Una vez posicionado en el fichero, utiliza el método
		'''	Borrar de la clase padre CFilePlano
		''' </summary>
		''' <param name="dr"></param>
		''' <returns></returns>
		''' <remarks>
		''' </remarks>
		''' <history>
		''' 	14/04/2004	Created
		''' 	29/05/2004	Borrar los registros del indice según su referencia al 
		'''									fichero de datos. No buscamos por el CampoIndexado porque puede no ser único
		''' 	11/10/2004	Implanta una nueva manera de borrado, con recorrido
		'''	indice	para buscar el elemento ya que puede haber campos iguales. Se busca por correspondencia
		'''	entre los campos de los registros de datos
		'''	13/06/2007 Se deja de marcar el registro como borrado en el fichero físico
		'''	porqué se hacen migraciones luego según los indices
		''' </history>
		''' -----------------------------------------------------------------------------
		Overloads Function Borrar(ByVal dr As CFileRow) As IErrorDesc Implements IFileIndexBase.Borrar
			Dim Err As New CErrorDesc
			'Resultado de la búsqueda
			Dim drs As CFileRows

			Try
				'Buscar por la clave de búsqueda
				m_BusquedaCodigo.Valor = dr.ToString().Substring(m_objCampoIndexado.Posicion, _
				m_objCampoIndexado.Ancho).Trim
				Err = m_DBIndex(0).BuscarTodos(Me.ObjetoBusquedaDicotomica, drs)
				If Err.IsError Then Return Err

				'Buscar registro en el fichero original para comparar
				Dim key As String
				Dim Clave As String
				For Each drDestIndex As CFileRow In drs
					key = drDestIndex.Value(CampoIndex.c_CLAVE)
					key = key.Trim

					' Search values may repeat, so the row to remove is chosen by matching the
					' data record key, both sides trimmed.
					Clave = dr.Value(m_objCampoDicotomico.Index)
					Clave = Clave.Trim

					'Comparar el valor con el valor de búsqueda
					If key = Clave Then
						Err = CType(Me, CFileTable).Borrar(drDestIndex)
						' Only the first match is removed. When nothing matches, the index is
						' unchanged and no error is returned.
						Return Err
					End If
				Next

			Catch ex As Exception
				Err.Publish(ex)

			End Try
			Return Err
		End Function

		''' -----------------------------------------------------------------------------
		''' <summary>
		'''	Borra físicamente el fichero
		''' </summary>
		''' <remarks>
		''' </remarks>
		''' <history>
		''' 	30/04/2004	Created
		''' </history>
		''' -----------------------------------------------------------------------------
		Overloads Function BorrarFichero() As IErrorDesc Implements IFileIndexBase.BorrarFichero
			Dim Err As New CErrorDesc
			Try
				System.IO.File.Delete(Ruta)
			Catch ex As Exception
				Err.Publish(ex)
			End Try
			Return Err
		End Function


		''' -----------------------------------------------------------------------------
		''' <summary>
		'''	En una tabla ordenada, nunca se utiliza
		''' </summary>
		''' <param name="strClave"></param>
		''' <remarks>
		''' </remarks>
		''' <history>
		''' 	30/04/2004	Created
		''' </history>
		''' -----------------------------------------------------------------------------
		Overloads Function BuscarAnteriorClave(ByRef strClave As String) As IErrorDesc Implements IFileIndexBase.BuscarAnteriorClave
			' This returns an empty error and leaves strClave as it was. The same holds for the
			' other three *Clave methods.
			Dim Err As New CErrorDesc
			Return Err
		End Function


		''' -----------------------------------------------------------------------------
		''' <summary>
		'''	En una tabla ordenada, nunca se utiliza
		''' </summary>
		''' <param name="strClave"></param>
		''' <remarks>
		''' </remarks>
		''' <history>
		''' 	30/04/2004	Created
		''' </history>
		''' -----------------------------------------------------------------------------
		Overloads Function BuscarPrimeraClave(ByRef strClave As String) As IErrorDesc Implements IFileIndexBase.BuscarPrimeraClave
			Dim Err As New CErrorDesc
			Return Err
		End Function


		''' -----------------------------------------------------------------------------
		''' <summary>
		'''	En una tabla ordenada, nunca se utiliza
		''' </summary>
		''' <param name="strClave"></param>
		''' <remarks>
		''' </remarks>
		''' <history>
		''' 	30/04/2004	Created
		''' </history>
		''' -----------------------------------------------------------------------------
		Overloads Function BuscarSiguienteClave(ByRef strClave As String) As IErrorDesc Implements IFileIndexBase.BuscarSiguienteClave
			Dim Err As New CErrorDesc
			Return Err
		End Function


		''' -----------------------------------------------------------------------------
		''' <summary>
		'''	En una tabla ordenada, nunca se utiliza
		''' </summary>
		''' <param name="strClave"></param>
		''' <remarks>
		''' </remarks>
		''' <history>
		''' 	30/04/2004	Created
		''' </history>
		''' -----------------------------------------------------------------------------
		Overloads Function BuscarUltimaClave(ByRef strClave As String) As IErrorDesc Implements IFileIndexBase.BuscarUltimaClave
			Dim Err As New CErrorDesc
			Return Err
		End Function

		''' -----------------------------------------------------------------------------
		''' <summary>
		'''	Lee un registro del fichero de datos vinculado a este file indexado
		''' </summary>
		''' <param name="drReg">Contiene la posición a leer </param>
		''' <param name="CampoDicotomico">Objeto de búsqueda</param>
		''' <remarks>
		''' </remarks>
		''' <history>
		''' 	29/05/2004	Created
		''' </history>
		''' -----------------------------------------------------------------------------
		Private Function LeerRegistroDatos(ByRef drReg As CFileRow, ByVal CampoDicotomico As String) As IErrorDesc
			Dim Err As New CErrorDesc
			Const nomfuncion As String = "COrderedIndexClustered::LeerRegistroDatos"

			Dim bAbierto As Boolean

			Try
				'Acceso a la clase padre
				bAbierto = m_objFileDatos.EstaAbierto
				If Not bAbierto Then
					Err = m_objFileDatos.AbrirFichero(False)
					If Err.IsError Then Return Err
				End If

				' Crear campo de busqueda dicotomética 
				Dim cbusq As New CBusquedaCampo(m_objCampoDicotomico)
				cbusq.Valor = CampoDicotomico.Trim()
				' The key kept in the index row is looked up in the data file through the
				' m_objCampoDicotomico column.
				Err = m_objFileDatos.BusquedaDicotomica(cbusq, drReg)

			Catch ex As Exception
				Err.Publish(ex, nomfuncion)

			Finally
				If Not bAbierto Then
					m_objFileDatos.CerrarFichero()
				End If

			End Try
			Return Err

		End Function


		''' -----------------------------------------------------------------------------
		''' <summary>
		'''	Dado un patrón de búsqueda, si el fichero de datos está ordenado, se aplica una búsqueda
		'''	dicotómica a su campo clave hasta encontrar un valor que corresponda con el primer caracter
		'''	de la búsqueda.
		''' </summary>
		''' <param name="objBusqueda"></param>
		''' <param name="reg"></param>
		''' <remarks>
		'''	Las búsquedas dicotómicas hay que hacerlas sobre el campo clave del fichero de datos
		'''	Paso 1 busqueda primera clave, con el objeto de búsqueda dicotómica. Utiliza el método
		'''	busqueda primera clave del fichero de datos
		'''	Paso 2 con el puntero (PosArray) obtenemos el reg del fichero de datos 
		'''	Paso 3 en el reg del fichero de datos, se ha de usar el método de búsqueda preparado para 
		'''	hacerlo sobre el campo primary_key-dicotómico. Se hace la búsqueda dicotómica
		''' </remarks>
		''' <history>
		''' 	14/04/2004	Created
		''' 	16/06/2004	La lectura del registro se efectúa cuando el 
		''' 								el elemento del indexado está posicionado
		''' 	20/09/2004	Hay que diferenciar la clave del indexado,
		''' 	del Array del puntero de la tabla de datos
		''' 	08/10/2004	Bug. Hay que buscar en el fichero de datos con OrderByPrimaryKey=True
		'''	Si no el objeto CBusquedaCampo busca en el campo equivocado
		''' </history>
		''' -----------------------------------------------------------------------------
		Overloads Function BuscarPrimero(ByVal objBusqueda As IBusqueda, ByRef reg As CFileRow) As IErrorDesc Implements IFileIndexBase.BuscarPrimero
			Dim Err As New CErrorDesc
			Dim dr As CFileRow

			Try
				' reg is cleared first, so a search with no match returns Nothing and no error.
				' BuscarSiguiente, BuscarAnterior and BuscarUltimo follow the same pattern.
				reg = Nothing
				'Buscar en la tabla padre
				Err = Me.m_DBIndex(0).BuscarPrimero(objBusqueda, dr)
				If Err.IsError Then Return Err

				If Not (dr Is Nothing) Then
					' The index row's key column is used to fetch the full data record. The caller
					' gets the data row, not the index row.
					Err = LeerRegistroDatos(reg, dr.Value(CampoIndex.c_CLAVE))
				End If

			Catch ex As Exception
				Err.Publish(ex)

			End Try
			Return Err

		End Function

		''' -----------------------------------------------------------------------------
		''' <summary>
		'''	Realiza una búsqueda secuencial desde el fichero de datos hasta que
		'''	detecta que el siguiente argumento para la búsqueda no coincide con el patrón
		''' </summary>
		''' <param name="objBusqueda"></param>
		''' <param name="reg"></param>
		''' <remarks>
		''' </remarks>
		''' <history>
		''' 	20/09/2004	Created
		''' </history>
		''' -----------------------------------------------------------------------------
		Overloads Function BuscarSiguiente(ByVal objBusqueda As IBusqueda, ByRef reg As CFileRow) As IErrorDesc Implements IFileIndexBase.BuscarSiguiente
			Dim Err As New CErrorDesc
			Dim dr As CFileRow

			Try
				reg = Nothing
				'Buscar en la tabla padre
				Err = Me.m_DBIndex(0).BuscarSiguiente(objBusqueda, dr)
				If Err.IsError Then Return Err

				If Not (dr Is Nothing) Then
					Err = LeerRegistroDatos(reg, dr.Value(CampoIndex.c_CLAVE))
				End If
			Catch ex As Exception
				Err.Publish(ex)

			End Try
			Return Err

		End Function


		''' -----------------------------------------------------------------------------
		''' <summary>
		'''	Realiza una búsqueda secuencial desde el fichero de datos hasta que
		'''	detecta que el siguiente argumento para la búsqueda no coincide con el patrón
		''' </summary>
		''' <param name="objBusqueda"></param>
		''' <param name="reg"></param>
		''' <remarks>
		''' </remarks>
		''' <history>
		''' 	20/09/2004	Created
		''' </history>
		''' -----------------------------------------------------------------------------
		Overloads Function BuscarAnterior(ByVal objBusqueda As IBusqueda, ByRef reg As CFileRow) As IErrorDesc Implements IFileIndexBase.BuscarAnterior
			Dim Err As New CErrorDesc
			Dim dr As CFileRow

			Try
				reg = Nothing
				'Buscar en la tabla padre
				Err = Me.m_DBIndex(0).BuscarAnterior(objBusqueda, dr)
				If Err.IsError Then Return Err

				If Not (dr Is Nothing) Then
					Err = LeerRegistroDatos(reg, dr.Value(CampoIndex.c_CLAVE))
				End If
			Catch ex As Exception
				Err.Publish(ex)

			End Try
			Return Err

		End Function


		''' -----------------------------------------------------------------------------
		''' <summary>
		'''	Realiza una búsqueda secuencial desde el fichero de datos hasta que
		'''	detecta que el siguiente argumento para la búsqueda no coincide con el patrón
		''' </summary>
		''' <param name="objBusqueda"></param>
		''' <param name="reg"></param>
		''' <remarks>
		''' </remarks>
		''' <history>
		''' 	20/09/2004	Created
		''' </history>
		''' -----------------------------------------------------------------------------
		Overloads Function BuscarUltimo(ByVal objBusqueda As IBusqueda, ByRef reg As CFileRow) As IErrorDesc Implements IFileIndexBase.BuscarUltimo
			Dim Err As New CErrorDesc
			Dim dr As CFileRow

			Try
				reg = Nothing
				'Buscar en la tabla padre
				Err = Me.m_DBIndex(0).BuscarUltimo(objBusqueda, dr)
				If Err.IsError Then Return Err

				If Not (dr Is Nothing) Then
					Err = LeerRegistroDatos(reg, dr.Value(CampoIndex.c_CLAVE))
				End If
			Catch ex As Exception
				Err.Publish(ex)

			End Try
			Return Err

		End Function

		''' -----------------------------------------------------------------------------
		''' <summary>
		'''	Devuelve todos los valores que corresponden con el objeto de búsqueda recibido
		'''	en el indexado y los valores correspondientes al fichero de datos.
		''' </summary>
		''' <param name="objBusqueda"></param>
		''' <param name="regs">Contiene los registros de datos encontrados</param>
		''' <remarks>
		'''	El fichero de datos debe ser accesible
		''' </remarks>
		''' <history>
		''' 	20/09/2004	Created
		''' 	14/06/2010	Ahora, si indicamos un objBusqueda:Nothing, devolvemos 
		'''	todo el fichero
		''' </history>
		''' -----------------------------------------------------------------------------
		Overloads Function BuscarTodos(ByVal objBusqueda As IBusqueda, ByRef regs As CFileRows) As IErrorDesc Implements IFileIndexBase.BuscarTodos
			Dim Err As New CErrorDesc
			Const nomFuncion As String = "COrderedIndexClustered.BuscarTodos"

			Dim bAbierto As Boolean = True
			Try
				'Acceso a la clase padre
				Dim drIndex As CFileRow
				Dim drDatos As CFileRow

				If Not (regs Is Nothing) Then
					regs = Nothing
				End If
				' regs is always a new collection. On an error part way through, it holds the
				' records read up to that point.
				regs = New CFileRows

				Dim Drs As New CFileRows
				Err = m_DBIndex(0).BuscarTodos(objBusqueda, Drs)
				If Err.IsError Then Return Err

				'Ahora rellenamos la Regs con los registros del fichero de datos
				bAbierto = Me.m_objFileDatos.EstaAbierto
				' The data file stays open for the whole loop. Finally closes it again whenever
				' bAbierto is False.
				If Not bAbierto Then
					Err = Me.m_objFileDatos.AbrirFichero(False)
					If Err.IsError Then
						Return (Err)
					End If
				End If

				For Each drIndex In Drs
					Err = LeerRegistroDatos(drDatos, drIndex.Value(COrderedIndexClustered.CampoIndex.c_CLAVE))
					If Err.IsError Then Return (Err)

					Err = regs.Agregar(drDatos)
					If Err.IsError Then Return Err
				Next

			Catch ex As Exception
				Err.Publish(ex)
			Finally
				If Not bAbierto Then Me.m_objFileDatos.CerrarFichero()
			End Try

			Return Err
		End Function

		''' -----------------------------------------------------------------------------
		''' <summary>
		'''	Cerramos el fichero
		''' </summary>
		''' <remarks>
		''' </remarks>
		''' <history>
		''' 	30/04/2004	Created
		''' </history>
		''' -----------------------------------------------------------------------------
		Overloads Sub Dispose() Implements IFileIndexBase.Dispose
			CerrarFichero()
		End Sub

		''' -----------------------------------------------------------------------------
		''' <summary>
		'''	Regenera el fichero de índices a partir del fichero de datos
		''' </summary>
		''' <param name="bForce"></param>
		''' <remarks>
		'''	La fecha de datos en el fichero de datos es establecida para que coincida con la del indice
		''' </remarks>
		''' <history>
		''' 	30/04/2004	Created
		''' 	25/03/2010	Ahora, la fecha del fichero de datos se retrasa 1 minuto,
		'''	para dar tiempo a que se actualice el fichero físico. HE INTENTADO COMPARAR LA FECHA DEL
		'''	ULTIMO REGISTRO DE DATOS CON LA FECHA DE ULTIMO REGISTRO INDEXADO.
		'''	Se elimina la  busqueda dicotomica que lee todos los rexistros. Se sustituye por el método
		'''	de la burbuja.... Que es mucho más rápido
		''' </history>
		''' -----------------------------------------------------------------------------
		Function Regenerar(ByVal bForce As Boolean) As IErrorDesc Implements IFileIndexBase.Regenerar
			Dim Err As New CErrorDesc
			Dim regReg As CFileRow
			Const nomFuncion As String = "COrderedIndex:Regenerar"
			Dim bAbierto As Boolean = True

			Try
				'Buscamos todo el fichero y pasamos los datos a un nuevo fichero COrderedIndexRegs
				'Quitamos el indice dicotómico a ndice secuencial
				funcInicioRegeneracionIndice(Me)
				' The order matters: close, delete, reopen empty, refill from the data file, sort,
				' close, stamp the date. Stamping before the sort would leave the write time
				' earlier than the data file's. Finally calls funcFinRegeneracionIndice even when
				' a step fails.
				MyBase.CerrarFichero()

				'Primero borramos el fichero actual para que no harga referencia a su posible tamaño y contenido
				BorrarFichero()

				'Ahora reconstruimos el fichero desde cero con los registros del fichero de datos
				Err = AbrirFichero(True)
				If Err.IsError Then Return Err

				'Ahora recorremos el fichero con búsqueda secuencial y vamos
				'escribiendo los registros con la referencia del fichero de datos
				bAbierto = Me.m_objFileDatos.EstaAbierto
				If Not bAbierto Then
					Err = Me.m_objFileDatos.AbrirFichero(False)
					If Err.IsError Then
						Return (Err)
					End If
				End If

				' Data record positions start at 0. The loop ends at the first position
				' LeerAleatorio returns Nothing for. An empty data file gives an empty index, and
				' OrdenarIndice returns at once.
				Dim cont As Integer = 0
				Do
					Err = Me.m_objFileDatos.LeerAleatorio(cont, regReg)
					If Err.IsError Then Return Err

					If Not (regReg Is Nothing) Then
						' Each row goes through Anadir, so it is appended unsorted; the sort comes
						' after the loop.
						Err = Anadir(regReg)
						If Err.IsError Then Return Err
					End If
					cont = cont + 1

				Loop Until (regReg Is Nothing)

				'Reordenamos el indice mediante la ordenación "Método de la burbuja"
				OrdenarIndice()

				'Ahora con el método de la búsqueda secuecial, ya no escribimos la última fecha
				' Cerramos el fichero actual
				CType(Me, CFileTable).CerrarFichero()

				'Modificamos la fecha de escritura del fichero regenerado para que sea posterior 
				'a la última del fichero de datos. Ponemos un minuto posterior, para poder
				'evitar que un fichero más actual, provoque una comparación, por microsegundos
				'de más actual que indique regenerar el fichero, cuando no es así
				'Es decir, si tenemos un fichero de datos con última fecha 24/03/2010 10:00:30 y lo 
				'comparamos con el fichero de datos con última fecha 24/03/2010 10:00:23 es posible que
				'en la comparación se diga que el fichero de datos (10:00:30) es más reciente que el 
				'de índices (10:00:23)... Sin embargo puede haber escrito los datos en el fichero en 
				'el intervalo pequeño del tiempo. Por eso le añadimos 1 minuto  luego
				Dim ficheroDatosUpdate As Date = System.IO.File.GetLastWriteTime(Me.m_objFileDatos.Ruta)
				' Example: a data file written at 10:00:30 stamps the index at 10:01:30. The
				' constructor then rebuilds only once the data file is written after 10:01:30.
				ficheroDatosUpdate = ficheroDatosUpdate.AddMinutes(1)

				'Establecemos la fecha de escritura de las columnas de la tabla a la del
				'fichero original. Cuando la tabla compruebe si debe regenerar el fichero,
				'lo lee de éstas columnas
				Err = Me.SetFecha(ficheroDatosUpdate, CFileReg.eFechaFile.eFechaEscritura)
				Return Err

			Catch ex As Exception
				Err.Publish(ex, nomFuncion)
				Return Err

			Finally
				'Restauramos el estado del fichero de datos
				If Not bAbierto Then Me.m_objFileDatos.CerrarFichero()
				' The index file is closed here whatever its state before the call. Callers must
				' reopen it after Regenerar.
				CType(Me, CFileTable).CerrarFichero()

				'Restauramos el estado del fichero de indices
				funcFinRegeneracionIndice(Me)
			End Try
		End Function

		''' -----------------------------------------------------------------------------
		''' <summary>
		'''	Devuelve si habitualmente se actualizan los datos desde una interface externa no controlada
		'''	por nosotros. La aplicación interface actualiza este fichero "manualmente"
		''' </summary>
		''' <remarks>
		''' </remarks>
		''' <history>
		''' 	20/09/2004	Created
		''' </history>
		''' -----------------------------------------------------------------------------
		Function ActualizaIndexExterno() As Boolean Implements IFileIndexBase.ActualizaIndexExterno
			' This always returns True for this class.
			Return True
		End Function

		''' -----------------------------------------------------------------------------
		''' <summary>
		''' Algoritmo que ordena el índice
		''' </summary>
		''' <remarks>
		''' </remarks>
		''' <history>
		''' 	23/03/2010	Created
		''' </history>
		''' -----------------------------------------------------------------------------
		Private Sub OrdenarIndice()
			Dim Err As New CErrorDesc

			Const nomFuncion As String = "COrderedIndex:Regenerar"
			' Example for the stack size: 1000 rows give stack(210), which is 211 slots. Each
			' pending range takes two slots, so about 105 ranges can wait at once. Pushing past
			' that throws, and the Catch below publishes the error and shows it.
			Const CTE_TAMANO_PILA As Int32 = 10

			Dim regInc As CFileRow 'Registro Incremental
			Dim regDec As CFileRow 'Registro Decremental
			Dim regPiv As CFileRow 'Registro Pivote o Pivotante
			Dim pilaIzq As Integer
			Dim pilaDec As Integer
			Dim i As Integer

			' Ajustar el tamaño del array, según el tamaño del fichero
			Dim stack(NumRegs \ 5 + CTE_TAMANO_PILA) As Integer
			' This is an iterative quicksort over the rows on disk, using no recursion. pilaIzq
			' and pilaDec bound the range being split, and i is the next free stack slot.
			pilaIzq = 0
			pilaDec = NumRegs - 1
			i = 0

			' Sin registros no hay nada que ordenar
			If pilaDec < pilaIzq Then Return

			Try
				' Algoritmo de ordenación quicksort
				While True

					' Pivote o Pivotante
					LeerAleatorio((pilaDec + pilaIzq) \ 2, regPiv)
					' The pivot is copied into a string because the swaps below can move the pivot
					' row itself. Comparing against the copy keeps the value fixed for the whole
					' pass.
					Dim pivote As String = regPiv.Value(0)

					Dim j As Integer

					' Incremental
					j = pilaIzq
					' Decremental
					Dim k As Integer = pilaDec
					' Rows are compared by column 0, the search value, as strings. Each scan stops
					' on a value equal to the pivot, which keeps j and k inside the range.
					Do
						' Lectura del registro Incremental
						LeerAleatorio(j, regInc)
						' Condición de la pila
						While (regInc.Value(0) < pivote)
							' j moves up past rows below the pivot.
							j += 1
							LeerAleatorio(j, regInc)
						End While

						' Lectura del registro Decremental
						LeerAleatorio(k, regInc)
						' Condición de la pila
						While (regInc.Value(0) > pivote)
							' k moves down past rows above the pivot. Both scans read into regInc,
							' so it only holds the current scan row.
							k -= 1
							LeerAleatorio(k, regInc)
						End While

						' Condición de salida
						If j > k Then
							' When the indices have crossed, the range is split: [pilaIzq, k] and
							' [j, pilaDec].
							Exit Do
						End If

						' Condición de intercambio de valores que no sean el mismo
						If j < k Then
							' Datos de intercambio
							' Cambio de registros
							LeerAleatorio(j, regDec)
							LeerAleatorio(k, regInc)
							' Whole row strings are swapped by position, so each search value
							' keeps its data key. This Modificar is the positional overload, not
							' the row-pair one above.
							Modificar(j, regInc.ToString)
							Modificar(k, regDec.ToString)
						End If

						' Both indices move past the rows just placed. This also covers j = k, so
						' the loop always ends.
						j = j + 1
						k = k - 1
					Loop Until j > k

					' La cola...
					' Condición de registro Incremental inferior al Decremental
					If j < pilaDec Then
						' Ocupación de la pila
						' Salvaguardamos el registro Decremental 
						stack(i) = j
						' Salvaguardamos la dirección del registro con lo que terminamos
						stack(i + 1) = pilaDec
						' The right part [j, pilaDec] is saved for later, and the left part is
						' sorted next.
						i += 2
					End If

					' Incremento de la pila
					pilaDec = k
					' Condición de cola vacía
					If pilaIzq >= pilaDec Then
						' A range of fewer than two rows needs no work. With nothing left on the
						' stack, sorting is done.
						If i = 0 Then
							Exit While
						End If
						i = i - 2
						' Extracción de la pila
						pilaIzq = stack(i)
						' The most recently saved right part is taken next (last in, first out).
						pilaDec = stack(i + 1)
					End If
				End While

			Catch ex As Exception
				Err.Publish(ex)
				' Errors are shown to the user and then passed on, so Regenerar does not stamp
				' the date after a failed sort.
				Err.MsgBoxError()
				Throw

			Finally
				' Vaciamos la PILA
				stack = Nothing
			End Try
		End Sub


	End Class


End Namespace
