' Maps a single-column file table of e-mail addresses, stored in the application directory as file
' EMA with extension CFG. The constructor defines one string column of width 50, sets the record
' size, and attaches a clustered index and a field search object over that column. GuardarValor
' opens or creates the file and runs a binary search for the address. It inserts the address in
' sorted position only when the search finds nothing, so the file stays sorted with no repeated
' addresses.
Imports System.IO
Imports PocketPC.Intersoft.Preventa.Config

Namespace Intersoft.Database.Tablas.Configuracion
  Public Class CEmailsData
    Inherits Database.CFileTable
    Public Enum CampoIndex As Integer
      c_EMAIL = 0
    End Enum
    Protected m_BusquedaCodigo As Database.Busqueda.CBusquedaCampo

    Protected Shared m_ExtensionFichero As String = "CFG"
    Protected Shared m_NombreFichero As String = "EMA"

    Public Shared ReadOnly Property Directorio() As String
      Get
        Return CConfigDir.GetDirectorio(CConfigDir.eCodDir.c_DIR_APP)
      End Get
    End Property
    Public Shared ReadOnly Property NombreFichero() As String
      Get
        Return m_NombreFichero
      End Get
    End Property
    Public ReadOnly Property ObjetoBusquedaDicotomica() As Database.Busqueda.CBusquedaCampo
      Get
        Return m_BusquedaCodigo
      End Get
    End Property
    Public Sub New()
      MyBase.New(Directorio, NombreFichero, m_ExtensionFichero, False)
      Dim pError As New Errors.CErrorDesc
      ' ReDim with upper bound 1 creates two slots, and only slot 0 is filled; the same applies to
      ' m_DBIndex below.
      ReDim m_Columnas(1) ' Creamos el array de columnas
      m_Columnas(0) = New Database.CFileColumn(0, 0, 50, DbType.String, True)
      Me.TamanoRegistro(m_TamanoReg)
      ReDim m_DBIndex(1) 'Creamos el array de índices
      m_DBIndex(0) = New Database.CClusteredIndex(Me)

      ' Objetos de búsqueda
      m_BusquedaCodigo = New Database.Busqueda.CBusquedaCampo(m_Columnas(CampoIndex.c_EMAIL))

    End Sub

    Public Function Inicializado() As Errors.IErrorDesc
      Dim pError As New Errors.CErrorDesc
      Dim cadIdLog As String = GetType(CContadorData).Name & "::Inicializado()"

      Try

      Catch ex As Exception
        pError.Publish(ex, cadIdLog)
      Finally
        Me.CerrarFichero()
      End Try
      Return pError

    End Function

    ''' <summary>
    ''' Returns an error object instead of throwing. Exceptions are published into pError, and every
    ''' early Return still runs the Finally that disposes the table. If the search finds a matching
    ''' row, nothing is written and a clean error object is returned.
    ''' </summary>
    Public Shared Function GuardarValor(ByVal strEmail As String) As Errors.IErrorDesc
      Dim pError As New Errors.CErrorDesc
      Dim cadIdLog As String = "CEmailsData::GuardarValor('" & strEmail & "')"
      Dim oEMA As CEmailsData = Nothing
      Try
        oEMA = New CEmailsData
        pError = oEMA.AbrirFichero(True, FileMode.OpenOrCreate)
        If pError.IsError Then Return pError
        Dim oRow As Database.CFileRow = Nothing
        oEMA.ObjetoBusquedaDicotomica.Valor = strEmail
        pError = oEMA.BusquedaDicotomica(oEMA.ObjetoBusquedaDicotomica, oRow)
        If pError.IsError Then Return pError
        If (oRow Is Nothing) Then
          pError = oEMA.CrearFileRow(oRow)
          If pError.IsError Then Return pError
          oRow(CampoIndex.c_EMAIL) = strEmail
          ' The search value is set again right before the ordered insert, so InsertarOrdenado
          ' positions the new row by this address.
          oEMA.ObjetoBusquedaDicotomica.Valor = strEmail
          pError = oEMA.InsertarOrdenado(oRow, oEMA.ObjetoBusquedaDicotomica, True)
          If pError.IsError Then Return pError
        End If
      Catch ex As Exception
        pError.Publish(ex, cadIdLog)
      Finally
        If Not (oEMA Is Nothing) Then
          oEMA.Dispose()
          oEMA = Nothing
        End If
      End Try
      Return pError

    End Function


  End Class

End Namespace
