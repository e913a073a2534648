Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.Database.Busqueda
Imports PocketPC.Intersoft.Preventa.Config

Namespace Database.Tablas.Configuracion

''' <summary>
''' Document counters of the company, CNT&lt;emp&gt;.CFG in the configuration folder: a 2-character
''' counter code (the c_COD_CONTADOR of a note type), a description, a series and the last number
''' used.
''' </summary>
Public Class CContadorData
    Inherits CFileTable

    ''' <summary>
    ''' Column positions of a counter record. They index both m_Columnas and Dr.Value, so they must
    ''' match the slots the constructor fills.
    ''' </summary>
    Public Const iIdContador As Integer = 0
    Public Const iDescripcion As Integer = 1
    Public Const iSerie As Integer = 2
    Public Const iNumero As Integer = 3

    ''' <summary>Counters the program keeps for itself.</summary>
    Public Enum CodContador
        ''' <summary>
        ''' Written as CStr(CInt(...)), so the stock counter is stored under the text "99",
        ''' alongside the two-digit note-type codes in the 2-character key column.
        ''' </summary>
        c_CONTADOR_STOCK = 99
    End Enum

    ''' <summary>
    ''' The search object on the code column is per-instance state. Inicializado, BuscarPorCodigo
    ''' and InsertarOrdenado all read its Valor, so each caller sets Valor to the key it is working
    ''' on just before use.
    ''' </summary>
    Protected m_BusquedaCodigo As CBusquedaCampo
    Protected Shared m_ExtensionFichero As String = "CFG"
    Protected Shared m_NombreFichero As String = "CNT"

    Public Shared ReadOnly Property Directorio() As String
        Get
            Return CTablasConfiguracion.Dir
        End Get
    End Property

    Public Shared ReadOnly Property NombreFichero() As String
        Get
            Return CConfigDir.NombreFichero(m_NombreFichero, False)
        End Get
    End Property

    ''' <summary>
    ''' Exposed so Shared SetValor can pass the search object to InsertarOrdenado. By then
    ''' BuscarPorCodigo has already loaded it with the same code.
    ''' </summary>
    Public ReadOnly Property ObjetoBusquedaDicotomica() As CBusquedaCampo
        Get
            Return m_BusquedaCodigo
        End Get
    End Property

    Public Sub New()
        MyBase.New(Directorio, NombreFichero, m_ExtensionFichero, False)

        ' Record layout: code at 0-1, description 2-21, series 22-24, number 25-30. TamanoRegistro
        ' derives the record size from these columns into m_TamanoReg.
        ReDim m_Columnas(4)
        m_Columnas(iIdContador) = New CFileColumn(iIdContador, 0, 2, DbType.String, True, "", CFileColumn.eAlineacion.Derecha)
        m_Columnas(iDescripcion) = New CFileColumn(iDescripcion, 2, 20, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
        m_Columnas(iSerie) = New CFileColumn(iSerie, 22, 3, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
        ' The last number used is six characters wide, right-aligned, with default text "0".
        m_Columnas(iNumero) = New CFileColumn(iNumero, 25, 6, DbType.Int32, True, "0", CFileColumn.eAlineacion.Derecha)
        TamanoRegistro(m_TamanoReg)

        ' BuscarPorCodigo does a binary search on the code, so records must stay sorted by code.
        ' Every insert in this class goes through InsertarOrdenado for that reason.
        ReDim m_DBIndex(1)
        m_DBIndex(0) = New CClusteredIndex(Me)
        m_BusquedaCodigo = New CBusquedaCampo(m_Columnas(iIdContador))

        ' Only a missing file is filled with defaults; an existing file is left as it is. A
        ' constructor cannot return an IErrorDesc, so a failure here surfaces as an exception.
        If System.IO.File.Exists(Ruta) = False Then
            Dim ErrRet As IErrorDesc = Inicializado()
            If ErrRet.IsError Then Throw New Exception(ErrRet.ToString)
        End If
    End Sub

    ''' <summary>
    ''' Writes the counters of the default note types (CTipoNotaData: 01-04 and 09) and those of
    ''' CodContador, each at number 0 with no series.
    ''' </summary>
    Public Function Inicializado() As IErrorDesc
        Dim ErrRet As New CErrorDesc
        Dim Dr As CFileRow
        ' Codes and Descriptions are parallel arrays, matched by index. The stock entry's code
        ' comes out as "99".
        Dim Codigos() As String = {"01", "02", "03", "04", "09", CStr(CInt(CodContador.c_CONTADOR_STOCK))}
        Dim Descripciones() As String = {"Factura", "Albaran", "Adicional", "Indirecto", "Pedidos General", "Stock"}
        Try
            ErrRet = AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
            If ErrRet.IsError Then Return ErrRet
            For i As Integer = 0 To Codigos.Length - 1
                ErrRet = CrearFileRow(Dr)
                If ErrRet.IsError Then Return ErrRet
                Dr.Value(iIdContador) = Codigos(i)
                ' The description is translated when the row is written, so it is stored in the
                ' language active at that moment.
                Dr.Value(iDescripcion) = CIdiomaData.TRANS(Descripciones(i))
                Dr.Value(iNumero) = 0
                m_BusquedaCodigo.Valor = Codigos(i)
                ' A failed insert returns at once. The rows already written stay in the file, and
                ' Finally still closes it.
                ErrRet = InsertarOrdenado(Dr, m_BusquedaCodigo, False)
                If ErrRet.IsError Then Return ErrRet
            Next
        Catch ex As Exception
            ErrRet.Publish(ex, "CContadorData::Inicializado()")
        Finally
            CerrarFichero()
        End Try
        Return ErrRet
    End Function

    ''' <summary>
    ''' With bAbrirFichero False the caller must already have the file open, as SetValor does. With
    ''' True the file is opened and closed around this one search.
    ''' </summary>
    Public Function BuscarPorCodigo(ByVal Codigo As String, ByRef dr As CFileRow, Optional ByVal bAbrirFichero As Boolean = False) As IErrorDesc
        Dim ErrRet As New CErrorDesc
        Try
            If bAbrirFichero Then
                ErrRet = AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
                If ErrRet.IsError Then Return ErrRet
            End If
            ' Cleared first so that a search finding nothing leaves dr as Nothing, which GetValor
            ' and SetValor test.
            dr = Nothing
            m_BusquedaCodigo.Valor = Codigo
            ErrRet = BusquedaDicotomica(m_BusquedaCodigo, dr)
        Catch ex As Exception
            ErrRet.Publish(ex, "CContadorData::BuscarPorCodigo('" & Codigo & "')")
        Finally
            If bAbrirFichero Then CerrarFichero()
        End Try
        Return ErrRet
    End Function

    ''' <summary>
    ''' The next number of a counter (the last one used plus one) and its text with the series.
    ''' SetValor stores it once it is used.
    ''' </summary>
    Public Shared Function GetValor(ByVal Codigo As CodContador, ByRef strValor As String, ByRef iValor As Integer) As IErrorDesc
        Dim ErrRet As New CErrorDesc
        Dim Tabla As CContadorData = Nothing
        Dim Dr As CFileRow
        ' Nothing is written here. Two calls without SetValor in between return the same number.
        Try
            Tabla = New CContadorData
            ErrRet = Tabla.BuscarPorCodigo(CStr(CInt(Codigo)), Dr, True)
            If ErrRet.IsError Then Return ErrRet
            ' A missing counter starts at 1 with no series. Example: stored number 41 with series
            ' "A" gives iValor 42 and strValor "A42"; with an empty series, strValor is "42".
            iValor = 1
            strValor = ""
            If Dr IsNot Nothing Then
                iValor = CInt(Dr.Value(iNumero)) + 1
                strValor = CStr(Dr.Value(iSerie)).Trim
            End If
            strValor &= iValor.ToString
        Catch ex As Exception
            ErrRet.Publish(ex, "CContadorData::GetValor()")
        Finally
            If Tabla IsNot Nothing Then Tabla.Dispose()
        End Try
        Return ErrRet
    End Function

    ''' <summary>Stores iValor as the last number used, adding the counter if it is missing.</summary>
    Public Shared Function SetValor(ByVal Codigo As CodContador, ByVal iValor As Integer) As IErrorDesc
        Dim ErrRet As New CErrorDesc
        Dim Tabla As CContadorData = Nothing
        Dim Dr As CFileRow
        Try
            Tabla = New CContadorData
            ' The file is opened once and stays open across the search and the insert or modify,
            ' which is why BuscarPorCodigo is called without bAbrirFichero. Dispose in Finally
            ' releases the table.
            ErrRet = Tabla.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
            If ErrRet.IsError Then Return ErrRet
            ErrRet = Tabla.BuscarPorCodigo(CStr(CInt(Codigo)), Dr)
            If ErrRet.IsError Then Return ErrRet
            If Dr Is Nothing Then
                ErrRet = Tabla.CrearFileRow(Dr)
                If ErrRet.IsError Then Return ErrRet
                Dr.Value(iIdContador) = CStr(CInt(Codigo))
                Dr.Value(iNumero) = iValor
                ' A counter created here has no description or series. InsertarOrdenado places it
                ' using the code BuscarPorCodigo left in the search object.
                ErrRet = Tabla.InsertarOrdenado(Dr, Tabla.ObjetoBusquedaDicotomica, False)
            Else
                ' The value overwrites the stored number with no comparison, so a smaller iValor
                ' moves the counter back.
                Dr.Value(iNumero) = iValor
                ErrRet = Tabla.Modificar(Dr)
            End If
        Catch ex As Exception
            ErrRet.Publish(ex, "CContadorData::SetValor()")
        Finally
            If Tabla IsNot Nothing Then Tabla.Dispose()
        End Try
        Return ErrRet
    End Function
End Class

End Namespace
