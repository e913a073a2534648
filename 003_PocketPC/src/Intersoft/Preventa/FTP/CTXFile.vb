' Describes the files moved in a transfer and the list that gathers them. Each CTXFile pairs a
' directory with an origin name, a destination name and a direction. The direction decides which
' of the two paths NumRegistros measures, while NombreAmigable labels any file name from its
' three-letter prefix or, failing that, its extension. CTXFiles keeps CTXFile objects in a
' CollectionBase. Its add and remove calls report exceptions through a returned error object
' instead of throwing, and it also offers a duplicate test and per-direction counts.
Option Strict On
Option Explicit On 
Imports System.IO
Imports System.Text
Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.Preventa.Config
Imports PocketPC.Intersoft.Database.Tablas.Configuracion.CIdiomaData

Namespace Intersoft.Preventa.FTP
#Region " Clase de Definición del Fichero de Transmisión "
    ''' <summary>
    ''' One file exchanged with the office. Both names are uppercased on construction, so later
    ''' comparisons on these names ignore the caller's casing. The directory is kept as given: it
    ''' is a local folder, and on a case-sensitive file system an uppercased one is another folder.
    ''' </summary>
    Public Class CTXFile
        Protected m_strDir As String
        Protected m_strFileNameOrigen As String
        Protected m_strFileNameDestino As String
        ''' <summary>
        ''' Selects the file NumRegistros reads: the origin path for exports, the destination path
        ''' for imports.
        ''' </summary>
        Protected m_eDir As eTXDirection

        Public ReadOnly Property Dir() As String
            Get
                Return m_strDir
            End Get
        End Property

        Public ReadOnly Property FileNameOrigen() As String
            Get
                Return m_strFileNameOrigen
            End Get
        End Property

        Public ReadOnly Property FileNameDestino() As String
            Get
                Return m_strFileNameDestino
            End Get
        End Property

        Public ReadOnly Property Direcion() As eTXDirection
            Get
                Return m_eDir
            End Get
        End Property

        ''' <summary>
        ''' Plain concatenation with no separator, so m_strDir must already end in one: "\Temp\" and
        ''' "NOC01.TXT" give "\Temp\NOC01.TXT"; DestinoPath works the same way.
        ''' </summary>
        Public ReadOnly Property OrigenPath() As String
            Get
                Return m_strDir & m_strFileNameOrigen
            End Get
        End Property

        Public ReadOnly Property DestinoPath() As String
            Get
                Return m_strDir & m_strFileNameDestino
            End Get
        End Property

        ''' <summary>
        ''' Depends only on the FileName argument, not on the instance's own names. FileName needs
        ''' at least three characters, or Substring throws ArgumentOutOfRangeException. Photos are
        ''' recognised first and get one fixed label whatever their name.
        ''' </summary>
        Default Public ReadOnly Property NombreAmigable(ByVal FileName As String) As String
            Get
                If (CConfigExtension.IsFoto(FileName)) Then
                    Return TRANS("Fotografia")
                End If

                Dim Tipo As String, Extension As String
                ' The prefix table is tried before the extension, so "CLI01.INF" is labelled
                ' Clientes, not Informe; only an unlisted prefix reaches the extension test.
                Select Case FileName.Substring(0, 3).ToUpper()
                    Case "GAS"
                        Tipo = TRANS("Gastos")

                    Case "INC"
                        Tipo = TRANS("Incidencias")

                    Case "NOC"
                        Tipo = TRANS("Cabecera Notas")

                    Case "NOL"
                        Tipo = TRANS("Lineas Notas")

                    Case "NCL"
                        Tipo = TRANS("Clientes Nuevos")

                    Case "COB"
                        Tipo = TRANS("Cobros")

                    Case "ACT"
                        Tipo = TRANS("Actividad")

                    Case "CAC"
                        Tipo = TRANS("Cabecera Carga")

                    Case "CAL"
                        Tipo = TRANS("Linea Carga")

                    Case "ART"
                        Tipo = TRANS("Articulos")

                    Case "CAR"
                        Tipo = TRANS("Carga")

                    Case "CLI"
                        Tipo = TRANS("Clientes")

                    Case "COD"
                        Tipo = TRANS("Codigo Articulos")

                    Case "CON"
                        Tipo = TRANS("Consumos")

                    Case "EX1"
                        Tipo = TRANS("Exclusividad 1")

                    Case "EX2"
                        Tipo = TRANS("Exclusividad 2")

                    Case "EX3"
                        Tipo = TRANS("Exclusividad 3")

                    Case "FAM"
                        Tipo = TRANS("Familias")

                    Case "HIC"
                        Tipo = TRANS("Cabecera Historico")

                    Case "HIL"
                        Tipo = TRANS("Lineas Historico")

                    Case "IMI"
                        Tipo = TRANS("Impuestos Especiales")

                    Case "IMN"
                        Tipo = TRANS("Nombre Impuestos Especiales")

                    Case "MEN"
                        Tipo = TRANS("Mensajes")

                    Case "OFE"
                        Tipo = TRANS("Ofertas")

                    Case "PEC"
                        Tipo = TRANS("Cabecera Pedidos")

                    Case "PEL"
                        Tipo = TRANS("Lineas Pedidos")

                    Case "PEN"
                        Tipo = TRANS("Cobros Pendientes")

                    Case "PRE"
                        Tipo = TRANS("Precios Especiales")

                    Case "PRO"
                        Tipo = TRANS("Proveedores")

                    Case "RUT"
                        Tipo = TRANS("Rutas")

                    Case "TEX"
                        Tipo = TRANS("Textos")

                    Case "STK"
                        Tipo = TRANS("Stock")

                    Case "VEN"
                        Tipo = TRANS("Ventas")

                    Case "DAT"
                        Tipo = TRANS("Datos")

                    Case "PID"
                        Tipo = TRANS("Plantilla")

                    Case "INF"
                        Tipo = TRANS("Informe")

                    Case "DAR"
                        Tipo = TRANS("Datos Articulo")

                    Case "GRP"
                        Tipo = TRANS("Grupo de Consumos")

                    Case "CCA"
                        Tipo = TRANS("Cabecera de Cargas")

                    Case Else
                        ' The last three characters are taken as the extension whether or not a
                        ' dot comes before them.
                        Extension = FileName.Substring(FileName.Length - 3, 3).ToUpper
                        Select Case Extension
                            Case "EXE"
                                ' Executables are shown under their own file name instead of a
                                ' translated label.
                                Tipo = FileName

                            Case "INF"
                                Tipo = TRANS("Informe")

                            Case "PID"
                                Tipo = TRANS("Plantilla")

                            Case Else
                                ' Returns at once and so skips the index suffix: for "ABC12.DAT",
                                ' with no translation stored, the result is "Desconocido ('ABC')",
                                ' because TRANS trims the trailing space before the bracket is
                                ' appended.
                                Return TRANS("Desconocido ") & " ('" & FileName.Substring(0, 3).ToUpper & "')"
                        End Select

                End Select

                ' Applies to every labelled case, executables included; a Clientes index file
                ' reads "Clientes indice".
                If (CConfigExtension.IsIndex(FileName)) Then
                    Tipo = String.Format("{0} indice", Tipo)
                End If

                Return Tipo
            End Get
        End Property

        ''' <summary>
        ''' Returns text, not a number: "" for photos, "?" when no count can be made, "0" for an
        ''' empty file, the byte size for ZIP, EXE, INF and PID files, and otherwise an estimated
        ''' line count.
        ''' </summary>
        Public ReadOnly Property NumRegistros(Optional ByVal bCrLf As Boolean = True) As String
            Get
                Dim lngFileLen As Integer = 0, strLinea As String, ficPath As String
                Dim sr As StreamReader = Nothing
                Dim FI As FileInfo
                Dim objEncoding As Encoding
                Dim lenF As Integer

                Try


                    If (CConfigExtension.IsFoto(m_strFileNameOrigen)) Then
                        Return ""
                    End If

                    ' The line estimate below divides by the line length plus a CR LF pair, so
                    ' without that line ending "?" is returned.
                    If (Not bCrLf) Then
                        Return "?"
                    End If

                    ' A direction other than export or import has no defined path and yields "?".
                    Select Case m_eDir
                        Case eTXDirection.e_Exportacion
                            ficPath = OrigenPath()

                        Case eTXDirection.e_Importacion
                            ficPath = DestinoPath()

                        Case Else
                            Return "?"
                    End Select


                    If (Not System.IO.File.Exists(ficPath)) Then
                        Return "?"
                    End If

                    FI = New FileInfo(ficPath)

                    objEncoding = New ASCIIEncoding

                    ' ASCII decoding gives one character per byte, so the first line's character
                    ' count equals its byte count in the division below.
                    sr = New StreamReader(ficPath, objEncoding)
                    lenF = CInt(sr.BaseStream.Length)

                    If (lenF = 0) Then
                        Return "0"
                    End If

                    ' The kind is decided by the origin name even when the destination file was
                    ' measured, and for these kinds the figure is a size in bytes, not a record
                    ' count.
                    If (m_strFileNameOrigen.ToUpper.EndsWith("ZIP") _
                            OrElse m_strFileNameOrigen.ToUpper.EndsWith("EXE") _
                            OrElse m_strFileNameOrigen.ToUpper.EndsWith("INF")) Then
                        lngFileLen = lenF
                    ElseIf (m_strFileNameOrigen.ToUpper.EndsWith("PID")) Then
                        lngFileLen = lenF
                    Else
                        ' Cada linea tiene el texto mas el salto de carro y el salto de linea
                        strLinea = sr.ReadLine()
                        ' Assumes fixed-length lines, each ending in CR LF: a 4120-byte file whose
                        ' first line has 101 characters gives 4120 / 103 = 40. CInt rounds the
                        ' Double quotient to the nearest whole number.
                        lngFileLen = CInt(lenF / (strLinea.Length + 2))
                    End If

                Catch ex As Exception
                Finally
                    ' Runs on every exit, including the early Returns, so an opened reader is
                    ' always closed.
                    If (sr IsNot Nothing) Then
                        sr.Close()
                        sr = Nothing
                    End If
                End Try

                ' Also reached after an exception was swallowed by the empty Catch, in which case
                ' the count as it stood, normally 0, is returned.
                Return lngFileLen.ToString()
            End Get
        End Property

        ''' <summary>
        ''' Passing Nothing for either name fails at ToUpper with a NullReferenceException.
        ''' </summary>
        Public Sub New(ByVal Dir As String, ByVal FileNameOrigen As String, ByVal FileNameDestino As String, ByVal eDir As eTXDirection)
            m_strDir = Dir
            m_eDir = eDir
            m_strFileNameOrigen = FileNameOrigen.ToUpper
            m_strFileNameDestino = FileNameDestino.ToUpper
        End Sub
    End Class
#End Region

#Region " Lista de ficheros a transmitir "
    Public Class CTXFiles
        Inherits System.Collections.CollectionBase

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Appends without looking for an equal entry, so callers use EstaEnLista first to keep
        ''' duplicates out; exceptions come back in the error object.
        ''' </summary>
        Public Function Agregar(ByVal objFile As CTXFile) As IErrorDesc
            Dim objError As New CErrorDesc
            Dim MetodoActual As String = "CTXFiles::Agregar()"
            Try
                InnerList.Add(objFile)
            Catch ex As Exception
                objError.Publish(ex, MetodoActual)
            End Try
            Return objError
        End Function

        ''' <summary>
        ''' ArrayList.Remove matches by Equals, which CTXFile doesn't override, so only the very
        ''' same instance is removed; an absent entry leaves the list unchanged and returns no
        ''' error.
        ''' </summary>
        Public Function Quitar(ByVal objFile As CTXFile) As IErrorDesc
            Dim objError As New CErrorDesc
            Dim MetodoActual As String = "CTXFile::Quitar()"
            Try
                InnerList.Remove(objFile)
            Catch ex As Exception
                objError.Publish(ex, MetodoActual)
            End Try
            Return objError
        End Function

        ''' <summary>
        ''' An index out of range throws from the inner list; the cast relies on the list holding
        ''' only CTXFile objects, as Agregar adds.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal Index As Integer) As CTXFile
            Get
                Return CType(InnerList(Index), CTXFile)
            End Get
        End Property

        ''' <summary>
        ''' Ignores Dir and compares names already uppercased by the constructor, so two entries
        ''' whose names differ only in case count as the same file.
        ''' </summary>
        Public Function EstaEnLista(ByVal objFile As CTXFile) As Boolean
            For Each objItem As CTXFile In InnerList
                If (objItem.Direcion = objFile.Direcion _
                        AndAlso objItem.FileNameOrigen = objFile.FileNameOrigen _
                        AndAlso objItem.FileNameDestino = objFile.FileNameDestino) Then
                    Return True
                End If
            Next
            Return False
        End Function

        ''' <summary>
        ''' An entry whose direction is neither import nor export is counted by neither this method
        ''' nor NumFicherosExportacion.
        ''' </summary>
        Public Function NumFicherosImportacion() As Integer
            Dim iNumFicheros As Integer = 0
            Dim objFile As CTXFile
            For Each objFile In InnerList
                If (objFile.Direcion = eTXDirection.e_Importacion) Then
                    iNumFicheros += 1
                End If
            Next
            Return iNumFicheros
        End Function

        Public Function NumFicherosExportacion() As Integer
            Dim iNumFicheros As Integer = 0
            Dim objFile As CTXFile
            For Each objFile In InnerList
                If (objFile.Direcion = eTXDirection.e_Exportacion) Then
                    iNumFicheros += 1
                End If
            Next
            Return iNumFicheros
        End Function
    End Class
#End Region

End Namespace
