Imports PocketPC.Intersoft.Database.Busqueda
Imports PocketPC.Intersoft.Preventa.Config

Namespace Database.Tablas.Temporales
'----------------------------------------------------------------------------------------------------
'	LINEAS DE NOTA - Lineas de una nota de venta.
'
'	Cada nota tiene su propio fichero de lineas: el nombre del fichero lleva el ID de la nota
'	(CNotaCabeceraData.c_IDNOTA), asi que NumRegistros es el numero de lineas de esa nota.
'----------------------------------------------------------------------------------------------------
Public Class CNotaLineaData
  Inherits CFileTable
  ''' <summary>
  ''' Each value is both the slot in m_Columnas and the first argument of its CFileColumn, so they
  ''' must stay equal. notas.inf.vb reads the lines by these numbers (Value(1) to Value(65)).
  ''' The c_SIN_USAR_nn fields are read or written by no caller in this tree; they only keep the
  ''' numbering of the fields after them.
  ''' </summary>
  Public Enum CampoIndex
    c_IDNOTA = 0                    'ID de la nota (igual que en la cabecera)
    c_COD_ARTICULO = 1              'Codigo del articulo
    c_NOMBRE = 2                    'Nombre del articulo
    c_PRECIO = 3                    'Precio
    c_DESC1 = 4                     'Descuento 1 (importe)
    c_DESC2 = 5                     'Descuento 2 (%)
    c_DESC3 = 6                     'Descuento 3 (%)
    c_UNIDADES1 = 7                 'Unidades formato 1
    c_UNIDADES2 = 8                 'Unidades formato 2
    c_UNIDADES3 = 9                 'Unidades formato 3
    c_UNIDAD_VENTA = 10             'Unidades de venta (flags CTools.eUnidadVenta)
    c_SIN_USAR_11 = 11
    c_TIPO_LINEA = 12               'Tipo de linea (eNotaLineaTipo)
    c_TIPO_IVA = 13                 'Tipo de IVA
    c_SIN_USAR_14 = 14
    c_OBSERVACIONES = 15            'Observaciones de la linea
    c_COD_ALTERNATIVO = 16          'Codigo alternativo
    c_COD_ENVASE = 17               'Codigo del envase
    c_NOMBRE_ENVASE = 18            'Nombre del envase
    c_PRECIO_ENVASE = 19            'Precio del envase
    c_TIPO_IVA_ENVASE = 20          'Tipo de IVA del envase
    c_IMPORTE_ENVASE = 21           'Importe del envase
    c_SIN_USAR_22 = 22
    c_COD_REGALO = 23               'Codigo del regalo
    c_NOMBRE_REGALO = 24            'Nombre del regalo
    c_REGALO_CADA = 25              'Unidades vendidas por cada regalo
    c_REGALO_UNIDADES = 26          'Unidades regaladas cada vez
    c_SIN_USAR_27 = 27
    c_SIN_USAR_28 = 28
    c_IMP_ESP = 29                  'Importe extra de la linea
    c_NOM_IMP_ESP = 30              'Texto del importe extra
    c_SIN_USAR_31 = 31
    c_SIN_USAR_32 = 32
    c_SIN_USAR_33 = 33
    c_SIN_USAR_34 = 34
    c_SIN_USAR_35 = 35
    c_SIN_USAR_36 = 36
    c_SIN_USAR_37 = 37
    c_SIN_USAR_38 = 38
    c_IMPORTE = 39                  'Importe de la linea
    c_SIN_USAR_40 = 40
    c_SIN_USAR_41 = 41
    c_IMP_ESP_ENVASE = 42           'Importe extra del envase
    c_NOM_IMP_ESP_ENVASE = 43       'Texto del importe extra del envase
    c_SIN_USAR_44 = 44
    c_SIN_USAR_45 = 45
    c_SIN_USAR_46 = 46
    c_SIN_USAR_47 = 47
    c_SIN_USAR_48 = 48
    c_SIN_USAR_49 = 49
    c_SIN_USAR_50 = 50
    c_SIN_USAR_51 = 51
    c_SIN_USAR_52 = 52
    c_SIN_USAR_53 = 53
    c_IMP_ESP2 = 54                 'Segundo importe extra (se suma al 29)
    c_SIN_USAR_55 = 55
    c_SIN_USAR_56 = 56
    c_SIN_USAR_57 = 57
    c_SIN_USAR_58 = 58
    c_SIN_USAR_59 = 59
    c_SIN_USAR_60 = 60
    c_SIN_USAR_61 = 61
    c_SIN_USAR_62 = 62
    c_SIN_USAR_63 = 63
    c_TIPO_IVA_REGALO = 64          'Tipo de IVA del regalo
    c_NUM_LINEA = 65                'Numero de linea (clave)
  End Enum

  ''' <summary>
  ''' Line types. Each value is also the one-character code kept in c_TIPO_LINEA, so the code of a
  ''' type is CInt(Tipo).ToString. notas.inf.vb prints "2" as DEFECTUOSO, "3" as CADUCADO and "4"
  ''' as ABONO, and CTipoNotaData offers "1" to "4" as its default return types (c_DEVOL_1-4).
  ''' </summary>
  Public Enum eNotaLineaTipo As Integer
    eNLT_VentaNormal = 0            'Venta normal
    eNLT_Devolucion = 1             'Devolucion
    eNLT_Defectuoso = 2             'Devolucion por defectuoso
    eNLT_Caducado = 3               'Devolucion por caducado
    eNLT_Abono = 4                  'Abono
  End Enum

  Protected m_BusquedaCodigo As CBusquedaCampo

  Protected Shared m_ExtensionFichero As String = "TMP"
  Protected Shared m_NombreFichero As String = "NLT"
  Public Shared ReadOnly Property Directorio() As String
    Get
      Return CTablasTemporales.Dir
    End Get
  End Property
  ''' <summary>
  ''' Name shared by all the line files. The constructor appends the note ID to it.
  ''' </summary>
  Public Shared ReadOnly Property NombreFichero() As String
    Get
      Return CConfigDir.NombreFichero(m_NombreFichero, False)
    End Get
  End Property

  ''' <summary>
  ''' Maps the code kept in c_TIPO_LINEA (or in CTipoNotaData's c_DEVOL_n fields) to its type.
  ''' Blanks around the code are ignored, and an empty or unknown code is a normal sale.
  ''' </summary>
  Public Shared Function StringToTipoLinea(ByVal Codigo As String) As eNotaLineaTipo
    If Codigo Is Nothing Then
      Return eNotaLineaTipo.eNLT_VentaNormal
    End If

    Select Case Codigo.Trim
      Case "1"
        Return eNotaLineaTipo.eNLT_Devolucion
      Case "2"
        Return eNotaLineaTipo.eNLT_Defectuoso
      Case "3"
        Return eNotaLineaTipo.eNLT_Caducado
      Case "4"
        Return eNotaLineaTipo.eNLT_Abono
      Case Else
        Return eNotaLineaTipo.eNLT_VentaNormal
    End Select
  End Function

  ''' <summary>
  ''' Text shown for a line type, for example in the list of frmSelTipoDevolucion.
  ''' </summary>
  Public Shared Function TipoLineaToDescripcion(ByVal Tipo As eNotaLineaTipo) As String
    Select Case Tipo
      Case eNotaLineaTipo.eNLT_Devolucion
        Return "Devolucion"
      Case eNotaLineaTipo.eNLT_Defectuoso
        Return "Defectuoso"
      Case eNotaLineaTipo.eNLT_Caducado
        Return "Caducado"
      Case eNotaLineaTipo.eNLT_Abono
        Return "Abono"
      Case Else
        Return "Venta"
    End Select
  End Function

  ''' <summary>
  ''' Every type except the normal sale is a return.
  ''' </summary>
  Public Shared Function EsDevolucion(ByVal Tipo As eNotaLineaTipo) As Boolean
    Select Case Tipo
      Case eNotaLineaTipo.eNLT_Devolucion, _
           eNotaLineaTipo.eNLT_Defectuoso, _
           eNotaLineaTipo.eNLT_Caducado, _
           eNotaLineaTipo.eNLT_Abono
        Return True
      Case Else
        Return False
    End Select
  End Function

  Public Sub New(ByVal IdNota As Long)
    ' The note ID is appended to the shared name, as CCargaLineaData does with its load type, so
    ' every note has its own line file: note 42 uses NombreFichero & "42" with extension TMP.
    MyBase.New(Directorio, NombreFichero & CStr(IdNota), m_ExtensionFichero, False)

    ReDim m_Columnas(66)
    ' Fields are packed end to end: each offset is the previous offset plus its width. Changing a
    ' width means shifting every offset after it. Amounts are Double (Value must be given a
    ' Double and reads back a Decimal), quantities Decimal, flags and numbers Int32.
    ' Bytes 0-7: the note's ID, the same value as the header's c_IDNOTA and as the number in the
    ' file name. No caller in this tree reads it back.
    m_Columnas(CampoIndex.c_IDNOTA) = New CFileColumn(CampoIndex.c_IDNOTA, 0, 8, DbType.Int32, True, "0", CFileColumn.eAlineacion.Derecha)
    ' Sale product, printed by notas.inf.vb Linea (section Linea_VENTA): CODIGO = 1, NOMBRE = 2,
    ' PRECIO = 3, DESCUENTO1-3 = 4-6 (the first is printed as " Eur.", the other two as "%"),
    ' UNIDAD1-3 = 7-9. The code is as wide as the article and stock codes (18).
    m_Columnas(CampoIndex.c_COD_ARTICULO) = New CFileColumn(CampoIndex.c_COD_ARTICULO, 8, 18, DbType.String, True, "", CFileColumn.eAlineacion.Derecha)
    m_Columnas(CampoIndex.c_NOMBRE) = New CFileColumn(CampoIndex.c_NOMBRE, 26, 30, DbType.String, True, "", CFileColumn.eAlineacion.Izquierda)
    m_Columnas(CampoIndex.c_PRECIO) = New CFileColumn(CampoIndex.c_PRECIO, 56, 10, DbType.Double, True, "0.0", CFileColumn.eAlineacion.Derecha)
    m_Columnas(CampoIndex.c_DESC1) = New CFileColumn(CampoIndex.c_DESC1, 66, 8, DbType.Double, True, "0.0", CFileColumn.eAlineacion.Derecha)
    m_Columnas(CampoIndex.c_DESC2) = New CFileColumn(CampoIndex.c_DESC2, 74, 8, DbType.Double, True, "0.0", CFileColumn.eAlineacion.Derecha)
    m_Columnas(CampoIndex.c_DESC3) = New CFileColumn(CampoIndex.c_DESC3, 82, 8, DbType.Double, True, "0.0", CFileColumn.eAlineacion.Derecha)
    m_Columnas(CampoIndex.c_UNIDADES1) = New CFileColumn(CampoIndex.c_UNIDADES1, 90, 8, DbType.Decimal, True, "0", CFileColumn.eAlineacion.Derecha)
    m_Columnas(CampoIndex.c_UNIDADES2) = New CFileColumn(CampoIndex.c_UNIDADES2, 98, 8, DbType.Decimal, True, "0", CFileColumn.eAlineacion.Derecha)
    m_Columnas(CampoIndex.c_UNIDADES3) = New CFileColumn(CampoIndex.c_UNIDADES3, 106, 8, DbType.Decimal, True, "0", CFileColumn.eAlineacion.Derecha)
    ' Sale-unit flags for CTools.TieneUnidadVenta (1, 2, 4; 7 = all). notas.inf.vb picks the
    ' quantity from field 9, 8 or 7 with it. The default "2" is CTipoNotaData.c_UNID_VENTA's.
    m_Columnas(CampoIndex.c_UNIDAD_VENTA) = New CFileColumn(CampoIndex.c_UNIDAD_VENTA, 114, 1, DbType.Int32, True, "2", CFileColumn.eAlineacion.Derecha)
    ' Not read or written by any caller in this tree; kept so the later indexes keep their numbers.
    m_Columnas(CampoIndex.c_SIN_USAR_11) = New CFileColumn(CampoIndex.c_SIN_USAR_11, 115, 8, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
    ' Line type code, one character: the value of eNotaLineaTipo ("0" sale, "1" to "4" returns).
    ' notas.inf.vb switches on CStr(Value(12)).Trim for the TIPO_LINEA heading and the grouping.
    m_Columnas(CampoIndex.c_TIPO_LINEA) = New CFileColumn(CampoIndex.c_TIPO_LINEA, 123, 1, DbType.String, True, "0", CFileColumn.eAlineacion.Izquierda)
    ' VAT type of the sale product, code "1" to "5" as the header's five VAT slots (TIPO_IVA).
    m_Columnas(CampoIndex.c_TIPO_IVA) = New CFileColumn(CampoIndex.c_TIPO_IVA, 124, 1, DbType.String, False, "", CFileColumn.eAlineacion.Derecha)
    ' Not read or written by any caller in this tree.
    m_Columnas(CampoIndex.c_SIN_USAR_14) = New CFileColumn(CampoIndex.c_SIN_USAR_14, 125, 8, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
    ' Line remarks (OBSERVACIONES) and alternative article code (ALTERNATIVO) in notas.inf.vb.
    m_Columnas(CampoIndex.c_OBSERVACIONES) = New CFileColumn(CampoIndex.c_OBSERVACIONES, 133, 60, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
    m_Columnas(CampoIndex.c_COD_ALTERNATIVO) = New CFileColumn(CampoIndex.c_COD_ALTERNATIVO, 193, 18, DbType.String, False, "", CFileColumn.eAlineacion.Derecha)
    ' Second product of the line, printed by notas.inf.vb when field 17 is not empty; its lots are
    ' filed as eSubNumeroLinea.Envase: code 17, name 18, price 19, VAT type 20, amount 21.
    m_Columnas(CampoIndex.c_COD_ENVASE) = New CFileColumn(CampoIndex.c_COD_ENVASE, 211, 18, DbType.String, False, "", CFileColumn.eAlineacion.Derecha)
    m_Columnas(CampoIndex.c_NOMBRE_ENVASE) = New CFileColumn(CampoIndex.c_NOMBRE_ENVASE, 229, 30, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
    m_Columnas(CampoIndex.c_PRECIO_ENVASE) = New CFileColumn(CampoIndex.c_PRECIO_ENVASE, 259, 10, DbType.Double, True, "0.0", CFileColumn.eAlineacion.Derecha)
    m_Columnas(CampoIndex.c_TIPO_IVA_ENVASE) = New CFileColumn(CampoIndex.c_TIPO_IVA_ENVASE, 269, 1, DbType.String, False, "", CFileColumn.eAlineacion.Derecha)
    m_Columnas(CampoIndex.c_IMPORTE_ENVASE) = New CFileColumn(CampoIndex.c_IMPORTE_ENVASE, 270, 10, DbType.Double, True, "0.0", CFileColumn.eAlineacion.Derecha)
    ' Not read or written by any caller in this tree.
    m_Columnas(CampoIndex.c_SIN_USAR_22) = New CFileColumn(CampoIndex.c_SIN_USAR_22, 280, 8, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
    ' Gift (Linea_REGALO in notas.inf.vb): code 23, name 24. Gift units are
    ' Fix(sold units / field 25) * field 26, so 25 is the units needed per gift and 26 the units given.
    m_Columnas(CampoIndex.c_COD_REGALO) = New CFileColumn(CampoIndex.c_COD_REGALO, 288, 18, DbType.String, False, "", CFileColumn.eAlineacion.Derecha)
    m_Columnas(CampoIndex.c_NOMBRE_REGALO) = New CFileColumn(CampoIndex.c_NOMBRE_REGALO, 306, 30, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
    m_Columnas(CampoIndex.c_REGALO_CADA) = New CFileColumn(CampoIndex.c_REGALO_CADA, 336, 8, DbType.Decimal, True, "0", CFileColumn.eAlineacion.Derecha)
    m_Columnas(CampoIndex.c_REGALO_UNIDADES) = New CFileColumn(CampoIndex.c_REGALO_UNIDADES, 344, 8, DbType.Decimal, True, "0", CFileColumn.eAlineacion.Derecha)
    ' Not read or written by any caller in this tree.
    m_Columnas(CampoIndex.c_SIN_USAR_27) = New CFileColumn(CampoIndex.c_SIN_USAR_27, 352, 8, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
    m_Columnas(CampoIndex.c_SIN_USAR_28) = New CFileColumn(CampoIndex.c_SIN_USAR_28, 360, 8, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
    ' Extra amount of the sale product and its label: notas.inf.vb adds 29 and 54 to the IMPORTE
    ' it prints and, on a valued note, prints "label(30) : amount" on its own line.
    m_Columnas(CampoIndex.c_IMP_ESP) = New CFileColumn(CampoIndex.c_IMP_ESP, 368, 10, DbType.Double, True, "0.0", CFileColumn.eAlineacion.Derecha)
    m_Columnas(CampoIndex.c_NOM_IMP_ESP) = New CFileColumn(CampoIndex.c_NOM_IMP_ESP, 378, 20, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
    ' Not read or written by any caller in this tree.
    m_Columnas(CampoIndex.c_SIN_USAR_31) = New CFileColumn(CampoIndex.c_SIN_USAR_31, 398, 8, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
    m_Columnas(CampoIndex.c_SIN_USAR_32) = New CFileColumn(CampoIndex.c_SIN_USAR_32, 406, 8, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
    m_Columnas(CampoIndex.c_SIN_USAR_33) = New CFileColumn(CampoIndex.c_SIN_USAR_33, 414, 8, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
    m_Columnas(CampoIndex.c_SIN_USAR_34) = New CFileColumn(CampoIndex.c_SIN_USAR_34, 422, 8, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
    m_Columnas(CampoIndex.c_SIN_USAR_35) = New CFileColumn(CampoIndex.c_SIN_USAR_35, 430, 8, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
    m_Columnas(CampoIndex.c_SIN_USAR_36) = New CFileColumn(CampoIndex.c_SIN_USAR_36, 438, 8, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
    m_Columnas(CampoIndex.c_SIN_USAR_37) = New CFileColumn(CampoIndex.c_SIN_USAR_37, 446, 8, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
    m_Columnas(CampoIndex.c_SIN_USAR_38) = New CFileColumn(CampoIndex.c_SIN_USAR_38, 454, 8, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
    ' Line amount (IMPORTE in notas.inf.vb, also the base of its discount summary).
    m_Columnas(CampoIndex.c_IMPORTE) = New CFileColumn(CampoIndex.c_IMPORTE, 462, 10, DbType.Double, True, "0.0", CFileColumn.eAlineacion.Derecha)
    ' Not read or written by any caller in this tree.
    m_Columnas(CampoIndex.c_SIN_USAR_40) = New CFileColumn(CampoIndex.c_SIN_USAR_40, 472, 8, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
    m_Columnas(CampoIndex.c_SIN_USAR_41) = New CFileColumn(CampoIndex.c_SIN_USAR_41, 480, 8, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
    ' Extra amount of the second product and its label, printed as "label(43) : amount" and added
    ' to the second product's IMPORTE in notas.inf.vb.
    m_Columnas(CampoIndex.c_IMP_ESP_ENVASE) = New CFileColumn(CampoIndex.c_IMP_ESP_ENVASE, 488, 10, DbType.Double, True, "0.0", CFileColumn.eAlineacion.Derecha)
    m_Columnas(CampoIndex.c_NOM_IMP_ESP_ENVASE) = New CFileColumn(CampoIndex.c_NOM_IMP_ESP_ENVASE, 498, 20, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
    ' Not read or written by any caller in this tree.
    m_Columnas(CampoIndex.c_SIN_USAR_44) = New CFileColumn(CampoIndex.c_SIN_USAR_44, 518, 8, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
    m_Columnas(CampoIndex.c_SIN_USAR_45) = New CFileColumn(CampoIndex.c_SIN_USAR_45, 526, 8, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
    m_Columnas(CampoIndex.c_SIN_USAR_46) = New CFileColumn(CampoIndex.c_SIN_USAR_46, 534, 8, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
    m_Columnas(CampoIndex.c_SIN_USAR_47) = New CFileColumn(CampoIndex.c_SIN_USAR_47, 542, 8, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
    m_Columnas(CampoIndex.c_SIN_USAR_48) = New CFileColumn(CampoIndex.c_SIN_USAR_48, 550, 8, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
    m_Columnas(CampoIndex.c_SIN_USAR_49) = New CFileColumn(CampoIndex.c_SIN_USAR_49, 558, 8, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
    m_Columnas(CampoIndex.c_SIN_USAR_50) = New CFileColumn(CampoIndex.c_SIN_USAR_50, 566, 8, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
    m_Columnas(CampoIndex.c_SIN_USAR_51) = New CFileColumn(CampoIndex.c_SIN_USAR_51, 574, 8, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
    m_Columnas(CampoIndex.c_SIN_USAR_52) = New CFileColumn(CampoIndex.c_SIN_USAR_52, 582, 8, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
    m_Columnas(CampoIndex.c_SIN_USAR_53) = New CFileColumn(CampoIndex.c_SIN_USAR_53, 590, 8, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
    ' Second part of the sale product's extra amount; notas.inf.vb always adds it to field 29.
    m_Columnas(CampoIndex.c_IMP_ESP2) = New CFileColumn(CampoIndex.c_IMP_ESP2, 598, 10, DbType.Double, True, "0.0", CFileColumn.eAlineacion.Derecha)
    ' Not read or written by any caller in this tree.
    m_Columnas(CampoIndex.c_SIN_USAR_55) = New CFileColumn(CampoIndex.c_SIN_USAR_55, 608, 8, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
    m_Columnas(CampoIndex.c_SIN_USAR_56) = New CFileColumn(CampoIndex.c_SIN_USAR_56, 616, 8, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
    m_Columnas(CampoIndex.c_SIN_USAR_57) = New CFileColumn(CampoIndex.c_SIN_USAR_57, 624, 8, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
    m_Columnas(CampoIndex.c_SIN_USAR_58) = New CFileColumn(CampoIndex.c_SIN_USAR_58, 632, 8, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
    m_Columnas(CampoIndex.c_SIN_USAR_59) = New CFileColumn(CampoIndex.c_SIN_USAR_59, 640, 8, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
    m_Columnas(CampoIndex.c_SIN_USAR_60) = New CFileColumn(CampoIndex.c_SIN_USAR_60, 648, 8, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
    m_Columnas(CampoIndex.c_SIN_USAR_61) = New CFileColumn(CampoIndex.c_SIN_USAR_61, 656, 8, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
    m_Columnas(CampoIndex.c_SIN_USAR_62) = New CFileColumn(CampoIndex.c_SIN_USAR_62, 664, 8, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
    m_Columnas(CampoIndex.c_SIN_USAR_63) = New CFileColumn(CampoIndex.c_SIN_USAR_63, 672, 8, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
    ' VAT type of the gift (TIPO_IVA of Linea_REGALO in notas.inf.vb).
    m_Columnas(CampoIndex.c_TIPO_IVA_REGALO) = New CFileColumn(CampoIndex.c_TIPO_IVA_REGALO, 680, 1, DbType.String, False, "", CFileColumn.eAlineacion.Derecha)
    ' Line number. notas.inf.vb passes CStr(CInt(Value(65))) to CNotaLoteLineaData.BuscarPorNumLinea
    ' to find the line's lots, and m_BusquedaCodigo searches on it. The last field ends at 681 + 6 = 687.
    m_Columnas(CampoIndex.c_NUM_LINEA) = New CFileColumn(CampoIndex.c_NUM_LINEA, 681, 6, DbType.Int32, True, "0", CFileColumn.eAlineacion.Derecha)
    TamanoRegistro(m_TamanoReg)

    ReDim m_DBIndex(1)
    m_DBIndex(0) = New CClusteredIndex(Me)

    ' Lines are added in line-number order, so the file stays sorted on c_NUM_LINEA.
    m_BusquedaCodigo = New CBusquedaCampo(m_Columnas(CampoIndex.c_NUM_LINEA))
  End Sub

End Class
End Namespace
