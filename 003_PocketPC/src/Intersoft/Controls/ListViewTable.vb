' Binds rows from a CFileTable or a CFileRows collection to a Windows Forms ListView, showing only
' the columns listed in an InfoMostrarColumnaLista. Assigning FileTable or FileRows clears the
' list and rebuilds its headers and items, so the column list must be filled before that
' assignment. Each row passes through OnMostrarFila, which can hide it, and columns with no data
' index get their text from OnUnboundColumn. Every item added is a ListViewItemData holding its
' CFileRow, which the default Item property and the selection event read back. Shared helpers turn
' on grid lines through window messages, and two small classes pair display text with an attached
' object.
Option Strict Off
Option Explicit On

Imports PocketPC.Intersoft.Controls
Imports PocketPC.Intersoft.Database
Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.CEWinAPI.WindowsUIServices

Namespace Intersoft.Controls
Public Class ListViewTable

    ''' <summary>
    ''' These two message codes read and write the list view's extended style bits, and
    ''' LVS_EX_GRIDLINES is the bit that draws cell borders. Both GridLines and SetGridLines send
    ''' them.
    ''' </summary>
    Private Const LVM_GETEXTENDEDLISTVIEWSTYLE As Integer = &H1037
    Private Const LVM_SETEXTENDEDLISTVIEWSTYLE As Integer = &H1036
    Private Const LVS_EX_GRIDLINES As Integer = &H1

#Region "Declaraciones// Tipos"
    ''' <summary>
    ''' The handler receives bShow ByRef, already True. Setting it to False keeps the row out of the
    ''' list, and with no handler attached every row is shown.
    ''' </summary>
    Public Delegate Sub del_MostrarFila(ByVal Row As CFileRow, ByRef bShow As Boolean)
    Event OnMostrarFila As del_MostrarFila

    Public Delegate Sub del_FilaSeleccionada(ByVal Row As CFileRow)
    Event OnFilaSeleccionada As del_FilaSeleccionada

    ''' <summary>
    ''' Raised once per row for each column whose IDColumna is negative. Texto starts as an empty
    ''' string, and whatever the handler leaves in it becomes the cell text.
    ''' </summary>
    Public Delegate Sub del_UnboundColumn(ByVal Row As CFileRow, ByVal KeyColumna As String, ByRef Texto As String)
    Event OnUnboundColumn As del_UnboundColumn
#End Region


#Region "Clases Internas"
    ''' <summary>
    ''' Describes one displayed column: its header text, width, alignment, and either a data column
    ''' index or a text key for an unbound column.
    ''' </summary>
    Public Class InfoMostrarColumna
        Private m_strKey As String
        Private m_iColumna As String
        Private m_strColumna As String
        Private m_lAncho As Long
        Private m_eAlign As System.Windows.Forms.HorizontalAlignment
        Private m_strSeleccionado As Object

        Public ReadOnly Property Key() As String
            Get
                Key = m_strKey
            End Get
        End Property

        ''' <summary>
        ''' The index is stored as text and converted back here. The key-based constructor stores
        ''' -1, and a negative result is what makes ActualizarLista treat the column as unbound.
        ''' </summary>
        Public ReadOnly Property IDColumna() As Integer
            Get
                IDColumna = CType(m_iColumna, Integer)
            End Get
        End Property

        Public ReadOnly Property Columna() As String
            Get
                Columna = m_strColumna
            End Get
        End Property

        Public ReadOnly Property Ancho() As Long
            Get
                Ancho = m_lAncho
            End Get
        End Property

        Public ReadOnly Property Align() As System.Windows.Forms.HorizontalAlignment
            Get
                Align = m_eAlign
            End Get
        End Property

        Public ReadOnly Property Seleccionado() As Object
            Get
                Seleccionado = m_strSeleccionado
            End Get
        End Property

        ''' <summary>
        ''' Key-based form for unbound columns. IDColumna becomes -1, and Align is used for the
        ''' header because no data type is available.
        ''' </summary>
        Public Sub New(ByVal Key As String, ByVal Columna As String, ByVal Ancho As Long, Optional ByVal Seleccionado As Object = "", Optional ByVal Align As System.Windows.Forms.HorizontalAlignment = System.Windows.Forms.HorizontalAlignment.Left)
            m_strKey = Key
            m_strColumna = Columna
            m_lAncho = Ancho
            m_strSeleccionado = Seleccionado
            m_iColumna = CType(-1, String)
            m_eAlign = Align
        End Sub

        ''' <summary>
        ''' Index-based form for data columns. Key is set to an empty string, so several such
        ''' columns all share the key "". The alignment is set later from the column's data type.
        ''' </summary>
        Public Sub New(ByVal IDColumna As Integer, ByVal Columna As String, ByVal Ancho As Long, Optional ByVal Seleccionado As Object = "")
            m_strKey = ""
            m_strColumna = Columna
            m_lAncho = Ancho
            m_strSeleccionado = Seleccionado
            m_iColumna = CType(IDColumna, String)
        End Sub

    End Class

    ''' <summary>
    ''' Ordered list of columns to show. Insertion order is display order: the first entry becomes
    ''' the item text and the later ones become subitems.
    ''' </summary>
    Public Class InfoMostrarColumnaLista
        Inherits CollectionBase

        Public Sub Agregar(ByVal Key As String, ByVal Campo As String, ByVal Ancho As Long, Optional ByVal Seleccionado As String = "")
            Dim Info As InfoMostrarColumna
            'Creamos una nueva instancia del objeto
            Info = New InfoMostrarColumna(Key, Campo, Ancho, Seleccionado, HorizontalAlignment.Left)
            'lo añadimos a la colección
            List.Add(Info)
        End Sub

        Public Sub Agregar(ByVal IDColumna As Integer, ByVal Campo As String, ByVal Ancho As Long, Optional ByVal Seleccionado As String = "")
            Dim Info As InfoMostrarColumna
            'Creamos una nueva instancia del objeto
            Info = New InfoMostrarColumna(IDColumna, Campo, Ancho, Seleccionado)
            'lo añadimos a la colección
            List.Add(Info)
        End Sub

        ''' <summary>
        ''' Removes the first entry whose Key matches.
        ''' </summary>
        Public Sub Borrar(ByVal Key As String)
            Dim Resultado As InfoMostrarColumna
            Resultado = GetObject(Key)
            List.Remove(Resultado)
            Resultado = Nothing
        End Sub

        ''' <summary>
        ''' An unknown key leaves Info as Nothing, so reading Ancho then throws.
        ''' </summary>
        Public Function Ancho(ByVal Key As String) As Long
            Dim Info As InfoMostrarColumna
            Info = GetObject(Key)
            Ancho = Info.Ancho
        End Function

        Public Function Existe(ByVal Key As String) As Boolean
            Dim Resultado As InfoMostrarColumna
            Resultado = GetObject(Key)
            Existe = Not (Resultado Is Nothing)
        End Function

        ''' <summary>
        ''' Looks up by position in insertion order. An index outside 0 to Count-1 throws from the
        ''' inner list.
        ''' </summary>
        Public Function Item(ByVal Index As Integer) As InfoMostrarColumna
            Dim idxColumna As Integer
            idxColumna = Index
            Item = CType(InnerList.Item(idxColumna), InfoMostrarColumna)
        End Function

        Public Function Item(ByVal Key As String) As InfoMostrarColumna
            Dim Resultado As InfoMostrarColumna
            Resultado = GetObject(Key)
            Item = Resultado
        End Function

        ''' <summary>
        ''' Linear search that returns the first entry with an equal Key, or Nothing. For example,
        ''' after Agregar(2, "Importe", 60) and Agregar("Total", "Total", 50), GetObject("") returns
        ''' the Importe entry, because index-based entries carry an empty key.
        ''' </summary>
        Private Function GetObject(ByVal Key As String) As InfoMostrarColumna
            Dim Total As Long = List.Count
            Dim i As Long
            Dim Resultado As InfoMostrarColumna

            For i = 0 To Total - 1
                Resultado = CType(List.Item(i), InfoMostrarColumna)
                If Resultado.Key = Key Then
                    GetObject = Resultado
                    Exit Function
                End If
            Next
            GetObject = Nothing
        End Function

    End Class
#End Region

#Region "Propiedades"
    ''' <summary>
    ''' WithEvents lets ListViewData_SelectedIndexChanged handle this control's selection changes.
    ''' </summary>
    Private WithEvents m_lvwList As System.Windows.Forms.ListView

    Public ReadOnly Property ListControl() As System.Windows.Forms.ListView
        Get
            ListControl = m_lvwList
        End Get
    End Property

    Private m_colInfoMostrarColumna As New InfoMostrarColumnaLista
    Public ReadOnly Property ListaMostrarColumnas() As InfoMostrarColumnaLista
        Get
            ListaMostrarColumnas = m_colInfoMostrarColumna
        End Get
    End Property

    ''' <summary>
    ''' When True, the rebuild makes headers clickable. When False, the control's existing
    ''' HeaderStyle is left untouched.
    ''' </summary>
    Private m_bMostrarHeaderCol As Boolean = False
    Public Property MostrarCabecerasColumnas() As Boolean
        Get
            MostrarCabecerasColumnas = m_bMostrarHeaderCol
        End Get
        Set(ByVal Value As Boolean)
            m_bMostrarHeaderCol = Value
        End Set
    End Property

    ''' <summary>
    ''' The getter applies grid lines as a side effect, using the same message sequence as
    ''' SetGridLines.
    ''' </summary>
    Public ReadOnly Property GridLines() As Boolean
        Get
            Dim lExStyle As Integer
            Dim hListWnd As Integer

            ' Focus is set first so that Keyboard.GetFocus returns this control's window handle.
            m_lvwList.Focus()

            'get a handle to the listbox control
            hListWnd = Keyboard.GetFocus

            'get the current extended listview style
            lExStyle = MessageQueues.SendMessage(hListWnd, LVM_GETEXTENDEDLISTVIEWSTYLE, 0, 0)

            'modify the current extended style so that
            'the gridlines style is set
            lExStyle = lExStyle Or LVS_EX_GRIDLINES

            'apply our new style
            MessageQueues.SendMessage(hListWnd, LVM_SETEXTENDEDLISTVIEWSTYLE, 0, lExStyle)
        End Get
    End Property

#End Region

#Region "Métodos Públicos"
    ''' <summary>
    ''' Assigning a table immediately clears and refills the control. The table must already be
    ''' open, or the rebuild throws.
    ''' </summary>
    Public WriteOnly Property FileTable() As CFileTable
        Set(ByVal Value As CFileTable)
            ActualizarLista(Value)
        End Set
    End Property

    Public WriteOnly Property FileRows() As CFileRows
        Set(ByVal Value As CFileRows)
            ActualizarLista(Value)
        End Set
    End Property

    ''' <summary>
    ''' The wrapped control is supplied by the caller. This class only clears, fills and listens to
    ''' it.
    ''' </summary>
    Public Sub New(ByVal lvwList As System.Windows.Forms.ListView)
        m_lvwList = lvwList
    End Sub

    ''' <summary>
    ''' Casts the item at the given index back to ListViewItemData and returns its row. The cast
    ''' throws if the item was added to the control by other code as a plain ListViewItem.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal index As Integer) As CFileRow
        Get
            Dim Row As ListViewItemData
            Row = CType(m_lvwList.Items.Item(index), ListViewItemData)
            Item = Row.FileRow
        End Get
    End Property

#End Region

#Region "Métodos Privados"
    ''' <summary>
    ''' Rebuilds the list from an open file table. Headers come first, then rows are read by
    ''' position from 0 upward until a read yields no row.
    ''' </summary>
    Private Sub ActualizarLista(ByVal data As CFileTable)
        Dim loopIndex As Integer
        Dim bFirstItem As Boolean
        Dim Item As ListViewItemData
        Dim Campo As InfoMostrarColumna
        Dim ColumnIsEmpty As Boolean
        Dim err As CErrorDesc
        Dim col As ColumnHeader
        Dim ContinuarMostrandoFila As Boolean
        Dim drr As CFileRow
        Dim Texto As String

        err = New CErrorDesc
        bFirstItem = True

        ' Clearing happens before the open check, so a closed table still leaves the control
        ' empty.
        m_lvwList.Columns.Clear()
        m_lvwList.Items.Clear()

        If Not data.EstaAbierto Then
            'Publicar el error
            Throw New Exception("El fichero tiene que estar abierto")
        End If

        'Inserta las columnas en la lista
        For Each Campo In m_colInfoMostrarColumna
            col = m_lvwList.Columns.Add(Campo.Columna, CInt(Campo.Ancho), System.Windows.Forms.HorizontalAlignment.Left)
            ' Bound columns take their alignment from the data type: currency, decimal, double,
            ' single, Int16 and Int32 are right-aligned. Any other type keeps the Left alignment
            ' given when the column was added.
            If Campo.IDColumna >= 0 Then
                Select Case data.Columnas(Campo.IDColumna).Tipo
                    Case DbType.Currency, DbType.Decimal, DbType.Double
                        col.TextAlign = HorizontalAlignment.Right
                    Case DbType.Int16, DbType.Int32
                        col.TextAlign = HorizontalAlignment.Right
                    Case DbType.Single
                        col.TextAlign = HorizontalAlignment.Right
                End Select
            Else
                col.TextAlign = Campo.Align
            End If
        Next

        If m_bMostrarHeaderCol = True Then
            m_lvwList.HeaderStyle = ColumnHeaderStyle.Clickable
        End If

        loopIndex = 0
        ' Each pass reads the row at loopIndex. On a read error the file is closed before
        ' throwing, so the caller gets it back closed. The loop stops after the pass in which drr
        ' comes back as Nothing.
        Do
            ContinuarMostrandoFila = True
            err = data.LeerAleatorio(loopIndex, drr)
            If err.IsError Then
                'Publicar el error
                data.CerrarFichero()
                Throw New Exception(err.ToString)
            End If
            If Not drr Is Nothing Then
                ' ColumnIsEmpty is reused here as the show flag for OnMostrarFila. It starts True,
                ' so a row is shown unless a handler clears the flag.
                ColumnIsEmpty = True
                RaiseEvent OnMostrarFila(drr, ColumnIsEmpty)
                If ColumnIsEmpty Then
                    bFirstItem = True
                    For Each Campo In m_colInfoMostrarColumna
                        ColumnIsEmpty = False
                        If Campo.IDColumna >= 0 Then
                            ' The first displayed column creates the ListViewItemData for the row
                            ' and fills its main text. Every later column appends a subitem in the
                            ' same order as the headers.
                            If bFirstItem Then
                                'Create a new list item
                                Item = New ListViewItemData(drr)
                                ' Bound values are formatted by the table's column definition and
                                ' trimmed. Unbound text from the event is used as given.
                                Texto = data.Columnas(Campo.IDColumna).FormatToString(drr.Value(Campo.IDColumna))
                                Item.Text = Texto.Trim
                                bFirstItem = False
                            Else
                                'Add subitem
                                Texto = data.Columnas(Campo.IDColumna).FormatToString(drr.Value(Campo.IDColumna))
                                Item.SubItems.Add(Texto.Trim)
                            End If
                        Else
                            Texto = ""
                            'Buscar columna sin definir
                            RaiseEvent OnUnboundColumn(drr, Campo.Key, Texto)
                            If bFirstItem Then
                                'Create a new list item
                                Item = New ListViewItemData(drr)
                                Item.Text = Texto
                                bFirstItem = False
                            Else
                                'Add subitem
                                Item.SubItems.Add(Texto)
                            End If
                        End If
                    Next
                    ' Skipped only when no item was ever created, which is the case when the
                    ' column list is empty.
                    If Item Is Nothing = False Then
                        m_lvwList.Items.Add(Item)
                    End If
                End If
            End If
            loopIndex = loopIndex + 1
        Loop While Not drr Is Nothing
    End Sub

    ''' <summary>
    ''' Same rebuild as the table overload, but for an in-memory row collection. It has no open
    ''' check, and headers stay Left-aligned because no column types are available.
    ''' </summary>
    Private Sub ActualizarLista(ByVal data As CFileRows)
        Dim Continuar As Boolean
        Dim ColumnIsEmpty As Boolean
        Dim err As CErrorDesc
        Dim col As ColumnHeader
        Dim drr As CFileRow
        Dim bFirstItem As Boolean
        Dim Item As ListViewItemData
        Dim Texto As String

        err = New CErrorDesc
        bFirstItem = True

        m_lvwList.Columns.Clear()
        m_lvwList.Items.Clear()

        'Inserta las columnas en la lista
        For Each Campo As InfoMostrarColumna In m_colInfoMostrarColumna
            col = m_lvwList.Columns.Add(Campo.Columna, CInt(Campo.Ancho), System.Windows.Forms.HorizontalAlignment.Left)
        Next

        If m_bMostrarHeaderCol = True Then
            m_lvwList.HeaderStyle = ColumnHeaderStyle.Clickable
        End If

        For Each drr In data
            Continuar = True
            ' As in the table overload, a handler can set the flag to False to keep this row out
            ' of the list.
            RaiseEvent OnMostrarFila(drr, Continuar)
            If Continuar Then
                bFirstItem = True
                For Each Campo As InfoMostrarColumna In m_colInfoMostrarColumna
                    ColumnIsEmpty = False
                    If Campo.IDColumna >= 0 Then
                        If bFirstItem Then
                            'Create a new list item
                            Item = New ListViewItemData(drr)
                            ' Values are converted with ToString and trimmed rather than formatted
                            ' by column type. A Nothing value throws here.
                            Texto = drr.Value(Campo.IDColumna).ToString
                            Item.Text = Texto.Trim
                            bFirstItem = False
                        Else
                            'Add subitem
                            Texto = drr.Value(Campo.IDColumna).ToString
                            Item.SubItems.Add(Texto.Trim)
                        End If
                    Else
                        Texto = ""
                        'Buscar columna sin definir
                        RaiseEvent OnUnboundColumn(drr, Campo.Key, Texto)
                        If bFirstItem Then
                            'Create a new list item
                            Item = New ListViewItemData(drr)
                            Item.Text = Texto
                            bFirstItem = False
                        Else
                            'Add subitem
                            Item.SubItems.Add(Texto)
                        End If
                    End If
                Next
                If Item Is Nothing = False Then
                    m_lvwList.Items.Add(Item)
                End If
            End If
        Next
    End Sub

#End Region

    ''' <summary>
    ''' Only the first selected index is reported, and no event is raised when the selection becomes
    ''' empty.
    ''' </summary>
    Private Sub ListViewData_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_lvwList.SelectedIndexChanged
        If m_lvwList.SelectedIndices.Count > 0 Then
            RaiseEvent OnFilaSeleccionada(Me.Item(m_lvwList.SelectedIndices.Item(0)))
        End If
    End Sub

    ''' <summary>
    ''' Turns on the grid-line bit while keeping the other extended style bits. Any exception is
    ''' caught and published into the returned error object instead of escaping.
    ''' </summary>
    Public Shared Function SetGridLines(ByVal lvw As System.Windows.Forms.ListView) As IErrorDesc
        Dim lExStyle As Integer
        Dim hListWnd As Integer

        Dim Err As New CErrorDesc
        Dim Origen As String
        Origen = "ListViewTables::SetGridLines"

        Try
            ' Like the GridLines getter, this relies on Focus making the list the focused window
            ' so its handle can be fetched.
            lvw.Focus()

            'get a handle to the listbox control
            hListWnd = Keyboard.GetFocus

            'get the current extended listview style
            lExStyle = CType(MessageQueues.SendMessage(hListWnd, LVM_GETEXTENDEDLISTVIEWSTYLE, 0, 0), Integer)

            'modify the current extended style so that
            'the gridlines style is set
            lExStyle = lExStyle Or LVS_EX_GRIDLINES

            'apply our new style
            MessageQueues.SendMessage(hListWnd, LVM_SETEXTENDEDLISTVIEWSTYLE, 0, lExStyle)
        Catch e As System.Exception
            Err.Publish(e, Origen)
        End Try

        SetGridLines = Err
    End Function

    Public Shared Sub TraceWidthList(ByVal lista As System.Windows.Forms.ListView)
        Dim col As System.Windows.Forms.ColumnHeader

        For Each col In lista.Columns
        Next

    End Sub
End Class
End Namespace


Namespace Intersoft.Controls
''' <summary>
''' Pairs a display name with an arbitrary object. The name is exposed through ToString so controls
''' that show items as text display it.
''' </summary>
Friend Class CListItem
    Public m_ItemData As Object
    Public m_Nombre As String

    Public Sub New(ByVal Nombre As String, ByVal ItemData As Object)
        MyBase.New()
        m_Nombre = Nombre
        m_ItemData = ItemData
    End Sub
    Public Overrides Function ToString() As String
        ToString = m_Nombre
    End Function
End Class

''' <summary>
''' A ListViewItem that also carries an attached object, exposed read-only through ItemData and
''' settable only through the constructor.
''' </summary>
Public Class CListViewItem
    Inherits System.Windows.Forms.ListViewItem

    Protected m_ItemData As Object
    Public ReadOnly Property ItemData() As Object
        Get
            ItemData = m_ItemData
        End Get
    End Property

    Public Sub New(ByVal Texto As String, ByVal ItemData As Object)
        MyBase.New(Texto)
        m_ItemData = ItemData
    End Sub
End Class
End Namespace
