' Defines a temporary fixed-width record file of note headers and provides lookups over it. The
' constructor maps each CampoIndex field to a byte range of the record, registers a clustered
' index and prepares a reusable search on the note ID. ObtenerNuevoID derives the next ID from the
' last stored record, and BuscarPorID finds a note through the clustered index.
' BuscarPorCodCliente scans the headers and keeps only notes whose CNotaLineaData file holds
' records. Each public method can open the file itself when asked, and its Finally block closes
' the file before returning.
Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.Database.Busqueda
Imports PocketPC.Intersoft.Windows.Forms.Dispositivo
Imports PocketPC.Intersoft.Preventa.Config
Imports PocketPC.Intersoft.Global

Namespace Database.Tablas.Temporales
Public Class CNotaCabeceraData
  Inherits CFileTable
  ''' <summary>
  ''' Each value is a column position. It is the slot in m_Columnas and also the index used on a
  ''' CFileRow, so dr(0) reads the IDNOTA field.
  ''' </summary>
  Public Enum CampoIndex
    c_IDNOTA = 0
    c_CODCLIENTE = 1
    c_NOMBRE_COMERCIAL = 2
    c_RAZON_SOCIAL = 3
    c_NUM_NOTA = 4
    c_COD_TIPO_NOTA=5
    c_NOM_TIPO_NOTA=6
    c_COD_PROVEEDOR=7
    c_NOM_PROVEEDOR=8
    c_NUM_PEDIDO = 9
    c_SU_PEDIDO = 10
    c_SU_PROVEEDOR = 11
    c_DESC1 = 12
    c_DESC2 = 13
    c_DESC3 = 14
    c_BRUTO1 = 15
    c_BRUTO2 = 16
    c_BRUTO3 = 17
    c_BRUTO4 = 18
    c_BRUTO5 = 19
    c_B_IMPONIBLE1 = 20
    c_B_IMPONIBLE2 = 21
    c_B_IMPONIBLE3 = 22
    c_B_IMPONIBLE4 = 23
    c_B_IMPONIBLE5 = 24
    c_IVA1 = 25
    c_IVA2 = 26
    c_IVA3 = 27
    c_IVA4 = 28
    c_IVA5 = 29
    c_RECARGO1 = 30
    c_RECARGO2 = 31
    c_RECARGO3 = 32
    c_RECARGO4 = 33
    c_RECARGO5 = 34
    c_IMP_INCLUIDO = 35
    c_IMPORTE = 36
    c_COBRADO = 37
    c_COD_FPAGO1 = 38
    c_COD_FPAGO2 = 39
    c_FECHA = 40
    c_FECHA_ENTREGA = 41
    c_REPARTIDOR = 42
    c_IMPRESA = 43
    c_STATUS = 44
    c_OBSERVACIONES = 45
    c_VALORAR_NOTA = 46
    c_IMP_ESP1=47
    c_IMP_ESP2 = 48
    c_IMP_ESP3 = 49
    c_IMP_ESP4 = 50
    c_IMP_ESP5 = 51
  End Enum

  ''' <summary>
  ''' Search bound to the IDNOTA column, built once in the constructor. BuscarPorID reuses it by
  ''' changing only its Valor.
  ''' </summary>
  Protected m_BusquedaCodigo As CBusquedaCampo

  ''' <summary>
  ''' The shared extension and base name feed the base constructor through NombreFichero and
  ''' m_ExtensionFichero, so every instance works on the same file.
  ''' </summary>
  Protected Shared m_ExtensionFichero As String = "TMP"
  Protected Shared m_NombreFichero As String = "NCT"
  Protected Shared m_colListaRutas As Collection = Nothing
  Public Shared ReadOnly Property Directorio() As String
    Get
      Return CTablasTemporales.Dir
    End Get
  End Property
  Public Shared ReadOnly Property NombreFichero() As String
    Get
      Return CConfigDir.NombreFichero(m_NombreFichero, False)
    End Get
  End Property

  Public Shared Readonly Property Rutas() As Collection
    Get
      Return m_colListaRutas
    End Get
  End Property

  Public Sub New()
    ' The base constructor runs first with the directory, name and extension. The column layout
    ' below is filled in afterwards.
    MyBase.New(Directorio, NombreFichero, m_ExtensionFichero, False)
    Dim Err As New CErrorDesc

    ' Sized so that every CampoIndex value from 0 to 51 has a slot.
    ReDim m_Columnas(52)
    ' Each CFileColumn receives its index, start offset, width, data type, a flag, default text
    ' and alignment. Offsets are contiguous: IDNOTA covers 0 to 7, CODCLIENTE starts at 8 with
    ' width 10, so NOMBRE_COMERCIAL starts at 18. Changing a width means shifting every later
    ' offset.
    m_Columnas(CampoIndex.c_IDNOTA) = New CFileColumn(CampoIndex.c_IDNOTA, 0, 8, DbType.Int32, True, "0", CFileColumn.eAlineacion.Derecha)
    m_Columnas(CampoIndex.c_CODCLIENTE) = New CFileColumn(CampoIndex.c_CODCLIENTE, 8, 10, DbType.String, True, "", CFileColumn.eAlineacion.Derecha)
    m_Columnas(CampoIndex.c_NOMBRE_COMERCIAL) = New CFileColumn(CampoIndex.c_NOMBRE_COMERCIAL, 18, 30, DbType.String, True, "", CFileColumn.eAlineacion.Izquierda)
    m_Columnas(CampoIndex.c_RAZON_SOCIAL) = New CFileColumn(CampoIndex.c_RAZON_SOCIAL, 48, 30, DbType.String, True, "", CFileColumn.eAlineacion.Izquierda)
    m_Columnas(CampoIndex.c_NUM_NOTA) = New CFileColumn(CampoIndex.c_NUM_NOTA, 78, 10, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
    m_Columnas(CampoIndex.c_COD_TIPO_NOTA) = New CFileColumn(CampoIndex.c_COD_TIPO_NOTA, 88, 1, DbType.String, True, "", CFileColumn.eAlineacion.Derecha)
    m_Columnas(CampoIndex.c_NOM_TIPO_NOTA) = New CFileColumn(CampoIndex.c_NOM_TIPO_NOTA, 89, 20, DbType.String, True, "", CFileColumn.eAlineacion.Izquierda)
    m_Columnas(CampoIndex.c_COD_PROVEEDOR) = New CFileColumn(CampoIndex.c_COD_PROVEEDOR, 109, 7, DbType.String, False, "", CFileColumn.eAlineacion.Derecha)
    m_Columnas(CampoIndex.c_NOM_PROVEEDOR) = New CFileColumn(CampoIndex.c_NOM_PROVEEDOR, 116, 30, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
    m_Columnas(CampoIndex.c_NUM_PEDIDO) = New CFileColumn(CampoIndex.c_NUM_PEDIDO, 146, 10, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
    m_Columnas(CampoIndex.c_SU_PEDIDO) = New CFileColumn(CampoIndex.c_SU_PEDIDO, 156, 10, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
    m_Columnas(CampoIndex.c_SU_PROVEEDOR) = New CFileColumn(CampoIndex.c_SU_PROVEEDOR, 166, 10, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
    ' The discount, gross, taxable base, VAT and surcharge amounts come in numbered runs: three
    ' for DESC and five for the others. Each is an 8-character right-aligned double that defaults
    ' to "0.0".
    m_Columnas(CampoIndex.c_DESC1) = New CFileColumn(CampoIndex.c_DESC1, 176, 8, DbType.Double, True, "0.0", CFileColumn.eAlineacion.Derecha)
    m_Columnas(CampoIndex.c_DESC2) = New CFileColumn(CampoIndex.c_DESC2, 184, 8, DbType.Double, True, "0.0", CFileColumn.eAlineacion.Derecha)
    m_Columnas(CampoIndex.c_DESC3) = New CFileColumn(CampoIndex.c_DESC3, 192, 8, DbType.Double, True, "0.0", CFileColumn.eAlineacion.Derecha)
    m_Columnas(CampoIndex.c_BRUTO1) = New CFileColumn(CampoIndex.c_BRUTO1, 200, 8, DbType.Double, True, "0.0", CFileColumn.eAlineacion.Derecha)
    m_Columnas(CampoIndex.c_BRUTO2) = New CFileColumn(CampoIndex.c_BRUTO2, 208, 8, DbType.Double, True, "0.0", CFileColumn.eAlineacion.Derecha)
    m_Columnas(CampoIndex.c_BRUTO3) = New CFileColumn(CampoIndex.c_BRUTO3, 216, 8, DbType.Double, True, "0.0", CFileColumn.eAlineacion.Derecha)
    m_Columnas(CampoIndex.c_BRUTO4) = New CFileColumn(CampoIndex.c_BRUTO4, 224, 8, DbType.Double, True, "0.0", CFileColumn.eAlineacion.Derecha)
    m_Columnas(CampoIndex.c_BRUTO5) = New CFileColumn(CampoIndex.c_BRUTO5, 232, 8, DbType.Double, True, "0.0", CFileColumn.eAlineacion.Derecha)
    m_Columnas(CampoIndex.c_B_IMPONIBLE1) = New CFileColumn(CampoIndex.c_B_IMPONIBLE1, 240, 8, DbType.Double, True, "0.0", CFileColumn.eAlineacion.Derecha)
    m_Columnas(CampoIndex.c_B_IMPONIBLE2) = New CFileColumn(CampoIndex.c_B_IMPONIBLE2, 248, 8, DbType.Double, True, "0.0", CFileColumn.eAlineacion.Derecha)
    m_Columnas(CampoIndex.c_B_IMPONIBLE3) = New CFileColumn(CampoIndex.c_B_IMPONIBLE3, 256, 8, DbType.Double, True, "0.0", CFileColumn.eAlineacion.Derecha)
    m_Columnas(CampoIndex.c_B_IMPONIBLE4) = New CFileColumn(CampoIndex.c_B_IMPONIBLE4, 264, 8, DbType.Double, True, "0.0", CFileColumn.eAlineacion.Derecha)
    m_Columnas(CampoIndex.c_B_IMPONIBLE5) = New CFileColumn(CampoIndex.c_B_IMPONIBLE5, 272, 8, DbType.Double, True, "0.0", CFileColumn.eAlineacion.Derecha)
    m_Columnas(CampoIndex.c_IVA1) = New CFileColumn(CampoIndex.c_IVA1, 280, 8, DbType.Double, True, "0.0", CFileColumn.eAlineacion.Derecha)
    m_Columnas(CampoIndex.c_IVA2) = New CFileColumn(CampoIndex.c_IVA2, 288, 8, DbType.Double, True, "0.0", CFileColumn.eAlineacion.Derecha)
    m_Columnas(CampoIndex.c_IVA3) = New CFileColumn(CampoIndex.c_IVA3, 296, 8, DbType.Double, True, "0.0", CFileColumn.eAlineacion.Derecha)
    m_Columnas(CampoIndex.c_IVA4) = New CFileColumn(CampoIndex.c_IVA4, 304, 8, DbType.Double, True, "0.0", CFileColumn.eAlineacion.Derecha)
    m_Columnas(CampoIndex.c_IVA5) = New CFileColumn(CampoIndex.c_IVA5, 312, 8, DbType.Double, True, "0.0", CFileColumn.eAlineacion.Derecha)
    m_Columnas(CampoIndex.c_RECARGO1) = New CFileColumn(CampoIndex.c_RECARGO1, 320, 8, DbType.Double, True, "0.0", CFileColumn.eAlineacion.Derecha)
    m_Columnas(CampoIndex.c_RECARGO2) = New CFileColumn(CampoIndex.c_RECARGO2, 328, 8, DbType.Double, True, "0.0", CFileColumn.eAlineacion.Derecha)
    m_Columnas(CampoIndex.c_RECARGO3) = New CFileColumn(CampoIndex.c_RECARGO3, 336, 8, DbType.Double, True, "0.0", CFileColumn.eAlineacion.Derecha)
    m_Columnas(CampoIndex.c_RECARGO4) = New CFileColumn(CampoIndex.c_RECARGO4, 344, 8, DbType.Double, True, "0.0", CFileColumn.eAlineacion.Derecha)
    m_Columnas(CampoIndex.c_RECARGO5) = New CFileColumn(CampoIndex.c_RECARGO5, 352, 8, DbType.Double, True, "0.0", CFileColumn.eAlineacion.Derecha)
    ' One-character flag fields like this one default to "N".
    m_Columnas(CampoIndex.c_IMP_INCLUIDO) = New CFileColumn(CampoIndex.c_IMP_INCLUIDO, 360, 1, DbType.String, True, "N", CFileColumn.eAlineacion.Izquierda)
    m_Columnas(CampoIndex.c_IMPORTE) = New CFileColumn(CampoIndex.c_IMPORTE, 361, 8, DbType.Double, True, "0.0", CFileColumn.eAlineacion.Derecha)
    m_Columnas(CampoIndex.c_COBRADO) = New CFileColumn(CampoIndex.c_COBRADO, 369, 8, DbType.Double, True, "0.0", CFileColumn.eAlineacion.Derecha)
    ' The two payment-code fields are one character each and default to "1".
    m_Columnas(CampoIndex.c_COD_FPAGO1) = New CFileColumn(CampoIndex.c_COD_FPAGO1, 377, 1, DbType.String, True, "1", CFileColumn.eAlineacion.Izquierda)
    m_Columnas(CampoIndex.c_COD_FPAGO2) = New CFileColumn(CampoIndex.c_COD_FPAGO2, 378, 1, DbType.String, False, "1", CFileColumn.eAlineacion.Izquierda)
    ' The date defaults are produced by FechaToString from Nothing at the column width. That is 16
    ' characters for the date-time FECHA and 10 for the date-only FECHA_ENTREGA.
    m_Columnas(CampoIndex.c_FECHA) = New CFileColumn(CampoIndex.c_FECHA, 379, 16, DbType.DateTime, True, CFileColumn.FechaToString(Nothing, 16), CFileColumn.eAlineacion.Izquierda)
    m_Columnas(CampoIndex.c_FECHA_ENTREGA) = New CFileColumn(CampoIndex.c_FECHA_ENTREGA, 395, 10, DbType.Date, False, CFileColumn.FechaToString(Nothing, 10), CFileColumn.eAlineacion.Izquierda)
    m_Columnas(CampoIndex.c_REPARTIDOR) = New CFileColumn(CampoIndex.c_REPARTIDOR, 405, 3, DbType.String, False, "", CFileColumn.eAlineacion.Derecha)
    m_Columnas(CampoIndex.c_IMPRESA) = New CFileColumn(CampoIndex.c_IMPRESA, 408, 1, DbType.String, True, "N", CFileColumn.eAlineacion.Izquierda)
    m_Columnas(CampoIndex.c_STATUS) = New CFileColumn(CampoIndex.c_STATUS, 409, 2, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
    m_Columnas(CampoIndex.c_OBSERVACIONES) = New CFileColumn(CampoIndex.c_OBSERVACIONES, 411, 60, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
    m_Columnas(CampoIndex.c_VALORAR_NOTA) = New CFileColumn(CampoIndex.c_VALORAR_NOTA, 471, 1, DbType.String, True, "N", CFileColumn.eAlineacion.Izquierda)
    m_Columnas(CampoIndex.c_IMP_ESP1) = New CFileColumn(CampoIndex.c_IMP_ESP1, 472, 8, DbType.Double, True, "0.0", CFileColumn.eAlineacion.Derecha)
    m_Columnas(CampoIndex.c_IMP_ESP2) = New CFileColumn(CampoIndex.c_IMP_ESP2, 480, 8, DbType.Double, True, "0.0", CFileColumn.eAlineacion.Derecha)
    m_Columnas(CampoIndex.c_IMP_ESP3) = New CFileColumn(CampoIndex.c_IMP_ESP3, 488, 8, DbType.Double, True, "0.0", CFileColumn.eAlineacion.Derecha)
    m_Columnas(CampoIndex.c_IMP_ESP4) = New CFileColumn(CampoIndex.c_IMP_ESP4, 496, 8, DbType.Double, True, "0.0", CFileColumn.eAlineacion.Derecha)
    ' The last column starts at 504 and is 8 wide, so the laid-out fields end at character 512.
    m_Columnas(CampoIndex.c_IMP_ESP5) = New CFileColumn(CampoIndex.c_IMP_ESP5, 504, 8, DbType.Double, True, "0.0", CFileColumn.eAlineacion.Derecha)



    ' Called only once every column is in place.
    TamanoRegistro(m_TamanoReg)


    ReDim m_DBIndex(1)
    ' Only slot 0 is filled. BuscarPorID searches through this clustered index.
    m_DBIndex(0) = New CClusteredIndex(Me)

    ' Points at the IDNOTA column definition, which is already assigned above.
    m_BusquedaCodigo = new CBusquedaCampo(m_Columnas(CampoIndex.c_IDNOTA))
  End Sub

  ''' <summary>
  ''' Returns the next note ID through NuevoID. It uses the IErrorDesc result for failures.
  ''' </summary>
  Public Function ObtenerNuevoID(ByRef NuevoID As Integer, _
                                 Optional ByVal bAbrirFichero As Boolean = False) As IErrorDesc
    Dim drLast As CFileRow
    Dim Err As New CErrorDesc
    Dim NombreMetodo As String = "CNotaCabeceraData::ObtenerNuevoID()"

    Try

      If bAbrirFichero Then
        Err = AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
        If Err.IsError Then
          Return Err
        End If
      End If
      ' Refreshes m_NumRegs from the file before it is used, so records written since the last
      ' count are included.
      Err = ActualizarNumRegistros()
      If Err.IsError Then
        CerrarFichero()
        Return Err
      End If
      ' An empty file yields 1 as the first ID.
      If m_NumRegs = 0 Then
        'No hay registros, esta vacía
        NuevoID = 1
        CerrarFichero()
        Return Err
      End If

      ' Record indexes are zero-based, so m_NumRegs - 1 is the last physical record.
      Err = LeerAleatorio(m_NumRegs - 1, drLast)
      If Err.IsError Then
        CerrarFichero()
        Return Err
      End If

      ' The result is the last record's ID plus one, not a maximum over all records. With three
      ' records whose last IDNOTA is 41, NuevoID becomes 42.
      NuevoID = CInt(drLast(CampoIndex.c_IDNOTA) + 1)

    Catch ex As Exception
      ' Exceptions are recorded in Err and returned rather than rethrown. In that case NuevoID
      ' keeps whatever value it had.
      Err.Publish(ex, NombreMetodo)
    Finally
      ' The file is closed even when the caller opened it, so a caller making several calls must
      ' reopen it or pass bAbrirFichero True.
      CerrarFichero()
    End Try
    Return Err

  End Function

  ''' <summary>
  ''' Fills dr with the first header whose IDNOTA equals IDNota.
  ''' </summary>
  Public Function BuscarPorID(ByRef IDNota As Integer, _
                                      ByRef dr As CFileRow, _
                                      Optional ByVal bAbrirFichero As Boolean = False) As IErrorDesc
    Dim Err As New CErrorDesc
    Dim NombreMetodo As String = "CNotaCabeceraData::ObtenerNuevoID()"

    Try

      If bAbrirFichero Then
        Err = AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
        If Err.IsError Then
          Return Err
        End If
      End If

      ' Valor is overwritten on the shared search object, so the last ID searched stays there
      ' until the next call.
      m_BusquedaCodigo.Valor = IDNota
      ' The result for an ID that is not found is whatever BuscarPrimero reports through Err and
      ' dr.
      Err = m_DBIndex(0).BuscarPrimero(m_BusquedaCodigo, dr)

    Catch ex As Exception
      Err.Publish(ex, NombreMetodo)
    Finally
      ' Closes the header file on every path, including after an exception.
      CerrarFichero()
    End Try
    Return Err
  End Function

  'Obtiene todas las notas que tengan el mismo codigo de Cliente, sirve para buscar las
  'las Nota asociadas a un Cliente
  Public Function BuscarPorCodCliente(ByRef drs As CFileRows, _
                                      Optional ByRef CodCliente As String = "", _
                                      Optional ByVal bAbrirFichero As Boolean = False) As IErrorDesc
    ' Declared outside the Try so the Finally block can dispose a line table left open by an early
    ' return inside the loops.
    Dim nta As CNotaLineaData = Nothing
    Dim Err As New CErrorDesc
    ' The client code is part of the method label passed to Publish, so published errors show
    ' which code was searched.
    Dim NombreMetodo As String = "CNotaCabeceraData::BuscarPorCodCliente(" & CodCliente & ")"

    Try

      If bAbrirFichero Then
        Err = AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
        If Err.IsError Then
          Return Err
        End If
      End If

      If drs Is Nothing Then
        drs = Nothing
      End If
      ' drs is always replaced by a new collection, and any rows the caller passed in are dropped.
      ' After an error it holds only the rows gathered so far.
      drs = New CFileRows

      ' A non-empty code filters headers by client. The default empty code walks every header
      ' instead.
      If CodCliente.Length > 0 Then
        Dim bc As New CBusquedaCampo(m_Columnas(CampoIndex.c_CODCLIENTE))
        bc.Valor = CodCliente
        Dim drT As CFileRow = Nothing
        dim IDN as integer
        Do
          ' Repeated calls are expected to return the next matching row. The loop ends when drT
          ' comes back Nothing, and an error ends the whole method.
          Err = BusquedaSecuencial(bc, drT, True)
          If Err.IsError Then
            Return Err
          End If
          If Not drT Is Nothing Then
              ' Column 0 is c_IDNOTA, the key that names the note's line file.
              IDN = drT(0)
              ' A separate CNotaLineaData instance is built for each matching header. It is opened
              ' with OpenOrCreate.
              nta = new CNotaLineaData(IDN )
              Err = nta.AbrirFichero(True,System.IO.FileMode.OpenOrCreate)
              If Err.IsError Then
                return Err
              End If
              ' Headers are kept only if their line file has at least one record, so notes without
              ' lines are left out of drs.
              If nta.NumRegistros > 0 Then
                drs.Agregar(drT)
              End If
              nta.Dispose()
              ' Reset after disposal so the Finally block does not dispose the same object again.
              nta=nothing
          End If                     
        Loop While Not drT Is Nothing
      Else
        ' Reads headers by position from index 0 upward.
        Dim i As Integer = 0
        Dim dr As CFileRow = Nothing
        dim IDN as integer
        Do
          ' The loop stops at the first index for which LeerAleatorio returns no row without an
          ' error. An error returns at once and keeps the partial drs.
          Err = LeerAleatorio(i, dr)
          If Err.IsError Then
            Return Err
          End If
          If Not dr Is Nothing Then
              ' Same key extraction and line check as in the filtered branch, applied to every
              ' header.
              IDN = dr(0)
              nta = new CNotaLineaData(IDN )
              Err = nta.AbrirFichero(True,System.IO.FileMode.OpenOrCreate)
              If Err.IsError Then
                return Err
              End If
              If nta.NumRegistros > 0 Then
                drs.Agregar(dr)
              end if
              nta.Dispose()
              nta=nothing
          End If
          ' Advances to the next physical record regardless of whether the current one was kept.
          i += 1
        Loop While Not dr Is Nothing

      End If

    Catch ex As Exception
      Err.Publish(ex, NombreMetodo)
    Finally
      CerrarFichero()
      ' Disposes a line table that is still open after an early return or exception. A normal pass
      ' leaves nta as Nothing.
      If Not nta Is Nothing Then
        nta.Dispose
        nta = Nothing
      End If
    End Try
    Return Err
  End Function


End Class
End Namespace
