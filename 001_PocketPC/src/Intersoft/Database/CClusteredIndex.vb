' Serves as a clustered index over a CFileTable, using the table's own row order as the key order,
' so there is no separate index file and the file-maintenance and key-walk members just return a
' new CErrorDesc without doing anything. Lookups start with the table's BusquedaDicotomica, which
' lands on one matching row. They then read neighbouring rows with LeerAleatorio while
' IBusqueda.Comparar returns 0, to reach the edge of the run of matches. The position of the
' current match is kept in m_RegEncontrado, so BuscarSiguiente and BuscarAnterior only return rows
' after BuscarPrimero or BuscarUltimo has set it.
Imports System.IO
Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.Database.Busqueda
Namespace Intersoft.Database
Public Class CClusteredIndex
    Implements IFileIndexBase, IDisposable
    '-----------------------------------------------------------------------------------------------
    'Indice clustered

    Protected m_RegEncontrado As Int32
    Protected m_DBTable As CFileTable

    'Constructores
    Public Sub New(ByVal DBTable As CFileTable)
        Me.m_DBTable = DBTable
        m_RegEncontrado = -1
    End Sub

    ''' <summary>
    ''' Like the other file and key members down to Regenerar, this does no work and returns a new
    ''' CErrorDesc with nothing published in it.
    ''' </summary>
    Public Function AbrirFichero(Optional ByVal ModoApertura As FileMode = FileMode.OpenOrCreate) As PocketPC.Intersoft.Errors.IErrorDesc Implements PocketPC.Intersoft.Database.IFileIndexBase.AbrirFichero
        Dim o As New PocketPC.Intersoft.Errors.CErrorDesc
        Return o
    End Function

    Public Function BorrarFichero() As PocketPC.Intersoft.Errors.IErrorDesc Implements PocketPC.Intersoft.Database.IFileIndexBase.BorrarFichero
        Dim o As New PocketPC.Intersoft.Errors.CErrorDesc
        Return o
    End Function


    Public Function Anadir(ByVal dr As CFileRow) As PocketPC.Intersoft.Errors.IErrorDesc Implements PocketPC.Intersoft.Database.IFileIndexBase.Anadir
        Dim o As New PocketPC.Intersoft.Errors.CErrorDesc
        Return o
    End Function

    Public Function Borrar(ByVal dr As CFileRow) As PocketPC.Intersoft.Errors.IErrorDesc Implements PocketPC.Intersoft.Database.IFileIndexBase.Borrar
        Dim o As New PocketPC.Intersoft.Errors.CErrorDesc
        Return o
    End Function


    Public Function BuscarAnteriorClave(ByRef strClave As String) As PocketPC.Intersoft.Errors.IErrorDesc Implements PocketPC.Intersoft.Database.IFileIndexBase.BuscarAnteriorClave
        Dim o As New PocketPC.Intersoft.Errors.CErrorDesc
        Return o
    End Function

    Public Function BuscarPrimeraClave(ByRef strClave As String) As PocketPC.Intersoft.Errors.IErrorDesc Implements PocketPC.Intersoft.Database.IFileIndexBase.BuscarPrimeraClave
        Dim o As New PocketPC.Intersoft.Errors.CErrorDesc
        Return o
    End Function
    Public Function BuscarSiguienteClave(ByRef strClave As String) As PocketPC.Intersoft.Errors.IErrorDesc Implements PocketPC.Intersoft.Database.IFileIndexBase.BuscarSiguienteClave
        Dim o As New PocketPC.Intersoft.Errors.CErrorDesc
        Return o
    End Function

    Public Function BuscarUltimaClave(ByRef strClave As String) As PocketPC.Intersoft.Errors.IErrorDesc Implements PocketPC.Intersoft.Database.IFileIndexBase.BuscarUltimaClave
        Dim o As New PocketPC.Intersoft.Errors.CErrorDesc
        Return o
    End Function

    Public Function CerrarFichero() As PocketPC.Intersoft.Errors.IErrorDesc Implements PocketPC.Intersoft.Database.IFileIndexBase.CerrarFichero
        Dim o As New PocketPC.Intersoft.Errors.CErrorDesc
        Return o
    End Function


    Public Function Modificar(ByVal drAntiguo As CFileRow, ByVal drNuevo As CFileRow) As PocketPC.Intersoft.Errors.IErrorDesc Implements PocketPC.Intersoft.Database.IFileIndexBase.Modificar
        Dim o As New PocketPC.Intersoft.Errors.CErrorDesc
        Return o
    End Function


    Public Function Regenerar(ByVal bForce As Boolean) As PocketPC.Intersoft.Errors.IErrorDesc Implements PocketPC.Intersoft.Database.IFileIndexBase.Regenerar
        Dim o As New PocketPC.Intersoft.Errors.CErrorDesc
        Return o
    End Function


    ''' <summary>
    ''' Finds the lowest-positioned row matching objBusqueda, returns it in reg and moves the cursor
    ''' there. Example: matches sit at positions 4 to 7 and the dichotomic search lands on 6. The
    ''' walk reads 5 (match, cursor 5), then 4 (match, cursor 4), then 3 (no match) and stops,
    ''' leaving reg as row 4 and m_RegEncontrado = 4.
    ''' </summary>
    Public Function BuscarPrimero(ByVal objBusqueda As IBusqueda, ByRef reg As CFileRow) As IErrorDesc
        Dim o As New CErrorDesc
        Dim bCortar As Boolean
        Dim regLeido As CFileRow
        Dim iPosBuscada As Integer
        Dim strReg As String

        Try
            ' strReg receives the text of the row found and iPosBuscada its position; a False
            ' bCortar is handled below as no match.
            o = m_DBTable.BusquedaDicotomica(objBusqueda, strReg, iPosBuscada, bCortar)
            If o.IsError Then Return o

            If reg IsNot Nothing Then
                reg = Nothing
            End If

            ' No match: the cursor is reset so a following BuscarSiguiente returns Nothing.
            If bCortar = False Then
                m_RegEncontrado = -1
                reg = Nothing
            Else
                ' An empty row text counts as no match, even when bCortar came back True.
                If strReg.Length > 0 Then
                    reg = New CFileRow(m_DBTable.Nombre, m_DBTable.Columnas, strReg)
                    reg.Posicion = iPosBuscada
                    m_RegEncontrado = iPosBuscada

                    ' bCortar is reused as the stop flag. Each step reads one row lower and stops
                    ' at the first row that doesn't compare equal or when LeerAleatorio gives back
                    ' no row. m_RegEncontrado is decremented in step with iPosBuscada, so it
                    ' points at the row held in reg.
                    bCortar = False
                    Do
                        iPosBuscada -= 1
                        o = m_DBTable.LeerAleatorio(iPosBuscada, regLeido)
                        If o.IsError Then Return o
                        If regLeido IsNot Nothing Then
                            If objBusqueda.Comparar(regLeido.ToString()) = 0 Then
                                reg = regLeido
                                m_RegEncontrado -= 1
                            Else
                                bCortar = True
                            End If
                        Else
                            bCortar = True
                        End If
                    Loop While bCortar = False
                Else
                    reg = Nothing
                    m_RegEncontrado = -1
                End If
            End If
        Catch ex As Exception
            o.Publish(ex)
        End Try
        Return o
    End Function


    ''' <summary>
    ''' Moves the cursor one row forward and returns that row only if it still compares equal to
    ''' objBusqueda. Otherwise reg is Nothing and the cursor goes to -1, so once the run of matches
    ''' ends, later calls keep returning Nothing until BuscarPrimero or BuscarUltimo runs again.
    ''' </summary>
    Public Function BuscarSiguiente(ByVal objBusqueda As IBusqueda, ByRef reg As CFileRow) As IErrorDesc
        Dim o As New CErrorDesc
        Dim iPosBuscada As Integer
        Dim regLeido As CFileRow

        Try
            If m_RegEncontrado = -1 Then
                reg = Nothing
                Return o
            End If
            iPosBuscada = m_RegEncontrado + 1

            ' The result of this read is what the method returns in o; whether the cursor moves
            ' depends only on whether a row came back and matched.
            o = m_DBTable.LeerAleatorio(iPosBuscada, regLeido)
            If regLeido IsNot Nothing Then
                If objBusqueda.Comparar(regLeido.ToString()) = 0 Then
                    m_RegEncontrado += 1
                    reg = regLeido
                    reg.Posicion = iPosBuscada
                Else
                    m_RegEncontrado = -1
                    reg = Nothing
                End If
            Else
                m_RegEncontrado = -1
                reg = Nothing
            End If
        Catch ex As Exception
            o.Publish(ex)
        End Try
        Return o
    End Function

    ''' <summary>
    ''' Mirror of BuscarSiguiente that steps one row back. After BuscarUltimo it walks the matches
    ''' from last to first, for example cursor 7 gives row 6, then 5, and it resets to -1 when the
    ''' row below no longer matches.
    ''' </summary>
    Public Function BuscarAnterior(ByVal objBusqueda As IBusqueda, ByRef reg As CFileRow) As IErrorDesc
        Dim o As New CErrorDesc
        Dim iPosBuscada As Integer
        Dim regLeido As CFileRow

        Try
            If m_RegEncontrado = -1 Then
                reg = Nothing
                Return o
            End If
            iPosBuscada = m_RegEncontrado - 1

            o = m_DBTable.LeerAleatorio(iPosBuscada, regLeido)
            If regLeido IsNot Nothing Then
                If objBusqueda.Comparar(regLeido.ToString()) = 0 Then
                    m_RegEncontrado -= 1
                    reg = regLeido
                    reg.Posicion = iPosBuscada
                Else
                    m_RegEncontrado = -1
                    reg = Nothing
                End If
            Else
                m_RegEncontrado = -1
                reg = Nothing
            End If
        Catch ex As Exception
            o.Publish(ex)
        End Try
        Return o
    End Function

    ''' <summary>
    ''' Counterpart of BuscarPrimero that walks upward from the row the dichotomic search lands on
    ''' and returns the highest-positioned match. With matches at 4 to 7 and a landing on 6, it
    ''' reads 7 (match, cursor 7) and then 8 (no match), leaving reg as row 7.
    ''' </summary>
    Public Function BuscarUltimo(ByVal objBusqueda As IBusqueda, ByRef reg As CFileRow) As IErrorDesc Implements IFileIndexBase.BuscarUltimo
        Dim o As New CErrorDesc
        Dim bCortar As Boolean
        Dim regLeido As CFileRow
        Dim iPosBuscada As Integer
        Dim strReg As String

        Try
            o = m_DBTable.BusquedaDicotomica(objBusqueda, strReg, iPosBuscada, bCortar)
            If o.IsError Then Return o

            ' Clearing reg here is what makes the not-found branch below return Nothing, since
            ' that branch only resets the cursor.
            If reg IsNot Nothing Then
                reg = Nothing
            End If

            If Not bCortar Then
                m_RegEncontrado = -1
            Else
                If strReg.Length > 0 Then
                    reg = New CFileRow(m_DBTable.Nombre, m_DBTable.Columnas, strReg)
                    reg.Posicion = iPosBuscada
                    m_RegEncontrado = iPosBuscada

                    bCortar = False
                    Do
                        iPosBuscada += 1
                        o = m_DBTable.LeerAleatorio(iPosBuscada, regLeido)
                        If o.IsError Then Return o
                        If regLeido IsNot Nothing Then
                            If objBusqueda.Comparar(regLeido.ToString()) = 0 Then
                                reg = regLeido
                                m_RegEncontrado = iPosBuscada
                            Else
                                bCortar = True
                            End If
                        Else
                            bCortar = True
                        End If
                    Loop While bCortar = False
                Else
                    reg = Nothing
                    m_RegEncontrado = -1
                End If
            End If
        Catch ex As Exception
            o.Publish(ex)
        End Try
        Return o
    End Function

    ''' <summary>
    ''' Collects every row matching objBusqueda in position order, calling BuscarPrimero once and
    ''' then BuscarSiguiente until it returns Nothing. A completed call leaves m_RegEncontrado at
    ''' -1, because the loop only ends after a search that found nothing. An error from any step is
    ''' returned at once, with the rows gathered so far left in regs.
    ''' </summary>
    Public Function BuscarTodos(ByVal objBusqueda As IBusqueda, ByRef regs As CFileRows) As IErrorDesc Implements IFileIndexBase.BuscarTodos
        Dim o As New CErrorDesc
        Dim regBuscado As CFileRow

        Try
            If regs IsNot Nothing Then
                regs = Nothing
            End If
            ' A collection passed in is replaced, not appended to; an empty CFileRows comes back
            ' when nothing matches.
            regs = New CFileRows

            o = BuscarPrimero(objBusqueda, regBuscado)
            If o.IsError Then Return o
            Do
                If regBuscado IsNot Nothing Then
                    If objBusqueda.Comparar(regBuscado.ToString()) = 0 Then
                        o = regs.Agregar(regBuscado)
                        If o.IsError Then Return o
                        o = BuscarSiguiente(objBusqueda, regBuscado)
                        If o.IsError Then Return o
                    Else
                        Exit Do
                    End If
                Else
                    Exit Do
                End If
            Loop While True
        Catch ex As Exception
            o.Publish(ex)
        End Try
        Return o
    End Function

    ''' <summary>
    ''' Holds no resources, so Dispose has nothing to release; ActualizaIndexExterno always reports
    ''' False.
    ''' </summary>
    Public Sub Dispose() Implements IFileIndexBase.Dispose, IDisposable.Dispose
    End Sub

    Public Function ActualizaIndexExterno() As Boolean Implements IFileIndexBase.ActualizaIndexExterno
        Return False
    End Function
End Class
End Namespace
