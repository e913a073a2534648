' Provides two IFileIndexBase implementations for a file-backed table. CClusteredIndex keeps no
' file of its own: it binary-searches the table's own sorted rows, then steps to neighbouring
' positions. It remembers the last matched position in m_RegEncontrado, so BuscarPrimero or
' BuscarUltimo must run before BuscarSiguiente or BuscarAnterior. CValoresDiferentesUnicosIndex is
' itself a one-column table file that keeps the trimmed values of one column of a data table in
' sorted order, searched through a CClusteredIndex built over itself. It is rebuilt from the data
' table when its file is missing or older than the data file. Failures are caught and returned as
' CErrorDesc values; the constructor is the exception and throws.
Option Explicit On

Imports System.IO

Imports PocketPC.Intersoft.IO
Imports PocketPC.Intersoft.Database.Busqueda
Imports PocketPC.Intersoft.Errors

Namespace Database

    ''' <summary>
    ''' Index over rows already stored in key order in the table, so lookups read the table
    ''' directly. Its file-management and key-walking members do nothing and report no error.
    ''' </summary>
    Public Class CClusteredIndex
        Implements IFileIndexBase, IDisposable

        ''' <summary>
        ''' Cursor shared by the Buscar methods. It holds the table position of the last matched
        ''' row, and -1 means there is no current match, so BuscarSiguiente and BuscarAnterior
        ''' return Nothing.
        ''' </summary>
        Protected m_RegEncontrado As Integer

        ''' <summary>
        ''' Table whose sorted rows are searched and read by position; supplied by the caller and
        ''' stored by reference.
        ''' </summary>
        Protected m_DBTable As CFileTable

        Public Sub New(ByVal DBTable As CFileTable)
            Me.m_DBTable = DBTable
            ' Starts with no current match, so stepping before any BuscarPrimero or BuscarUltimo
            ' yields Nothing.
            m_RegEncontrado = -1
        End Sub

        Public Function AbrirFichero(Optional ByVal ModoApertura As FileMode = FileMode.OpenOrCreate) As IErrorDesc Implements IFileIndexBase.AbrirFichero
            Return New CErrorDesc()
        End Function

        Public Function BorrarFichero() As IErrorDesc Implements IFileIndexBase.BorrarFichero
            Return New CErrorDesc()
        End Function

        Public Function Anadir(ByVal dr As CFileRow) As IErrorDesc Implements IFileIndexBase.Anadir
            Return New CErrorDesc()
        End Function

        Public Function Borrar(ByVal dr As CFileRow) As IErrorDesc Implements IFileIndexBase.Borrar
            Return New CErrorDesc()
        End Function

        Public Function BuscarAnteriorClave(ByRef strClave As String) As IErrorDesc Implements IFileIndexBase.BuscarAnteriorClave
            Return New CErrorDesc()
        End Function

        Public Function BuscarPrimeraClave(ByRef strClave As String) As IErrorDesc Implements IFileIndexBase.BuscarPrimeraClave
            Return New CErrorDesc()
        End Function

        Public Function BuscarSiguienteClave(ByRef strClave As String) As IErrorDesc Implements IFileIndexBase.BuscarSiguienteClave
            Return New CErrorDesc()
        End Function

        Public Function BuscarUltimaClave(ByRef strClave As String) As IErrorDesc Implements IFileIndexBase.BuscarUltimaClave
            Return New CErrorDesc()
        End Function

        Public Function CerrarFichero() As IErrorDesc Implements IFileIndexBase.CerrarFichero
            Return New CErrorDesc()
        End Function

        Public Function Modificar(ByVal drAntiguo As CFileRow, ByVal drNuevo As CFileRow) As IErrorDesc Implements IFileIndexBase.Modificar
            Return New CErrorDesc()
        End Function

        Public Function Regenerar(ByVal bForce As Boolean) As IErrorDesc Implements IFileIndexBase.Regenerar
            Return New CErrorDesc()
        End Function

        ''' <summary>
        ''' Binary search may land on any row with an equal key. The loop then moves backwards while
        ''' the previous row still compares equal. Example: if positions 3, 4 and 5 match and the
        ''' search lands on 4, it reads 3 (equal, cursor becomes 3), then reads 2 (different, loop
        ''' stops). The result is the row at 3, with m_RegEncontrado at 3.
        ''' </summary>
        Public Function BuscarPrimero(ByVal objBusqueda As IBusqueda, ByRef reg As CFileRow) As IErrorDesc Implements IFileIndexBase.BuscarPrimero
            Dim Err As New CErrorDesc()
            Dim bEncontrado As Boolean
            Dim iReg As Integer
            Dim strFila As String
            Dim regAnterior As CFileRow

            Try
                Err = CType(m_DBTable.BusquedaDicotomica(objBusqueda, strFila, iReg, bEncontrado), CErrorDesc)
                If Err.IsError Then Return Err

                ' The ByRef argument is cleared first, so a caller's old row never comes back as a
                ' result when nothing is found.
                If Not (reg Is Nothing) Then
                    reg = Nothing
                End If

                If Not bEncontrado Then
                    m_RegEncontrado = -1
                    reg = Nothing
                Else
                    ' A found flag with an empty row string is treated the same as no match.
                    If (strFila.Length > 0) Then

                        reg = New CFileRow(m_DBTable.Nombre, m_DBTable.Columnas, strFila)
                        reg.Posicion = iReg
                        m_RegEncontrado = iReg
                        Dim bEncontrar As Boolean = False
                        ' Ends on the first row that differs, or when LeerAleatorio yields no row
                        ' for the position.
                        Do While Not bEncontrar
                            iReg = iReg - 1
                            Err = CType(m_DBTable.LeerAleatorio(iReg, regAnterior), CErrorDesc)
                            If Err.IsError Then Return Err
                            If Not (regAnterior Is Nothing) Then
                                If objBusqueda.Comparar(regAnterior.ToString()) = 0 Then
                                    reg = regAnterior
                                    m_RegEncontrado = m_RegEncontrado - 1
                                Else
                                    bEncontrar = True
                                End If
                            Else
                                bEncontrar = True
                            End If
                        Loop
                    Else
                        reg = Nothing
                        m_RegEncontrado = -1
                    End If
                End If
            Catch ex As Exception
                Err.Publish(ex)
            End Try
            Return Err
        End Function

        ''' <summary>
        ''' Moves one position forward from the cursor. The move is kept only if that row still
        ''' compares equal to objBusqueda; otherwise the cursor resets to -1, which ends iteration
        ''' for BuscarTodos.
        ''' </summary>
        Public Function BuscarSiguiente(ByVal objBusqueda As IBusqueda, ByRef reg As CFileRow) As IErrorDesc Implements IFileIndexBase.BuscarSiguiente
            Dim Err As New CErrorDesc()

            Try
                Dim regSiguiente As CFileRow
                Dim iReg As Integer

                If m_RegEncontrado = -1 Then
                    reg = Nothing
                    Return Err
                End If

                iReg = m_RegEncontrado + 1
                Err = CType(m_DBTable.LeerAleatorio(iReg, regSiguiente), CErrorDesc)
                ' The outcome depends only on whether a row came back. A position past the table's
                ' end or a failed read both reset the cursor and return Nothing.
                If Not (regSiguiente Is Nothing) Then
                    If objBusqueda.Comparar(regSiguiente.ToString()) = 0 Then
                        m_RegEncontrado = m_RegEncontrado + 1
                        reg = regSiguiente
                        reg.Posicion = iReg
                    Else
                        m_RegEncontrado = -1
                        reg = Nothing
                    End If
                Else
                    m_RegEncontrado = -1
                    reg = Nothing
                End If
            Catch ex As Exception
                Err.Publish(ex)
            End Try
            Return Err
        End Function

        ''' <summary>
        ''' Mirror of BuscarSiguiente, moving one position back from the cursor, under the same
        ''' equality and reset rules.
        ''' </summary>
        Public Function BuscarAnterior(ByVal objBusqueda As IBusqueda, ByRef reg As CFileRow) As IErrorDesc Implements IFileIndexBase.BuscarAnterior
            Dim Err As New CErrorDesc()

            Try
                Dim regSiguiente As CFileRow
                Dim iReg As Integer

                If m_RegEncontrado = -1 Then
                    reg = Nothing
                    Return Err
                End If

                iReg = m_RegEncontrado - 1
                Err = CType(m_DBTable.LeerAleatorio(iReg, regSiguiente), CErrorDesc)
                If Not (regSiguiente Is Nothing) Then
                    If objBusqueda.Comparar(regSiguiente.ToString()) = 0 Then
                        m_RegEncontrado = m_RegEncontrado - 1
                        reg = regSiguiente
                        reg.Posicion = iReg
                    Else
                        m_RegEncontrado = -1
                        reg = Nothing
                    End If
                Else
                    m_RegEncontrado = -1
                    reg = Nothing
                End If
            Catch ex As Exception
                Err.Publish(ex)
            End Try
            Return Err
        End Function

        ''' <summary>
        ''' Same as BuscarPrimero, but after the binary search it walks forward while rows compare
        ''' equal. The cursor therefore ends on the last matching position. Example: with matches at
        ''' 3 to 5 and a landing on 4, it reads 5 (equal), then 6 (different), and returns the row
        ''' at 5.
        ''' </summary>
        Public Function BuscarUltimo(ByVal objBusqueda As IBusqueda, ByRef reg As CFileRow) As IErrorDesc Implements IFileIndexBase.BuscarUltimo
            Dim Err As New CErrorDesc()
            Dim bEncontrado As Boolean
            Dim iReg As Integer
            Dim strFila As String
            Dim regAnterior As CFileRow

            Try
                Err = CType(m_DBTable.BusquedaDicotomica(objBusqueda, strFila, iReg, bEncontrado), CErrorDesc)
                If Err.IsError Then Return Err

                If Not (reg Is Nothing) Then
                    reg = Nothing
                End If

                ' Unlike BuscarPrimero, reg is not reassigned here; it stays Nothing because it
                ' was cleared just above.
                If Not bEncontrado Then
                    m_RegEncontrado = -1
                Else
                    If (strFila.Length > 0) Then

                        reg = New CFileRow(m_DBTable.Nombre, m_DBTable.Columnas, strFila)
                        reg.Posicion = iReg
                        m_RegEncontrado = iReg
                        Dim bEncontrar As Boolean = False
                        Do While Not bEncontrar
                            iReg = iReg + 1
                            Err = CType(m_DBTable.LeerAleatorio(iReg, regAnterior), CErrorDesc)
                            If Err.IsError Then Return Err
                            If Not (regAnterior Is Nothing) Then
                                If objBusqueda.Comparar(regAnterior.ToString()) = 0 Then
                                    reg = regAnterior
                                    m_RegEncontrado = iReg
                                Else
                                    bEncontrar = True
                                End If
                            Else
                                bEncontrar = True
                            End If
                        Loop
                    Else
                        reg = Nothing
                        m_RegEncontrado = -1
                    End If
                End If
            Catch ex As Exception
                Err.Publish(ex)
            End Try
            Return Err
        End Function

        ''' <summary>
        ''' Collects every row matching objBusqueda by starting at the first match and stepping
        ''' forward until BuscarSiguiente returns Nothing. An empty CFileRows is returned when
        ''' nothing matches. The call moves the shared cursor as a side effect.
        ''' </summary>
        Public Function BuscarTodos(ByVal objBusqueda As IBusqueda, ByRef regs As CFileRows) As IErrorDesc Implements IFileIndexBase.BuscarTodos
            Dim Err As New CErrorDesc()

            Try
                Dim reg As CFileRow

                If Not (regs Is Nothing) Then
                    regs = Nothing
                End If
                regs = New CFileRows()
                Err = CType(BuscarPrimero(objBusqueda, reg), CErrorDesc)
                If Err.IsError Then Return Err
                Do While Not (reg Is Nothing)
                    ' BuscarSiguiente already returns only equal rows; this check additionally
                    ' guards the first row handed back by BuscarPrimero.
                    If objBusqueda.Comparar(reg.ToString()) = 0 Then
                        Err = CType(regs.Agregar(reg), CErrorDesc)
                        If Err.IsError Then Return Err
                        Err = CType(BuscarSiguiente(objBusqueda, reg), CErrorDesc)
                        If Err.IsError Then Return Err
                    Else
                        Exit Do
                    End If
                Loop
            Catch ex As Exception
                Err.Publish(ex)
            End Try
            Return Err
        End Function

        Public Sub Dispose() Implements IFileIndexBase.Dispose, IDisposable.Dispose
        End Sub

        ''' <summary>
        ''' Returns False here, while CValoresDiferentesUnicosIndex returns True, so callers can
        ''' tell the two index kinds apart through this flag.
        ''' </summary>
        Public Function ActualizaIndexExterno() As Boolean Implements IFileIndexBase.ActualizaIndexExterno
            Return False
        End Function

    End Class

    ''' <summary>
    ''' Table file with a single column that stores the trimmed values of one column of another
    ''' table, ordered by InsertarOrdenado. It is kept current through Anadir, Borrar and Modificar,
    ''' and rebuilt wholesale by Regenerar.
    ''' </summary>
    Public Class CValoresDiferentesUnicosIndex
        Inherits CFileTable
        Implements IFileIndexBase

        '-- Fichero del DBIndex
        Protected m_DirFichero As String
        ''' <summary>
        ''' Location parts passed to the base CFileTable, which builds Ruta from them; kept here for
        ''' the read-only properties.
        ''' </summary>
        Protected m_ExtensionFichero As String
        Protected m_NombreFichero As String

        ''' <summary>
        ''' Shared search object over this file's only column. Anadir, Borrar and BuscarPorCodigo
        ''' each overwrite its Valor before use, so it carries no state between calls.
        ''' </summary>
        Protected m_BusquedaCodigo As CBusquedaCampo

        ''' <summary>
        ''' Column of the data table whose values are indexed; its Index selects the value read from
        ''' each data row.
        ''' </summary>
        Protected m_objCampoIndexado As CFileColumn
        ''' <summary>
        ''' Data table the values come from. Borrar searches it, and Regenerar reads it end to end.
        ''' </summary>
        Protected m_objFileDatos As CFileTable

        ''-- PROPIEDADES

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

        Public ReadOnly Property ObjetoBusquedaDicotomica() As CBusquedaCampo
            Get
                Return m_BusquedaCodigo
            End Get
        End Property

        '-- MÉTODOS PÚBLICOS
        Public Sub New(ByVal objFileDatos As CFileTable, _
                       ByVal objCampoIndexado As CFileColumn, _
                       ByVal Directorio As String, _
                       ByVal NombreFichero As String, _
                       ByVal ExtensionFichero As String)
            ' The base table is created first; its columns, record size and index are filled in
            ' below before any file access.
            MyBase.New(Directorio, NombreFichero, ExtensionFichero, False)

            Dim dbError As New CErrorDesc()

            Me.m_DirFichero = Directorio
            Me.m_NombreFichero = NombreFichero
            Me.m_ExtensionFichero = ExtensionFichero
            Me.m_objFileDatos = objFileDatos
            Me.m_objCampoIndexado = objCampoIndexado

            ReDim m_Columnas(1)
            ' Defines the only stored column: a left-aligned string of width 60 at offset 0,
            ' addressed through CampoIndex.c_CAMPO_UNICO.
            m_Columnas(CampoIndex.c_CAMPO_UNICO) = New CFileColumn(0, 0, 60, DbType.String, True, "", CFileColumn.eAlineacion.Izquierda)

            ' Runs after m_Columnas is built, since the record layout comes from that column.
            TamanoRegistro(m_TamanoReg)

            ReDim m_DBIndex(1)
            ' Searches on this file use a clustered index over its own rows, which fits because
            ' values are inserted in sorted order.
            m_DBIndex(CampoIndex.c_CAMPO_UNICO) = New CClusteredIndex(Me)

            m_BusquedaCodigo = New CBusquedaCampo(m_Columnas(CampoIndex.c_CAMPO_UNICO))

            ' Rebuilds only when data exists. The index is regenerated if its file is missing, or
            ' if the data file was written later than it. A missing data file leaves any existing
            ' index untouched.
            If File.Exists(objFileDatos.Ruta) Then
                If Not File.Exists(Me.Ruta) Then
                    dbError = CType(Regenerar(True), CErrorDesc)
                    If dbError.IsError Then
                        ' A constructor cannot return a CErrorDesc, so a failed rebuild is turned
                        ' into an exception carrying the error text.
                        Throw New Exception(dbError.ToString)
                    End If
                Else
                    ' Regenerar stamps the index one minute after the data file's write time, so
                    ' this test stays false until the data file is written again.
                    If File.GetLastWriteTime(objFileDatos.Ruta) > File.GetLastWriteTime(Me.Ruta) Then
                        dbError = CType(Regenerar(True), CErrorDesc)
                        If dbError.IsError Then
                            Throw New Exception(dbError.ToString)
                        End If
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Finds the index row holding Codigo by binary search over this sorted file. The value is
        ''' trimmed first, matching how Anadir stores it.
        ''' </summary>
        Private Function BuscarPorCodigo(ByVal Codigo As String, ByRef dr As CFileRow) As IErrorDesc
            Dim dbError As New CErrorDesc()
            Dim descError As String = "COrderedIndex::BuscarPorCodigo('" + Codigo + "')"

            Try
                m_BusquedaCodigo.Valor = Codigo.Trim()
                dbError = CType(Me.BusquedaDicotomica(m_BusquedaCodigo, dr), CErrorDesc)
            Catch ex As Exception
                dbError.Publish(ex, descError)
            End Try
            Return dbError
        End Function

        ''' <summary>
        ''' Delegates to the base two-argument AbrirFichero. Every FileMode member is nonzero, so
        ''' CBool(ModoApertura) passes True.
        ''' </summary>
        Public Overloads Function AbrirFichero(Optional ByVal ModoApertura As FileMode = FileMode.OpenOrCreate) As IErrorDesc Implements IFileIndexBase.AbrirFichero
            Dim dbError As New CErrorDesc()
            dbError = CType(AbrirFichero(CBool(ModoApertura), ModoApertura), CErrorDesc)
            Return dbError
        End Function

        Public Function CerrarFichero() As IErrorDesc Implements IFileIndexBase.CerrarFichero
            Dim dbErr As New CErrorDesc()
            dbErr = CType(MyBase.CerrarFichero(), CErrorDesc)
            Return dbErr
        End Function

        ''' <summary>
        ''' Copies the indexed column value from a data row, trims it, and inserts it into this file
        ''' at its sorted position. It uses m_BusquedaCodigo, set to that value, to locate the slot.
        ''' </summary>
        Public Function Anadir(ByVal dr As CFileRow) As IErrorDesc Implements IFileIndexBase.Anadir
            Dim dbError As New CErrorDesc()

            Try
                Dim regIndex As CFileRow

                dbError = CType(Me.CrearFileRow(regIndex), CErrorDesc)
                If dbError.IsError Then
                    Return dbError
                End If

                Dim strCodigo As String

                ' The value is read as a string from the data row's indexed column; a
                ' trailing-space difference is removed so equal values compare equal.
                strCodigo = CType(dr.Value(m_objCampoIndexado.Index), String)
                strCodigo = strCodigo.Trim()
                regIndex.Value(CampoIndex.c_CAMPO_UNICO) = strCodigo
                m_BusquedaCodigo.Valor = strCodigo
                dbError = CType(Me.InsertarOrdenado(regIndex, m_BusquedaCodigo, False), CErrorDesc)
                If dbError.IsError Then
                    Return dbError
                End If
            Catch ex As Exception
                dbError.Publish(ex)
            End Try
            Return dbError
        End Function

        ''' <summary>
        ''' Replaces a value by removing the old row's value and then adding the new one. If Borrar
        ''' fails, nothing is added.
        ''' </summary>
        Public Function Modificar(ByVal drAntiguo As CFileRow, ByVal drNuevo As CFileRow) As IErrorDesc Implements IFileIndexBase.Modificar
            Dim dbError As New CErrorDesc()

            Try
                dbError = CType(Borrar(drAntiguo), CErrorDesc)
                If dbError.IsError Then Return dbError
                dbError = CType(Anadir(drNuevo), CErrorDesc)
                If dbError.IsError Then Return dbError
            Catch ex As Exception
                dbError.Publish(ex)
            End Try
            Return dbError
        End Function

        ''' <summary>
        ''' Called once a data row has been removed. The value leaves the index only when no
        ''' remaining data row still holds it. Example: if two rows had "A" and one is deleted, the
        ''' sequential search still finds the other, and the index entry stays.
        ''' </summary>
        Public Function Borrar(ByVal dr As CFileRow) As IErrorDesc Implements IFileIndexBase.Borrar
            Dim Err As New CErrorDesc()
            Dim regBuscar As CFileRow

            Try
                Dim strCodigo As String = CType(dr.Value(m_objCampoIndexado.Index), String)
                strCodigo = strCodigo.Trim()
                m_BusquedaCodigo.Valor = strCodigo

                ' The data row is already gone; the value stays while another row still holds it.
                Dim busDatos As New CBusquedaCampo(m_objCampoIndexado)
                Dim regDatos As CFileRow = Nothing
                busDatos.Valor = strCodigo
                Err = CType(m_objFileDatos.BusquedaSecuencial(busDatos, regDatos), CErrorDesc)
                ' Returns early on a search error, or when a data row still holds the value; in
                ' the second case Err carries no error.
                If Err.IsError Or Not regDatos Is Nothing Then Return Err

                ' The value is no longer in the data table, so its own row is located in this file
                ' by binary search and deleted through the base table.
                Err = CType(BuscarPorCodigo(strCodigo, regBuscar), CErrorDesc)
                If Err.IsError Then
                    Return Err
                End If

                Err = CType(MyBase.Borrar(regBuscar), CErrorDesc)
            Catch ex As Exception
                Err.Publish(ex)
            End Try
            Return Err
        End Function

        ''' <summary>
        ''' Deletes the index file at Ruta. File.Delete does not fail when the file is absent, so
        ''' this also works before a first build.
        ''' </summary>
        Public Function BorrarFichero() As IErrorDesc Implements IFileIndexBase.BorrarFichero
            Dim dbError As New CErrorDesc()

            Try
                File.Delete(Me.Ruta)
            Catch ex As Exception
                dbError.Publish(ex)
            End Try
            Return dbError
        End Function

        ''' <summary>
        ''' The key-walking and record-search members below do nothing and report no error; lookups
        ''' go through the inherited table search instead.
        ''' </summary>
        Public Function BuscarAnteriorClave(ByRef strClave As String) As IErrorDesc Implements IFileIndexBase.BuscarAnteriorClave
            Dim Err As New CErrorDesc()

            Return Err
        End Function

        Public Function BuscarPrimeraClave(ByRef strClave As String) As IErrorDesc Implements IFileIndexBase.BuscarPrimeraClave
            Dim Err As New CErrorDesc()

            Return Err
        End Function

        Public Function BuscarSiguienteClave(ByRef strClave As String) As IErrorDesc Implements IFileIndexBase.BuscarSiguienteClave
            Dim Err As New CErrorDesc()

            Return Err
        End Function

        Public Function BuscarUltimaClave(ByRef strClave As String) As IErrorDesc Implements IFileIndexBase.BuscarUltimaClave
            Dim Err As New CErrorDesc()

            Return Err
        End Function

        Public Function BuscarPrimero(ByVal objBusqueda As PocketPC.Intersoft.Database.Busqueda.IBusqueda, ByRef reg As CFileRow) As IErrorDesc Implements IFileIndexBase.BuscarPrimero
            Dim Err As New CErrorDesc()
            Return Err
        End Function

        Public Function BuscarSiguiente(ByVal objBusqueda As PocketPC.Intersoft.Database.Busqueda.IBusqueda, ByRef reg As CFileRow) As IErrorDesc Implements IFileIndexBase.BuscarSiguiente
            Dim Err As New CErrorDesc()
            Return Err
        End Function

        Public Function BuscarAnterior(ByVal objBusqueda As PocketPC.Intersoft.Database.Busqueda.IBusqueda, ByRef reg As CFileRow) As IErrorDesc Implements IFileIndexBase.BuscarAnterior
            Dim Err As New CErrorDesc()
            Return Err
        End Function

        Public Function BuscarUltimo(ByVal objBusqueda As PocketPC.Intersoft.Database.Busqueda.IBusqueda, ByRef reg As CFileRow) As IErrorDesc Implements IFileIndexBase.BuscarUltimo
            Dim Err As New CErrorDesc()
            Return Err
        End Function

        Public Function BuscarTodos(ByVal objBusqueda As PocketPC.Intersoft.Database.Busqueda.IBusqueda, ByRef regs As CFileRows) As IErrorDesc Implements IFileIndexBase.BuscarTodos
            Dim Err As New CErrorDesc()
            Return Err
        End Function

        ''' <summary>
        ''' Disposing only closes the index file; any error from the close is discarded.
        ''' </summary>
        Public Sub Dispose() Implements IFileIndexBase.Dispose
            CerrarFichero()
        End Sub

        ''-- Regenerar el fichero de 'DBIndex'

        Public Function Regenerar(ByVal bForce As Boolean) As IErrorDesc Implements IFileIndexBase.Regenerar
            ' Rebuilds the index from scratch. It closes and deletes the current file, reopens it
            ' empty, adds the value of every data row by position starting at 0, then stamps the
            ' file's write time after the data file's.
            Dim dbError As New CErrorDesc()
            Dim regDatos As CFileRow
            Dim nReg As Integer
            Dim strDescError As String = "COrderedIndex:Regenerar"
            ' Records whether the data file was already open, so the Finally block closes it only
            ' if this method opened it.
            Dim bDatosAbiertos As Boolean = True

            Dim d As Date

            Try
                ' Paired with funcFinRegeneracionIndice in Finally, so the end notification runs
                ' even on an early return or exception.
                funcInicioRegeneracionIndice(Me)

                MyBase.CerrarFichero()

                BorrarFichero()

                '-- Abríl el fichero de indices
                dbError = CType(AbrirFichero(True, FileMode.OpenOrCreate), CErrorDesc)
                If dbError.IsError Then Return dbError

                '-- Obtener los datos de los ficheros de datos...
                bDatosAbiertos = m_objFileDatos.EstaAbierto
                If Not bDatosAbiertos Then
                    dbError = CType(m_objFileDatos.AbrirFichero(False, FileMode.OpenOrCreate), CErrorDesc)
                    If dbError.IsError Then Return dbError
                End If

                nReg = 0
                ' Reads data rows by position until LeerAleatorio yields no row; each row found is
                ' added in sorted position by Anadir.
                Do
                    dbError = CType(m_objFileDatos.LeerAleatorio(nReg, regDatos), CErrorDesc)
                    If dbError.IsError Then Return dbError
                    If (Not regDatos Is Nothing) Then
                        '-- Añadimos los registros del fichero...
                        dbError = CType(Me.Anadir(regDatos), CErrorDesc)
                        If dbError.IsError Then Return dbError
                    End If
                    nReg = nReg + 1
                Loop While Not (regDatos Is Nothing)

                ' Closed before SetFecha so the stamp is applied after all writes to the index
                ' file.
                MyBase.CerrarFichero()

                d = File.GetLastWriteTime(m_objFileDatos.Ruta)
                ' The one-minute margin keeps the index strictly newer than the data file, so the
                ' constructor's date check does not trigger another rebuild.
                d = d.AddMinutes(1)

                dbError = CType(SetFecha(d, CFileReg.eFechaFile.eFechaEscritura), CErrorDesc)
            Catch ex As Exception
                dbError.Publish(ex, strDescError)
            Finally
                ' Restores the data file's earlier open state and always leaves the index file
                ' closed, whether or not the rebuild succeeded.
                If Not bDatosAbiertos Then
                    m_objFileDatos.CerrarFichero()
                End If
                MyBase.CerrarFichero()
                funcFinRegeneracionIndice(Me)
            End Try
            Return dbError
        End Function

        Public Function ActualizaIndexExterno() As Boolean Implements IFileIndexBase.ActualizaIndexExterno
            Return True
        End Function

        ''' <summary>
        ''' Column positions in this file's one-column layout.
        ''' </summary>
        Public Enum CampoIndex
            c_CAMPO_UNICO = 0
        End Enum
    End Class
End Namespace
