' Describes the fixed-width text file that holds the handheld's menu layout, and writes a default
' copy of it when none exists. The constructor builds four column layouts, one per record type,
' each starting with a one-character type digit from 1 to 4. The four enums give column positions
' inside those layouts, and CFileRow turns a layout plus values into the text of one record. When
' the file at Ruta is missing, the constructor calls Inicializado, which opens the file through
' CFileReg and hands each formatted record to GrabarRegistro in a fixed order. Failures come back
' as IErrorDesc values until the constructor deletes the half-written file and turns the failure
' into an exception.
Imports System.Data
Imports System.Data.SqlClient

Imports System.Collections.Specialized

Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.IO

Namespace Intersoft.Database.Tablas.Configuracion

    ''' <summary>
    ''' Building an instance can touch the disk: it may create the menu file and throws if that
    ''' fails. After construction, Columnas exposes the four layouts, and the default property gives
    ''' the record width of any one of them.
    ''' </summary>
    Public Class CConfigMenuData

        ''' <summary>
        ''' Column positions for type 1 rows, the layout in slot 0 of m_Columnas. The ten members
        ''' line up with the ten columns built there, so c_BMP (6) and c_LOGO (7) fall on the two
        ''' 12-wide string columns and every other member falls on an 8-wide integer column.
        ''' </summary>
        Public Enum CampoIndexMenu
            c_TIPO = 0
            c_COLOR = 1
            c_X = 2
            c_Y = 3
            c_W = 4
            c_H = 5
            c_BMP = 6
            c_LOGO = 7
            c_LOGO_X = 8
            c_LOGO_Y = 9
        End Enum

        ''' <summary>
        ''' Column positions for type 3 rows, slot 2. From index 2 on, these differ from
        ''' CampoIndexMainMenu because this kind of row has two text colors: here X is 4, there it
        ''' is 3. Using the wrong enum writes to another field with no error, for example
        ''' CampoIndexSubMenu.c_X (4) on a type 2 row sets that row's Y.
        ''' </summary>
        Public Enum CampoIndexSubMenu
            c_TIPO = 0
            c_COLOR = 1
            c_COLOR_TEXTO_EN = 2
            c_COLOR_TEXTO_DIS = 3
            c_X = 4
            c_Y = 5
            c_W = 6
            c_H = 7
            c_BMP_EN = 8
            c_BMP_DIS = 9
            c_TEXTO = 10
        End Enum

        ''' <summary>
        ''' Column positions for type 2 rows, slot 1. This kind of row has one text color instead of
        ''' two, so each later field sits one index lower than in CampoIndexSubMenu. c_COD_PASSWORD
        ''' (10) lands on the final one-character column, whose default is "1".
        ''' </summary>
        Public Enum CampoIndexMainMenu
            c_TIPO = 0			'Tipo Registro
            c_COLOR = 1			'Color
            c_COLOR_TEXTO = 2	'Color Texto
            c_X = 3				'Opcion X
            c_Y = 4				'Opcion Y
            c_W = 5				'Opcion W
            c_H = 6				'Opcion H
            c_BMP_EN = 7		'Imagen
            c_BMP_DIS = 8		'Imagen Disable
            c_TEXTO = 9			'Texto
            c_COD_PASSWORD = 10
        End Enum

        ''' <summary>
        ''' Column positions for type 4 rows, slot 3. Unlike the other row kinds, c_TEXTO comes
        ''' before the two image names. c_COMANDO (11) addresses a 20-wide column, where
        ''' Inicializado stores command names such as cmdNotas.
        ''' </summary>
        Public Enum CampoIndexButton
            c_TIPO = 0
            c_COLOR = 1
            c_COLOR_TEXTO_EN = 2
            c_COLOR_TEXTO_DIS = 3
            c_X = 4
            c_Y = 5
            c_W = 6
            c_H = 7
            c_TEXTO = 8
            c_BMP_EN = 9
            c_BMP_DIS = 10
            c_COMANDO = 11
            c_COD_PASSWORD = 12
        End Enum


        '   Variables de Clase
        '//////////////////////////////////////////////////////////////////////////////////////
        Protected m_Columnas(5 - 1)() As CFileColumn

        ''' <summary>
        ''' Shared by every instance. NombreFichero, Ruta and Inicializado all read it, so the name
        ''' tested for existence and the name the file is created under come from the same value.
        ''' </summary>
        Protected Shared m_NombreFichero As String = "MENU"
        Protected Shared m_ExtensionFichero As String = "CFG"


        '   Propiedades de Clase
        '//////////////////////////////////////////////////////////////////////////////////////
        Public Shared ReadOnly Property Directorio() As String
            Get
                ' Asks CConfigDir for the menu directory on every read; nothing is stored in this
                ' class.
                Return PocketPC.Intersoft.Preventa.Config.CConfigDir.GetDirectorio(PocketPC.Intersoft.Preventa.Config.CConfigDir.eCodDir.c_DIR_MENU)
            End Get
        End Property

        Public Shared ReadOnly Property NombreFichero() As String
            Get
                Return m_NombreFichero
            End Get
        End Property

        Public Shared ReadOnly Property Extension() As String
            Get
                Return m_ExtensionFichero
            End Get
        End Property

        Public Shared ReadOnly Property Ruta() As String
            Get
                ' Joins directory, backslash, name, dot and extension, so with the shared defaults
                ' the path ends in \MENU.CFG. The constructor's existence test and its delete
                ' after a failed build both use this path. Inicializado passes the same three
                ' parts to CFileReg separately, so both refer to one file.
                Return PocketPC.Intersoft.Preventa.Config.CConfigDir.GetDirectorio(PocketPC.Intersoft.Preventa.Config.CConfigDir.eCodDir.c_DIR_MENU) & "\" & m_NombreFichero & "." & m_ExtensionFichero
            End Get
        End Property

        Public ReadOnly Property Columnas() As CFileColumn()()
            Get
                ' Returns the array itself, not a copy, so a caller that changes an entry also
                ' changes the layout that later rows built by this instance are formatted with.
                Return m_Columnas
            End Get
        End Property

        ''' <summary>
        ''' Default property: obj(n) gives the total width of the layout in slot n by adding Ancho
        ''' across its columns. Each layout array is dimensioned one slot larger than the columns it
        ''' holds, and the loop stops one before the upper bound to skip that empty slot. Adding a
        ''' column therefore needs a larger ReDim as well. For slot 0 the sum is 1 + 5×8 + 12 + 12 +
        ''' 8 + 8 = 81, the last column's start of 73 plus its 8.
        ''' </summary>
        Default Public ReadOnly Property TamanoRegistro(ByVal index As Int32) As Int32
            Get
                Dim a As Int32 = 0
                Dim col As CFileColumn
                Dim arrCol As CFileColumn()
                Dim intCont As Int32

                ' No range check is made: an index outside the array fails on this access, and a
                ' slot left Nothing fails when the loop reads its bound.
                arrCol = m_Columnas(index)
                ' For slot 3 the loop runs 0 to 12 and adds 1 + 7×8 + 20 + 12 + 12 + 20 + 1 = 122.
                ' That equals the last column's start of 121 plus its 1.
                For intCont = 0 To (arrCol.GetUpperBound(0) - 1) Step 1
                    col = arrCol(intCont)
                    a += col.Ancho
                Next

                ' A layout holding a single slot gives 0, since the loop then runs from 0 to -1
                ' and never adds anything.
                Return a
            End Get
        End Property


        '   Constructor General de la Clase
        '//////////////////////////////////////////////////////////////////////////////////////
        Public Sub New()
            ' This is the descriptor the Catch publishes. If Inicializado ran and failed, it has
            ' been replaced by that call's result, so the published text carries the real write
            ' error rather than an empty descriptor.
            Dim objErrDsc As New CErrorDesc

            Try

                '   DEFINE EL FICHERO M1
                '--------------------------------------------------------------------------------------------------
                ReDim m_Columnas(0)(11 - 1)

                ' In each column the second argument is the previous column's second argument plus
                ' its third (0, 1, 9, 17, 25, ...), so fields follow one another with no gaps.
                ' Inicializado never assigns c_TIPO, so the sixth argument of column 0, here "1",
                ' is what marks every row built from this layout.
                m_Columnas(0)(0) = New CFileColumn(0, 0, 1, DbType.String, True, "1", CFileColumn.eAlineacion.Derecha)
                ' Inicializado replaces this color with 9413554 on the one type 1 row it writes;
                ' every other type 1 field keeps the text given here.
                m_Columnas(0)(1) = New CFileColumn(1, 1, 8, DbType.Int32, False, "3355545", CFileColumn.eAlineacion.Derecha)
                m_Columnas(0)(2) = New CFileColumn(2, 9, 8, DbType.Int32, False, "90", CFileColumn.eAlineacion.Derecha)
                m_Columnas(0)(3) = New CFileColumn(3, 17, 8, DbType.Int32, False, "45", CFileColumn.eAlineacion.Derecha)
                m_Columnas(0)(4) = New CFileColumn(4, 25, 8, DbType.Int32, False, "150", CFileColumn.eAlineacion.Derecha)
                m_Columnas(0)(5) = New CFileColumn(5, 33, 8, DbType.Int32, False, "250", CFileColumn.eAlineacion.Derecha)
                ' Columns 6 and 7 are the 12-wide string fields that CampoIndexMenu calls c_BMP
                ' and c_LOGO. Their sixth argument is empty.
                m_Columnas(0)(6) = New CFileColumn(6, 41, 12, DbType.String, False, "", CFileColumn.eAlineacion.Derecha)
                m_Columnas(0)(7) = New CFileColumn(7, 53, 12, DbType.String, False, "", CFileColumn.eAlineacion.Derecha)
                ' The two logo position columns follow the strings, starting at 65 and 73, and the
                ' layout ends at 81.
                m_Columnas(0)(8) = New CFileColumn(8, 65, 8, DbType.Int32, False, "150", CFileColumn.eAlineacion.Derecha)
                m_Columnas(0)(9) = New CFileColumn(9, 73, 8, DbType.Int32, False, "0", CFileColumn.eAlineacion.Derecha)

                '   DEFINE EL FICHERO M2
                '--------------------------------------------------------------------------------------------------
                ReDim m_Columnas(1)(12 - 1)

                ' Type 2 layout: 11 columns in an array of 12. Its W and H defaults of 35 and 30
                ' match the spacing Inicializado uses for the main-menu entries, which sit at X 0,
                ' 35 and 70 on Y 0.
                m_Columnas(1)(0) = New CFileColumn(0, 0, 1, DbType.String, True, "2", CFileColumn.eAlineacion.Derecha)
                m_Columnas(1)(1) = New CFileColumn(1, 1, 8, DbType.Int32, False, "13421772", CFileColumn.eAlineacion.Derecha)
                m_Columnas(1)(2) = New CFileColumn(2, 9, 8, DbType.Int32, False, "0", CFileColumn.eAlineacion.Derecha)
                m_Columnas(1)(3) = New CFileColumn(3, 17, 8, DbType.Int32, False, "0", CFileColumn.eAlineacion.Derecha)
                m_Columnas(1)(4) = New CFileColumn(4, 25, 8, DbType.Int32, False, "45", CFileColumn.eAlineacion.Derecha)
                m_Columnas(1)(5) = New CFileColumn(5, 33, 8, DbType.Int32, False, "35", CFileColumn.eAlineacion.Derecha)
                m_Columnas(1)(6) = New CFileColumn(6, 41, 8, DbType.Int32, False, "30", CFileColumn.eAlineacion.Derecha)
                m_Columnas(1)(7) = New CFileColumn(7, 49, 12, DbType.String, False, "", CFileColumn.eAlineacion.Derecha)
                m_Columnas(1)(8) = New CFileColumn(8, 61, 12, DbType.String, False, "", CFileColumn.eAlineacion.Derecha)
                ' The 20-wide caption column starts at 73 and is all the room a translated
                ' main-menu caption has.
                m_Columnas(1)(9) = New CFileColumn(9, 73, 20, DbType.String, False, "", CFileColumn.eAlineacion.Derecha)
                ' Final one-character column, c_COD_PASSWORD in CampoIndexMainMenu, with "1" as
                ' its sixth argument. A type 2 record is 94 characters wide.
                m_Columnas(1)(10) = New CFileColumn(10, 93, 1, DbType.String, False, "1", CFileColumn.eAlineacion.Derecha)

                '   DEFINE EL FICHERO M3
                '--------------------------------------------------------------------------------------------------
                ReDim m_Columnas(2)(12 - 1)

                ' Type 3 layout: 11 columns in an array of 12, with two text colors before the
                ' geometry. Its Y of 45 and H of 30 match the first sub-menu row and the 30-step
                ' between sub-menu rows that Inicializado writes (45, 75, 105, ...).
                m_Columnas(2)(0) = New CFileColumn(0, 0, 1, DbType.String, True, "3", CFileColumn.eAlineacion.Derecha)
                m_Columnas(2)(1) = New CFileColumn(1, 1, 8, DbType.Int32, False, "16737792", CFileColumn.eAlineacion.Derecha)
                m_Columnas(2)(2) = New CFileColumn(2, 9, 8, DbType.Int32, False, "16777215", CFileColumn.eAlineacion.Derecha)
                m_Columnas(2)(3) = New CFileColumn(3, 17, 8, DbType.Int32, False, "0", CFileColumn.eAlineacion.Derecha)
                m_Columnas(2)(4) = New CFileColumn(4, 25, 8, DbType.Int32, False, "0", CFileColumn.eAlineacion.Derecha)
                m_Columnas(2)(5) = New CFileColumn(5, 33, 8, DbType.Int32, False, "45", CFileColumn.eAlineacion.Derecha)
                m_Columnas(2)(6) = New CFileColumn(6, 41, 8, DbType.Int32, False, "90", CFileColumn.eAlineacion.Derecha)
                m_Columnas(2)(7) = New CFileColumn(7, 49, 8, DbType.Int32, False, "30", CFileColumn.eAlineacion.Derecha)
                m_Columnas(2)(8) = New CFileColumn(8, 57, 12, DbType.String, False, "", CFileColumn.eAlineacion.Derecha)
                m_Columnas(2)(9) = New CFileColumn(9, 69, 12, DbType.String, False, "", CFileColumn.eAlineacion.Derecha)
                ' The layout ends at 101. Unlike types 2 and 4, type 3 rows carry no password
                ' column.
                m_Columnas(2)(10) = New CFileColumn(10, 81, 20, DbType.String, False, "", CFileColumn.eAlineacion.Derecha)

                '   DEFINE EL FICHERO M4
                '--------------------------------------------------------------------------------------------------
                ReDim m_Columnas(3)(14 - 1)

                ' Type 4 layout: 13 columns in an array of 14. X and Y default to 100 and 70,
                ' width to 130 and height to 20. Inicializado spaces buttons 25 apart, which
                ' leaves 5 between a 20-high button and the next one.
                m_Columnas(3)(0) = New CFileColumn(0, 0, 1, DbType.String, True, "4", CFileColumn.eAlineacion.Derecha)
                m_Columnas(3)(1) = New CFileColumn(1, 1, 8, DbType.Int32, False, "16737792", CFileColumn.eAlineacion.Derecha)
                m_Columnas(3)(2) = New CFileColumn(2, 9, 8, DbType.Int32, False, "0", CFileColumn.eAlineacion.Derecha)
                m_Columnas(3)(3) = New CFileColumn(3, 17, 8, DbType.Int32, False, "16777215", CFileColumn.eAlineacion.Derecha)
                m_Columnas(3)(4) = New CFileColumn(4, 25, 8, DbType.Int32, False, "100", CFileColumn.eAlineacion.Derecha)
                m_Columnas(3)(5) = New CFileColumn(5, 33, 8, DbType.Int32, False, "70", CFileColumn.eAlineacion.Derecha)
                m_Columnas(3)(6) = New CFileColumn(6, 41, 8, DbType.Int32, False, "130", CFileColumn.eAlineacion.Derecha)
                m_Columnas(3)(7) = New CFileColumn(7, 49, 8, DbType.Int32, False, "20", CFileColumn.eAlineacion.Derecha)
                ' The caption comes first at 57, then the two 12-wide image names, then the
                ' command column at 101.
                m_Columnas(3)(8) = New CFileColumn(8, 57, 20, DbType.String, False, "", CFileColumn.eAlineacion.Derecha)
                m_Columnas(3)(9) = New CFileColumn(9, 77, 12, DbType.String, False, "", CFileColumn.eAlineacion.Derecha)
                m_Columnas(3)(10) = New CFileColumn(10, 89, 12, DbType.String, False, "", CFileColumn.eAlineacion.Derecha)
                ' Command names must fit in 20 characters. cmdCommBorradoVentas and
                ' cmdCommConfiguracion use all 20, so a longer new command has no room here.
                m_Columnas(3)(11) = New CFileColumn(11, 101, 20, DbType.String, False, "", CFileColumn.eAlineacion.Derecha)
                ' Trailing password column, with "1" as its sixth argument. A type 4 record is 122
                ' characters wide.
                m_Columnas(3)(12) = New CFileColumn(12, 121, 1, DbType.String, False, "1", CFileColumn.eAlineacion.Derecha)


                '   CREA O INICIALIZA EL FICHERO DE CONFIGURACION DEL MENÚ
                '--------------------------------------------------------------------------------------------------
                If Not System.IO.File.Exists(Ruta) Then
                    ' The file is built only when it is missing. An existing file is kept whatever
                    ' it holds, so changes to the default rows in Inicializado reach a device only
                    ' after its menu file is removed.
                    objErrDsc = Inicializado()
                    If objErrDsc.IsError Then
                        ' Inicializado disposes its CFileReg in its own Finally before returning,
                        ' so the file object it opened has been released by the time this delete
                        ' runs.
                        If System.IO.File.Exists(Ruta) Then System.IO.File.Delete(Ruta)
                        ' This Throw lands in the Catch just below, which publishes the descriptor
                        ' and throws again. Callers therefore see one exception whose message is
                        ' the descriptor's text.
                        Throw New Exception(objErrDsc.ToString)
                    End If
                End If

            Catch ex As Exception

                ' Catches the thrown Inicializado error as well as any failure while building
                ' layouts or checking the path. Because it always throws again, construction never
                ' completes after a failure.
                objErrDsc.Publish(ex, CType(Nothing, NameValueCollection))
                Throw New Exception(objErrDsc.ToString, objErrDsc.InnerException)

            End Try

        End Sub

        '   Sobreescritura del Inicializador por Defecto del Menú
        '//////////////////////////////////////////////////////////////////////////////////////
        Public Function Inicializado() As IErrorDesc

            ' Writes the whole default menu in one pass: a type 1 row, then for each of three main
            ' entries its type 2 row followed by its type 3 sub-menus, each trailed by its type 4
            ' buttons. No column links a row to its parent, so the tree exists only in this write
            ' order. A new button must be written right after the sub-menu it belongs to. In all
            ' 50 rows are written: 1, 3, 9 and 37 of types 1 to 4.
            Dim objErrDsc As New CErrorDesc
            Dim objConfigMenu As CFileReg
            Dim Rutina As String = GetType(CContadorData).Name & "::Inicializado()"

            Try

                '   CREA EL FICHERO DE CONFIGURACION DEL MENÚ
                objConfigMenu = New CFileReg(PocketPC.Intersoft.Preventa.Config.CConfigDir.GetDirectorio(PocketPC.Intersoft.Preventa.Config.CConfigDir.eCodDir.c_DIR_MENU), m_NombreFichero, m_ExtensionFichero, False, True)
                objConfigMenu.TamanoReg = 1
                ' OpenOrCreate creates the missing file and opens it in one step. A failure here
                ' returns before any row is written, and the Finally still disposes objConfigMenu.
                objErrDsc = objConfigMenu.AbrirFichero(System.IO.FileMode.OpenOrCreate)
                If objErrDsc.IsError Then
                    Return objErrDsc
                End If

                '   CREA EL REGISTRO TIPO 1
                '---------------------------------------------------------------------------
                Dim objFileRowM1 As New CFileRow(NombreFichero, m_Columnas(0))

                ' Only the color is set on the type 1 row; all other fields keep the type 1
                ' layout's values.
                objFileRowM1.Value(CampoIndexMenu.c_COLOR) = 9413554
                ' Every write is checked, and the first failure returns at once. Rows already
                ' written stay in the file until the constructor deletes it on a returned error,
                ' so a file cut short this way is rebuilt on the next start.
                objErrDsc = GrabarRegistro(objConfigMenu, objFileRowM1.ToString)
                If objErrDsc.IsError Then
                    Return objErrDsc
                End If
                objFileRowM1 = Nothing

                '   CREA EL REGISTRO TIPO 2
                '---------------------------------------------------------------------------
                Dim objFileRowM2Item1 As New CFileRow(NombreFichero, m_Columnas(1))

                ' Captions pass through CIdiomaData.TRANS before they are stored, so the file
                ' holds whatever text that call returns at creation time. Because an existing file
                ' is never rebuilt, a later change of language does not rewrite these rows.
                objFileRowM2Item1.Value(CampoIndexMainMenu.c_TEXTO) = CIdiomaData.TRANS("Ventas")
                ' Main-menu entries sit side by side at X 0, 35 and 70 with Y 0. Each step equals
                ' the type 2 width of 35.
                objFileRowM2Item1.Value(CampoIndexMainMenu.c_X) = 0
                objFileRowM2Item1.Value(CampoIndexMainMenu.c_Y) = 0

                ' Every write result replaces objErrDsc, so the value returned at the end is
                ' either the last descriptor from GrabarRegistro or the one the Catch fills.
                objErrDsc = GrabarRegistro(objConfigMenu, objFileRowM2Item1.ToString)
                If objErrDsc.IsError Then
                    Return objErrDsc
                End If
                objFileRowM2Item1 = Nothing

                '   CREA EL REGISTRO TIPO 3
                '---------------------------------------------------------------------------
                Dim objFileRowM3Item1Fic1Opcion1 As New CFileRow(NombreFichero, m_Columnas(2))

                ' First sub-menu under Ventas. The type 3 rows under one main entry step down by
                ' 30 from Y 45, matching the layout's height of 30.
                objFileRowM3Item1Fic1Opcion1.Value(CampoIndexSubMenu.c_TEXTO) = CIdiomaData.TRANS("Ventas")
                objFileRowM3Item1Fic1Opcion1.Value(CampoIndexSubMenu.c_X) = 0
                objFileRowM3Item1Fic1Opcion1.Value(CampoIndexSubMenu.c_Y) = 45

                objErrDsc = GrabarRegistro(objConfigMenu, objFileRowM3Item1Fic1Opcion1.ToString)
                If objErrDsc.IsError Then
                    Return objErrDsc
                End If
                objFileRowM3Item1Fic1Opcion1 = Nothing

                '   CREA EL REGISTRO TIPO 4
                '---------------------------------------------------------------------------
                Dim objFileRowM4Item1Fic1Opcion1ItemNotas As New CFileRow(NombreFichero, m_Columnas(3))

                ' Button rows set only caption, command and position. Colors, size, images and the
                ' password column keep the type 4 layout's values.
                objFileRowM4Item1Fic1Opcion1ItemNotas.Value(CampoIndexButton.c_TEXTO) = CIdiomaData.TRANS("Pedido/Factura")
                objFileRowM4Item1Fic1Opcion1ItemNotas.Value(CampoIndexButton.c_COMANDO) = "cmdNotas"
                ' X 100 equals the layout default. This group of buttons steps by 25 (60, 85, 110,
                ' ...) and starts 10 above the Y of 70 that every other button group starts at.
                objFileRowM4Item1Fic1Opcion1ItemNotas.Value(CampoIndexButton.c_X) = 100
                objFileRowM4Item1Fic1Opcion1ItemNotas.Value(CampoIndexButton.c_Y) = 60

                objErrDsc = GrabarRegistro(objConfigMenu, objFileRowM4Item1Fic1Opcion1ItemNotas.ToString)
                If objErrDsc.IsError Then
                    Return objErrDsc
                End If
                objFileRowM4Item1Fic1Opcion1ItemNotas = Nothing

                Dim objFileRowM4Item1Fic1Opcion1ItemCobrPend As New CFileRow(NombreFichero, m_Columnas(3))

                objFileRowM4Item1Fic1Opcion1ItemCobrPend.Value(CampoIndexButton.c_TEXTO) = CIdiomaData.TRANS("Gestion de Cobros")
                objFileRowM4Item1Fic1Opcion1ItemCobrPend.Value(CampoIndexButton.c_COMANDO) = "cmdCobrPend"
                objFileRowM4Item1Fic1Opcion1ItemCobrPend.Value(CampoIndexButton.c_X) = 100
                objFileRowM4Item1Fic1Opcion1ItemCobrPend.Value(CampoIndexButton.c_Y) = 85

                objErrDsc = GrabarRegistro(objConfigMenu, objFileRowM4Item1Fic1Opcion1ItemCobrPend.ToString)
                If objErrDsc.IsError Then
                    Return objErrDsc
                End If
                objFileRowM4Item1Fic1Opcion1ItemCobrPend = Nothing

                Dim objFileRowM4Item1Fic1Opcion1ItemCobrVarios As New CFileRow(NombreFichero, m_Columnas(3))

                objFileRowM4Item1Fic1Opcion1ItemCobrVarios.Value(CampoIndexButton.c_TEXTO) = CIdiomaData.TRANS("Otros Cobros")
                objFileRowM4Item1Fic1Opcion1ItemCobrVarios.Value(CampoIndexButton.c_COMANDO) = "cmdCobrVarios"
                objFileRowM4Item1Fic1Opcion1ItemCobrVarios.Value(CampoIndexButton.c_X) = 100
                objFileRowM4Item1Fic1Opcion1ItemCobrVarios.Value(CampoIndexButton.c_Y) = 110

                objErrDsc = GrabarRegistro(objConfigMenu, objFileRowM4Item1Fic1Opcion1ItemCobrVarios.ToString)
                If objErrDsc.IsError Then
                    Return objErrDsc
                End If
                objFileRowM4Item1Fic1Opcion1ItemCobrVarios = Nothing

                Dim objFileRowM4Item1Fic1Opcion1ItemImpr As New CFileRow(NombreFichero, m_Columnas(3))

                objFileRowM4Item1Fic1Opcion1ItemImpr.Value(CampoIndexButton.c_TEXTO) = CIdiomaData.TRANS("Listado Pendientes")
                objFileRowM4Item1Fic1Opcion1ItemImpr.Value(CampoIndexButton.c_COMANDO) = "cmdImprPendientes"
                objFileRowM4Item1Fic1Opcion1ItemImpr.Value(CampoIndexButton.c_X) = 100
                objFileRowM4Item1Fic1Opcion1ItemImpr.Value(CampoIndexButton.c_Y) = 135

                objErrDsc = GrabarRegistro(objConfigMenu, objFileRowM4Item1Fic1Opcion1ItemImpr.ToString)
                If objErrDsc.IsError Then
                    Return objErrDsc
                End If

                '   GASTOS
                Dim objFileRowM4Item1Fic2Opcion1ItemGastos As New CFileRow(NombreFichero, m_Columnas(3))

                ' Gastos and Calculadora continue the same column of buttons under Ventas, at Y
                ' 160 and 185.
                objFileRowM4Item1Fic2Opcion1ItemGastos.Value(CampoIndexButton.c_TEXTO) = CIdiomaData.TRANS("Gestion de Gastos")
                objFileRowM4Item1Fic2Opcion1ItemGastos.Value(CampoIndexButton.c_COMANDO) = "cmdGastos"
                objFileRowM4Item1Fic2Opcion1ItemGastos.Value(CampoIndexButton.c_X) = 100
                objFileRowM4Item1Fic2Opcion1ItemGastos.Value(CampoIndexButton.c_Y) = 160

                objErrDsc = GrabarRegistro(objConfigMenu, objFileRowM4Item1Fic2Opcion1ItemGastos.ToString)
                If objErrDsc.IsError Then
                    Return objErrDsc
                End If
                objFileRowM4Item1Fic2Opcion1ItemGastos = Nothing

                '   IMPRIMIR Y CALCULADORA
                Dim objFileRowM4Item1Fic2Opcion1ItemCalculadora As New CFileRow(NombreFichero, m_Columnas(3))

                objFileRowM4Item1Fic2Opcion1ItemCalculadora.Value(CampoIndexButton.c_TEXTO) = CIdiomaData.TRANS("Calculadora")
                objFileRowM4Item1Fic2Opcion1ItemCalculadora.Value(CampoIndexButton.c_COMANDO) = "cmdCalculadora"
                objFileRowM4Item1Fic2Opcion1ItemCalculadora.Value(CampoIndexButton.c_X) = 100
                objFileRowM4Item1Fic2Opcion1ItemCalculadora.Value(CampoIndexButton.c_Y) = 185

                objErrDsc = GrabarRegistro(objConfigMenu, objFileRowM4Item1Fic2Opcion1ItemCalculadora.ToString)
                If objErrDsc.IsError Then
                    Return objErrDsc
                End If
                objFileRowM4Item1Fic2Opcion1ItemCalculadora = Nothing

                '   SALIR DEL MENU COMERCIAL
                '---------------------------------------------------------------------------
                Dim objFileRowM4Item1Fic3Opcion1ItemSalir As New CFileRow(NombreFichero, m_Columnas(3))

                objFileRowM4Item1Fic3Opcion1ItemSalir.Value(CampoIndexButton.c_TEXTO) = CIdiomaData.TRANS("Cerrar")
                objFileRowM4Item1Fic3Opcion1ItemSalir.Value(CampoIndexButton.c_COMANDO) = "cmdSalir"
                objFileRowM4Item1Fic3Opcion1ItemSalir.Value(CampoIndexButton.c_X) = 100
                ' Cerrar sits at 215, a step of 30 after 185 instead of 25, the one uneven gap in
                ' this group.
                objFileRowM4Item1Fic3Opcion1ItemSalir.Value(CampoIndexButton.c_Y) = 215

                objErrDsc = GrabarRegistro(objConfigMenu, objFileRowM4Item1Fic3Opcion1ItemSalir.ToString)
                If objErrDsc.IsError Then
                    Return objErrDsc
                End If
                objFileRowM4Item1Fic3Opcion1ItemSalir = Nothing

                '   CREA EL REGISTRO TIPO 3
                '---------------------------------------------------------------------------
                Dim objFileRowM3Item1Fic4Opcion1 As New CFileRow(NombreFichero, m_Columnas(2))

                ' Second sub-menu under Ventas, 30 below the first. Its buttons start again at Y
                ' 70.
                objFileRowM3Item1Fic4Opcion1.Value(CampoIndexSubMenu.c_TEXTO) = CIdiomaData.TRANS("Liquidacion")
                objFileRowM3Item1Fic4Opcion1.Value(CampoIndexSubMenu.c_X) = 0
                objFileRowM3Item1Fic4Opcion1.Value(CampoIndexSubMenu.c_Y) = 75

                objErrDsc = GrabarRegistro(objConfigMenu, objFileRowM3Item1Fic4Opcion1.ToString)
                If objErrDsc.IsError Then
                    Return objErrDsc
                End If
                objFileRowM3Item1Fic4Opcion1 = Nothing

                '   CREA EL REGISTRO TIPO 4
                '---------------------------------------------------------------------------
                Dim objFileRowM4Item1Fic4Opcion1ItemLiqCabLinDev As New CFileRow(NombreFichero, m_Columnas(3))

                ' Button Y values restart at 70 under each sub-menu, so the same positions repeat
                ' across groups. Buttons are told apart by the sub-menu row they follow, not by
                ' where they sit.
                objFileRowM4Item1Fic4Opcion1ItemLiqCabLinDev.Value(CampoIndexButton.c_TEXTO) = CIdiomaData.TRANS("Ver Ventas")
                objFileRowM4Item1Fic4Opcion1ItemLiqCabLinDev.Value(CampoIndexButton.c_COMANDO) = "cmdLiqNotas"
                objFileRowM4Item1Fic4Opcion1ItemLiqCabLinDev.Value(CampoIndexButton.c_X) = 100
                objFileRowM4Item1Fic4Opcion1ItemLiqCabLinDev.Value(CampoIndexButton.c_Y) = 70

                objErrDsc = GrabarRegistro(objConfigMenu, objFileRowM4Item1Fic4Opcion1ItemLiqCabLinDev.ToString)
                If objErrDsc.IsError Then
                    Return objErrDsc
                End If
                objFileRowM4Item1Fic4Opcion1ItemLiqCabLinDev = Nothing

                Dim objFileRowM4Item1Fic4Opcion1ItemLiqTotales As New CFileRow(NombreFichero, m_Columnas(3))

                objFileRowM4Item1Fic4Opcion1ItemLiqTotales.Value(CampoIndexButton.c_TEXTO) = CIdiomaData.TRANS("Totales")
                objFileRowM4Item1Fic4Opcion1ItemLiqTotales.Value(CampoIndexButton.c_COMANDO) = "cmdLiqPantalla"
                objFileRowM4Item1Fic4Opcion1ItemLiqTotales.Value(CampoIndexButton.c_X) = 100
                objFileRowM4Item1Fic4Opcion1ItemLiqTotales.Value(CampoIndexButton.c_Y) = 95

                objErrDsc = GrabarRegistro(objConfigMenu, objFileRowM4Item1Fic4Opcion1ItemLiqTotales.ToString)
                If objErrDsc.IsError Then
                    Return objErrDsc
                End If
                objFileRowM4Item1Fic4Opcion1ItemLiqTotales = Nothing

                '   CREA EL REGISTRO TIPO 3
                '---------------------------------------------------------------------------
                Dim objFileRowM3Item1Fic5Opcion1 As New CFileRow(NombreFichero, m_Columnas(2))

                objFileRowM3Item1Fic5Opcion1.Value(CampoIndexSubMenu.c_TEXTO) = CIdiomaData.TRANS("Stock")
                objFileRowM3Item1Fic5Opcion1.Value(CampoIndexSubMenu.c_X) = 0
                ' Stock sub-menu at Y 105, followed by six buttons from 70 to 195 in steps of 25.
                objFileRowM3Item1Fic5Opcion1.Value(CampoIndexSubMenu.c_Y) = 105

                objErrDsc = GrabarRegistro(objConfigMenu, objFileRowM3Item1Fic5Opcion1.ToString)
                If objErrDsc.IsError Then
                    Return objErrDsc
                End If
                objFileRowM3Item1Fic5Opcion1 = Nothing

                '   CREA EL REGISTRO TIPO 4
                '---------------------------------------------------------------------------
                Dim objFileRowM4Item1Fic5Opcion1ItemMantStock As New CFileRow(NombreFichero, m_Columnas(3))

                ' The caption Stock is used both by the sub-menu above and by this button;
                ' captions need not be unique.
                objFileRowM4Item1Fic5Opcion1ItemMantStock.Value(CampoIndexButton.c_TEXTO) = CIdiomaData.TRANS("Stock")
                objFileRowM4Item1Fic5Opcion1ItemMantStock.Value(CampoIndexButton.c_COMANDO) = "cmdStock"
                objFileRowM4Item1Fic5Opcion1ItemMantStock.Value(CampoIndexButton.c_X) = 100
                objFileRowM4Item1Fic5Opcion1ItemMantStock.Value(CampoIndexButton.c_Y) = 70

                objErrDsc = GrabarRegistro(objConfigMenu, objFileRowM4Item1Fic5Opcion1ItemMantStock.ToString)
                If objErrDsc.IsError Then
                    Return objErrDsc
                End If
                objFileRowM4Item1Fic5Opcion1ItemMantStock = Nothing

                '   CREA EL REGISTRO TIPO 4
                '---------------------------------------------------------------------------
                Dim objFileRowM4Item1Fic5Opcion1ItemMantInventario As New CFileRow(NombreFichero, m_Columnas(3))

                objFileRowM4Item1Fic5Opcion1ItemMantInventario.Value(CampoIndexButton.c_TEXTO) = CIdiomaData.TRANS("Inventario")
                objFileRowM4Item1Fic5Opcion1ItemMantInventario.Value(CampoIndexButton.c_COMANDO) = "cmdMantInventario"
                objFileRowM4Item1Fic5Opcion1ItemMantInventario.Value(CampoIndexButton.c_X) = 100
                objFileRowM4Item1Fic5Opcion1ItemMantInventario.Value(CampoIndexButton.c_Y) = 95

                objErrDsc = GrabarRegistro(objConfigMenu, objFileRowM4Item1Fic5Opcion1ItemMantInventario.ToString)
                If objErrDsc.IsError Then
                    Return objErrDsc
                End If
                objFileRowM4Item1Fic5Opcion1ItemMantInventario = Nothing

                '   CREA EL REGISTRO TIPO 4
                '---------------------------------------------------------------------------
                Dim objFileRowM4Item1Fic5Opcion1ItemImpStock As New CFileRow(NombreFichero, m_Columnas(3))

                objFileRowM4Item1Fic5Opcion1ItemImpStock.Value(CampoIndexButton.c_TEXTO) = CIdiomaData.TRANS("Impr. Stock")
                objFileRowM4Item1Fic5Opcion1ItemImpStock.Value(CampoIndexButton.c_COMANDO) = "cmdImprimirStock"
                objFileRowM4Item1Fic5Opcion1ItemImpStock.Value(CampoIndexButton.c_X) = 100
                objFileRowM4Item1Fic5Opcion1ItemImpStock.Value(CampoIndexButton.c_Y) = 120

                objErrDsc = GrabarRegistro(objConfigMenu, objFileRowM4Item1Fic5Opcion1ItemImpStock.ToString)
                If objErrDsc.IsError Then
                    Return objErrDsc
                End If
                objFileRowM4Item1Fic5Opcion1ItemImpStock = Nothing

                '   CREA EL REGISTRO TIPO 4
                '---------------------------------------------------------------------------
                Dim objFileRowM4Item1Fic5Opcion1ItemImpCarga As New CFileRow(NombreFichero, m_Columnas(3))

                objFileRowM4Item1Fic5Opcion1ItemImpCarga.Value(CampoIndexButton.c_TEXTO) = CIdiomaData.TRANS("Impr. Carga")
                objFileRowM4Item1Fic5Opcion1ItemImpCarga.Value(CampoIndexButton.c_COMANDO) = "cmdImprimirCarga"
                objFileRowM4Item1Fic5Opcion1ItemImpCarga.Value(CampoIndexButton.c_X) = 100
                objFileRowM4Item1Fic5Opcion1ItemImpCarga.Value(CampoIndexButton.c_Y) = 145

                objErrDsc = GrabarRegistro(objConfigMenu, objFileRowM4Item1Fic5Opcion1ItemImpCarga.ToString)
                If objErrDsc.IsError Then
                    Return objErrDsc
                End If
                objFileRowM4Item1Fic5Opcion1ItemImpCarga = Nothing

                '   CREA EL REGISTRO TIPO 4
                '---------------------------------------------------------------------------
                Dim objFileRowM4Item1Fic5Opcion1ItemImpDevol As New CFileRow(NombreFichero, m_Columnas(3))

                objFileRowM4Item1Fic5Opcion1ItemImpDevol.Value(CampoIndexButton.c_TEXTO) = CIdiomaData.TRANS("Imp. Devoluciones")
                objFileRowM4Item1Fic5Opcion1ItemImpDevol.Value(CampoIndexButton.c_COMANDO) = "cmdImprimirDevol"
                objFileRowM4Item1Fic5Opcion1ItemImpDevol.Value(CampoIndexButton.c_X) = 100
                objFileRowM4Item1Fic5Opcion1ItemImpDevol.Value(CampoIndexButton.c_Y) = 170

                objErrDsc = GrabarRegistro(objConfigMenu, objFileRowM4Item1Fic5Opcion1ItemImpDevol.ToString)
                If objErrDsc.IsError Then
                    Return objErrDsc
                End If
                objFileRowM4Item1Fic5Opcion1ItemImpDevol = Nothing

                '   CREA EL REGISTRO TIPO 4
                '---------------------------------------------------------------------------
                Dim objFileRowM4Item1Fic5Opcion1ItemAct As New CFileRow(NombreFichero, m_Columnas(3))

                objFileRowM4Item1Fic5Opcion1ItemAct.Value(CampoIndexButton.c_TEXTO) = CIdiomaData.TRANS("Actualizar Stock")
                objFileRowM4Item1Fic5Opcion1ItemAct.Value(CampoIndexButton.c_COMANDO) = "cmdActualizarStock"
                objFileRowM4Item1Fic5Opcion1ItemAct.Value(CampoIndexButton.c_X) = 100
                objFileRowM4Item1Fic5Opcion1ItemAct.Value(CampoIndexButton.c_Y) = 195

                objErrDsc = GrabarRegistro(objConfigMenu, objFileRowM4Item1Fic5Opcion1ItemAct.ToString)
                If objErrDsc.IsError Then
                    Return objErrDsc
                End If
                objFileRowM4Item1Fic5Opcion1ItemAct = Nothing


                '   CREA EL REGISTRO TIPO 2
                '---------------------------------------------------------------------------
                Dim objFileRowM2Item2 As New CFileRow(NombreFichero, m_Columnas(1))

                ' Second main entry at X 35. Its single sub-menu and five buttons follow before
                ' the next type 2 row.
                objFileRowM2Item2.Value(CampoIndexMainMenu.c_TEXTO) = CIdiomaData.TRANS("Comunicaciones")
                objFileRowM2Item2.Value(CampoIndexMainMenu.c_X) = 35
                objFileRowM2Item2.Value(CampoIndexMainMenu.c_Y) = 0

                objErrDsc = GrabarRegistro(objConfigMenu, objFileRowM2Item2.ToString)
                If objErrDsc.IsError Then
                    Return objErrDsc
                End If
                objFileRowM2Item2 = Nothing

                '   CREA EL REGISTRO TIPO 3
                '---------------------------------------------------------------------------
                Dim objFileRowM3Item2Fic1Opcion1 As New CFileRow(NombreFichero, m_Columnas(2))

                ' A sub-menu with this same caption is written again under Configuracion, with Y
                ' 105 instead of 45 and other buttons. Only its place in the file separates one
                ' from the other.
                objFileRowM3Item2Fic1Opcion1.Value(CampoIndexSubMenu.c_TEXTO) = CIdiomaData.TRANS("Comunicacion")
                objFileRowM3Item2Fic1Opcion1.Value(CampoIndexSubMenu.c_X) = 0
                objFileRowM3Item2Fic1Opcion1.Value(CampoIndexSubMenu.c_Y) = 45

                objErrDsc = GrabarRegistro(objConfigMenu, objFileRowM3Item2Fic1Opcion1.ToString)
                If objErrDsc.IsError Then
                    Return objErrDsc
                End If
                objFileRowM3Item2Fic1Opcion1 = Nothing

                '   CREA EL REGISTRO TIPO 4
                '---------------------------------------------------------------------------
                Dim objFileRowM4Item2Fic1Opcion1ItemAct As New CFileRow(NombreFichero, m_Columnas(3))


                objFileRowM4Item2Fic1Opcion1ItemAct.Value(CampoIndexButton.c_TEXTO) = CIdiomaData.TRANS("Exportacion")
                objFileRowM4Item2Fic1Opcion1ItemAct.Value(CampoIndexButton.c_COMANDO) = "cmdCommExportacion"
                objFileRowM4Item2Fic1Opcion1ItemAct.Value(CampoIndexButton.c_X) = 100
                objFileRowM4Item2Fic1Opcion1ItemAct.Value(CampoIndexButton.c_Y) = 70

                objErrDsc = GrabarRegistro(objConfigMenu, objFileRowM4Item2Fic1Opcion1ItemAct.ToString)
                If objErrDsc.IsError Then
                    Return objErrDsc
                End If
                objFileRowM4Item2Fic1Opcion1ItemAct = Nothing

                '   CREA EL REGISTRO TIPO 4
                '---------------------------------------------------------------------------
                objFileRowM4Item2Fic1Opcion1ItemAct = New CFileRow(NombreFichero, m_Columnas(3))
                objFileRowM4Item2Fic1Opcion1ItemAct.Value(CampoIndexButton.c_TEXTO) = CIdiomaData.TRANS("Export. Backup")
                objFileRowM4Item2Fic1Opcion1ItemAct.Value(CampoIndexButton.c_COMANDO) = "cmdCommExpBackup"
                objFileRowM4Item2Fic1Opcion1ItemAct.Value(CampoIndexButton.c_X) = 100
                objFileRowM4Item2Fic1Opcion1ItemAct.Value(CampoIndexButton.c_Y) = 95

                objErrDsc = GrabarRegistro(objConfigMenu, objFileRowM4Item2Fic1Opcion1ItemAct.ToString)
                If objErrDsc.IsError Then
                    Return objErrDsc
                End If
                objFileRowM4Item2Fic1Opcion1ItemAct = Nothing

                '   CREA EL REGISTRO TIPO 4
                '---------------------------------------------------------------------------
                Dim objFileRowM4Item2Fic2Opcion2ItemAct As New CFileRow(NombreFichero, m_Columnas(3))

                objFileRowM4Item2Fic2Opcion2ItemAct.Value(CampoIndexButton.c_TEXTO) = CIdiomaData.TRANS("Importacion")
                objFileRowM4Item2Fic2Opcion2ItemAct.Value(CampoIndexButton.c_COMANDO) = "cmdCommImportacion"
                objFileRowM4Item2Fic2Opcion2ItemAct.Value(CampoIndexButton.c_X) = 100
                objFileRowM4Item2Fic2Opcion2ItemAct.Value(CampoIndexButton.c_Y) = 120

                objErrDsc = GrabarRegistro(objConfigMenu, objFileRowM4Item2Fic2Opcion2ItemAct.ToString)
                If objErrDsc.IsError Then
                    Return objErrDsc
                End If
                objFileRowM4Item2Fic2Opcion2ItemAct = Nothing

                '   CREA EL REGISTRO TIPO 4
                '---------------------------------------------------------------------------
                Dim objFileRowM4Item2Fic3Opcion2ItemSinc As New CFileRow(NombreFichero, m_Columnas(3))

                objFileRowM4Item2Fic3Opcion2ItemSinc.Value(CampoIndexButton.c_TEXTO) = CIdiomaData.TRANS("Sincronizacion")
                objFileRowM4Item2Fic3Opcion2ItemSinc.Value(CampoIndexButton.c_COMANDO) = "cmdCommSincro"
                objFileRowM4Item2Fic3Opcion2ItemSinc.Value(CampoIndexButton.c_X) = 100
                objFileRowM4Item2Fic3Opcion2ItemSinc.Value(CampoIndexButton.c_Y) = 145

                objErrDsc = GrabarRegistro(objConfigMenu, objFileRowM4Item2Fic3Opcion2ItemSinc.ToString)
                If objErrDsc.IsError Then
                    Return objErrDsc
                End If
                objFileRowM4Item2Fic3Opcion2ItemSinc = Nothing

                '   BORRADO TABLA
                '---------------------------------------------------------------------------
                Dim objFileRowM4Item2Fic3Opcion2ItemBorrado As New CFileRow(NombreFichero, m_Columnas(3))

                ' Borrado Ventas is the last row under Comunicaciones; the type 2 row that follows
                ' closes that group.
                objFileRowM4Item2Fic3Opcion2ItemBorrado.Value(CampoIndexButton.c_TEXTO) = CIdiomaData.TRANS("Borrado Ventas")
                objFileRowM4Item2Fic3Opcion2ItemBorrado.Value(CampoIndexButton.c_COMANDO) = "cmdCommBorradoVentas"
                objFileRowM4Item2Fic3Opcion2ItemBorrado.Value(CampoIndexButton.c_X) = 100
                objFileRowM4Item2Fic3Opcion2ItemBorrado.Value(CampoIndexButton.c_Y) = 170

                objErrDsc = GrabarRegistro(objConfigMenu, objFileRowM4Item2Fic3Opcion2ItemBorrado.ToString)
                If objErrDsc.IsError Then
                    Return objErrDsc
                End If
                objFileRowM4Item2Fic3Opcion2ItemBorrado = Nothing


                '   CREA EL REGISTRO TIPO 2
                '---------------------------------------------------------------------------
                Dim objFileRowM2Item3 As New CFileRow(NombreFichero, m_Columnas(1))

                objFileRowM2Item3.Value(CampoIndexMainMenu.c_TEXTO) = CIdiomaData.TRANS("Configuracion")
                ' Third main entry at X 70, two steps of 35 from the first.
                objFileRowM2Item3.Value(CampoIndexMainMenu.c_X) = 70
                objFileRowM2Item3.Value(CampoIndexMainMenu.c_Y) = 0

                objErrDsc = GrabarRegistro(objConfigMenu, objFileRowM2Item3.ToString)
                If objErrDsc.IsError Then
                    Return objErrDsc
                End If
                objFileRowM2Item3 = Nothing

                '   CREA EL REGISTRO TIPO 3
                '---------------------------------------------------------------------------
                Dim objFileRowM3Item3Fic1Opcion1 As New CFileRow(NombreFichero, m_Columnas(2))

                ' First of five sub-menus under Configuracion, at Y 45, 75, 105, 135 and 165, each
                ' 30 below the one before.
                objFileRowM3Item3Fic1Opcion1.Value(CampoIndexSubMenu.c_TEXTO) = CIdiomaData.TRANS("Mantenim.")
                objFileRowM3Item3Fic1Opcion1.Value(CampoIndexSubMenu.c_X) = 0
                objFileRowM3Item3Fic1Opcion1.Value(CampoIndexSubMenu.c_Y) = 45

                objErrDsc = GrabarRegistro(objConfigMenu, objFileRowM3Item3Fic1Opcion1.ToString)
                If objErrDsc.IsError Then
                    Return objErrDsc
                End If
                objFileRowM3Item3Fic1Opcion1 = Nothing

                '   CREA EL REGISTRO TIPO 4
                '---------------------------------------------------------------------------
                Dim objFileRowM4Item3Fic1Opcion1ItemArt As New CFileRow(NombreFichero, m_Columnas(3))

                ' Seven buttons follow, from Y 70 to 220 in steps of 25, the longest run under one
                ' sub-menu.
                objFileRowM4Item3Fic1Opcion1ItemArt.Value(CampoIndexButton.c_TEXTO) = CIdiomaData.TRANS("Contadores")
                objFileRowM4Item3Fic1Opcion1ItemArt.Value(CampoIndexButton.c_COMANDO) = "cmdMantContador"
                objFileRowM4Item3Fic1Opcion1ItemArt.Value(CampoIndexButton.c_X) = 100
                objFileRowM4Item3Fic1Opcion1ItemArt.Value(CampoIndexButton.c_Y) = 70

                objErrDsc = GrabarRegistro(objConfigMenu, objFileRowM4Item3Fic1Opcion1ItemArt.ToString)
                If objErrDsc.IsError Then
                    Return objErrDsc
                End If
                objFileRowM4Item3Fic1Opcion1ItemArt = Nothing

                '   CREA EL REGISTRO TIPO 4
                '---------------------------------------------------------------------------
                Dim objFileRowM4Item3Fic1Opcion2ItemArt As New CFileRow(NombreFichero, m_Columnas(3))

                objFileRowM4Item3Fic1Opcion2ItemArt.Value(CampoIndexButton.c_TEXTO) = CIdiomaData.TRANS("IVA")
                objFileRowM4Item3Fic1Opcion2ItemArt.Value(CampoIndexButton.c_COMANDO) = "cmdMantIVA"
                objFileRowM4Item3Fic1Opcion2ItemArt.Value(CampoIndexButton.c_X) = 100
                objFileRowM4Item3Fic1Opcion2ItemArt.Value(CampoIndexButton.c_Y) = 95

                objErrDsc = GrabarRegistro(objConfigMenu, objFileRowM4Item3Fic1Opcion2ItemArt.ToString)
                If objErrDsc.IsError Then
                    Return objErrDsc
                End If
                objFileRowM4Item3Fic1Opcion2ItemArt = Nothing

                '   CREA EL REGISTRO TIPO 4
                '---------------------------------------------------------------------------
                Dim objFileRowM4Item3Fic1Opcion3ItemArt As New CFileRow(NombreFichero, m_Columnas(3))

                objFileRowM4Item3Fic1Opcion3ItemArt.Value(CampoIndexButton.c_TEXTO) = CIdiomaData.TRANS("Agente")
                objFileRowM4Item3Fic1Opcion3ItemArt.Value(CampoIndexButton.c_COMANDO) = "cmdMantAgente"
                objFileRowM4Item3Fic1Opcion3ItemArt.Value(CampoIndexButton.c_X) = 100
                objFileRowM4Item3Fic1Opcion3ItemArt.Value(CampoIndexButton.c_Y) = 120

                objErrDsc = GrabarRegistro(objConfigMenu, objFileRowM4Item3Fic1Opcion3ItemArt.ToString)
                If objErrDsc.IsError Then
                    Return objErrDsc
                End If
                objFileRowM4Item3Fic1Opcion3ItemArt = Nothing

                '   CREA EL REGISTRO TIPO 4
                '---------------------------------------------------------------------------
                Dim objFileRowM4Item3Fic1Opcion4ItemArt As New CFileRow(NombreFichero, m_Columnas(3))

                ' The caption Empresa appears here with cmdMantEmpresa and again later with
                ' cmdConfigEmpresa; only the command differs.
                objFileRowM4Item3Fic1Opcion4ItemArt.Value(CampoIndexButton.c_TEXTO) = CIdiomaData.TRANS("Empresa")
                objFileRowM4Item3Fic1Opcion4ItemArt.Value(CampoIndexButton.c_COMANDO) = "cmdMantEmpresa"
                objFileRowM4Item3Fic1Opcion4ItemArt.Value(CampoIndexButton.c_X) = 100
                objFileRowM4Item3Fic1Opcion4ItemArt.Value(CampoIndexButton.c_Y) = 145

                objErrDsc = GrabarRegistro(objConfigMenu, objFileRowM4Item3Fic1Opcion4ItemArt.ToString)
                If objErrDsc.IsError Then
                    Return objErrDsc
                End If
                objFileRowM4Item3Fic1Opcion4ItemArt = Nothing

                '   CREA EL REGISTRO TIPO 4
                '---------------------------------------------------------------------------
                Dim objFileRowM4Item3Fic1Opcion5ItemArt As New CFileRow(NombreFichero, m_Columnas(3))

                objFileRowM4Item3Fic1Opcion5ItemArt.Value(CampoIndexButton.c_TEXTO) = CIdiomaData.TRANS("Fecha-Hora")
                objFileRowM4Item3Fic1Opcion5ItemArt.Value(CampoIndexButton.c_COMANDO) = "cmdMantFechaHora"
                objFileRowM4Item3Fic1Opcion5ItemArt.Value(CampoIndexButton.c_X) = 100
                objFileRowM4Item3Fic1Opcion5ItemArt.Value(CampoIndexButton.c_Y) = 170

                objErrDsc = GrabarRegistro(objConfigMenu, objFileRowM4Item3Fic1Opcion5ItemArt.ToString)
                If objErrDsc.IsError Then
                    Return objErrDsc
                End If
                objFileRowM4Item3Fic1Opcion5ItemArt = Nothing

                '   CREA EL REGISTRO TIPO 4
                '---------------------------------------------------------------------------
                Dim objFileRowM4Item3Fic1Opcion6ItemArt As New CFileRow(NombreFichero, m_Columnas(3))

                objFileRowM4Item3Fic1Opcion6ItemArt.Value(CampoIndexButton.c_TEXTO) = CIdiomaData.TRANS("Bateria")
                objFileRowM4Item3Fic1Opcion6ItemArt.Value(CampoIndexButton.c_COMANDO) = "cmdBateria"
                objFileRowM4Item3Fic1Opcion6ItemArt.Value(CampoIndexButton.c_X) = 100
                objFileRowM4Item3Fic1Opcion6ItemArt.Value(CampoIndexButton.c_Y) = 195

                objErrDsc = GrabarRegistro(objConfigMenu, objFileRowM4Item3Fic1Opcion6ItemArt.ToString)
                If objErrDsc.IsError Then
                    Return objErrDsc
                End If
                objFileRowM4Item3Fic1Opcion6ItemArt = Nothing

                '   CREA EL REGISTRO TIPO 4
                '---------------------------------------------------------------------------
                Dim objFileRowM4Item3Fic1Opcion7ItemArt As New CFileRow(NombreFichero, m_Columnas(3))

                ' Acerca de..., at Y 220, is the last button of the first Configuracion sub-menu.
                objFileRowM4Item3Fic1Opcion7ItemArt.Value(CampoIndexButton.c_TEXTO) = CIdiomaData.TRANS("Acerca de...")
                objFileRowM4Item3Fic1Opcion7ItemArt.Value(CampoIndexButton.c_COMANDO) = "cmdAbout"
                objFileRowM4Item3Fic1Opcion7ItemArt.Value(CampoIndexButton.c_X) = 100
                objFileRowM4Item3Fic1Opcion7ItemArt.Value(CampoIndexButton.c_Y) = 220

                objErrDsc = GrabarRegistro(objConfigMenu, objFileRowM4Item3Fic1Opcion7ItemArt.ToString)
                If objErrDsc.IsError Then
                    Return objErrDsc
                End If
                objFileRowM4Item3Fic1Opcion7ItemArt = Nothing

                '   CREA EL REGISTRO TIPO 3
                '---------------------------------------------------------------------------
                Dim objFileRowM3Item3Fic2Opcion1 As New CFileRow(NombreFichero, m_Columnas(2))

                objFileRowM3Item3Fic2Opcion1.Value(CampoIndexSubMenu.c_TEXTO) = CIdiomaData.TRANS("Archivos")
                objFileRowM3Item3Fic2Opcion1.Value(CampoIndexSubMenu.c_X) = 0
                ' Archivos sub-menu at Y 75, with five buttons from 70 to 170.
                objFileRowM3Item3Fic2Opcion1.Value(CampoIndexSubMenu.c_Y) = 75

                objErrDsc = GrabarRegistro(objConfigMenu, objFileRowM3Item3Fic2Opcion1.ToString)
                If objErrDsc.IsError Then
                    Return objErrDsc
                End If
                objFileRowM3Item3Fic2Opcion1 = Nothing

                '   CREA EL REGISTRO TIPO 4
                '---------------------------------------------------------------------------
                Dim objFileRowM4Item3Fic2Opcion1ItemProv As New CFileRow(NombreFichero, m_Columnas(3))

                objFileRowM4Item3Fic2Opcion1ItemProv.Value(CampoIndexButton.c_TEXTO) = CIdiomaData.TRANS("Proveedores")
                objFileRowM4Item3Fic2Opcion1ItemProv.Value(CampoIndexButton.c_COMANDO) = "cmdMantProveedores"
                objFileRowM4Item3Fic2Opcion1ItemProv.Value(CampoIndexButton.c_X) = 100
                objFileRowM4Item3Fic2Opcion1ItemProv.Value(CampoIndexButton.c_Y) = 70

                objErrDsc = GrabarRegistro(objConfigMenu, objFileRowM4Item3Fic2Opcion1ItemProv.ToString)
                If objErrDsc.IsError Then
                    Return objErrDsc
                End If
                objFileRowM4Item3Fic2Opcion1ItemProv = Nothing

                '   CREA EL REGISTRO TIPO 4
                '---------------------------------------------------------------------------
                Dim objFileRowM4Item3Fic2Opcion2ItemProv As New CFileRow(NombreFichero, m_Columnas(3))

                objFileRowM4Item3Fic2Opcion2ItemProv.Value(CampoIndexButton.c_TEXTO) = CIdiomaData.TRANS("Clientes")
                objFileRowM4Item3Fic2Opcion2ItemProv.Value(CampoIndexButton.c_COMANDO) = "cmdMantCliente"
                objFileRowM4Item3Fic2Opcion2ItemProv.Value(CampoIndexButton.c_X) = 100
                objFileRowM4Item3Fic2Opcion2ItemProv.Value(CampoIndexButton.c_Y) = 95

                objErrDsc = GrabarRegistro(objConfigMenu, objFileRowM4Item3Fic2Opcion2ItemProv.ToString)
                If objErrDsc.IsError Then
                    Return objErrDsc
                End If
                objFileRowM4Item3Fic2Opcion2ItemProv = Nothing

                '   CREA EL REGISTRO TIPO 4
                '---------------------------------------------------------------------------
                Dim objFileRowM4Item3Fic2Opcion3ItemProv As New CFileRow(NombreFichero, m_Columnas(3))

                objFileRowM4Item3Fic2Opcion3ItemProv.Value(CampoIndexButton.c_TEXTO) = CIdiomaData.TRANS("Familias")
                objFileRowM4Item3Fic2Opcion3ItemProv.Value(CampoIndexButton.c_COMANDO) = "cmdMantFamilia"
                objFileRowM4Item3Fic2Opcion3ItemProv.Value(CampoIndexButton.c_X) = 100
                objFileRowM4Item3Fic2Opcion3ItemProv.Value(CampoIndexButton.c_Y) = 120

                objErrDsc = GrabarRegistro(objConfigMenu, objFileRowM4Item3Fic2Opcion3ItemProv.ToString)
                If objErrDsc.IsError Then
                    Return objErrDsc
                End If
                objFileRowM4Item3Fic2Opcion3ItemProv = Nothing

                '   CREA EL REGISTRO TIPO 4
                '---------------------------------------------------------------------------
                Dim objFileRowM4Item3Fic2Opcion4ItemProv As New CFileRow(NombreFichero, m_Columnas(3))

                objFileRowM4Item3Fic2Opcion4ItemProv.Value(CampoIndexButton.c_TEXTO) = CIdiomaData.TRANS("Articulos")
                objFileRowM4Item3Fic2Opcion4ItemProv.Value(CampoIndexButton.c_COMANDO) = "cmdMantArticulo"
                objFileRowM4Item3Fic2Opcion4ItemProv.Value(CampoIndexButton.c_X) = 100
                objFileRowM4Item3Fic2Opcion4ItemProv.Value(CampoIndexButton.c_Y) = 145

                objErrDsc = GrabarRegistro(objConfigMenu, objFileRowM4Item3Fic2Opcion4ItemProv.ToString)
                If objErrDsc.IsError Then
                    Return objErrDsc
                End If
                objFileRowM4Item3Fic2Opcion4ItemProv = Nothing

                '   CREA EL REGISTRO TIPO 4
                '---------------------------------------------------------------------------
                Dim objFileRowM4Item3Fic2Opcion5ItemProv As New CFileRow(NombreFichero, m_Columnas(3))

                objFileRowM4Item3Fic2Opcion5ItemProv.Value(CampoIndexButton.c_TEXTO) = CIdiomaData.TRANS("Rutas")
                objFileRowM4Item3Fic2Opcion5ItemProv.Value(CampoIndexButton.c_COMANDO) = "cmdMantRuta"
                objFileRowM4Item3Fic2Opcion5ItemProv.Value(CampoIndexButton.c_X) = 100
                objFileRowM4Item3Fic2Opcion5ItemProv.Value(CampoIndexButton.c_Y) = 170

                objErrDsc = GrabarRegistro(objConfigMenu, objFileRowM4Item3Fic2Opcion5ItemProv.ToString)
                If objErrDsc.IsError Then
                    Return objErrDsc
                End If
                objFileRowM4Item3Fic2Opcion5ItemProv = Nothing

                '   CREA EL REGISTRO TIPO 3
                '---------------------------------------------------------------------------
                Dim objFileRowM3Item3Fic2Opcion2 As New CFileRow(NombreFichero, m_Columnas(2))

                objFileRowM3Item3Fic2Opcion2.Value(CampoIndexSubMenu.c_TEXTO) = CIdiomaData.TRANS("Comunicacion")
                objFileRowM3Item3Fic2Opcion2.Value(CampoIndexSubMenu.c_X) = 0
                ' Second sub-menu captioned Comunicacion, at Y 105, holding only the Servidores
                ' button.
                objFileRowM3Item3Fic2Opcion2.Value(CampoIndexSubMenu.c_Y) = 105

                objErrDsc = GrabarRegistro(objConfigMenu, objFileRowM3Item3Fic2Opcion2.ToString)
                If objErrDsc.IsError Then
                    Return objErrDsc
                End If
                objFileRowM3Item3Fic2Opcion2 = Nothing

                '   CREA EL REGISTRO TIPO 4
                '---------------------------------------------------------------------------
                Dim objFileRowM4Item3Fic2Opcion1ItemAct As New CFileRow(NombreFichero, m_Columnas(3))

                objFileRowM4Item3Fic2Opcion1ItemAct.Value(CampoIndexButton.c_TEXTO) = CIdiomaData.TRANS("Servidores")
                objFileRowM4Item3Fic2Opcion1ItemAct.Value(CampoIndexButton.c_COMANDO) = "cmdCommConfiguracion"
                objFileRowM4Item3Fic2Opcion1ItemAct.Value(CampoIndexButton.c_X) = 100
                objFileRowM4Item3Fic2Opcion1ItemAct.Value(CampoIndexButton.c_Y) = 70

                objErrDsc = GrabarRegistro(objConfigMenu, objFileRowM4Item3Fic2Opcion1ItemAct.ToString)
                If objErrDsc.IsError Then
                    Return objErrDsc
                End If
                objFileRowM4Item3Fic2Opcion1ItemAct = Nothing

                objFileRowM4Item3Fic2Opcion1ItemAct = Nothing

                '   CREA EL REGISTRO TIPO 3
                '---------------------------------------------------------------------------
                objFileRowM3Item3Fic2Opcion2 = New CFileRow(NombreFichero, m_Columnas(2))

                ' The sub-menu variable is reused for Impresion at Y 135. The earlier row was
                ' already turned into text through ToString and written, so reusing the variable
                ' does not affect it.
                objFileRowM3Item3Fic2Opcion2.Value(CampoIndexSubMenu.c_TEXTO) = CIdiomaData.TRANS("Impresion")
                objFileRowM3Item3Fic2Opcion2.Value(CampoIndexSubMenu.c_X) = 0
                objFileRowM3Item3Fic2Opcion2.Value(CampoIndexSubMenu.c_Y) = 135

                objErrDsc = GrabarRegistro(objConfigMenu, objFileRowM3Item3Fic2Opcion2.ToString)
                If objErrDsc.IsError Then
                    Return objErrDsc
                End If
                objFileRowM3Item3Fic2Opcion2 = Nothing

                '   CREA EL REGISTRO TIPO 4
                '---------------------------------------------------------------------------
                objFileRowM4Item3Fic2Opcion1ItemAct = New CFileRow(NombreFichero, m_Columnas(3))

                ' Impresoras and Documentos are the two buttons under Impresion, at Y 70 and 95.
                objFileRowM4Item3Fic2Opcion1ItemAct.Value(CampoIndexButton.c_TEXTO) = CIdiomaData.TRANS("Impresoras")
                objFileRowM4Item3Fic2Opcion1ItemAct.Value(CampoIndexButton.c_COMANDO) = "cmdConfImpresoras"
                objFileRowM4Item3Fic2Opcion1ItemAct.Value(CampoIndexButton.c_X) = 100
                objFileRowM4Item3Fic2Opcion1ItemAct.Value(CampoIndexButton.c_Y) = 70

                objErrDsc = GrabarRegistro(objConfigMenu, objFileRowM4Item3Fic2Opcion1ItemAct.ToString)
                If objErrDsc.IsError Then
                    Return objErrDsc
                End If
                objFileRowM4Item3Fic2Opcion1ItemAct = Nothing

                '   CREA EL REGISTRO TIPO 4
                '---------------------------------------------------------------------------
                Dim objFileRowM4Item3Fic2Opcion2ItemAct As New CFileRow(NombreFichero, m_Columnas(3))


                objFileRowM4Item3Fic2Opcion2ItemAct.Value(CampoIndexButton.c_TEXTO) = CIdiomaData.TRANS("Documentos")
                objFileRowM4Item3Fic2Opcion2ItemAct.Value(CampoIndexButton.c_COMANDO) = "cmdConfDocumentos"
                objFileRowM4Item3Fic2Opcion2ItemAct.Value(CampoIndexButton.c_X) = 100
                objFileRowM4Item3Fic2Opcion2ItemAct.Value(CampoIndexButton.c_Y) = 95

                objErrDsc = GrabarRegistro(objConfigMenu, objFileRowM4Item3Fic2Opcion2ItemAct.ToString)
                If objErrDsc.IsError Then
                    Return objErrDsc
                End If
                objFileRowM4Item3Fic2Opcion2ItemAct = Nothing


                '   CREA EL REGISTRO TIPO 3
                '---------------------------------------------------------------------------
                Dim objFileRowM3Item3Fic3Opcion2 As New CFileRow(NombreFichero, m_Columnas(2))

                ' Last sub-menu, at Y 165, sharing its caption with the main entry it sits under.
                objFileRowM3Item3Fic3Opcion2.Value(CampoIndexSubMenu.c_TEXTO) = CIdiomaData.TRANS("Configuracion")
                objFileRowM3Item3Fic3Opcion2.Value(CampoIndexSubMenu.c_X) = 0
                objFileRowM3Item3Fic3Opcion2.Value(CampoIndexSubMenu.c_Y) = 165

                objErrDsc = GrabarRegistro(objConfigMenu, objFileRowM3Item3Fic3Opcion2.ToString)
                If objErrDsc.IsError Then
                    Return objErrDsc
                End If
                objFileRowM3Item3Fic3Opcion2 = Nothing

                '   CREA EL REGISTRO TIPO 4
                '---------------------------------------------------------------------------
                Dim objFileRowM4Item3Fic3Opcion1ItemAct As New CFileRow(NombreFichero, m_Columnas(3))

                ' General and Empresa are the last rows in the file. Nothing follows Empresa, so a
                ' button appended at the end of Inicializado falls under this sub-menu.
                objFileRowM4Item3Fic3Opcion1ItemAct.Value(CampoIndexButton.c_TEXTO) = CIdiomaData.TRANS("General")
                objFileRowM4Item3Fic3Opcion1ItemAct.Value(CampoIndexButton.c_COMANDO) = "cmdConfig"
                objFileRowM4Item3Fic3Opcion1ItemAct.Value(CampoIndexButton.c_X) = 100
                objFileRowM4Item3Fic3Opcion1ItemAct.Value(CampoIndexButton.c_Y) = 70

                objErrDsc = GrabarRegistro(objConfigMenu, objFileRowM4Item3Fic3Opcion1ItemAct.ToString)
                If objErrDsc.IsError Then
                    Return objErrDsc
                End If
                objFileRowM4Item3Fic3Opcion1ItemAct = Nothing

                '   CREA EL REGISTRO TIPO 4
                '---------------------------------------------------------------------------
                Dim objFileRowM4Item3Fic3Opcion2ItemAct As New CFileRow(NombreFichero, m_Columnas(3))

                objFileRowM4Item3Fic3Opcion2ItemAct.Value(CampoIndexButton.c_TEXTO) = CIdiomaData.TRANS("Empresa")
                objFileRowM4Item3Fic3Opcion2ItemAct.Value(CampoIndexButton.c_COMANDO) = "cmdConfigEmpresa"
                objFileRowM4Item3Fic3Opcion2ItemAct.Value(CampoIndexButton.c_X) = 100
                objFileRowM4Item3Fic3Opcion2ItemAct.Value(CampoIndexButton.c_Y) = 95

                objErrDsc = GrabarRegistro(objConfigMenu, objFileRowM4Item3Fic3Opcion2ItemAct.ToString)
                If objErrDsc.IsError Then
                    Return objErrDsc
                End If
                objFileRowM4Item3Fic3Opcion2ItemAct = Nothing


            Catch ex As Exception
                ' Any exception thrown while building or writing rows is published into the
                ' descriptor under Rutina, so the caller receives an error value instead of an
                ' exception. Returns inside the Try also pass through the Finally below.
                objErrDsc.Publish(ex, Rutina)
            Finally
                ' The guard covers a throw from the CFileReg constructor, where objConfigMenu was
                ' never assigned. On every other path, including each early return, the file
                ' object is disposed here.
                If Not objConfigMenu Is Nothing Then
                    objConfigMenu.Dispose()
                    objConfigMenu = Nothing
                End If

            End Try

            ' Holds either an empty descriptor after all 50 rows were written, or the first
            ' failure met. The constructor checks IsError on it.
            Return objErrDsc

        End Function

        '   Función Privada para Grabar Registros del Menú
        '//////////////////////////////////////////////////////////////////////////////////////
        Private Function GrabarRegistro(ByVal dbFile As CFileReg, ByVal Texto As String) As IErrorDesc
            ' Appends one text record to the open stream and reports the outcome as a descriptor
            ' instead of throwing. That is what lets Inicializado stop at the first failure with a
            ' plain IsError test.
            Dim objErrDsc As New CErrorDesc
            Dim toBytes() As Byte
            Dim Rutina As String = "CConfigMenuData::GrabarRegistro"

            Try

                ' The line break is added only when the CFileReg reports that its records end in
                ' CR LF. The CFileReg's own Encoding then turns the text into bytes.
                If dbFile.CrLf Then Texto &= Chr(13) & Chr(10)

                toBytes = dbFile.Encoding.GetBytes(Texto)
                ' Writes at the stream's current position, which each write moves forward, so rows
                ' land in the file in call order.
                dbFile.FileStream.Write(toBytes, 0, Texto.Length)
                ' Flushing after each row sends it to the file before the next one is formatted,
                ' so a later failure leaves every earlier row on disk.
                dbFile.FileStream.Flush()

            Catch ex As Exception
                ' Encoding or stream failures become an error descriptor here, and nothing is
                ' thrown back to Inicializado.
                objErrDsc.Publish(ex, Rutina)
            End Try

            Return objErrDsc

        End Function

    End Class

End Namespace
