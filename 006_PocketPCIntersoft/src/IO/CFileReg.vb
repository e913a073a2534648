Option Strict Off
Option Explicit On
Imports System.IO
Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.Database.Busqueda

Namespace IO
''' -----------------------------------------------------------------------------
''' <summary>
'''     Clase CFileReg.
''' </summary>
''' <remarks>
'''     Fichero de registros de longitud fija, un byte por caracter, cada registro
'''     seguido de CR LF. El registro n empieza en n * (m_TamanoReg + 2).
''' </remarks>
''' -----------------------------------------------------------------------------
    Public Class CFileReg
        Implements IDisposable

        Public Enum eFechaFile
            eFechaCreacion
            eFechaAcceso
            eFechaEscritura
        End Enum

#Region "Variables"
        ''' <summary>
        ''' Nothing means the file is closed, which is what EstaAbierto tests. AbrirFichero reuses
        ''' an open stream, and both CerrarFichero and a failed open set it back to Nothing.
        ''' </summary>
        Protected m_FileStream As FileStream = Nothing
        ''' <summary>
        ''' Record width in characters, not counting the CR LF. It must be set before any read or
        ''' write, because LeerRegistro sizes its buffer from it and every position is computed from
        ''' it on each call.
        ''' </summary>
        Protected m_TamanoReg As Integer
        ''' <summary>
        ''' A cached record count. Reads, searches and insertions recompute it from the file length
        ''' before using it; AgregarAlFinal adds one to it afterwards.
        ''' </summary>
        Protected m_NumRegs As Integer
        Protected m_strDir As String
        Protected m_strNombre As String
        Protected m_strExtension As String
        Protected m_bCrLf As Boolean
        ''' <summary>
        ''' Windows-1252 is a single-byte code page, so each character takes one byte and character
        ''' widths equal byte offsets in the file.
        ''' </summary>
        Protected m_Encoding As System.Text.Encoding = System.Text.Encoding.GetEncoding(1252)
#End Region 'Variables

#Region "Propiedades"
        Public ReadOnly Property Ruta() As String
            Get
                ' The directory is joined to the name with no separator, so m_strDir must already
                ' end with one.
                Return m_strDir & m_strNombre & "." & m_strExtension
            End Get
        End Property

        Public ReadOnly Property Nombre() As String
            Get
                Return m_strNombre
            End Get
        End Property

        Public ReadOnly Property NumRegs() As Integer
            Get
                Return m_NumRegs
            End Get
        End Property

        Public Property TamanoReg() As Integer
            Get
                Return m_TamanoReg
            End Get
            Set(ByVal Value As Integer)
                m_TamanoReg = Value
            End Set
        End Property

        Public ReadOnly Property EstaAbierto() As Boolean
            Get
                Return Not m_FileStream Is Nothing
            End Get
        End Property

        Public ReadOnly Property FileStream() As FileStream
            Get
                Return m_FileStream
            End Get
        End Property

        Public ReadOnly Property Encoding() As System.Text.Encoding
            Get
                Return m_Encoding
            End Get
        End Property

        Public ReadOnly Property CrLf() As Boolean
            Get
                Return m_bCrLf
            End Get
        End Property

        ''' <summary>Bytes que ocupa un registro en el fichero.</summary>
        Protected ReadOnly Property TamanoFisico() As Integer
            Get
                ' For example, a width of 60 with CR LF gives 62 bytes per record, so record 3
                ' starts at byte 186.
                If m_bCrLf Then Return m_TamanoReg + 2
                Return m_TamanoReg
            End Get
        End Property
#End Region 'Propiedades

        ''' <summary>
        ''' No abre el fichero. Ningun llamador pide cifrado: bEncrypt = True no se admite.
        ''' </summary>
        Public Sub New(ByVal FileDir As String, ByVal FileName As String, ByVal Extension As String, ByVal bEncrypt As Boolean, ByVal bCrLf As Boolean)
            ' Throws before any field is set, so the object is never built for an encrypted file.
            If bEncrypt Then Throw New NotSupportedException("CFileReg: ficheros cifrados")
            m_strDir = FileDir
            m_strNombre = FileName
            m_strExtension = Extension
            m_bCrLf = bCrLf
        End Sub

        Public Overridable Sub Dispose() Implements IDisposable.Dispose
            CerrarFichero()
        End Sub

#Region "Manejo ficheros"
        ''' <summary>
        ''' The file is opened only once, with read-write access and read-write sharing, so other
        ''' objects can open the same path. A second call ignores ModoApertura; it just rewinds and
        ''' recounts.
        ''' </summary>
        Public Function AbrirFichero(ByVal ModoApertura As FileMode) As IErrorDesc
            Dim eDesc As New CErrorDesc
            Const NOM_FUNC As String = "CFileReg::AbrirFichero()"

            Try
                If m_FileStream Is Nothing Then
                    m_FileStream = New FileStream(Ruta, ModoApertura, FileAccess.ReadWrite, FileShare.ReadWrite)
                End If
                m_FileStream.Seek(0, SeekOrigin.Begin)
                ActualizarNumRegistros()
            Catch ex As System.Exception
                ' Leaves the object closed, so EstaAbierto is False after a failed open.
                m_FileStream = Nothing
                eDesc.Publish(ex, NOM_FUNC)
            End Try

            Return eDesc
        End Function

        Public Overridable Function CerrarFichero() As IErrorDesc
            Dim eDesc As New CErrorDesc
            Const NOM_FUNC As String = "CFileReg::CerrarFichero()"

            Try
                If Not m_FileStream Is Nothing Then
                    m_FileStream.Flush()
                    m_FileStream.Close()
                End If
            Catch ex As System.Exception
                eDesc.Publish(ex, NOM_FUNC)
            Finally
                ' Runs even when Flush or Close throws, so a later AbrirFichero always opens a new
                ' stream.
                m_FileStream = Nothing
            End Try

            Return eDesc
        End Function

        Public Overridable Function BorrarFichero() As IErrorDesc
            ' Closes first so this object's own stream does not hold the file. Any close error and
            ' any delete error are reported through the same object.
            Dim eDesc As IErrorDesc = CerrarFichero()
            Const NOM_FUNC As String = "CFileReg::BorrarFichero()"

            Try
                If File.Exists(Ruta) Then File.Delete(Ruta)
                m_NumRegs = 0
            Catch ex As System.Exception
                eDesc.Publish(ex, NOM_FUNC)
            End Try

            Return eDesc
        End Function

        ''' <summary>
        ''' Recalcula m_NumRegs desde la longitud del fichero abierto: otros objetos pueden
        ''' haber escrito en el mismo fichero.
        ''' </summary>
        Public Function ActualizarNumRegistros() As IErrorDesc
            Dim eDesc As New CErrorDesc
            Const NOM_FUNC As String = "CFileReg::ActualizarNumRegistros()"

            Try
                ' Integer division drops a trailing partial record. For example, 130 bytes at 62
                ' bytes per record gives 2 records. The width check avoids dividing by zero, and
                ' with no open file the count is left as it was.
                If Not m_FileStream Is Nothing AndAlso TamanoFisico > 0 Then
                    m_NumRegs = CInt(m_FileStream.Length \ TamanoFisico)
                End If
            Catch ex As System.Exception
                eDesc.Publish(ex, NOM_FUNC)
            End Try

            Return eDesc
        End Function

        ''' <summary>
        ''' Works on the path only, so the file need not be open. Any eFechaFile value other than
        ''' creation or access sets the last-write time.
        ''' </summary>
        Public Function SetFecha(ByVal Fecha As Date, ByVal Tipo As eFechaFile) As IErrorDesc
            Dim eDesc As New CErrorDesc
            Const NOM_FUNC As String = "CFileReg::SetFecha()"

            Try
                Select Case Tipo
                    Case eFechaFile.eFechaCreacion
                        File.SetCreationTime(Ruta, Fecha)
                    Case eFechaFile.eFechaAcceso
                        File.SetLastAccessTime(Ruta, Fecha)
                    Case Else
                        File.SetLastWriteTime(Ruta, Fecha)
                End Select
            Catch ex As System.Exception
                eDesc.Publish(ex, NOM_FUNC)
            End Try

            Return eDesc
        End Function
#End Region 'Manejo ficheros

#Region "Lectura"
        ''' <summary>
        ''' Reads only the data part of the record, never the CR LF. At the end of the file it
        ''' returns fewer characters instead of failing. Needs an open stream.
        ''' </summary>
        Protected Function LeerRegistro(ByVal Pos As Integer) As String
            Dim Bytes(m_TamanoReg - 1) As Byte
            Dim Leidos As Integer = 0
            Dim n As Integer

            ' CLng keeps the product Pos * TamanoFisico from overflowing Integer in large files.
            m_FileStream.Seek(CLng(Pos) * TamanoFisico, SeekOrigin.Begin)
            ' A single Read may return fewer bytes than asked for, so it is repeated until the
            ' record is full or the file ends.
            Do While Leidos < m_TamanoReg
                n = m_FileStream.Read(Bytes, Leidos, m_TamanoReg - Leidos)
                If n <= 0 Then Exit Do
                Leidos += n
            Loop
            Return m_Encoding.GetString(Bytes, 0, Leidos)
        End Function

        Protected Sub EscribirRegistro(ByVal Pos As Integer, ByVal Texto As String)
            ' Ajustar makes every write exactly TamanoFisico bytes, which keeps all the following
            ' records aligned.
            Dim Bytes() As Byte = m_Encoding.GetBytes(Ajustar(Texto))

            m_FileStream.Seek(CLng(Pos) * TamanoFisico, SeekOrigin.Begin)
            m_FileStream.Write(Bytes, 0, Bytes.Length)
        End Sub

        ''' <summary>Rellena o corta el texto al tamano del registro y le anade CR LF.</summary>
        Protected Function Ajustar(ByVal Texto As String) As String
            ' A Nothing text is written as a blank record. For example, with width 5, "AB" becomes
            ' "AB   " and "ABCDEFG" becomes "ABCDE", each followed by CR LF when m_bCrLf is set.
            If Texto Is Nothing Then Texto = ""
            If Texto.Length > m_TamanoReg Then
                Texto = Texto.Substring(0, m_TamanoReg)
            Else
                Texto = Texto.PadRight(m_TamanoReg)
            End If
            If m_bCrLf Then Texto &= ControlChars.CrLf
            Return Texto
        End Function

        ''' <summary>
        ''' Una posicion fuera del fichero devuelve Buffer = "" sin error.
        ''' </summary>
        Public Function LeerAleatorio(ByVal Pos As Integer, ByRef Buffer As String) As IErrorDesc
            Dim eDesc As New CErrorDesc
            Const NOM_FUNC As String = "CFileReg::LeerAleatorio()"

            Buffer = ""
            Try
                ' Recounts first because other objects sharing the file may have appended to it.
                ActualizarNumRegistros()
                ' A negative or too-large position leaves Buffer as "". A stored record, even a
                ' blank one, comes back padded to the full width, so "" always means out of range.
                If Pos >= 0 AndAlso Pos < m_NumRegs Then
                    Buffer = LeerRegistro(Pos)
                End If
            Catch ex As System.Exception
                eDesc.Publish(ex, NOM_FUNC)
            End Try

            Return eDesc
        End Function

        ''' <summary>
        ''' Busqueda binaria en todo el fichero; PosReg devuelve la posicion encontrada. Sin
        ''' encontrar, Buffer = "".
        ''' </summary>
        Public Function BusquedaDicotomica(ByVal objBusqueda As IBusqueda, ByRef Buffer As String, ByRef PosReg As Integer, ByRef Encontrado As Boolean) As IErrorDesc
            ' The file must be sorted in the order objBusqueda.Comparar uses. A positive result
            ' means the record comes after the key. With duplicates, it returns whichever equal
            ' record it reaches first, not necessarily the first one in the file. PosReg is left
            ' unchanged when nothing is found.
            Dim eDesc As New CErrorDesc
            Const NOM_FUNC As String = "CFileReg::BusquedaDicotomica()"
            Dim Inferior As Integer
            Dim Superior As Integer
            Dim Medio As Integer
            Dim Comp As Integer
            Dim Registro As String

            Buffer = ""
            Encontrado = False
            Try
                ActualizarNumRegistros()
                Inferior = 0
                Superior = m_NumRegs - 1
                Do While Inferior <= Superior
                    ' For example, with Inferior 0 and Superior 9, Medio is 4.
                    Medio = (Inferior + Superior) \ 2
                    Registro = LeerRegistro(Medio)
                    Comp = objBusqueda.Comparar(Registro)
                    If Comp = 0 Then
                        Encontrado = True
                        Buffer = Registro
                        PosReg = Medio
                        Exit Do
                    ElseIf Comp > 0 Then
                        ' The record at Medio is past the key, so the search continues in the
                        ' lower half.
                        Superior = Medio - 1
                    Else
                        Inferior = Medio + 1
                    End If
                Loop
            Catch ex As System.Exception
                eDesc.Publish(ex, NOM_FUNC)
            End Try

            Return eDesc
        End Function

        ''' <summary>
        ''' Recorre los registros desde PosReg (incluido) hacia arriba o hacia abajo hasta
        ''' encontrar uno igual. Sin encontrar, Buffer = "".
        ''' </summary>
        Public Function BusquedaSecuencial(ByVal objBusqueda As IBusqueda, ByRef Buffer As String, ByRef PosReg As Integer, ByRef Encontrado As Boolean, Optional ByVal bAscendente As Boolean = True) As IErrorDesc
            ' Starts at PosReg itself and stops at the first equal record or at either end of the
            ' file. A PosReg outside the file reads nothing, and PosReg is unchanged when nothing
            ' is found.
            Dim eDesc As New CErrorDesc
            Const NOM_FUNC As String = "CFileReg::BusquedaSecuencial()"
            Dim Pos As Integer
            Dim Registro As String

            Buffer = ""
            Encontrado = False
            Try
                ActualizarNumRegistros()
                Pos = PosReg
                Do While Pos >= 0 AndAlso Pos < m_NumRegs
                    Registro = LeerRegistro(Pos)
                    If objBusqueda.Comparar(Registro) = 0 Then
                        Encontrado = True
                        Buffer = Registro
                        PosReg = Pos
                        Exit Do
                    End If
                    If bAscendente Then Pos += 1 Else Pos -= 1
                Loop
            Catch ex As System.Exception
                eDesc.Publish(ex, NOM_FUNC)
            End Try

            Return eDesc
        End Function
#End Region 'Lectura

#Region "Modificacion"
        Public Function AgregarAlFinal(ByVal Texto As String, ByRef PosReg As Integer) As IErrorDesc
            Dim eDesc As New CErrorDesc
            Const NOM_FUNC As String = "CFileReg::AgregarAlFinal()"

            Try
                ActualizarNumRegistros()
                ' The new record's position is the current count. No ordering is kept, so
                ' appending to a sorted file can break later binary searches.
                PosReg = m_NumRegs
                EscribirRegistro(PosReg, Texto)
                m_FileStream.Flush()
                ' Matches the new file length without re-reading it.
                m_NumRegs += 1
            Catch ex As System.Exception
                eDesc.Publish(ex, NOM_FUNC)
            End Try

            Return eDesc
        End Function

        ''' <summary>
        ''' Inserta el registro en el desplazamiento Offset (en bytes) y desplaza el resto una
        ''' posicion hacia el final.
        ''' </summary>
        Public Function Insertar(ByVal Texto As String, ByVal Offset As Integer) As IErrorDesc
            ' Offset is in bytes, and InsertarOrdenado passes a record position times
            ' TamanoFisico. The whole tail after Offset is loaded into memory, so the cost grows
            ' with the tail's size.
            Dim eDesc As New CErrorDesc
            Const NOM_FUNC As String = "CFileReg::Insertar()"
            Dim Resto() As Byte
            Dim Bytes() As Byte

            Try
                Bytes = m_Encoding.GetBytes(Ajustar(Texto))
                ' An offset past the end is clamped to the end, so the record is simply appended.
                If Offset > m_FileStream.Length Then Offset = CInt(m_FileStream.Length)
                ' When Offset equals the file length, this makes an empty array and nothing is
                ' shifted.
                ReDim Resto(CInt(m_FileStream.Length - Offset) - 1)
                m_FileStream.Seek(Offset, SeekOrigin.Begin)
                m_FileStream.Read(Resto, 0, Resto.Length)
                m_FileStream.Seek(Offset, SeekOrigin.Begin)
                ' Writing the record and then the old tail moves every later record one position
                ' toward the end; the file grows by TamanoFisico bytes.
                m_FileStream.Write(Bytes, 0, Bytes.Length)
                m_FileStream.Write(Resto, 0, Resto.Length)
                m_FileStream.Flush()
                ActualizarNumRegistros()
            Catch ex As System.Exception
                eDesc.Publish(ex, NOM_FUNC)
            End Try

            Return eDesc
        End Function

        ''' <summary>
        ''' Inserta en orden segun objBusqueda. Si ya existe un registro igual y no se permiten
        ''' duplicados, no inserta nada y deja PosReg en el existente.
        ''' </summary>
        Public Function InsertarOrdenado(ByVal Texto As String, ByVal objBusqueda As IBusqueda, ByRef PosReg As Integer, Optional ByVal PermitirDuplicados As Boolean = False) As IErrorDesc
            ' When duplicates are allowed, an equal comparison falls into the Else branch and
            ' moves Inferior past it, so the new record goes after the existing equal ones. For
            ' example, with keys 10, 20, 20, 30, inserting 20 ends with Inferior 3.
            Dim eDesc As New CErrorDesc
            Const NOM_FUNC As String = "CFileReg::InsertarOrdenado()"
            Dim Inferior As Integer = 0
            Dim Superior As Integer
            Dim Medio As Integer
            Dim Comp As Integer

            Try
                ActualizarNumRegistros()
                Superior = m_NumRegs - 1
                ' Primera posicion cuyo registro es mayor que el buscado
                Do While Inferior <= Superior
                    Medio = (Inferior + Superior) \ 2
                    Comp = objBusqueda.Comparar(LeerRegistro(Medio))
                    ' Nothing is written and no error is returned; PosReg points at the existing
                    ' record instead.
                    If Comp = 0 AndAlso Not PermitirDuplicados Then
                        PosReg = Medio
                        Return eDesc
                    ElseIf Comp > 0 Then
                        Superior = Medio - 1
                    Else
                        Inferior = Medio + 1
                    End If
                Loop

                PosReg = Inferior
                ' Inferior is the first position whose record sorts after the new one, or the
                ' count when none does. It is converted to a byte offset for Insertar.
                Return Insertar(Texto, PosReg * TamanoFisico)
            Catch ex As System.Exception
                eDesc.Publish(ex, NOM_FUNC)
            End Try

            Return eDesc
        End Function

        ''' <summary>Sobrescribe el registro PosReg sin cambiar su longitud.</summary>
        Public Function Modificar(ByVal PosReg As Integer, ByVal Texto As String) As IErrorDesc
            Dim eDesc As New CErrorDesc
            Const NOM_FUNC As String = "CFileReg::Modificar()"

            Try
                ' The text is padded or cut to the record width, so the file length stays the
                ' same. The count is not recomputed here.
                EscribirRegistro(PosReg, Texto)
                m_FileStream.Flush()
            Catch ex As System.Exception
                eDesc.Publish(ex, NOM_FUNC)
            End Try

            Return eDesc
        End Function

        ''' <summary>Borrado fisico: el resto del fichero sube un registro.</summary>
        Public Function Borrar(ByVal PosReg As Integer) As IErrorDesc
            ' Moves the tail one record earlier and then truncates the file. For example, with 3
            ' records of 62 bytes, deleting record 1 gives Inicio 124, copies 62 bytes to byte 62,
            ' and leaves 124 bytes.
            Dim eDesc As New CErrorDesc
            Const NOM_FUNC As String = "CFileReg::Borrar()"
            Dim Inicio As Long
            Dim Resto() As Byte

            Try
                Inicio = CLng(PosReg + 1) * TamanoFisico
                ' The deleted record must lie wholly inside the file; otherwise nothing changes
                ' and no error is raised.
                If PosReg >= 0 AndAlso Inicio <= m_FileStream.Length Then
                    ' Deleting the last record gives an empty tail, so only the truncation takes
                    ' effect.
                    ReDim Resto(CInt(m_FileStream.Length - Inicio) - 1)
                    m_FileStream.Seek(Inicio, SeekOrigin.Begin)
                    m_FileStream.Read(Resto, 0, Resto.Length)
                    m_FileStream.Seek(Inicio - TamanoFisico, SeekOrigin.Begin)
                    m_FileStream.Write(Resto, 0, Resto.Length)
                    m_FileStream.SetLength(m_FileStream.Length - TamanoFisico)
                    m_FileStream.Flush()
                End If
                ' Recounts even when nothing was deleted, so NumRegs always reflects the current
                ' file length.
                ActualizarNumRegistros()
            Catch ex As System.Exception
                eDesc.Publish(ex, NOM_FUNC)
            End Try

            Return eDesc
        End Function
#End Region 'Modificacion
    End Class
End Namespace
