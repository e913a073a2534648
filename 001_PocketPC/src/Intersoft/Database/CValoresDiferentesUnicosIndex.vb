Imports System.Data
Imports PocketPC.Intersoft.Database.Busqueda
Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.IO


Namespace Intersoft.Database
    ''' <summary>
    ''' El resultado de la lectura de este índice da el listado de todos los valores diferentes que hay en el campo enlazado.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class CValoresDiferentesUnicosIndex
        Inherits CFileTable
        Implements IFileIndexBase

        Protected m_DirFichero As String
        Protected m_ExtensionFichero As String
        Protected m_NombreFichero As String

        Protected m_BusquedaCodigo As CBusquedaCampo


        ''' <summary>
        ''' Indica sobre que campo dela tabla se crean los valores únicos para buscarlos todos de una tacada
        ''' </summary>
        ''' <remarks></remarks>
        Protected m_objCampoIndexado As CFileColumn

        ''' <summary>
        ''' This is the table whose rows feed the rebuild. Its file's write time decides whether the
        ''' index is stale.
        ''' </summary>
        Protected m_objFileDatos As CFileTable

#Region "Propiedades Publicas"
        ''' <summary>
        ''' Indica el nombre del fichero con sus extensiones y demás.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Directorio As String Implements IFileIndexBase.Directorio
            Get
                Return Me.m_DirFichero
            End Get
        End Property


        ''' <summary>
        ''' Indica el nombre del fichero con sus extensiones y demás.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property ExtensionFichero As String Implements IFileIndexBase.ExtensionFichero
            Get
                Return Me.m_ExtensionFichero
            End Get
        End Property

        ''' <summary>
        ''' Indica el nombre del fichero con sus extensiones y demás.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property NombreFichero As String Implements IFileIndexBase.NombreFichero
            Get
                Return Me.m_NombreFichero
            End Get
        End Property

        ''' <summary>
        ''' Esta propiedad nos permite recibir el objeto de busqueda que usa la clave principal.
        ''' Sirve para que cuando una clase externa quiera hacer una busqueda sobre la clave principal
        ''' sin usar los metodos antiguos puediendo asi seguir usando uns RFilter
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property ObjetoBusquedaDicotomica() As CBusquedaCampo Implements IFileIndexBase.ObjetoBusquedaDicotomica
            Get
                Return Me.m_BusquedaCodigo
            End Get
        End Property

#End Region

        ''' <summary>
        ''' Indica el campo del registro que debe graba del fichero de datos sobre el que va a trabajar.
        ''' </summary>
        ''' <remarks></remarks>
        Public Enum CampoIndex
            c_CAMPO_UNICO
        End Enum


        ''' <summary>
        ''' The constructor may rebuild the whole index from objFileDatos, so that table's Ruta must
        ''' already be valid, and a failed rebuild surfaces as an exception.
        ''' </summary>
        Public Sub New(ByVal objFileDatos As CFileTable, ByVal objCampoIndexado As CFileColumn, ByVal Directorio As String, ByVal NombreFichero As String, ByVal ExtensionFichero As String)
            MyBase.New(Directorio, NombreFichero, ExtensionFichero, False)
            Dim objErrDesc As New CErrorDesc

            m_DirFichero = Directorio
            m_NombreFichero = NombreFichero
            m_ExtensionFichero = ExtensionFichero

            '"Codigo UNICO referenciado
            m_objFileDatos = objFileDatos
            m_objCampoIndexado = objCampoIndexado

            '"Creamos una nueva columna para que meta los códigos en el índice.
            ReDim Me.m_Columnas(1)
            '"El primer registro guardará el código solo, no becesitamos más.
            Me.m_Columnas(0) = New CFileColumn(CampoIndex.c_CAMPO_UNICO, 0, 60, DbType.String, True, "", CFileColumn.eAlineacion.Izquierda)

            '"Recalculamos el tamaño.
            MyBase.TamanoRegistro(MyBase.m_TamanoReg)


            '"Creamos el indice principal (Cluster)
            ReDim Me.m_DBIndex(1)
            ' The clustered index is built over this same file and keeps its records sorted by the
            ' unique value.
            Me.m_DBIndex(CampoIndex.c_CAMPO_UNICO) = New CClusteredIndex(Me)

            m_BusquedaCodigo = (New CBusquedaCampo(Me.m_Columnas(CampoIndex.c_CAMPO_UNICO)))


            '"Se comprueba la fecha y el estado del indice por si no está bien .
            If Not System.IO.File.Exists(objFileDatos.Ruta) Then
                'No pasa nada porque no existe la base de datos.
            Else
                If Not System.IO.File.Exists(Me.Ruta) Then
                    ' A constructor cannot return an IErrorDesc, so a failed rebuild is raised as
                    ' an exception carrying the error text.
                    objErrDesc = Regenerar(True)
                    If objErrDesc.IsError() Then
                        Throw New Exception(objErrDesc.ToString)
                    End If
                Else
                    '"Hay que validar la antiguedad:
                    Dim objFechaOrg As System.DateTime = System.IO.File.GetLastWriteTime(objFileDatos.Ruta)
                    Dim objFechaClaves As System.DateTime

                    objFechaClaves = System.IO.File.GetLastWriteTime(Me.Ruta)
                    ' The index is rebuilt only when the data file is strictly newer. Equal write
                    ' times keep it as it is, which is why Regenerar stamps the index one minute
                    ' past the data file.
                    If objFechaOrg > objFechaClaves Then
                        '"En este punto hay que regenerar el fichero
                        objErrDesc = Regenerar(True)
                        If objErrDesc.IsError() Then
                            Throw New Exception(objErrDesc.ToString)
                        End If
                    End If
                End If
            End If

        End Sub

#Region "Funciones Privadas"
        Private Function BuscarPorCodigo(ByVal Codigo As String, ByRef dr As CFileRow) As IErrorDesc
            Dim objErrDesc As New CErrorDesc
            Dim strProc As String = "COrderedIndex::BuscarPorCodigo('" & Codigo & "')"

            Try
                '"Busqueda por la clave principal.
                m_BusquedaCodigo.Valor = Codigo.Trim
                objErrDesc = BusquedaDicotomica(m_BusquedaCodigo, dr)

            Catch ex As Exception
                objErrDesc.Publish(ex, strProc)

            End Try
            Return objErrDesc
        End Function
#End Region

        Public Function AbrirFichero(Optional ByVal ModoApertura As System.IO.FileMode = System.IO.FileMode.OpenOrCreate) As IErrorDesc Implements IFileIndexBase.AbrirFichero
            Dim objErrDesc As New CErrorDesc

            objErrDesc = MyBase.AbrirFichero(CBool(ModoApertura), ModoApertura)

            Return objErrDesc
        End Function


        Public Function CerrarFichero() As IErrorDesc Implements IFileIndexBase.CerrarFichero
            Dim objErrDesc As New CErrorDesc

            objErrDesc = MyBase.CerrarFichero()

            Return objErrDesc
        End Function

        Public Function Anadir(ByVal dr As CFileRow) As IErrorDesc Implements IFileIndexBase.Anadir
            Dim objErrDesc As New CErrorDesc

            Try
                Dim objReg As CFileRow

                objErrDesc = CrearFileRow(objReg)
                If objErrDesc.IsError() Then Return objErrDesc


                ' The value is trimmed before it is stored, so "ABC" and "ABC " become one entry.
                ' If the column holds Nothing, Trim throws, and the error is published instead of
                ' raised.
                Dim strValorUnico As String = CType(dr.ItemValor(m_objCampoIndexado.Index), String).Trim
                objReg.Item(0) = strValorUnico
                ' The search object must hold the same trimmed text as the record, because the
                ' ordered insert finds its place by this key.
                m_BusquedaCodigo.Valor = strValorUnico
                '"Insertamos el código, sin repetírse
                objErrDesc = InsertarOrdenado(objReg, Me.m_BusquedaCodigo, False)
                If objErrDesc.IsError() Then Return objErrDesc


            Catch ex As Exception
                objErrDesc.Publish(ex)

            End Try

            Return objErrDesc
        End Function


        Public Function Modificar(ByVal drAntiguo As CFileRow, ByVal drNuevo As CFileRow) As IErrorDesc Implements IFileIndexBase.Modificar
            Dim objErrDesc As New CErrorDesc

            Try
                ' The old value is removed before the new one is added. If the removal fails
                ' nothing is added, and if the add fails the old value is already gone.
                objErrDesc = Borrar(drAntiguo)
                If objErrDesc.IsError() Then Return objErrDesc

                objErrDesc = Anadir(drNuevo)
                If objErrDesc.IsError() Then Return objErrDesc


            Catch ex As Exception
                objErrDesc.Publish(ex)

            End Try

            Return objErrDesc
        End Function

        Public Function Borrar(ByVal dr As CFileRow) As IErrorDesc Implements IFileIndexBase.Borrar
            Dim objErrDesc As New CErrorDesc

            Try
                Dim objReg As CFileRow

                Dim strValor As String = CType(dr.ItemValor(m_objCampoIndexado.Index), String)
                m_BusquedaCodigo.Valor = strValor.Trim

                strValor = strValor.Trim
                ' The data row is already gone; the value stays while another row still holds it.
                Dim objBusqDatos As New CBusquedaCampo(m_objCampoIndexado)
                Dim objRegDatos As CFileRow = Nothing
                objBusqDatos.Valor = strValor
                objErrDesc = m_objFileDatos.BusquedaSecuencial(objBusqDatos, objRegDatos)
                If objErrDesc.IsError() Or Not objRegDatos Is Nothing Then Return objErrDesc

                '"Buscamos los que tengan ese código.
                objErrDesc = BuscarPorCodigo(strValor, objReg)
                If objErrDesc.IsError() Then Return objErrDesc

                objErrDesc = MyBase.Borrar(objReg)

            Catch ex As Exception
                objErrDesc.Publish(ex)

            End Try

            Return objErrDesc
        End Function

        Public Function BorrarFichero() As IErrorDesc Implements IFileIndexBase.BorrarFichero
            Dim objErrDesc As New CErrorDesc

            Try
                ' File.Delete does not fail when the file is missing, so the first rebuild of a
                ' new index gets past this step.
                System.IO.File.Delete(Me.Ruta)


            Catch ex As Exception
                objErrDesc.Publish(ex)

            End Try

            Return objErrDesc
        End Function

#Region "Recorrido Fichero"
        Public Function BuscarAnteriorClave(ByRef strClave As String) As IErrorDesc Implements IFileIndexBase.BuscarAnteriorClave
            Dim objErrDesc As New CErrorDesc


            Return objErrDesc
        End Function

        Public Function BuscarPrimeraClave(ByRef strClave As String) As IErrorDesc Implements IFileIndexBase.BuscarPrimeraClave
            Dim objErrDesc As New CErrorDesc


            Return objErrDesc
        End Function
        Public Function BuscarSiguienteClave(ByRef strClave As String) As IErrorDesc Implements IFileIndexBase.BuscarSiguienteClave
            Dim objErrDesc As New CErrorDesc


            Return objErrDesc
        End Function
        Public Function BuscarUltimaClave(ByRef strClave As String) As IErrorDesc Implements IFileIndexBase.BuscarUltimaClave
            Dim objErrDesc As New CErrorDesc


            Return objErrDesc
        End Function
#End Region

#Region "Busquedas complejas"

        Public Function BuscarPrimero(ByVal objBusqueda As IBusqueda, ByRef reg As CFileRow) As PocketPC.Intersoft.Errors.IErrorDesc Implements IFileIndexBase.BuscarPrimero
            Dim objErrDesc As New CErrorDesc

            Return objErrDesc
        End Function


        Public Function BuscarSiguiente(ByVal objBusqueda As IBusqueda, ByRef reg As CFileRow) As PocketPC.Intersoft.Errors.IErrorDesc Implements IFileIndexBase.BuscarSiguiente
            Dim objErrDesc As New CErrorDesc

            Return objErrDesc
        End Function

        Public Function BuscarAnterior(ByVal objBusqueda As IBusqueda, ByRef reg As CFileRow) As PocketPC.Intersoft.Errors.IErrorDesc Implements IFileIndexBase.BuscarAnterior
            Dim objErrDesc As New CErrorDesc

            Return objErrDesc
        End Function

        Public Function BuscarUltimo(ByVal objBusqueda As IBusqueda, ByRef reg As CFileRow) As PocketPC.Intersoft.Errors.IErrorDesc Implements IFileIndexBase.BuscarUltimo
            Dim objErrDesc As New CErrorDesc

            Return objErrDesc
        End Function

        Public Function BuscarTodos(ByVal objBusqueda As IBusqueda, ByRef regs As CFileRows) As PocketPC.Intersoft.Errors.IErrorDesc Implements IFileIndexBase.BuscarTodos
            Dim objErrDesc As New CErrorDesc


            Return objErrDesc
        End Function
#End Region

        Public Overloads Sub Dispose() Implements IFileIndexBase.Dispose
            ' Disposing only closes the index file. The data table is not touched.
            Me.CerrarFichero()
        End Sub

        Public Function Regenerar(ByVal bForce As Boolean) As IErrorDesc Implements IFileIndexBase.Regenerar
            Dim objErrDesc As New CErrorDesc

            Dim strProc As String = "COrderedIndex:Regenerar"

            Dim bDataOpen As Boolean = True

            Try
                ' The start notice is paired with the end notice in Finally, so the end is
                ' reported even after an early Return or an exception.
                funcInicioRegeneracionIndice(Me)

                ' Close, delete and reopen so the rebuild always starts from an empty index file,
                ' and every distinct value comes only from the current data rows.
                MyBase.CerrarFichero()
                BorrarFichero()
                objErrDesc = MyBase.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
                If objErrDesc.IsError() Then Return objErrDesc

                ' This records whether the caller already had the data file open, so that Finally
                ' closes it only when Regenerar opened it itself.
                bDataOpen = m_objFileDatos.EstaAbierto
                If Not bDataOpen Then
                    objErrDesc = m_objFileDatos.AbrirFichero(False, System.IO.FileMode.OpenOrCreate)
                    If objErrDesc.IsError() Then Return objErrDesc
                End If

                Dim intIndice As Integer
                Dim dr As CFileRow = Nothing

                intIndice = 0
                ' Rows are read by position from 0 upward until LeerAleatorio hands back Nothing.
                ' A read or insert error leaves at once, and Finally still closes the files.
                Do
                    objErrDesc = m_objFileDatos.LeerAleatorio(intIndice, dr)
                    If objErrDesc.IsError() Then Return objErrDesc


                    If Not dr Is Nothing Then
                        objErrDesc = Me.Anadir(dr)
                        If objErrDesc.IsError() Then Return objErrDesc
                    End If
                    intIndice += 1
                Loop While Not dr Is Nothing

                MyBase.CerrarFichero()
                ' Mandamos un minuto más por si el Lenguaje de Alto nivel tarda en generar el indice ;-)
                Dim dtFichaFile As DateTime = System.IO.File.GetLastWriteTime(m_objFileDatos.Ruta)
                ' This keeps the freshness check in the constructor from firing again on the next
                ' open. For example, data written at 10:00:00 gives an index stamped 10:01:00, so
                ' objFechaOrg > objFechaClaves is false.
                dtFichaFile = dtFichaFile.AddMinutes(1)
                objErrDesc = Me.SetFecha(dtFichaFile, CFileReg.eFechaFile.eFechaEscritura)

            Catch ex As Exception
                objErrDesc.Publish(ex, strProc)

            Finally
                If Not bDataOpen Then
                    m_objFileDatos.CerrarFichero()
                End If
                MyBase.CerrarFichero()
                funcFinRegeneracionIndice(Me)
            End Try

            Return objErrDesc
        End Function

        Public Function ActualizaIndexExterno() As Boolean Implements PocketPC.Intersoft.Database.IFileIndexBase.ActualizaIndexExterno
            ' This always returns True.
            Dim bActualizaIndexExterno As Boolean = True

            Return bActualizaIndexExterno
        End Function

    End Class

End Namespace
