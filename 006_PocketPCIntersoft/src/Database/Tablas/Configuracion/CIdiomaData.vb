' Provides the translation table used across the application, a fixed-width file in the
' application directory whose records hold a 50-character key text and its 50-character
' translation. The constructor lays out both columns, attaches a clustered index and a search
' object on the key, and creates the file if it is missing. The shared TRANS function keeps one
' global instance, which it opens, searches by binary search on the key and closes again on every
' call. It falls back to the trimmed input whenever no usable translation is found.
Option Strict On
Option Explicit On 

Imports System.IO
Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.Database.Busqueda
Imports PocketPC.Intersoft.Database.IndexFicheros
Imports PocketPC.Intersoft.Preventa.Config
Imports PocketPC.Intersoft.Database.TiposBase

Namespace Database.Tablas.Configuracion

    Public Class CIdiomaData
        Inherits CFileTable

#Region "Definiciones"
        Public Enum CampoIndex
            c_CLAVE
            c_TRADUCCION
        End Enum
#End Region

#Region "Instancia Global a la clase"
        ''' <summary>
        ''' One instance shared by TRANS and by the IdiomaData property of every object, so setting
        ''' it through any instance changes what TRANS uses.
        ''' </summary>
        Protected Shared g_objIdioma As CIdiomaData

        Public Property IdiomaData() As CIdiomaData
            Get
                Return g_objIdioma
            End Get
            Set(ByVal Value As CIdiomaData)
                g_objIdioma = Value
            End Set
        End Property
#End Region

#Region "Variables de la clase"
        ''' <summary>
        ''' Reused for every lookup: each search sets its Valor before calling BusquedaDicotomica.
        ''' </summary>
        Protected m_BusquedaCodigo As CBusquedaCampo
        Protected Shared m_ExtensionFichero As String = "CFG"
        Protected Shared m_NombreFichero As String = "LNG"
#End Region

#Region "Propiedades"
        ' Nombre del directorio
        Public Shared ReadOnly Property Directorio() As String
            Get
                Return CConfigDir.GetDirectorio(CConfigDir.eCodDir.c_DIR_APP)
            End Get
        End Property

        ' Busqueda por clave
        Public ReadOnly Property ObjetoBusquedaDicotomica() As CBusquedaCampo
            Get
                Return m_BusquedaCodigo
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
        ''' Key at offset 0 and translation at offset 50, each 50 characters wide, giving a
        ''' 100-character record; the index and search object are built only after this layout
        ''' exists.
        ''' </summary>
        Public Sub New()
            MyBase.New(Directorio, NombreFichero, m_ExtensionFichero, False)
            Dim objError As New CErrorDesc

            ' Definicion del Tamano
            ReDim m_Columnas(2)

            ' Columna 0
            m_Columnas(0) = New CFileColumn(0, 0, 50, DbType.String, True, "", CFileColumn.eAlineacion.Derecha)

            ' Columna 1
            m_Columnas(1) = New CFileColumn(1, 50, 50, DbType.String, True, "", CFileColumn.eAlineacion.Derecha)

            ' Tamano del registros
            TamanoRegistro(m_TamanoReg)

            ' Creacion del objeto de indice clusterizado
            ReDim m_DBIndex(1)
            m_DBIndex(0) = New CClusteredIndex(Me)

            ' Creacion del objeto de busqueda
            m_BusquedaCodigo = New CBusquedaCampo(m_Columnas(CampoIndex.c_CLAVE))

            ' Only a missing file triggers Inicializado; a failure there is rethrown as a plain
            ' Exception carrying the error text.
            If Not System.IO.File.Exists(Ruta) Then
                ' Creacion del fichero
                objError = CType(Inicializado(), CErrorDesc)
                If (objError.IsError()) Then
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
            Dim dr As CFileRow
            Try
                ' OpenOrCreate makes this create an empty file when none exists yet.
                objError = CType(AbrirFichero(True, System.IO.FileMode.OpenOrCreate), CErrorDesc)
                If (objError.IsError()) Then Return objError

                ' The created row is not kept; the step only has to succeed.
                objError = CType(CrearFileRow(dr), CErrorDesc)
                If (objError.IsError()) Then Return objError
            Catch ex As Exception
                objError.Publish(ex, MetodoActual)
            Finally
                ' Closes the file on every path, including the early Returns above.
                CerrarFichero()
            End Try
            Return objError
        End Function


        ' Buscar por codigo
        Public Function BuscarPorCodigo(ByVal Codigo As String, ByRef dr As CFileRow, Optional ByVal bAbrirFichero As Boolean = False) As IErrorDesc
            Dim objError As New CErrorDesc
            Dim MetodoActual As String = "CIdiomaData::BuscarPorCodigo('" & Codigo & "')"
            Try
                If (bAbrirFichero) Then
                    objError = CType(AbrirFichero(True, FileMode.OpenOrCreate), CErrorDesc)
                    If (objError.IsError) Then Return objError
                End If

                ' Busqueda del codigo
                m_BusquedaCodigo.Valor = Codigo
                ' A binary search finds a key only when the records are stored in ascending key
                ' order.
                objError = CType(BusquedaDicotomica(m_BusquedaCodigo, dr), CErrorDesc)
            Catch ex As Exception
                objError.Publish(ex, MetodoActual)
            Finally
                If (bAbrirFichero) Then CerrarFichero()
            End Try
            Return objError
        End Function

#End Region

#Region "Funciones Globales de la Applicacion"
        ' Traduce el codigo a español
        Public Shared Function TRANS(ByVal strTexto As String) As String
            Dim objError As New CErrorDesc
            Dim drIdioma As CFileRow

            Try
                ' Created on first use; its constructor throws if the file cannot be created.
                If (g_objIdioma Is Nothing) Then
                    g_objIdioma = New CIdiomaData
                End If

                ' The file is opened on each call and closed in Finally, so it is never held open
                ' between translations.
                objError = CType(g_objIdioma.AbrirFichero(True, FileMode.OpenOrCreate), CErrorDesc)
                If (objError.IsError()) Then Throw objError.InnerException


                ' Si no hay contenido devolvemos el texto
                If (g_objIdioma.NumRegs = 0) Then Return strTexto.Trim

                ' Longer texts cannot match the 50-character key column, so the error is published
                ' and the trimmed input is returned.
                If (strTexto.Trim.Length > 50) Then
                    objError.Publish(New System.Exception("Texto demasiado Largo" & vbCrLf & strTexto.Trim))
                    Return strTexto.Trim
                End If

                g_objIdioma.ObjetoBusquedaDicotomica.Valor = strTexto

                ' Busqueda del idioma
                objError = CType(g_objIdioma.BusquedaDicotomica(g_objIdioma.ObjetoBusquedaDicotomica, drIdioma), CErrorDesc)
                If (objError.IsError()) Then Throw objError.InnerException

                ' Si no lo encuentra devolvemos el texto
                If (drIdioma Is Nothing) Then Return strTexto.Trim

                ' A blank translation counts as none: with a record ("Clientes", "Customers"),
                ' TRANS("Clientes") returns "Customers", but with an empty translation it returns
                ' "Clientes".
                If (CStr(drIdioma.Value(CampoIndex.c_TRADUCCION)).Trim() <> "") Then
                    strTexto = CStr(drIdioma.Value(CampoIndex.c_TRADUCCION)).Trim()
                End If

                Return strTexto.Trim()

            Finally
                ' TRANS has no Catch, so errors thrown above reach the caller, but only after the
                ' file has been closed.
                If (Not g_objIdioma Is Nothing) Then g_objIdioma.CerrarFichero()
            End Try
        End Function
#End Region
    End Class


End Namespace
