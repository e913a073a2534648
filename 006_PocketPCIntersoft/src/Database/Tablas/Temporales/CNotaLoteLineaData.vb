Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.Preventa.Config

Namespace Database.Tablas.Temporales
'----------------------------------------------------------------------------------------------------
'	LOTES DE LAS LINEAS DE NOTA - Lotes de cada producto de una linea de nota de venta.
'
'	Como las lineas (CNotaLineaData), cada nota tiene su propio fichero de lotes con el ID de la
'	nota en el nombre. Cada registro es un lote de uno de los productos de una linea: el de venta,
'	el regalo o el envase (eSubNumeroLinea).
'----------------------------------------------------------------------------------------------------
Public Class CNotaLoteLineaData
  Inherits CFileTable
  ''' <summary>
  ''' Each value is both the slot in m_Columnas and the first argument of its CFileColumn.
  ''' notas.inf.vb prints the lot from Value(7). The c_SIN_USAR_nn fields are read or written by
  ''' no caller in this tree; they only keep the numbering of the fields after them.
  ''' </summary>
  Public Enum CampoIndex
    c_IDNOTA = 0                    'ID de la nota (igual que en la cabecera)
    c_NUM_LINEA = 1                 'Numero de linea (CNotaLineaData.c_NUM_LINEA)
    c_SUB_NUMERO_LINEA = 2          'Producto de la linea (eSubNumeroLinea)
    c_SIN_USAR_03 = 3
    c_SIN_USAR_04 = 4
    c_SIN_USAR_05 = 5
    c_SIN_USAR_06 = 6
    c_LOTE = 7                      'Lote
  End Enum

  ''' <summary>
  ''' Which product of a note line a lot belongs to: the sale product (fields 1-16 of
  ''' CNotaLineaData), the gift (fields 23-26) or the container (fields 17-21). The value is what
  ''' c_SUB_NUMERO_LINEA holds.
  ''' </summary>
  Public Enum eSubNumeroLinea As Integer
    Venta = 0
    Regalo = 1
    Envase = 2
  End Enum

  Protected Shared m_ExtensionFichero As String = "TMP"
  Protected Shared m_NombreFichero As String = "NLO"
  Public Shared ReadOnly Property Directorio() As String
    Get
      Return CTablasTemporales.Dir
    End Get
  End Property
  ''' <summary>
  ''' Name shared by all the lot files. The constructor appends the note ID to it.
  ''' </summary>
  Public Shared ReadOnly Property NombreFichero() As String
    Get
      Return CConfigDir.NombreFichero(m_NombreFichero, False)
    End Get
  End Property

  Public Sub New(ByVal IdNota As Long)
    ' As CNotaLineaData: note 42 uses NombreFichero & "42" with extension TMP.
    MyBase.New(Directorio, NombreFichero & CStr(IdNota), m_ExtensionFichero, False)

    ReDim m_Columnas(8)
    ' Fields are packed end to end. ID and line number have the widths of CNotaLineaData's.
    m_Columnas(CampoIndex.c_IDNOTA) = New CFileColumn(CampoIndex.c_IDNOTA, 0, 8, DbType.Int32, True, "0", CFileColumn.eAlineacion.Derecha)
    m_Columnas(CampoIndex.c_NUM_LINEA) = New CFileColumn(CampoIndex.c_NUM_LINEA, 8, 6, DbType.Int32, True, "0", CFileColumn.eAlineacion.Derecha)
    m_Columnas(CampoIndex.c_SUB_NUMERO_LINEA) = New CFileColumn(CampoIndex.c_SUB_NUMERO_LINEA, 14, 1, DbType.Int32, True, "0", CFileColumn.eAlineacion.Derecha)
    ' Not read or written by any caller in this tree.
    m_Columnas(CampoIndex.c_SIN_USAR_03) = New CFileColumn(CampoIndex.c_SIN_USAR_03, 15, 8, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
    m_Columnas(CampoIndex.c_SIN_USAR_04) = New CFileColumn(CampoIndex.c_SIN_USAR_04, 23, 8, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
    m_Columnas(CampoIndex.c_SIN_USAR_05) = New CFileColumn(CampoIndex.c_SIN_USAR_05, 31, 8, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
    m_Columnas(CampoIndex.c_SIN_USAR_06) = New CFileColumn(CampoIndex.c_SIN_USAR_06, 39, 8, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
    ' The lot code (CNotaLineaInfo.Lote). The record ends at 47 + 20 = 67.
    m_Columnas(CampoIndex.c_LOTE) = New CFileColumn(CampoIndex.c_LOTE, 47, 20, DbType.String, True, "", CFileColumn.eAlineacion.Izquierda)
    TamanoRegistro(m_TamanoReg)

    ReDim m_DBIndex(1)
    m_DBIndex(0) = New CClusteredIndex(Me)
  End Sub

  ''' <summary>
  ''' All the lots of one product of a line: the records whose line number is NumLinea (its text,
  ''' as notas.inf.vb passes CStr(CInt(line field 65))) and whose product is Tipo, in file order.
  ''' drs is always a new collection, empty when there are none. With bAbrirFichero the file is
  ''' opened here and closed again; otherwise the caller has it open.
  ''' </summary>
  Public Function BuscarPorNumLinea(ByVal NumLinea As String, _
                                    ByVal Tipo As eSubNumeroLinea, _
                                    ByRef drs As CFileRows, _
                                    Optional ByVal bAbrirFichero As Boolean = False) As IErrorDesc
    Dim Err As New CErrorDesc
    Dim dr As CFileRow = Nothing
    Dim iNumLinea As Integer
    Dim i As Integer = 0

    Try
      If bAbrirFichero Then
        Err = AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
        If Err.IsError Then Return Err
      End If

      drs = New CFileRows
      iNumLinea = CInt(NumLinea)

      ' The file holds the lots of one note only, so it is read whole, up to the first position
      ' that gives no row.
      Do
        Err = LeerAleatorio(i, dr)
        If Err.IsError Then Return Err
        If dr IsNot Nothing Then
          If CInt(dr.Value(CampoIndex.c_NUM_LINEA)) = iNumLinea AndAlso _
             CInt(dr.Value(CampoIndex.c_SUB_NUMERO_LINEA)) = CInt(Tipo) Then
            drs.Agregar(dr)
          End If
        End If
        i += 1
      Loop While dr IsNot Nothing

    Catch ex As Exception
      Err.Publish(ex, "CNotaLoteLineaData::BuscarPorNumLinea(" & NumLinea & ")")
    Finally
      If bAbrirFichero Then CerrarFichero()
    End Try
    Return Err
  End Function

End Class
End Namespace
