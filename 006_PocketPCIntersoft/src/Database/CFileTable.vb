' Turns the string-record file handled by CFileReg into a table of typed rows: the columns in
' m_Columnas describe fixed-width fields, and rows go in and out as CFileRow objects built from,
' or flattened to, the record string. Each write changes the data file through the base class
' first, and only on success passes the same row on to the secondary indexes in m_DBIndex so they
' keep in step. A failure at any step stops the sequence and comes back as an IErrorDesc rather
' than an exception. Reads build a CFileRow from the buffer the base returns and stamp it with its
' record position, which later updates and deletes rely on. Opening, closing and deleting handle
' the data file before the index files, and rebuilding the indexes requires m_FileStream to be
' Nothing.
Option Strict Off
Option Explicit On 
Imports System
Imports System.IO
Imports PocketPC.Intersoft.IO
Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.CEWinAPI
Imports PocketPC.Intersoft.CEWinAPI.SystemServices
Imports PocketPC.Intersoft.Database
Imports PocketPC.Intersoft.Database.Busqueda

Namespace Database
''' -----------------------------------------------------------------------------
''' <summary>
'''     Clase CFileTable.
''' </summary>
''' <remarks>
'''     Clase CFileTable
''' </remarks>
''' -----------------------------------------------------------------------------
    Public Class CFileTable
        Inherits CFileReg
#Region "Constantes"

#End Region 'Constantes

#Region "Eventos"
        ''' <param name="objIndex">Indice que se ha terminado de generar</param>
        Public Delegate Sub del_FinRegeneracionIndice(ByVal objIndex As IFileIndexBase)
        ''' <param name="objIndex">Indice que se ha empezado a generar</param>
        Public Delegate Sub del_InicioRegeneracionIndice(ByVal objIndex As IFileIndexBase)
        ''' <param name="objIndex">Indice que se esta generando</param>
        ''' <param name="NumRegistro">Registro tratado</param>
        Public Delegate Sub del_ProcesoRegeneracionIndice(ByVal objIndex As IFileIndexBase, ByVal NumRegistro As Integer)

        ''' <remarks>Evento que indica que ha comenzado la regeneracion de un indice</remarks>
        Public Event InicioRegeneracionIndice As del_InicioRegeneracionIndice
        ''' <remarks>Evento que indica que ha terminado la regeneracion de un indice</remarks>
        Public Event FinRegeneracionIndice As del_FinRegeneracionIndice
        ''' <remarks>Evento que indica que se ha tratado un registro al calculo del indice</remarks>
        Public Event ProcesoRegeneracionIndice As del_ProcesoRegeneracionIndice
#End Region 'Eventos

#Region "Variables"
        ''' <summary>
        ''' Record layout: each CFileColumn carries its width (Ancho) and offset (Posicion). The row
        ''' operations refuse to run while this is Nothing and return an assertion error instead.
        ''' </summary>
        Protected m_Columnas() As CFileColumn = Nothing
        ''' <summary>
        ''' Secondary indexes kept in step with the data file; Nothing means the table has no
        ''' indexes, and every loop in this class skips Nothing slots inside the array.
        ''' </summary>
        Protected m_DBIndex() As IFileIndexBase
        Protected m_cFileRow As CFileRow
#End Region 'Variables

#Region "Propiedades"

#Region "Interface"
        ''' <value>Número de registros activos</value>
        ''' <returns>Devuelve el número de registros en el fichero</returns>
        Public ReadOnly Property NumRegistros() As Object
            Get
                ' m_NumRegs comes from the base class and is handed out boxed as Object, so
                ' callers have to convert it back to a number.
                Return CType(m_NumRegs, Object)
            End Get
        End Property

        ''' <param name="index">Indice de la columna</param>
        ''' <value>Columna a la que referirnos</value>
        ''' <returns>Devuelve la columna referenciada por un indice</returns>
        Default Public ReadOnly Property Columna(ByVal index As Integer) As CFileColumn
            Get
                Dim tmp As CFileColumn

                ' There is no bounds check, so an index outside m_Columnas, or a table whose
                ' columns are still Nothing, raises the runtime exception straight to the caller
                ' instead of returning an IErrorDesc.
                tmp = CType(m_Columnas(index), CFileColumn)
                Return tmp
            End Get
        End Property

        ''' <value>Columnas que componen la tabla</value>
        ''' <returns>Devuelve las columnas que componen la tabla</returns>
        Public ReadOnly Property Columnas() As CFileColumn()
            Get
                Return CType(m_Columnas, CFileColumn())
            End Get
        End Property
#End Region 'Interface

#Region "Implementation"
        Public ReadOnly Property Index() As IFileIndexBase()
            Get
                ' Entries may be Nothing, just as the loops in this class allow.
                Return CType(m_DBIndex, IFileIndexBase())
            End Get
        End Property

#End Region 'Implementation

#End Region 'Propiedades

        Public Sub New(ByVal FileDir As String, ByVal FileName As String, ByVal Extension As String, ByVal bEncrypt As Boolean)
            MyBase.New(FileDir, FileName, Extension, bEncrypt, True)
        End Sub

        ''' <summary>
        ''' Visual Basic lets only the declaring class raise its events, so these protected wrappers
        ''' are how derived classes signal the start, progress and end of an index rebuild.
        ''' </summary>
        Protected Sub funcInicioRegeneracionIndice(ByVal objIndex As IFileIndexBase)
            RaiseEvent InicioRegeneracionIndice(objIndex)
        End Sub

        Protected Sub funcProcesoRegeneracionIndice(ByVal objIndex As IFileIndexBase, ByVal NumRegistro As Integer)
            RaiseEvent ProcesoRegeneracionIndice(objIndex, NumRegistro)
        End Sub

        Protected Sub funcFinRegeneracionIndice(ByVal objIndex As IFileIndexBase)
            RaiseEvent FinRegeneracionIndice(objIndex)
        End Sub

        ''' <summary>
        ''' Produces a new row shaped by the current columns and holding no record buffer. A row the
        ''' caller held in FileRow is dropped first, and when the column check fails FileRow is left
        ''' untouched.
        ''' </summary>
        Public Overloads Function CrearFileRow(ByRef FileRow As CFileRow) As IErrorDesc
            Dim eDesc As New CErrorDesc
            Const NOM_FUNC As String = "CFileTable::CrearFileRow()"

            ' The early return is taken when NotAssert reports that the condition does not hold;
            ' most methods below open with the same guard.
            If eDesc.NotAssert((Not m_Columnas Is Nothing), "(m_Columnas is Nothing) = False", NOM_FUNC) Then
                CrearFileRow = eDesc
                Return CrearFileRow
            End If

            Try
                If Not FileRow Is Nothing Then
                    FileRow = Nothing
                End If

                FileRow = New CFileRow(Nombre, m_Columnas)

            Catch ex As System.Exception
                eDesc.Publish(ex, NOM_FUNC)
            End Try

            CrearFileRow = eDesc
        End Function

        ''' <summary>
        ''' Adds the Ancho of the columns the loop visits into Tamano, starting from zero. Tamano is
        ''' only meaningful when the returned descriptor shows no error, because an exception part
        ''' way through leaves a partial sum.
        ''' </summary>
        Protected Function TamanoRegistro(ByRef Tamano As Integer) As IErrorDesc
            Dim eDesc As New CErrorDesc
            Const NOM_FUNC As String = "CFileTable::TamanoRegistro()"


            Dim i As Integer
            Dim oColumna As CFileColumn

            If eDesc.NotAssert((Not m_Columnas Is Nothing), "(m_Columnas is Nothing) = False", NOM_FUNC) Then
                TamanoRegistro = eDesc
                Return TamanoRegistro
            End If

            Try
                Tamano = 0

                For i = 0 To m_Columnas.GetUpperBound(0) - 1
                    oColumna = CType(m_Columnas(i), CFileColumn)
                    Tamano += oColumna.Ancho
                Next

            Catch ex As System.Exception
                eDesc.Publish(ex, NOM_FUNC)
            End Try

            TamanoRegistro = eDesc
        End Function

        ''' <summary>
        ''' Walks the columns with a running offset PosActual and compares it with each visited
        ''' column's Posicion. With bModificar True, a mismatched column is replaced at the computed
        ''' offset; with False, the mismatch throws and ends up published in the returned
        ''' descriptor. For example, if the first column is 5 wide, a second column declared at 7 is
        ''' rebuilt at 5.
        ''' </summary>
        Protected Function RevisarPosicionColumnas(Optional ByVal bModificar As Boolean = True) As IErrorDesc
            Dim eDesc As New CErrorDesc
            Const NOM_FUNC As String = "CFileTable::RevisarPosicionColumnas()"


            Dim i As Integer
            Dim oColumna As CFileColumn
            Dim PosActual As Integer

            If eDesc.NotAssert((Not m_Columnas Is Nothing), "(m_Columnas is Nothing) = False", NOM_FUNC) Then
                RevisarPosicionColumnas = eDesc
                Return RevisarPosicionColumnas
            End If

            Try
                PosActual = 0

                For i = 0 To m_Columnas.GetUpperBound(0) - 1
                    oColumna = CType(m_Columnas(i), CFileColumn)

                    If Not oColumna.Posicion = PosActual Then
                        If Not bModificar Then
                            Throw New System.Exception("La columna con indice: '" & CStr(i) & "' esta mal definida")
                        End If

                        ' The column is rebuilt rather than edited, with index i and the computed
                        ' offset, so any reference to the old column object held elsewhere keeps
                        ' the stale position.
                        m_Columnas(i) = New CFileColumn(i, PosActual, oColumna.Ancho, oColumna.Tipo, oColumna.Obligatorio, oColumna.ValorPorDefecto, oColumna.Alineacion)

                        oColumna = Nothing
                    End If

                    ' The width is read back from the array slot, so the offset uses the column as
                    ' it now stands, including the replacement if one was made.
                    PosActual += m_Columnas(i).Ancho
                Next
            Catch ex As System.Exception
                eDesc.Publish(ex, NOM_FUNC)
            End Try

            RevisarPosicionColumnas = eDesc
        End Function

        ''' <summary>
        ''' Base resources are released first. Index objects are then disposed and their slots
        ''' cleared, while column slots are only set to Nothing and the arrays themselves stay
        ''' allocated.
        ''' </summary>
        Public Overrides Sub Dispose()
            MyBase.Dispose()

            'Liberar objetos
            Dim i As Integer
            If Not m_DBIndex Is Nothing Then
                For i = 0 To m_DBIndex.GetUpperBound(0) - 1
                    If Not m_DBIndex(CInt(i)) Is Nothing Then
                        m_DBIndex(CInt(i)).Dispose()
                        m_DBIndex(CInt(i)) = Nothing
                    End If
                Next
            End If
            If Not m_Columnas Is Nothing Then
                For i = 0 To m_Columnas.GetUpperBound(0) - 1
                    m_Columnas(CInt(i)) = Nothing
                Next
            End If
        End Sub

#Region "Modificacion"
        ''' <summary>
        ''' Appends the row's string form to the data file, records in dr.Posicion where the base
        ''' placed it, then adds the row to the indexes. Posicion is set before the index calls, so
        ''' the row handed to them already carries its position. An index failure returns at once,
        ''' and the appended record stays in the file.
        ''' </summary>
        Public Overloads Function AgregarAlFinal(ByVal dr As CFileRow) As IErrorDesc
            Dim eDesc As New CErrorDesc
            Const NOM_FUNC As String = "CFileTable::AgregarAlFinal()"
            If eDesc.NotAssert((Not m_Columnas Is Nothing), "(m_Columnas is Nothing) = False", NOM_FUNC) Then
                AgregarAlFinal = eDesc
                Return AgregarAlFinal
            End If

            Dim i As Integer
            Dim PosReg As Integer
            Try
                ' The inherited string overload does the write and hands back in PosReg where the
                ' record landed.
                eDesc = CType(AgregarAlFinal(dr.ToString, PosReg), CErrorDesc)

                If eDesc.IsError() Then
                    AgregarAlFinal = eDesc
                    Exit Function
                End If

                dr.Posicion = PosReg

                If Not m_DBIndex Is Nothing Then
                    For i = 0 To m_DBIndex.GetUpperBound(0) - 1
                        If Not m_DBIndex(CInt(i)) Is Nothing Then
                            eDesc = CType(m_DBIndex(CInt(i)).Anadir(dr), CErrorDesc)

                            If eDesc.IsError() Then
                                AgregarAlFinal = eDesc
                                Exit Function
                            End If
                        End If
                    Next
                End If
            Catch ex As System.Exception
                eDesc.Publish(ex, NOM_FUNC)
            End Try

            AgregarAlFinal = eDesc
        End Function

        Public Overloads Function Insertar(ByVal dr As CFileRow, ByVal PosRegistro As Integer) As IErrorDesc
            Dim eDesc As New CErrorDesc
            Const NOM_FUNC As String = "CFileTable::Insertar()"
            If eDesc.NotAssert((Not m_Columnas Is Nothing), "(m_Columnas is Nothing) = False", NOM_FUNC) Then
                Insertar = eDesc
                Return Insertar
            End If

            Dim i As Integer

            Try
                ' The base call receives an offset measured in slots of m_TamanoReg plus two: with
                ' m_TamanoReg 20, record 3 starts at 3 * 22 = 66, while dr.Posicion keeps the
                ' record number 3 itself.
                eDesc = CType(Insertar(dr.ToString, PosRegistro * (m_TamanoReg + 2)), CErrorDesc)

                If eDesc.IsError() Then
                    Insertar = eDesc
                    Exit Function
                End If
                dr.Posicion = PosRegistro

                If Not m_DBIndex Is Nothing Then
                    For i = 0 To m_DBIndex.GetUpperBound(0) - 1
                        If Not m_DBIndex(CInt(i)) Is Nothing Then
                            eDesc = CType(m_DBIndex(CInt(i)).Anadir(dr), CErrorDesc)

                            If eDesc.IsError() Then
                                Insertar = eDesc
                                Exit Function
                            End If
                        End If
                    Next
                End If
            Catch ex As System.Exception
                eDesc.Publish(ex, NOM_FUNC)
            End Try

            Insertar = eDesc
        End Function

        ''' <summary>
        ''' Lets the base place the record in the order defined by objBusqueda, honouring
        ''' PermitirDuplicados. It then stamps dr with the position the base reports and adds the
        ''' row to the indexes, stopping at the first failing one.
        ''' </summary>
        Public Overloads Function InsertarOrdenado(ByVal dr As CFileRow, ByVal objBusqueda As IBusqueda, Optional ByVal PermitirDuplicados As Boolean = False) As IErrorDesc
            Dim eDesc As New CErrorDesc
            Const NOM_FUNC As String = "CFileTable::InsertarOrdenado()"
            If eDesc.NotAssert((Not m_Columnas Is Nothing), "(m_Columnas is Nothing) = False", NOM_FUNC) Then
                InsertarOrdenado = eDesc
                Return InsertarOrdenado
            End If

            Dim i As Integer
            Dim PosReg As Integer
            Try
                eDesc = CType(InsertarOrdenado(dr.ToString, objBusqueda, PosReg, PermitirDuplicados), CErrorDesc)

                If eDesc.IsError() Then
                    InsertarOrdenado = eDesc
                    Exit Function
                End If
                dr.Posicion = PosReg

                If Not m_DBIndex Is Nothing Then
                    For i = 0 To m_DBIndex.GetUpperBound(0) - 1
                        If Not m_DBIndex(CInt(i)) Is Nothing Then
                            eDesc = CType(m_DBIndex(CInt(i)).Anadir(dr), CErrorDesc)

                            If eDesc.IsError() Then
                                InsertarOrdenado = eDesc
                                Exit Function
                            End If
                        End If
                    Next
                End If
            Catch ex As System.Exception
                eDesc.Publish(ex, NOM_FUNC)
            End Try

            InsertarOrdenado = eDesc
        End Function

        ''' <summary>
        ''' Deletes the data record at dr.Posicion first and only then removes dr from the indexes.
        ''' If an index fails, the file record is already gone and dr keeps its old position.
        ''' </summary>
        Public Overloads Function Borrar(ByVal dr As CFileRow) As IErrorDesc
            Dim eDesc As New CErrorDesc
            Const NOM_FUNC As String = "CFileTable::Borrar()"
            If eDesc.NotAssert((Not m_Columnas Is Nothing), "(m_Columnas is Nothing) = False", NOM_FUNC) Then
                Borrar = eDesc
                Return Borrar
            End If

            Dim i As Integer
            Try
                eDesc = CType(MyBase.Borrar(dr.Posicion), CErrorDesc)

                If eDesc.IsError() Then
                    Borrar = eDesc
                    Exit Function
                End If

                If Not m_DBIndex Is Nothing Then
                    For i = 0 To m_DBIndex.GetUpperBound(0) - 1
                        If Not m_DBIndex(CInt(i)) Is Nothing Then
                            eDesc = CType(m_DBIndex(CInt(i)).Borrar(dr), CErrorDesc)

                            If eDesc.IsError() Then
                                Borrar = eDesc
                                Exit Function
                            End If
                        End If
                    Next
                End If

                dr.Posicion = -1 'Invalidar el registro
            Catch ex As System.Exception
                eDesc.Publish(ex, NOM_FUNC)
            End Try

            Borrar = eDesc
        End Function

        ''' <summary>
        ''' Reads the raw record at Pos and turns it into a row stamped with that position. An empty
        ''' buffer is not an error: dr comes back Nothing with a clean descriptor, so callers must
        ''' test dr as well as the descriptor.
        ''' </summary>
        Public Function LeerAleatorio(ByVal Pos As Integer, ByRef dr As CFileRow) As IErrorDesc
            Dim eDesc As New CErrorDesc
            Const NOM_FUNC As String = "CFileTable::LeerAleatorio(@int)"
            ' Puts the requested position into the reported function name, so Pos 12 gives
            ' CFileTable::LeerAleatorio(12) and error messages show which record failed.
            Dim NOM_FUNC_F As String = NOM_FUNC.Replace("@int", CStr(Pos))

            If eDesc.NotAssert((Not m_Columnas Is Nothing), "(m_Columnas is Nothing) = False", NOM_FUNC_F) Then
                LeerAleatorio = eDesc
                Return LeerAleatorio
            End If

            Dim Buffer As String

            Try
                If Not dr Is Nothing Then
                    dr = Nothing
                End If

                eDesc = CType(MyBase.LeerAleatorio(Pos, Buffer), CErrorDesc)

                If eDesc.IsError() Then
                    LeerAleatorio = eDesc
                    Exit Function
                End If

                If Buffer.Length > 0 Then
                    dr = New CFileRow(Nombre, m_Columnas, Buffer)

                    dr.Posicion = Pos
                End If
            Catch ex As System.Exception
                eDesc.Publish(ex, NOM_FUNC_F)
            End Try

            LeerAleatorio = eDesc
        End Function

        ''' <summary>
        ''' Indexes are updated only when one of them answers True to ActualizaIndexExterno, and the
        ''' scan stops at the first such index. In that case the old row must be read before the
        ''' write overwrites it, because the indexes' Modificar takes both the old and the new row.
        ''' When no index asks, the write goes ahead and the indexes are left alone.
        ''' </summary>
        Public Overloads Function Modificar(ByVal dr As CFileRow) As IErrorDesc
            Dim eDesc As New CErrorDesc
            Const NOM_FUNC As String = "CFileTable::Modificar()"
            If eDesc.NotAssert((Not m_Columnas Is Nothing), "(m_Columnas is Nothing) = False", NOM_FUNC) Then
                Modificar = eDesc
                Return Modificar
            End If

            Dim dr_old As CFileRow

            Dim j As Integer
            Dim i As Integer
            Dim bMirarIndices As Boolean = False
            Try
                If Not m_DBIndex Is Nothing Then
                    'Algun indice necesita regenerarse?
                    For j = 0 To m_DBIndex.GetUpperBound(0) - 1
                        If Not m_DBIndex(CInt(j)) Is Nothing Then
                            bMirarIndices = m_DBIndex(CInt(j)).ActualizaIndexExterno()

                            If bMirarIndices Then
                                Exit For
                            End If
                        End If
                    Next

                    'Leer el registro antiguo
                    If bMirarIndices Then
                        ' Goes through this class's LeerAleatorio, so dr_old is Nothing if the
                        ' stored record is empty.
                        eDesc = CType(LeerAleatorio(dr.Posicion, dr_old), CErrorDesc)

                        If eDesc.IsError() Then
                            Modificar = eDesc
                            Exit Function
                        End If
                    End If
                End If

                ' Overwrites the record at the row's own position with its string form, so
                ' dr.Posicion must come from an earlier read or write.
                eDesc = CType(Modificar(dr.Posicion, dr.ToString), CErrorDesc)

                If eDesc.IsError() Then
                    Modificar = eDesc
                    Exit Function
                End If

                ' A failed data write has already returned above, so the indexes are only touched
                ' once the file holds the new values.
                If bMirarIndices Then
                    For i = 0 To m_DBIndex.GetUpperBound(0) - 1
                        If Not m_DBIndex(CInt(i)) Is Nothing Then
                            eDesc = CType(m_DBIndex(CInt(i)).Modificar(dr_old, dr), CErrorDesc)

                            If eDesc.IsError() Then
                                Modificar = eDesc
                                Exit Function
                            End If
                        End If
                    Next
                End If
            Catch ex As System.Exception
                eDesc.Publish(ex, NOM_FUNC)
            End Try

            Modificar = eDesc
        End Function
#End Region 'Modificacion

#Region "Lectura"
        ''' <summary>
        ''' A row passed in is replaced by the result; the search covers the whole file whatever
        ''' row is passed.
        ''' </summary>
        Public Overloads Function BusquedaDicotomica(ByVal objBusqueda As IBusqueda, ByRef dr As CFileRow) As IErrorDesc
            Dim eDesc As New CErrorDesc
            Const NOM_FUNC As String = "CFileTable::BusquedaDicotomica()"
            If eDesc.NotAssert((Not m_Columnas Is Nothing), "(m_Columnas is Nothing) = False", NOM_FUNC) Then
                BusquedaDicotomica = eDesc
                Return BusquedaDicotomica
            End If

            Dim Encontrado As Boolean
            Dim Buffer As String
            Dim PosReg As Integer

            Try
                ' A row passed in gives its Posicion to the base search as the starting PosReg and
                ' is then cleared; without a row the search gets 0.
                If Not dr Is Nothing Then
                    PosReg = dr.Posicion
                    dr = Nothing
                Else
                    PosReg = 0
                End If

                ' PosReg is passed along and read again afterwards to stamp the row that was
                ' found.
                eDesc = CType(BusquedaDicotomica(objBusqueda, Buffer, PosReg, Encontrado), CErrorDesc)

                If eDesc.IsError() Then
                    BusquedaDicotomica = eDesc
                    Exit Function
                End If

                ' A row is built only when the base reports a match and returned a non-empty
                ' buffer; otherwise dr stays Nothing and no error is raised.
                If Encontrado AndAlso Buffer.Length > 0 Then
                    dr = New CFileRow(Nombre, m_Columnas, Buffer)

                    dr.Posicion = PosReg
                End If
            Catch ex As System.Exception
                eDesc.Publish(ex, NOM_FUNC)
            End Try

            BusquedaDicotomica = eDesc
        End Function

        Public Overloads Function BusquedaSecuencial(ByVal objBusqueda As IBusqueda, ByRef dr As CFileRow, Optional ByVal bAscendente As Boolean = True) As IErrorDesc
            Dim eDesc As New CErrorDesc
            Const NOM_FUNC As String = "CFileTable::BusquedaSecuencial()"
            If eDesc.NotAssert((Not m_Columnas Is Nothing), "(m_Columnas is Nothing) = False", NOM_FUNC) Then
                BusquedaSecuencial = eDesc
                Return BusquedaSecuencial
            End If

            Dim Encontrado As Boolean
            Dim Buffer As String
            Dim PosReg As Integer

            Try
                ' Resumes next to the row passed in: with the row at 4, the search starts at 5
                ' going forward or at 3 going backward. Without a row it starts at 0 in either
                ' direction.
                If Not dr Is Nothing Then
                    If bAscendente Then
                        PosReg = dr.Posicion + 1
                    Else
                        PosReg = dr.Posicion - 1
                    End If

                    dr = Nothing
                Else
                    PosReg = 0
                End If

                eDesc = CType(BusquedaSecuencial(objBusqueda, Buffer, PosReg, Encontrado, bAscendente), CErrorDesc)

                If eDesc.IsError() Then
                    BusquedaSecuencial = eDesc
                    Exit Function
                End If

                ' Unlike BusquedaDicotomica, the row is built whenever the buffer is non-empty,
                ' and Encontrado is not consulted.
                If Buffer.Length > 0 Then
                    dr = New CFileRow(Nombre, m_Columnas, Buffer)

                    dr.Posicion = PosReg
                End If
            Catch ex As System.Exception
                eDesc.Publish(ex, NOM_FUNC)
            End Try

            BusquedaSecuencial = eDesc
        End Function
#End Region 'Lectura

#Region "Indices"
        ''' <summary>
        ''' Rebuilds the indexes and requires m_FileStream to be Nothing first. With Forzar, the
        ''' index files are closed and deleted before regeneration, and any failing step stops the
        ''' rebuild and is returned.
        ''' </summary>
        Public Function RehacerIndices(ByVal Forzar As Boolean) As IErrorDesc
            Dim eDesc As New CErrorDesc
            Const NOM_FUNC As String = "CFileTable::RehacerIndices(@Bool)"
            Dim NOM_FUNC_F As String = NOM_FUNC.Replace("@Bool", CStr(Forzar))
            If eDesc.NotAssert(m_FileStream Is Nothing, "(m_fileStream is Nothing) = True", NOM_FUNC_F) Then
                RehacerIndices = eDesc
                Return RehacerIndices
            End If

            Dim i As Integer
            Try
                'Borrar Ficheros Indices
                If Forzar AndAlso Not m_DBIndex Is Nothing Then
                    For i = 0 To m_DBIndex.GetUpperBound(0) - 1
                        If Not m_DBIndex(CInt(i)) Is Nothing Then
                            eDesc = CType(m_DBIndex(CInt(i)).CerrarFichero(), CErrorDesc)

                            If eDesc.IsError() Then
                                RehacerIndices = eDesc
                                Exit Function
                            End If

                            eDesc = CType(m_DBIndex(CInt(i)).BorrarFichero(), CErrorDesc)

                            If eDesc.IsError() Then
                                RehacerIndices = eDesc
                                Exit Function
                            End If
                        End If
                    Next
                End If

                'Regenerar los indices
                If Not m_DBIndex Is Nothing Then
                    For i = 0 To m_DBIndex.GetUpperBound(0) - 1
                        If Not m_DBIndex(CInt(i)) Is Nothing Then
                            ' Regenerar receives Forzar as well, so a forced rebuild is also
                            ' requested from the index itself after its files were removed.
                            eDesc = CType(m_DBIndex(CInt(i)).Regenerar(Forzar), CErrorDesc)

                            If eDesc.IsError() Then
                                RehacerIndices = eDesc
                                Exit Function
                            End If
                        End If
                    Next
                End If
            Catch ex As System.Exception
                eDesc.Publish(ex, NOM_FUNC_F)
            End Try

            RehacerIndices = eDesc
        End Function
#End Region 'Indices

#Region "Manejo ficheros"
        ''' <summary>
        ''' Opens the data file with ModoApertura, then the indexes with OpenOrCreate whatever mode
        ''' was asked for; bOpenIndex False leaves the indexes closed. Unlike the row methods, no
        ''' columns are required. If an index fails to open, the data file and the indexes already
        ''' opened stay open.
        ''' </summary>
        Public Overloads Function AbrirFichero(Optional ByVal bOpenIndex As Boolean = True, Optional ByVal ModoApertura As FileMode = FileMode.OpenOrCreate) As IErrorDesc
            Dim eDesc As New CErrorDesc
            eDesc = CType(MyBase.AbrirFichero(ModoApertura), CErrorDesc)

            If eDesc.IsError() Then
                AbrirFichero = eDesc
                Exit Function
            End If

            If bOpenIndex AndAlso Not m_DBIndex Is Nothing Then
                Dim i As Integer
                For i = 0 To m_DBIndex.GetUpperBound(0) - 1
                    If Not m_DBIndex(CInt(i)) Is Nothing Then
                        eDesc = CType(m_DBIndex(CInt(i)).AbrirFichero(FileMode.OpenOrCreate), CErrorDesc)

                        If eDesc.IsError() Then
                            AbrirFichero = eDesc
                            Exit Function
                        End If
                    End If
                Next
            End If

            AbrirFichero = eDesc
        End Function

        ''' <summary>
        ''' The data file is closed first. If that fails the indexes are left open, and a failing
        ''' index leaves the ones after it open.
        ''' </summary>
        Public Overrides Function CerrarFichero() As IErrorDesc
            Dim eDesc As New CErrorDesc
            eDesc = CType(MyBase.CerrarFichero, CErrorDesc)

            If eDesc.IsError() Then
                CerrarFichero = eDesc
                Exit Function
            End If

            If Not m_DBIndex Is Nothing Then
                Dim i As Integer
                For i = 0 To m_DBIndex.GetUpperBound(0) - 1
                    If Not m_DBIndex(CInt(i)) Is Nothing Then
                        eDesc = CType(m_DBIndex(CInt(i)).CerrarFichero(), CErrorDesc)

                        If eDesc.IsError() Then
                            CerrarFichero = eDesc
                            Exit Function
                        End If
                    End If
                Next
            End If

            CerrarFichero = eDesc
        End Function

        ''' <summary>
        ''' Deletes the data file before the index files; a failure at any step leaves the files not
        ''' yet reached in place.
        ''' </summary>
        Public Overrides Function BorrarFichero() As IErrorDesc
            Dim eDesc As New CErrorDesc

            eDesc = CType(MyBase.BorrarFichero, CErrorDesc)

            If eDesc.IsError() Then
                BorrarFichero = eDesc
                Exit Function
            End If

            If Not m_DBIndex Is Nothing Then
                Dim i As Integer
                For i = 0 To m_DBIndex.GetUpperBound(0) - 1
                    If Not m_DBIndex(CInt(i)) Is Nothing Then
                        eDesc = CType(m_DBIndex(CInt(i)).BorrarFichero(), CErrorDesc)

                        If eDesc.IsError() Then
                            BorrarFichero = eDesc
                            Exit Function
                        End If
                    End If
                Next
            End If

            BorrarFichero = eDesc
        End Function
#End Region 'Manejo ficheros
    End Class
End Namespace
