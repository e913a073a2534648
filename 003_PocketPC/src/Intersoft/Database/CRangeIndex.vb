' Maintains an index file that maps each distinct key, cut from a fixed slice of every record in a
' data table, to the first and last positions of a run of consecutive records holding that key.
' The constructor lays out the three-column index row and rebuilds the index through Regenerar
' when the data file exists and the index file is missing or older. Single-record lookups
' binary-search the index, open the data table only if the caller has not, read the record at one
' end of the range, and close the table again only if they opened it. BuscarTodos and
' NumeroRegistros look the key up through the clustered index in m_DBIndex(0) and use both ends of
' the range.
Imports System.io
Imports System.Data
Imports PocketPC.Intersoft.Database.Busqueda
Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.IO
Imports PocketPC.Intersoft.Database

Namespace Intersoft.Database
Public Class CRangeIndex
    Inherits CFileTable

    Implements IFileIndexBase

    ''' <summary>
    ''' Column numbers of an index row, used both as slots in m_Columnas and as indexes into a
    ''' CFileRow built from this table.
    ''' </summary>
    Enum CampoIndex
        c_CAMPO_BUSQUEDA = 0
        c_POS_PRIMERO = 1
        c_POS_ULTIMO = 2
    End Enum

    Protected m_DirFichero As String
    Protected m_ExtensionFichero As String
    Protected m_NombreFichero As String
    ''' <summary>
    ''' Search object bound to the key column; Regenerar sets its Valor to each new key before an
    ''' ordered insert so the row lands in sorted position.
    ''' </summary>
    Protected m_BusquedaCodigo As CBusquedaCampo
    ''' <summary>
    ''' Character offset in each raw data record where the key begins; together with m_iAncho it
    ''' defines the Substring that Regenerar cuts out as the key.
    ''' </summary>
    Protected m_iPosicion As Integer
    Protected m_iAncho As Integer
    ''' <summary>
    ''' The indexed data table; the positions stored in index rows are record numbers passed to its
    ''' LeerAleatorio.
    ''' </summary>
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

    Public ReadOnly Property ObjetoBusquedaDicotomica() As CBusquedaCampo
        Get
            Return m_BusquedaCodigo
        End Get
    End Property

    ''' <summary>
    ''' Errors from an automatic rebuild are thrown as exceptions here rather than returned, so
    ''' constructing the index can fail even though every other member reports errors through
    ''' IErrorDesc.
    ''' </summary>
    Public Sub New(ByVal objFileDatos As CFileTable, ByVal iPosicion As Integer, ByVal iAncho As Integer, ByVal Directorio As String, ByVal NombreFichero As String, ByVal ExtensionFichero As String)
        MyBase.New(Directorio, NombreFichero, ExtensionFichero, False)

        Dim objError As New CErrorDesc

        m_DirFichero = Directorio
        m_NombreFichero = NombreFichero
        m_ExtensionFichero = ExtensionFichero

        m_objFileDatos = objFileDatos
        m_iPosicion = iPosicion
        m_iAncho = iAncho

        ' The three columns sit back to back: a 60-character key at offset 0, then two 6-wide
        ' integers at offsets 60 and 66 holding the first and last data positions of the key's
        ' run.
        ReDim m_Columnas(3)

        'c_CAMPO_BUSQUEDA
        m_Columnas(CampoIndex.c_CAMPO_BUSQUEDA) = New CFileColumn(CampoIndex.c_CAMPO_BUSQUEDA, 0, 60, DbType.String, True, "", CFileColumn.eAlineacion.Derecha)

        'DbTypeNumber
        m_Columnas(CampoIndex.c_POS_PRIMERO) = New CFileColumn(CampoIndex.c_POS_PRIMERO, 60, 6, DbType.Int32, True, "", CFileColumn.eAlineacion.Derecha)

        'DbTypeNumber
        m_Columnas(CampoIndex.c_POS_ULTIMO) = New CFileColumn(CampoIndex.c_POS_ULTIMO, 66, 6, DbType.Int32, True, "", CFileColumn.eAlineacion.Derecha)

        TamanoRegistro(m_TamanoReg)

        ReDim m_DBIndex(1)

        'Index principal
        m_DBIndex(0) = New CClusteredIndex(Me)

        ' Built over the key column so Regenerar can reuse one search object for all its ordered
        ' inserts.
        m_BusquedaCodigo = New CBusquedaCampo(m_Columnas(CampoIndex.c_CAMPO_BUSQUEDA))

        ' When the data file is absent nothing is built; a missing index, or one whose write time
        ' is earlier than the data file's, triggers a forced rebuild.
        If System.IO.File.Exists(objFileDatos.Ruta) Then
            If System.IO.File.Exists(Ruta) = False Then
                objError = Regenerar(True)
                If objError.IsError Then
                    Throw New Exception(objError.ToString)
                End If
            Else
                ' For example, a data file written at 10:05 against an index stamped 10:01 by an
                ' earlier rebuild is newer, so the index is rebuilt.
                If System.IO.File.GetLastWriteTime(objFileDatos.Ruta) > System.IO.File.GetLastWriteTime(Ruta) Then
                    objError = Regenerar(True)
                    If objError.IsError Then
                        Throw New Exception(objError.ToString)
                    End If
                End If
            End If
        End If

    End Sub

    Private Function BuscarPorCodigo(ByVal Codigo As String, ByRef dr As CFileRow) As PocketPC.Intersoft.Errors.IErrorDesc
        Dim objError As New CErrorDesc
        Dim strErr As String

        strErr = "COrderedIndex::BuscarPorCodigo('" & Codigo & "')"

        Try

            m_BusquedaCodigo.Valor = Codigo.Trim

            objError = BusquedaDicotomica(m_BusquedaCodigo, dr)

        Catch ex As Exception
            objError.Publish(ex, strErr)
        End Try

        Return objError

    End Function

    ''' <summary>
    ''' Any defined FileMode value is nonzero, so the first argument passed on is True for all of
    ''' them, and the base overload is always asked for FileMode.Open whatever mode the caller
    ''' gives.
    ''' </summary>
    Public Overloads Function AbrirFichero(Optional ByVal ModoApertura As FileMode = FileMode.OpenOrCreate) As PocketPC.Intersoft.Errors.IErrorDesc Implements IFileIndexBase.AbrirFichero
        Dim objError As New CErrorDesc

        objError = AbrirFichero(ModoApertura <> 0, FileMode.Open)

        Return objError
    End Function

    Public Shadows Function CerrarFichero() As PocketPC.Intersoft.Errors.IErrorDesc Implements IFileIndexBase.CerrarFichero
        Dim objError As New CErrorDesc

        objError = MyBase.CerrarFichero()

        Return objError
    End Function

    ''' <summary>
    ''' Deletes only the index file; File.Delete does not fail when the file is absent, and any
    ''' exception it does raise is published into the returned error.
    ''' </summary>
    Public Function BorrarFichero() As PocketPC.Intersoft.Errors.IErrorDesc Implements IFileIndexBase.BorrarFichero
        Dim objError As New CErrorDesc

        Try
            System.IO.File.Delete(Ruta)
        Catch ex As Exception
            objError.Publish(ex)
        End Try

        Return objError

    End Function

    Public Function BuscarAnteriorClave(ByRef strClave As String) As PocketPC.Intersoft.Errors.IErrorDesc Implements IFileIndexBase.BuscarAnteriorClave
        Dim objError As New CErrorDesc

        Return objError
    End Function

    Public Function BuscarPrimeraClave(ByRef strClave As String) As PocketPC.Intersoft.Errors.IErrorDesc Implements IFileIndexBase.BuscarPrimeraClave
        Dim objError As New CErrorDesc

        Return objError

    End Function

    Public Function BuscarSiguienteClave(ByRef strClave As String) As PocketPC.Intersoft.Errors.IErrorDesc Implements IFileIndexBase.BuscarSiguienteClave
        Dim objError As New CErrorDesc

        Return objError
    End Function

    Public Function BuscarUltimaClave(ByRef strClave As String) As PocketPC.Intersoft.Errors.IErrorDesc Implements IFileIndexBase.BuscarUltimaClave
        Dim objError As New CErrorDesc

        Return objError
    End Function

    Public Function Anadir(ByVal dr As CFileRow) As PocketPC.Intersoft.Errors.IErrorDesc Implements IFileIndexBase.Anadir
        Dim objError As New CErrorDesc

        Return objError
    End Function

    Public Overloads Function Modificar(ByVal drAntiguo As CFileRow, ByVal drNuevo As CFileRow) As PocketPC.Intersoft.Errors.IErrorDesc Implements IFileIndexBase.Modificar
        Dim objError As New CErrorDesc

        Return objError
    End Function

    Public Function Borrar(ByVal dr As CFileRow) As PocketPC.Intersoft.Errors.IErrorDesc Implements IFileIndexBase.Borrar
        Dim objError As New CErrorDesc

        Return objError
    End Function

    ''' <summary>
    ''' Reads one data record by position, opening the data table only if it is closed and closing
    ''' it again only in that case, so a caller that already holds it open keeps it open.
    ''' </summary>
    Private Function LeerRegistroDatos(ByRef drReg As CFileRow, ByVal Posicion As Integer) As PocketPC.Intersoft.Errors.IErrorDesc
        Dim objError As New CErrorDesc
        Dim bIsOpen As Boolean
        Dim strErr As String

        strErr = "COrderedIndex::LeerRegistroDatos"

        Try

            bIsOpen = m_objFileDatos.EstaAbierto

            If bIsOpen = False Then
                objError = m_objFileDatos.AbrirFichero(False, FileMode.Open)
                If objError.IsError Then Return objError
            End If

            objError = m_objFileDatos.LeerAleatorio(Posicion, drReg)

        Catch ex As Exception
            objError.Publish(ex, strErr)
        Finally
            ' Finally also runs on the early Return after a failed open and on exceptions, so a
            ' table opened here never stays open.
            If bIsOpen = False Then m_objFileDatos.CerrarFichero()
        End Try

        Return objError

    End Function

    ''' <summary>
    ''' Reads the data record at the first position of the matching key's run; when no index row
    ''' matches, reg comes back as Nothing with no error.
    ''' </summary>
    Public Function BuscarPrimero(ByVal objBusqueda As PocketPC.Intersoft.Database.Busqueda.IBusqueda, ByRef reg As CFileRow) As PocketPC.Intersoft.Errors.IErrorDesc Implements IFileIndexBase.BuscarPrimero
        Dim objError As New CErrorDesc
        Dim bIsOpen As Boolean
        Dim regIndex As CFileRow

        Try

            ' regIndex stays Nothing when the binary search finds no row for the key, which is the
            ' case handled by the Else below.
            objError = BusquedaDicotomica(objBusqueda, regIndex)
            If objError.IsError Then Return objError

            ' Opening the data table here means LeerRegistroDatos sees it open and leaves closing
            ' to this method's Finally.
            bIsOpen = m_objFileDatos.EstaAbierto

            If bIsOpen = False Then
                objError = m_objFileDatos.AbrirFichero(True, FileMode.Open)
                If objError.IsError Then Return objError
            End If

            If Not regIndex Is Nothing Then
                objError = LeerRegistroDatos(reg, regIndex(CampoIndex.c_POS_PRIMERO))
            Else
                reg = Nothing
            End If

        Catch ex As Exception
            objError.Publish(ex)
        Finally
            If bIsOpen = False Then m_objFileDatos.CerrarFichero()
        End Try

        Return objError
    End Function

    ''' <summary>
    ''' Follows the same steps as BuscarPrimero, reading the record at the run's first position.
    ''' </summary>
    Public Function BuscarSiguiente(ByVal objBusqueda As PocketPC.Intersoft.Database.Busqueda.IBusqueda, ByRef reg As CFileRow) As PocketPC.Intersoft.Errors.IErrorDesc Implements IFileIndexBase.BuscarSiguiente
        Dim objError As New CErrorDesc
        Dim bIsOpen As Boolean
        Dim regIndex As CFileRow

        Try

            objError = BusquedaDicotomica(objBusqueda, regIndex)
            If objError.IsError Then Return objError

            bIsOpen = m_objFileDatos.EstaAbierto

            If bIsOpen = False Then
                objError = m_objFileDatos.AbrirFichero(True, FileMode.Open)
                If objError.IsError Then Return objError
            End If

            If Not regIndex Is Nothing Then
                objError = LeerRegistroDatos(reg, regIndex(CampoIndex.c_POS_PRIMERO))
            Else
                reg = Nothing
            End If

        Catch ex As Exception
            objError.Publish(ex)
        Finally
            If bIsOpen = False Then m_objFileDatos.CerrarFichero()
        End Try

        Return objError

    End Function

    ''' <summary>
    ''' Follows the same steps as BuscarPrimero, reading the record at the run's first position.
    ''' </summary>
    Public Function BuscarAnterior(ByVal objBusqueda As PocketPC.Intersoft.Database.Busqueda.IBusqueda, ByRef reg As CFileRow) As PocketPC.Intersoft.Errors.IErrorDesc Implements IFileIndexBase.BuscarAnterior
        Dim objError As New CErrorDesc
        Dim bIsOpen As Boolean
        Dim regIndex As CFileRow

        Try

            objError = BusquedaDicotomica(objBusqueda, regIndex)
            If objError.IsError Then Return objError

            bIsOpen = m_objFileDatos.EstaAbierto

            If bIsOpen = False Then
                objError = m_objFileDatos.AbrirFichero(True, FileMode.Open)
                If objError.IsError Then Return objError
            End If

            If Not regIndex Is Nothing Then

                objError = LeerRegistroDatos(reg, regIndex(CampoIndex.c_POS_PRIMERO))

            Else
                reg = Nothing
            End If

        Catch ex As Exception
            objError.Publish(ex)
        Finally
            If bIsOpen = False Then m_objFileDatos.CerrarFichero()
        End Try

        Return objError

    End Function

    ''' <summary>
    ''' Identical to BuscarPrimero except that it reads the record at the run's last position.
    ''' </summary>
    Public Function BuscarUltimo(ByVal objBusqueda As PocketPC.Intersoft.Database.Busqueda.IBusqueda, ByRef reg As CFileRow) As PocketPC.Intersoft.Errors.IErrorDesc Implements IFileIndexBase.BuscarUltimo
        Dim objError As New CErrorDesc
        Dim bIsOpen As Boolean
        Dim regIndex As CFileRow

        Try

            objError = BusquedaDicotomica(objBusqueda, regIndex)
            If objError.IsError Then Return objError

            bIsOpen = m_objFileDatos.EstaAbierto

            If bIsOpen = False Then
                objError = m_objFileDatos.AbrirFichero(True, FileMode.Open)
                If objError.IsError Then Return objError
            End If

            If Not regIndex Is Nothing Then
                objError = LeerRegistroDatos(reg, regIndex(CampoIndex.c_POS_ULTIMO))
            Else
                reg = Nothing
            End If

        Catch ex As Exception
            objError.Publish(ex)
        Finally
            If bIsOpen = False Then m_objFileDatos.CerrarFichero()
        End Try

        Return objError
    End Function

    ''' <summary>
    ''' Collects every data record in the key's run, in position order, into a fresh collection;
    ''' regs is replaced on every call, so earlier contents are never kept.
    ''' </summary>
    Public Function BuscarTodos(ByVal objBusqueda As PocketPC.Intersoft.Database.Busqueda.IBusqueda, ByRef regs As CFileRows) As PocketPC.Intersoft.Errors.IErrorDesc Implements IFileIndexBase.BuscarTodos
        Dim objError As New CErrorDesc
        Dim reg As CFileRow
        Dim regIndex As CFileRow
        Dim iPrimero As Integer
        Dim iUltimo As Integer
        Dim bIsOpen As Boolean
        Dim i As Integer

        Try

            If Not regs Is Nothing Then regs = Nothing
            regs = New CFileRows

            ' The lookup goes through the clustered index rather than calling BusquedaDicotomica
            ' directly.
            objError = m_DBIndex(0).BuscarPrimero(objBusqueda, regIndex)
            If objError.IsError Then Return objError

            bIsOpen = m_objFileDatos.EstaAbierto

            If bIsOpen = False Then
                objError = m_objFileDatos.AbrirFichero(False, FileMode.Open)
                If objError.IsError Then Return objError
            End If

            If Not regIndex Is Nothing Then
                iPrimero = regIndex(CampoIndex.c_POS_PRIMERO)
                iUltimo = regIndex(CampoIndex.c_POS_ULTIMO)

                ' The range is inclusive: a row with first 5 and last 7 reads records 5, 6 and 7.
                For i = iPrimero To iUltimo
                    objError = LeerRegistroDatos(reg, i)
                    ' On a read or add failure the method returns at once, leaving regs holding
                    ' only the records gathered so far.
                    If objError.IsError Then Return objError
                    objError = regs.Agregar(reg)
                    If objError.IsError Then Return objError
                Next i
            End If

        Catch ex As Exception
            objError.Publish(ex)
        Finally
            If bIsOpen = False Then m_objFileDatos.CerrarFichero()
        End Try

        Return objError
    End Function

    ''' <summary>
    ''' Counts the records in the key's run without reading them; a key with no index row counts as
    ''' 0, and a lookup error is thrown instead of returned.
    ''' </summary>
    Public Function NumeroRegistros(ByVal objBusqueda As PocketPC.Intersoft.Database.Busqueda.IBusqueda) As Integer
        Dim objError As New CErrorDesc
        Dim regIndex As CFileRow

        objError = m_DBIndex(0).BuscarPrimero(objBusqueda, regIndex)
        If objError.IsError Then Throw New Exception(objError.InnerException.Message)

        If regIndex Is Nothing Then
            Return 0
        Else
            ' For an index row with first 5 and last 7 this gives 7 - 5 + 1 = 3.
            Return regIndex(CampoIndex.c_POS_ULTIMO) - regIndex(CampoIndex.c_POS_PRIMERO) + 1
        End If

    End Function

    ''' <summary>
    ''' Closes only the index file; the data table's state is left as it is.
    ''' </summary>
    Public Sub Dispose() Implements IFileIndexBase.Dispose
        CerrarFichero()
    End Sub

    ''' <summary>
    ''' Rebuilds the index from scratch in one pass over the data table, stopping at the first
    ''' record read as empty text, then stamps the index as newer than the data file.
    ''' </summary>
    Public Function Regenerar(ByVal bForce As Boolean) As PocketPC.Intersoft.Errors.IErrorDesc Implements PocketPC.Intersoft.Database.IFileIndexBase.Regenerar
        Dim objError As New CErrorDesc
        Dim bIsOpen As Boolean
        Dim regIndex As CFileRow
        Dim strErr As String
        Dim strTxt As String
        Dim strCampoBusqueda As String
        Dim strCampoBusquedaAnt As String
        Dim dFechaOriginal As Date
        Dim idxReg As Integer

        strErr = "COrderedIndex:Regenerar"

        Try

            ' Paired with funcFinRegeneracionIndice in Finally, so the end notification also runs
            ' after failures and early returns.
            funcInicioRegeneracionIndice(Me)

            ' The index must be closed before BorrarFichero deletes it, since File.Delete fails on
            ' a file that is still open.
            MyBase.CerrarFichero()

            BorrarFichero()

            objError = AbrirFichero(True, FileMode.Open)
            If objError.IsError Then Return objError

            bIsOpen = m_objFileDatos.EstaAbierto

            If bIsOpen = False Then
                objError = m_objFileDatos.AbrirFichero(False, FileMode.Open)
                If objError.IsError Then Return objError
            End If

            idxReg = 0

            strTxt = Nothing

            ' A Nothing previous key marks the first data record, which always starts a new index
            ' row.
            strCampoBusquedaAnt = Nothing

            ' One row object is reused for every insert and update during the pass.
            objError = CrearFileRow(regIndex)
            If objError.IsError Then Return objError

            Do
                ' The data table must be a CFileReg, since records are read as raw text; any other
                ' type raises an invalid cast, which is caught and published below.
                objError = CType(m_objFileDatos, CFileReg).LeerAleatorio(idxReg, strTxt)
                If objError.IsError Then Return objError

                ' Empty text ends the pass, and the loop condition below tests the same thing.
                If strTxt.Length > 0 Then

                    ' A record shorter than m_iPosicion + m_iAncho makes Substring throw, which
                    ' ends the rebuild with that exception in the returned error.
                    strCampoBusqueda = strTxt.Substring(m_iPosicion, m_iAncho).Trim

                    regIndex(CampoIndex.c_CAMPO_BUSQUEDA) = strCampoBusqueda

                    If Not strCampoBusquedaAnt Is Nothing Then
                        ' Runs are built from consecutive records only: keys A, A, B at positions
                        ' 0, 1, 2 give rows (A, 0, 0) then (A, 0, 1) after the update, and then
                        ' (B, 2, 2).
                        If strCampoBusqueda <> strCampoBusquedaAnt Then
                            regIndex.Value(CampoIndex.c_POS_PRIMERO) = idxReg
                            regIndex.Value(CampoIndex.c_POS_ULTIMO) = idxReg
                            m_BusquedaCodigo.Valor = strCampoBusqueda

                            objError = InsertarOrdenado(regIndex, m_BusquedaCodigo, False)
                        Else
                            regIndex.Value(CampoIndex.c_POS_ULTIMO) = idxReg
                            ' The one-argument Modificar is the inherited overload; it stores the
                            ' run's new last position, not the two-argument version declared in
                            ' this class.
                            objError = Modificar(regIndex)
                        End If
                    Else
                        regIndex(CampoIndex.c_POS_PRIMERO) = idxReg
                        regIndex(CampoIndex.c_POS_ULTIMO) = idxReg
                        m_BusquedaCodigo.Valor = strCampoBusqueda
                        objError = InsertarOrdenado(regIndex, m_BusquedaCodigo, False)
                    End If

                    If objError.IsError Then Return objError

                    strCampoBusquedaAnt = strCampoBusqueda

                End If

                ' The position advances on every read, including the final empty one, so stored
                ' positions match the data table's record numbers.
                idxReg += 1

            Loop While strTxt.Length > 0

            MyBase.CerrarFichero()

            ' Setting the index write time one minute past the data file's makes the constructor's
            ' newer-than comparison false right after a rebuild, so the index is not rebuilt again
            ' until the data file changes.
            dFechaOriginal = System.IO.File.GetLastWriteTime(m_objFileDatos.Ruta)
            dFechaOriginal = dFechaOriginal.AddMinutes(1)

            objError = SetFecha(dFechaOriginal, CFileReg.eFechaFile.eFechaEscritura)

        Catch ex As Exception
            objError.Publish(ex, strErr)
        Finally
            ' The data table is closed only if this method opened it, while the index is closed
            ' unconditionally, whatever state it was in.
            If bIsOpen = False Then m_objFileDatos.CerrarFichero()
            MyBase.CerrarFichero()
            funcFinRegeneracionIndice(Me)
        End Try

        Return objError
    End Function

    Public Function ActualizaIndexExterno() As Boolean Implements PocketPC.Intersoft.Database.IFileIndexBase.ActualizaIndexExterno
        Dim bActualizado As Boolean = True
        Return bActualizado
    End Function

End Class
End Namespace
