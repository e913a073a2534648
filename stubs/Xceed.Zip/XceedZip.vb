' Stand-in for the commercial Xceed Zip for .NET (namespaces Xceed.Zip, Xceed.FileSystem and
' Xceed.Compression), with only the members that 003_PocketPC/src/frmTXFiles.vb calls to pack the
' sales files into a zip and to take the received files out of one. The zip work is done by
' System.IO.Compression. An archive is read whole into memory when it is opened and written whole
' to its file after each change, or once at EndUpdate after BeginUpdate.
Imports System.Collections.Generic
Imports System.IO

Namespace Compression

    ''' <summary>
    ''' Highest, the only level the program asks for, is Deflate's Optimal.
    ''' </summary>
    Public Enum CompressionLevel
        Highest
    End Enum

    Public Enum CompressionMethod
        Deflated
    End Enum

End Namespace

Namespace FileSystem

    ''' <summary>
    ''' A file on disk or in a zip. CopyTo creates a file of the same name in the destination
    ''' folder (replace: whether an existing one may be replaced) and copies the bytes; MoveTo
    ''' then deletes the source.
    ''' </summary>
    Public MustInherit Class AbstractFile
        Protected m_strName As String

        Public Overridable Property Name() As String
            Get
                Return m_strName
            End Get
            Set(ByVal Value As String)
                m_strName = Value
            End Set
        End Property

        Public MustOverride ReadOnly Property Size() As Long

        Public Function CopyTo(ByVal destinationFolder As AbstractFolder, ByVal replaceExistingFiles As Boolean) As AbstractFile
            Dim objDestino As AbstractFile = destinationFolder.CreateFile(m_strName, replaceExistingFiles)
            objDestino.Escribir(Leer())
            Return objDestino
        End Function

        Public Function MoveTo(ByVal destinationFolder As AbstractFolder, ByVal replaceExistingFiles As Boolean) As AbstractFile
            Dim objDestino As AbstractFile = CopyTo(destinationFolder, replaceExistingFiles)
            Borrar()
            Return objDestino
        End Function

        Friend MustOverride Function Leer() As Byte()
        Friend MustOverride Sub Escribir(ByVal bytDatos() As Byte)
        Friend MustOverride Sub Borrar()
    End Class

    Public MustInherit Class AbstractFolder
        ''' <summary>
        ''' A new empty file; an existing one is emptied when overwrite is True, and is an error
        ''' otherwise.
        ''' </summary>
        Public MustOverride Function CreateFile(ByVal name As String, ByVal overwrite As Boolean) As AbstractFile
    End Class

    Public Class DiskFolder
        Inherits AbstractFolder

        Private m_strRuta As String

        Public Sub New(ByVal fullName As String)
            m_strRuta = fullName
        End Sub

        Public Overrides Function CreateFile(ByVal name As String, ByVal overwrite As Boolean) As AbstractFile
            Dim strRuta As String
            If m_strRuta.EndsWith("\") OrElse m_strRuta.EndsWith("/") Then
                strRuta = m_strRuta & name
            Else
                strRuta = m_strRuta & Path.DirectorySeparatorChar & name
            End If
            If Not overwrite AndAlso File.Exists(strRuta) Then
                Throw New IOException("El fichero " & strRuta & " ya existe")
            End If
            File.Create(strRuta).Close()
            Return New DiskFile(strRuta)
        End Function
    End Class

    Public Class DiskFile
        Inherits AbstractFile

        Private m_strRuta As String

        ''' <summary>
        ''' The name is what follows the last \ or /, whichever the path uses.
        ''' </summary>
        Public Sub New(ByVal fullName As String)
            m_strRuta = fullName
            m_strName = fullName.Substring(fullName.LastIndexOfAny(New Char() {"\"c, "/"c}) + 1)
        End Sub

        Public Overrides ReadOnly Property Size() As Long
            Get
                Return New FileInfo(m_strRuta).Length
            End Get
        End Property

        Friend Overrides Function Leer() As Byte()
            Return File.ReadAllBytes(m_strRuta)
        End Function

        Friend Overrides Sub Escribir(ByVal bytDatos() As Byte)
            File.WriteAllBytes(m_strRuta, bytDatos)
        End Sub

        Friend Overrides Sub Borrar()
            File.Delete(m_strRuta)
        End Sub
    End Class

End Namespace

Namespace Zip

    ''' <summary>
    ''' The key is kept; nothing checks it.
    ''' </summary>
    Public Class Licenser
        Private Shared m_strLicenseKey As String

        Public Shared Property LicenseKey() As String
            Get
                Return m_strLicenseKey
            End Get
            Set(ByVal Value As String)
                m_strLicenseKey = Value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' A file held in a ZipArchive; renaming it renames the entry.
    ''' </summary>
    Public Class ZippedFile
        Inherits FileSystem.AbstractFile

        Private m_objArchivo As ZipArchive
        Private m_bytDatos() As Byte

        Friend Sub New(ByVal objArchivo As ZipArchive, ByVal strName As String, ByVal bytDatos() As Byte)
            m_objArchivo = objArchivo
            m_strName = strName
            m_bytDatos = bytDatos
        End Sub

        Public Overrides Property Name() As String
            Get
                Return m_strName
            End Get
            Set(ByVal Value As String)
                m_strName = Value
                m_objArchivo.Cambiado()
            End Set
        End Property

        ''' <summary>
        ''' Uncompressed size in bytes.
        ''' </summary>
        Public Overrides ReadOnly Property Size() As Long
            Get
                Return m_bytDatos.Length
            End Get
        End Property

        Friend Overrides Function Leer() As Byte()
            Return m_bytDatos
        End Function

        Friend Overrides Sub Escribir(ByVal bytDatos() As Byte)
            m_bytDatos = bytDatos
            m_objArchivo.Cambiado()
        End Sub

        Friend Overrides Sub Borrar()
            m_objArchivo.Quitar(Me)
        End Sub
    End Class

    ''' <summary>
    ''' The zip held in zipFile (an empty file is an empty archive), seen as a folder of
    ''' ZippedFile. AllowSpanning and the compression settings are kept: archives are always one
    ''' file, compressed with Deflate at its Optimal level.
    ''' </summary>
    Public Class ZipArchive
        Inherits FileSystem.AbstractFolder

        Private m_objFichero As FileSystem.AbstractFile
        Private m_colFicheros As New List(Of ZippedFile)
        Private m_iActualizando As Integer
        Private m_bCambiado As Boolean
        Private m_eNivel As Compression.CompressionLevel
        Private m_eMetodo As Compression.CompressionMethod
        Private m_bAllowSpanning As Boolean

        Public Sub New(ByVal zipFile As FileSystem.AbstractFile)
            m_objFichero = zipFile
            If zipFile.Size = 0 Then Return
            Using objStream As New MemoryStream(zipFile.Leer()), _
                  objZip As New System.IO.Compression.ZipArchive(objStream, System.IO.Compression.ZipArchiveMode.Read)
                For Each objEntrada As System.IO.Compression.ZipArchiveEntry In objZip.Entries
                    ' An entry ending in / is a folder.
                    If Not objEntrada.FullName.EndsWith("/") Then
                        Using objDatos As New MemoryStream, objLector As Stream = objEntrada.Open()
                            objLector.CopyTo(objDatos)
                            m_colFicheros.Add(New ZippedFile(Me, objEntrada.FullName, objDatos.ToArray()))
                        End Using
                    End If
                Next
            End Using
        End Sub

        Public Property DefaultCompressionLevel() As Compression.CompressionLevel
            Get
                Return m_eNivel
            End Get
            Set(ByVal Value As Compression.CompressionLevel)
                m_eNivel = Value
            End Set
        End Property

        Public Property DefaultCompressionMethod() As Compression.CompressionMethod
            Get
                Return m_eMetodo
            End Get
            Set(ByVal Value As Compression.CompressionMethod)
                m_eMetodo = Value
            End Set
        End Property

        Public Property AllowSpanning() As Boolean
            Get
                Return m_bAllowSpanning
            End Get
            Set(ByVal Value As Boolean)
                m_bAllowSpanning = Value
            End Set
        End Property

        ''' <summary>
        ''' The files at the root of the archive, in archive order. The program asks for them
        ''' without recursion and without filters; neither is looked at.
        ''' </summary>
        Public Function GetFiles(ByVal recursive As Boolean, ByVal ParamArray filters() As Object) As FileSystem.AbstractFile()
            Dim colRaiz As New List(Of FileSystem.AbstractFile)
            For Each objFichero As ZippedFile In m_colFicheros
                If objFichero.Name.IndexOf("/"c) < 0 Then colRaiz.Add(objFichero)
            Next
            Return colRaiz.ToArray()
        End Function

        Public Overrides Function CreateFile(ByVal name As String, ByVal overwrite As Boolean) As FileSystem.AbstractFile
            For Each objExistente As ZippedFile In m_colFicheros
                If String.Equals(objExistente.Name, name, StringComparison.OrdinalIgnoreCase) Then
                    If Not overwrite Then Throw New IOException("El fichero " & name & " ya existe en el zip")
                    m_colFicheros.Remove(objExistente)
                    Exit For
                End If
            Next
            Dim objFichero As New ZippedFile(Me, name, New Byte() {})
            m_colFicheros.Add(objFichero)
            Cambiado()
            Return objFichero
        End Function

        ''' <summary>
        ''' Changes made until the matching EndUpdate are written to the file once, at its end.
        ''' </summary>
        Public Sub BeginUpdate()
            m_iActualizando += 1
        End Sub

        Public Sub EndUpdate()
            m_iActualizando -= 1
            If m_iActualizando = 0 AndAlso m_bCambiado Then Grabar()
        End Sub

        Friend Sub Cambiado()
            m_bCambiado = True
            If m_iActualizando = 0 Then Grabar()
        End Sub

        Friend Sub Quitar(ByVal objFichero As ZippedFile)
            m_colFicheros.Remove(objFichero)
            Cambiado()
        End Sub

        Private Sub Grabar()
            Using objStream As New MemoryStream
                Using objZip As New System.IO.Compression.ZipArchive(objStream, System.IO.Compression.ZipArchiveMode.Create, True)
                    For Each objFichero As ZippedFile In m_colFicheros
                        Dim bytDatos() As Byte = objFichero.Leer()
                        Using objEscritor As Stream = objZip.CreateEntry(objFichero.Name, System.IO.Compression.CompressionLevel.Optimal).Open()
                            objEscritor.Write(bytDatos, 0, bytDatos.Length)
                        End Using
                    Next
                End Using
                m_objFichero.Escribir(objStream.ToArray())
            End Using
            m_bCambiado = False
        End Sub
    End Class

End Namespace
