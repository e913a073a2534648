' Defines two fixed-width configuration tables stored in the application directory. Each is a
' CFileTable subclass whose constructor first calls the base with directory, file name and
' extension, then fills m_Columnas, then calls TamanoRegistro. CFormatoCodArticulo lays out a
' seven-field record in the FMT table. CNombreTarifaData holds a single ten-character field in the
' NTA table and creates its file when none exists. Each CampoIndex enum is used directly as the
' slot number in m_Columnas, so its order has to match the first argument of every CFileColumn.
Option Strict On
Option Explicit On

Imports System.IO

Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.Database.TiposBase
Imports PocketPC.Intersoft.Database.IndexFicheros
Imports PocketPC.Intersoft.Preventa.Config

Namespace Intersoft.Database.Tablas.Configuracion
    Public Class CFormatoCodArticulo
        Inherits CFileTable

#Region "Definiciones"
        ''' <summary>
        ''' Values run 0 to 6 and equal the column numbers passed to CFileColumn; inserting a member
        ''' in the middle would renumber every later column.
        ''' </summary>
        Public Enum CampoIndex
            c_CODIGO
            c_ID_FORMATO
            c_FORMATO
            c_CHAR_LTRIM
            c_ANCHO_CAMPO
            c_CHAR_RELLENO
            c_ALINEACION
        End Enum
#End Region

#Region "Variables de la clase"
        ''' <summary>
        ''' Shared, so every instance returns the same row through FormatoCodArticulo.
        ''' </summary>
        Private Shared m_dr As CFileRow
        Protected Shared m_ExtensionFichero As String = "CFG"
        ''' <summary>
        ''' Together with m_ExtensionFichero and Directorio, passed to the base constructor to
        ''' locate the table file.
        ''' </summary>
        Protected Shared m_NombreFichero As String = "FMT"
#End Region

#Region "Propiedades"
        Public ReadOnly Property FormatoCodArticulo() As CFileRow
            Get
                Return m_dr
            End Get
        End Property

        ' Nombre del directorio
        Public Shared ReadOnly Property Directorio() As String
            Get
                ' Read from CConfigDir on each access, so each table built later uses whatever
                ' application directory is configured at that moment.
                Return CConfigDir.GetDirectorio(CConfigDir.eCodDir.c_DIR_APP)
            End Get
        End Property

        ' Nombre del fichero
        Public Shared ReadOnly Property NombreFichero() As String
            Get
                Return m_NombreFichero
            End Get
        End Property
#End Region

#Region "Constructores"
        ''' <summary>
        ''' The layout chains each column's second argument to the previous column's second plus
        ''' third (0+2=2, 2+200=202, 202+199=401, 401+1=402, 402+3=405, 405+1=406), which reads as
        ''' offset and width; widening one column means shifting every later offset.
        ''' </summary>
        Public Sub New()
            ' The base has to be constructed before the body runs; m_Columnas and m_TamanoReg are
            ' inherited, so they are only filled in afterwards.
            MyBase.New(Directorio, NombreFichero, m_ExtensionFichero, False)
            Dim objError As New CErrorDesc

            ' Definicion del Tamano
            ReDim m_Columnas(7)


            ' columna 0
            m_Columnas(CampoIndex.c_CODIGO) = New CFileColumn(0, 0, 2, DbType.String, True, "", CFileColumn.eAlineacion.Derecha)

            ' columna 1
            m_Columnas(CampoIndex.c_ID_FORMATO) = New CFileColumn(1, 2, 200, DbType.String, True, "", CFileColumn.eAlineacion.Izquierda)

            ' columna 2
            m_Columnas(CampoIndex.c_FORMATO) = New CFileColumn(2, 202, 199, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)

            ' columna 3
            m_Columnas(CampoIndex.c_CHAR_LTRIM) = New CFileColumn(3, 401, 1, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)

            ' columna 4
            m_Columnas(CampoIndex.c_ANCHO_CAMPO) = New CFileColumn(4, 402, 3, DbType.Int32, False, "", CFileColumn.eAlineacion.Derecha)

            ' columna 5
            m_Columnas(CampoIndex.c_CHAR_RELLENO) = New CFileColumn(5, 405, 1, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)

            ' columna 6
            m_Columnas(CampoIndex.c_ALINEACION) = New CFileColumn(6, 406, 1, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)

            ' Tamano del registros
            TamanoRegistro(m_TamanoReg)
        End Sub

#End Region

    End Class

    Public Class CNombreTarifaData
        Inherits CFileTable

#Region "Definiciones"

        ''' <summary>
        ''' Single member, value 0, matching the only column in the table.
        ''' </summary>
        Public Enum CampoIndex
            c_NOMBRE
        End Enum

#End Region

#Region "Variables de la clase"
        ''' <summary>
        ''' Shared, so every instance returns the same row through NombreTarifa.
        ''' </summary>
        Private Shared m_dr As CFileRow
        Protected Shared m_ExtensionFichero As String = "CFG"
        Protected Shared m_NombreFichero As String = "NTA"
#End Region

#Region "Propiedades"
        Public ReadOnly Property NombreTarifa() As CFileRow
            Get
                Return m_dr
            End Get
        End Property

        ' Nombre del directorio
        Public Shared ReadOnly Property Directorio() As String
            Get
                Return CConfigDir.GetDirectorio(CConfigDir.eCodDir.c_DIR_APP)
            End Get
        End Property

        ' Nombre del fichero
        Public Shared ReadOnly Property NombreFichero() As String
            Get
                Return m_NombreFichero
            End Get
        End Property
#End Region

#Region "Constructores"
        ''' <summary>
        ''' Lays out one ten-character column at offset 0, sizes the record, and then makes sure the
        ''' file exists on disk.
        ''' </summary>
        Public Sub New()
            MyBase.New(Directorio, NombreFichero, m_ExtensionFichero, False)
            Dim objError As New CErrorDesc

            ' Definicion del Tamano
            ReDim m_Columnas(1)

            ' cNombre
            m_Columnas(CampoIndex.c_NOMBRE) = New CFileColumn(0, 0, 10, DbType.String, True, "", CFileColumn.eAlineacion.Izquierda)

            ' Tamano del registros
            TamanoRegistro(m_TamanoReg)

            ' Only a missing file triggers Inicializado; an existing file is left as it is.
            If (Not System.IO.File.Exists(Ruta)) Then
                ' Creacion del fichero
                objError = CType(Inicializado(), CErrorDesc)
                If (objError.IsError()) Then
                    ' A failed creation surfaces as a plain Exception carrying the error text, so
                    ' the constructor never returns a table whose file could not be prepared.
                    Throw New System.Exception(objError.ToString())
                End If
            End If

        End Sub
#End Region

#Region "Metodos"

        ' Inicializado del fichero
        Public Function Inicializado() As IErrorDesc
            Dim objError As New CErrorDesc
            Dim MetodoActual As String = GetType(CContadorData).Name & "::Inicializado()"

            Try

            Catch ex As Exception
                objError.Publish(ex, MetodoActual)
            Finally
                CerrarFichero()
            End Try
            Return objError
        End Function


#End Region
    End Class

End Namespace
