Option Explicit On

Imports System
Imports System.Text
Imports System.Drawing

Namespace Crypto.Licencia
''' -----------------------------------------------------------------------------
''' <summary>
'''   Clase para el manejo de las distintas versiones de licencias
''' </summary>
''' -----------------------------------------------------------------------------
Public Class CLicenciaEngine
    ''' <summary>
    ''' Defaults used until a licence is loaded; GenerarLicencia needs the serial to be 10
    ''' characters and both codes at least 4.
    ''' </summary>
    Protected m_strNumSerie As String = "0000000000"
    Protected m_strCodLicencia As String = "0001"
    Protected m_strCodMaquina As String = "0000"
    Protected m_dFechaLimite As Date = Date.Now
    Protected m_iNumVol As Integer = 0
    ''' <summary>
    ''' Stored as S or N in the long licence, and as L or N in the short activation code.
    ''' </summary>
    Protected m_bEncriptarFicheros As Boolean

    ''' <summary>
    ''' Fixed volume number used when a code is generated or loaded with bVolumenLibre, and the
    ''' fallback match when no entry in ListaVolumenes fits.
    ''' </summary>
    Private Shared c_VolumenLibre As Integer = CInt("11223344")

    Public Shared ReadOnly Property VolumenLibre() As Integer
        Get
            Return c_VolumenLibre
        End Get
    End Property

    ''' <summary>
    ''' Pairs display text with a code value: Data holds the code stored in licences, and Texto
    ''' holds what is shown for it.
    ''' </summary>
    Public Class CItemData
        Protected m_objData As Object
        Protected m_strTexto As String

        Public ReadOnly Property Data() As Object
            Get
                Return m_objData
            End Get
        End Property

        Public ReadOnly Property Texto() As String
            Get
                Return m_strTexto
            End Get
        End Property

        Sub New(ByVal Texto As String, ByVal Data As Object)
            MyBase.New()

            Me.m_strTexto = Texto
            Me.m_objData = Data
        End Sub
    End Class
#Region " Propiedades estaticas"
    ''' <summary>
    ''' Rebuilds the machine list as a new Collection on every call. The 1-based position of each
    ''' entry is what GenerarCodigoDeLicencia writes as a two-digit machine index and
    ''' CargarLicenciaDesdeCodigo reads back, so reordering or inserting entries changes the meaning
    ''' of existing codes, while appending keeps them valid.
    ''' </summary>
    Public Shared Function GetListaMaquinas(ByRef Lista As Collection) As Boolean
        Dim objItem As CItemData

        If Not Lista Is Nothing Then
            Lista = Nothing
        End If
        Lista = New Collection

        objItem = New CItemData("Compaq iPaq", "1301")
        Lista.Add(objItem)

        objItem = New CItemData("Cassio eg800", "2201")
        Lista.Add(objItem)

        objItem = New CItemData("Cassio it70", "2202")
        Lista.Add(objItem)

        objItem = New CItemData("Intermec 700", "1304")
        Lista.Add(objItem)

        objItem = New CItemData("Psion NetPad", "1401")
        Lista.Add(objItem)

        objItem = New CItemData("Casio it500", "1402")
        Lista.Add(objItem)

        objItem = New CItemData("Dell Axim X5", "1501")
        Lista.Add(objItem)

        Return True
    End Function

    ''' <summary>
    ''' Same position scheme as the machine list, but the licence index is written as one unpadded
    ''' digit at a fixed place in the short code; a tenth entry would write two digits and shift
    ''' every later field.
    ''' </summary>
    Public Shared Function GetListaLicencias(ByRef Lista As Collection) As Boolean
        Dim objItem As CItemData

        If Not Lista Is Nothing Then
            Lista = Nothing
        End If
        Lista = New Collection

        objItem = New CItemData("Licencia 1", "0001")
        Lista.Add(objItem)

        objItem = New CItemData("Licencia 2", "0002")
        Lista.Add(objItem)

        Return True
    End Function
#End Region

#Region " Propiedades "
    Public Property NumSerie() As String
        Get
            Return m_strNumSerie
        End Get
        Set(ByVal Value As String)
            ' Normalises to exactly 10 characters: longer values keep their last 10 and shorter
            ' ones are left-padded with spaces. For example, "ABC123456789" becomes "C123456789",
            ' and "123" becomes seven spaces followed by "123".
            If Value.Length > 10 Then
                m_strNumSerie = Value.Substring(Value.Length - 10)
            Else
                m_strNumSerie = Value.PadLeft(10)
            End If
        End Set
    End Property

    Public Property CodLicencia() As String
        Get
            Return m_strCodLicencia
        End Get
        Set(ByVal Value As String)
            ' Not normalised: GenerarLicencia writes only the first 4 characters, and
            ' CargarLicencia reads back exactly 4.
            m_strCodLicencia = Value
        End Set
    End Property

    ''' <summary>
    ''' Looks up the current code in the licence list and returns its text, or an empty string for
    ''' an unknown code; DescripcionMaquina does the same against the machine list.
    ''' </summary>
    Public ReadOnly Property DescripcionLicencia() As String
        Get
            Dim objItem As CItemData
            Dim col As Collection
            If GetListaLicencias(col) Then
                For Each objItem In col
                    If objItem.Data = Me.m_strCodLicencia Then
                        Return objItem.Texto
                    End If
                Next
            End If
            Return ""
        End Get
    End Property

    Public Property CodMaquina() As String
        Get
            Return m_strCodMaquina
        End Get
        Set(ByVal Value As String)
            m_strCodMaquina = Value
        End Set
    End Property

    Public ReadOnly Property DescripcionMaquina() As String
        Get
            Dim objItem As CItemData
            Dim col As Collection
            If GetListaMaquinas(col) Then
                For Each objItem In col
                    If objItem.Data = Me.m_strCodMaquina Then
                        Return objItem.Texto
                    End If
                Next
            End If
            Return ""
        End Get
    End Property

    Public Property FechaLimite() As Date
        Get
            Return m_dFechaLimite
        End Get
        Set(ByVal Value As Date)
            m_dFechaLimite = Value
        End Set
    End Property

    Public Property NumVolumen() As Integer
        Get
            Return m_iNumVol
        End Get
        Set(ByVal Value As Integer)
            m_iNumVol = Value
        End Set
    End Property

    Public Property EncriptarFicheros() As Boolean
        Get
            Return m_bEncriptarFicheros
        End Get
        Set(ByVal Value As Boolean)
            m_bEncriptarFicheros = Value
        End Set
    End Property
#End Region

#Region " Constructores "

    ''' <summary>
    ''' Leaves the defaults in place; set the properties before calling GenerarLicencia or
    ''' GenerarCodigoDeLicencia.
    ''' </summary>
    Public Sub New()
        MyBase.New()

    End Sub

    ''' <summary>
    ''' Decrypts and parses strLic at once, so a malformed licence string makes construction throw.
    ''' </summary>
    Public Sub New(ByVal strLic As String)
        MyBase.New()

        CargarLicencia(strLic)
    End Sub
#End Region

#Region " Generacion de licencia "
    ''' <summary>
    ''' Builds the long licence, a 35-character plaintext encrypted with CRC4 under a fixed key. Its
    ''' layout is volume number as 8 hex digits (0-7), limit date as yyyyMMdd (8-15), the S/N
    ''' encryption flag (16), licence code (17-20), machine code (21-24) and serial (25-34), and
    ''' CargarLicencia must use the same offsets.
    ''' </summary>
    Public Function GenerarLicencia() As String
        Dim strLicencia As String
        ' These 12 bytes are read as UTF-16 below, forming a 6-character key string, and
        ' CargarLicencia must hold the same bytes.
        Dim bKey(11) As Byte

        '-- Clave de licencia (sustituir por la clave real)
        bKey(0) = &H43
        bKey(1) = &H0
        bKey(2) = &H48
        bKey(3) = &H0
        bKey(4) = &H41
        bKey(5) = &H0
        bKey(6) = &H4E
        bKey(7) = &H0
        bKey(8) = &H47
        bKey(9) = &H0
        bKey(10) = &H45
        bKey(11) = &H0

        Dim strNumVolumen As String
        Dim strFechaLimite As String
        Dim strEncriptar As String
        Dim arrCadena(34) As String

        ' Hex gives uppercase digits without padding, so the padding makes the field 8 characters;
        ' for example, 255 becomes "FF" and then "000000FF".
        strNumVolumen = Hex(m_iNumVol)
        strNumVolumen = strNumVolumen.PadLeft(8, "0")
        strFechaLimite = m_dFechaLimite.ToString("yyyyMMdd")
        If m_bEncriptarFicheros Then
            strEncriptar = "S"
        Else
            strEncriptar = "N"
        End If

        arrCadena(0) = strNumVolumen.Substring(0, 1)
        arrCadena(1) = strNumVolumen.Substring(1, 1)
        arrCadena(2) = strNumVolumen.Substring(2, 1)
        arrCadena(3) = strNumVolumen.Substring(3, 1)
        arrCadena(4) = strNumVolumen.Substring(4, 1)
        arrCadena(5) = strNumVolumen.Substring(5, 1)
        arrCadena(6) = strNumVolumen.Substring(6, 1)
        arrCadena(7) = strNumVolumen.Substring(7, 1)

        arrCadena(8) = strFechaLimite.Substring(0, 1)
        arrCadena(9) = strFechaLimite.Substring(1, 1)
        arrCadena(10) = strFechaLimite.Substring(2, 1)
        arrCadena(11) = strFechaLimite.Substring(3, 1)
        arrCadena(12) = strFechaLimite.Substring(4, 1)
        arrCadena(13) = strFechaLimite.Substring(5, 1)
        arrCadena(14) = strFechaLimite.Substring(6, 1)
        arrCadena(15) = strFechaLimite.Substring(7, 1)

        arrCadena(16) = strEncriptar

        arrCadena(17) = m_strCodLicencia.Substring(0, 1)
        arrCadena(18) = m_strCodLicencia.Substring(1, 1)
        arrCadena(19) = m_strCodLicencia.Substring(2, 1)
        arrCadena(20) = m_strCodLicencia.Substring(3, 1)

        arrCadena(21) = m_strCodMaquina.Substring(0, 1)
        arrCadena(22) = m_strCodMaquina.Substring(1, 1)
        arrCadena(23) = m_strCodMaquina.Substring(2, 1)
        arrCadena(24) = m_strCodMaquina.Substring(3, 1)

        arrCadena(25) = m_strNumSerie.Substring(0, 1)
        arrCadena(26) = m_strNumSerie.Substring(1, 1)
        arrCadena(27) = m_strNumSerie.Substring(2, 1)
        arrCadena(28) = m_strNumSerie.Substring(3, 1)
        arrCadena(29) = m_strNumSerie.Substring(4, 1)
        arrCadena(30) = m_strNumSerie.Substring(5, 1)
        arrCadena(31) = m_strNumSerie.Substring(6, 1)
        arrCadena(32) = m_strNumSerie.Substring(7, 1)
        arrCadena(33) = m_strNumSerie.Substring(8, 1)
        arrCadena(34) = m_strNumSerie.Substring(9, 1)

        Dim InputBuffer As String

        InputBuffer = String.Concat(arrCadena)
        ' The key string is the byte table above decoded as UTF-16, and CargarLicencia rebuilds
        ' the same string to decrypt.
        Dim objCrypt As CRC4 = New CRC4(System.Text.Encoding.Unicode.GetString(bKey, 0, bKey.GetLength(0)))
        Dim strResult As String
        objCrypt.Encrypt(InputBuffer, strResult)
        strLicencia = strResult

        Return strLicencia
    End Function

    ''' <summary>
    ''' Decrypts a long licence and fills every field from it. Two layouts are accepted: a
    ''' 34-character form with no encryption flag, and the 35-character form GenerarLicencia writes.
    ''' </summary>
    Public Sub CargarLicencia(ByVal strLic As String)
        Dim strBuffer As String
        Dim bKey(11) As Byte

        '-- Clave de licencia (sustituir por la clave real)
        bKey(0) = &H43
        bKey(1) = &H0
        bKey(2) = &H48
        bKey(3) = &H0
        bKey(4) = &H41
        bKey(5) = &H0
        bKey(6) = &H4E
        bKey(7) = &H0
        bKey(8) = &H47
        bKey(9) = &H0
        bKey(10) = &H45
        bKey(11) = &H0

        Dim objCrypt As ICrypto = New CRC4(System.Text.Encoding.Unicode.GetString(bKey, 0, bKey.GetLength(0)))
        objCrypt.Decrypt(strLic, strBuffer)

        Dim strEncriptar As String
        Dim strFechaLimite As String
        Dim strNumVolumen As String

        ' A 34-character buffer means the layout without the flag: licence code at 16-19, machine
        ' code at 20-23 and serial at 24-33, with file encryption left off.
        If strBuffer.Length = 34 Then
            strEncriptar = "N"

            Dim arrCadena(7) As String

            arrCadena(0) = strBuffer.Substring(0, 1)
            arrCadena(1) = strBuffer.Substring(1, 1)
            arrCadena(2) = strBuffer.Substring(2, 1)
            arrCadena(3) = strBuffer.Substring(3, 1)
            arrCadena(4) = strBuffer.Substring(4, 1)
            arrCadena(5) = strBuffer.Substring(5, 1)
            arrCadena(6) = strBuffer.Substring(6, 1)
            arrCadena(7) = strBuffer.Substring(7, 1)
            strNumVolumen = String.Concat(arrCadena)

            ReDim arrCadena(9)
            arrCadena(0) = strBuffer.Substring(8, 1)
            arrCadena(1) = strBuffer.Substring(9, 1)
            arrCadena(2) = strBuffer.Substring(10, 1)
            arrCadena(3) = strBuffer.Substring(11, 1)
            ' The 8 date digits are rebuilt as yyyy/MM/dd with slashes so Convert.ToDateTime can
            ' parse them.
            arrCadena(4) = "/"
            arrCadena(5) = strBuffer.Substring(12, 1)
            arrCadena(6) = strBuffer.Substring(13, 1)
            arrCadena(7) = "/"
            arrCadena(8) = strBuffer.Substring(14, 1)
            arrCadena(9) = strBuffer.Substring(15, 1)

            strFechaLimite = String.Concat(arrCadena)

            m_strCodLicencia = (strBuffer.Substring(16, 1) + strBuffer.Substring(17, 1)) + strBuffer.Substring(18, 1) + strBuffer.Substring(19, 1)

            m_strCodMaquina = (strBuffer.Substring(20, 1) + strBuffer.Substring(21, 1)) + strBuffer.Substring(22, 1) + strBuffer.Substring(23, 1)
            ReDim arrCadena(9)
            arrCadena(0) = strBuffer.Substring(24, 1)
            arrCadena(1) = strBuffer.Substring(25, 1)
            arrCadena(2) = strBuffer.Substring(26, 1)
            arrCadena(3) = strBuffer.Substring(27, 1)
            arrCadena(4) = strBuffer.Substring(28, 1)
            arrCadena(5) = strBuffer.Substring(29, 1)
            arrCadena(6) = strBuffer.Substring(30, 1)
            arrCadena(7) = strBuffer.Substring(31, 1)
            arrCadena(8) = strBuffer.Substring(32, 1)
            arrCadena(9) = strBuffer.Substring(33, 1)
            m_strNumSerie = String.Concat(arrCadena)
        Else
            ' Any length other than 34 is read as the 35-character layout: a shorter buffer throws
            ' from Substring, and characters past index 34 are ignored.
            strEncriptar = strBuffer.Substring(16, 1)

            Dim arrCadena(7) As String

            arrCadena(0) = strBuffer.Substring(0, 1)
            arrCadena(1) = strBuffer.Substring(1, 1)
            arrCadena(2) = strBuffer.Substring(2, 1)
            arrCadena(3) = strBuffer.Substring(3, 1)
            arrCadena(4) = strBuffer.Substring(4, 1)
            arrCadena(5) = strBuffer.Substring(5, 1)
            arrCadena(6) = strBuffer.Substring(6, 1)
            arrCadena(7) = strBuffer.Substring(7, 1)
            strNumVolumen = String.Concat(arrCadena)

            ReDim arrCadena(9)
            arrCadena(0) = strBuffer.Substring(8, 1)
            arrCadena(1) = strBuffer.Substring(9, 1)
            arrCadena(2) = strBuffer.Substring(10, 1)
            arrCadena(3) = strBuffer.Substring(11, 1)
            arrCadena(4) = "/"
            arrCadena(5) = strBuffer.Substring(12, 1)
            arrCadena(6) = strBuffer.Substring(13, 1)
            arrCadena(7) = "/"
            arrCadena(8) = strBuffer.Substring(14, 1)
            arrCadena(9) = strBuffer.Substring(15, 1)

            strFechaLimite = String.Concat(arrCadena)

            m_strCodLicencia = (strBuffer.Substring(17, 1) + strBuffer.Substring(18, 1)) + strBuffer.Substring(19, 1) + strBuffer.Substring(20, 1)

            m_strCodMaquina = (strBuffer.Substring(21, 1) + strBuffer.Substring(22, 1)) + strBuffer.Substring(23, 1) + strBuffer.Substring(24, 1)
            ReDim arrCadena(9)
            arrCadena(0) = strBuffer.Substring(25, 1)
            arrCadena(1) = strBuffer.Substring(26, 1)
            arrCadena(2) = strBuffer.Substring(27, 1)
            arrCadena(3) = strBuffer.Substring(28, 1)
            arrCadena(4) = strBuffer.Substring(29, 1)
            arrCadena(5) = strBuffer.Substring(30, 1)
            arrCadena(6) = strBuffer.Substring(31, 1)
            arrCadena(7) = strBuffer.Substring(32, 1)
            arrCadena(8) = strBuffer.Substring(33, 1)
            arrCadena(9) = strBuffer.Substring(34, 1)
            m_strNumSerie = String.Concat(arrCadena)
        End If

        ' Only an exact S turns file encryption on; any other flag character leaves it off.
        If strEncriptar = "S" Then
            m_bEncriptarFicheros = True
        Else
            m_bEncriptarFicheros = False
        End If

        ' Val reads the &H prefix as hexadecimal, so "000000FF" gives 255.
        m_iNumVol = 1.0# * Val("&H" + strNumVolumen)
        m_dFechaLimite = Convert.ToDateTime(strFechaLimite)

    End Sub
#End Region

#Region " Generar licencia desde codigo "
    ''' <summary>
    ''' Loads the fields from a short activation code produced by GenerarCodigoDeLicencia and
    ''' decoded with CCryptoReplace1. The code carries only the last four hex digits of the volume
    ''' number, so the full number is recovered by matching them against ListaVolumenes, falling
    ''' back to VolumenLibre, and bVolumenLibre skips the search. Fields are assigned as they are
    ''' read, so a code rejected at a later step has already changed earlier fields.
    ''' </summary>
    Public Sub CargarLicenciaDesdeCodigo(ByVal ListaVolumenes() As String, ByVal Codigo As String, Optional ByVal bVolumenLibre As Boolean = False)
        Dim objItem As CItemData
        Dim ListaMaq As Collection
        Dim ListaLic As Collection
        Dim Id As Long
        Dim objCrypt As CCryptoReplace1
        Dim strResult As String
        Dim strFecha, strIdMaq, strIdLic, strIdSerie, strEncriptar, strNumVol As String

        objCrypt = New CCryptoReplace1
        objCrypt.Decrypt(Codigo, strResult)

        '-- Leer la fecha de caducidad
        strFecha = strResult.Substring(0, 4) + "-" + strResult.Substring(5, 2) + "-" + strResult.Substring(8, 1) + strResult.Substring(10, 1)
        ' The date above takes the year from 0-3, the month from 5-6 and the day from 8 and 10,
        ' since those digits are interleaved with other fields; they are rejoined as yyyy-MM-dd
        ' before parsing.
        m_dFechaLimite = Convert.ToDateTime(strFecha)

        '-- Cargar lista de maquinas y licencias
        GetListaMaquinas(ListaMaq)
        GetListaLicencias(ListaLic)

        If bVolumenLibre = False Then
            Dim Buscando As String
            Dim bEncontrado As Boolean
            ' Characters 4, 7, 12 and 21 are hex digits 4 to 7 of the 8-digit volume number. For
            ' example, volume 255 is "000000FF", so the code holds 0, 0, F, F there and Buscando
            ' is "00FF".
            Buscando = strResult.Substring(4, 1) + strResult.Substring(7, 1) + strResult.Substring(12, 1) + strResult.Substring(21, 1)


            bEncontrado = False
            Dim strVolumen As String
            Dim strTmp As String
            '-- Buscar no volumenes libres
            For Each strVolumen In ListaVolumenes
                ' Null entries are skipped. Each other entry is decrypted with the same
                ' CCryptoReplace1 and must hold the 8-digit volume at 1-8, whose last four digits
                ' at 5-8 are compared without regard to case.
                If strVolumen Is Nothing = False Then
                    objCrypt.Decrypt(strVolumen, strTmp)

                    If strTmp.Substring(5, 4).ToUpper = Buscando.ToUpper Then
                        bEncontrado = True
                        Exit For
                    End If
                End If
            Next
            '-- Buscar volumen libre
            If bEncontrado = False Then
                ' No list entry matched, so the code is accepted only if its four digits equal the
                ' last four hex digits of VolumenLibre.
                strVolumen = VolumenLibre.ToString("X")
                strVolumen = strVolumen.PadLeft(8, "0")
                If strVolumen.Substring(4, 4).ToUpper = Buscando.ToUpper Then
                    bEncontrado = True
                Else
                    Throw New Exception("Codigo no valido")
                End If
                m_iNumVol = CLicenciaEngine.c_VolumenLibre
            Else
                ' Takes the full volume number from the matching entry, reading characters 1 to 8
                ' as hex.
                m_iNumVol = 1.0# * Val("&H" + strTmp.Substring(1, 8))
            End If
        Else
            m_iNumVol = CLicenciaEngine.c_VolumenLibre
        End If

        '-- Leer el codigo de la maquina
        strIdMaq = strResult.Substring(13, 2)
        ' The two digits are a 1-based position in the machine list. A value of 0, which
        ' GenerarCodigoDeLicencia writes when the machine code is not in the list, makes the
        ' Collection lookup throw.
        Id = Convert.ToInt32(strIdMaq)
        objItem = ListaMaq(Id)
        m_strCodMaquina = objItem.Data

        '-- Leer el codigo de la licencia
        strIdLic = strResult.Substring(11, 1)
        ' A single digit at position 11 gives the 1-based position in the licence list.
        Id = Convert.ToInt32(strIdLic)
        objItem = ListaLic(Id)
        m_strCodLicencia = objItem.Data


        ' The serial is stored in two 5-character halves, at 15-19 and 22-26.
        m_strNumSerie = strResult.Substring(15, 5) + strResult.Substring(22, 5)

        strEncriptar = strResult.Substring(9, 1)
        strNumVol = strResult.Substring(20, 1)

        ' Characters 9 and 20 form a check pair: only L with P (encryption on) or N with O
        ' (encryption off) is accepted, and anything else rejects the code after the other fields
        ' have been set.
        If (strEncriptar = "L" And strNumVol = "P") Or (strEncriptar = "N" And strNumVol = "O") Then
            If strEncriptar = "L" Then
                m_bEncriptarFicheros = True
            Else
                m_bEncriptarFicheros = False
            End If
        Else
            Throw New Exception("Codigo no valido")
        End If

    End Sub

    ''' <summary>
    ''' Builds the short activation code, a 27-character plaintext that interleaves the date, volume
    ''' digits and flags and is encrypted with CCryptoReplace1. Machine and licence codes are
    ''' replaced by their 1-based list positions, and a code missing from its list leaves the
    ''' position at 0.
    ''' </summary>
    Public Function GenerarCodigoDeLicencia(Optional ByVal bVolumenLibre As Boolean = False) As String
        Dim Pos As Integer
        Dim objItem As CItemData
        Dim ListaMaq As Collection
        Dim ListaLic As Collection
        Dim IdLic, IdMaq As Integer
        Dim objcrypt As CCryptoReplace1

        objcrypt = New CCryptoReplace1
        GetListaMaquinas(ListaMaq)
        For Pos = 1 To ListaMaq.Count
            objItem = ListaMaq(Pos)
            If objItem.Data = m_strCodMaquina Then
                IdMaq = Pos
                Exit For
            End If
        Next

        GetListaLicencias(ListaLic)
        For Pos = 1 To ListaLic.Count
            objItem = ListaLic(Pos)
            If objItem.Data = m_strCodLicencia Then
                IdLic = Pos
                Exit For
            End If
        Next


        Dim strFecha, strIdMaq, strIdLic, strIdSerie, strEncriptar, strNumVol, strCtrlVol As String

        strIdMaq = IdMaq.ToString.PadLeft(2, "0")
        strIdLic = IdLic.ToString

        ' With bVolumenLibre the engine's own volume number is overwritten and keeps that value
        ' after the call.
        If bVolumenLibre Then
            m_iNumVol = CLicenciaEngine.c_VolumenLibre
        End If
        strNumVol = Hex(m_iNumVol)
        strNumVol = strNumVol.PadLeft(8, "0")
        strFecha = m_dFechaLimite.ToString("yyyyMMdd")

        ' L/P and N/O are the pairs CargarLicenciaDesdeCodigo checks at positions 9 and 20.
        If m_bEncriptarFicheros Then
            strEncriptar = "L"
            strCtrlVol = "P"
        Else
            strEncriptar = "N"
            strCtrlVol = "O"
        End If

        ' Layout by character position: year at 0-3, volume digit 4 at 4, month at 5-6, volume
        ' digit 5 at 7, day digits at 8 and 10, flag at 9, licence index at 11, volume digit 6 at
        ' 12, machine index at 13-14, first serial half at 15-19, check character at 20, volume
        ' digit 7 at 21 and second serial half at 22-26. Volume digits 0 to 3 are not stored.
        Dim arrCadena(17) As String

        arrCadena(0) = strFecha.Substring(0, 1)
        arrCadena(1) = strFecha.Substring(1, 1)
        arrCadena(2) = strFecha.Substring(2, 1)
        arrCadena(3) = strFecha.Substring(3, 1)
        arrCadena(4) = strNumVol.Substring(4, 1)
        arrCadena(5) = strFecha.Substring(4, 1)
        arrCadena(6) = strFecha.Substring(5, 1)
        arrCadena(7) = strNumVol.Substring(5, 1)
        arrCadena(8) = strFecha.Substring(6, 1)
        arrCadena(9) = strEncriptar
        arrCadena(10) = strFecha.Substring(7, 1)
        arrCadena(11) = strIdLic
        arrCadena(12) = strNumVol.Substring(6, 1)
        arrCadena(13) = strIdMaq.Substring(0, 2)
        arrCadena(14) = m_strNumSerie.Substring(0, 5)
        arrCadena(15) = strCtrlVol
        arrCadena(16) = strNumVol.Substring(7, 1)
        arrCadena(17) = m_strNumSerie.Substring(5, 5)

        Dim InputBuffer As String
        InputBuffer = String.Concat(arrCadena)

        Dim strResult As String
        objcrypt.Encrypt(InputBuffer, strResult)

        Return strResult

    End Function
#End Region

End Class
End Namespace
