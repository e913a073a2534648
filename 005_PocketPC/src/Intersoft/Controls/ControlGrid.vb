' Extends the Windows Forms DataGrid into a grid of string cells built from a collection of column
' definitions and edited through one floating text box. Callers fill DefineColumns with
' ControlGridColumn objects, call CrearGrid to build the backing DataTable and its default rows,
' and then call ActualizarGrid to bind the table and apply the table style. Typing on a cell opens
' the text box over that cell, configured from the column's definition. Escape, Enter, the arrow
' keys or a mouse click close it, and all but Escape write the trimmed text back. The m_bEditing
' flag is shared by these handlers and the key-routing overrides, and tells them whether the text
' box is open.
Option Explicit On 

Imports System
Imports System.Drawing
Imports System.ComponentModel
Imports System.Data
Imports System.Windows.Forms

Namespace Intersoft.Controls
Public Class ControlGrid
    Inherits DataGrid
    ''' <summary>
    ''' Single editor reused for every cell; it is hidden until StartEdit places it over the current
    ''' cell.
    ''' </summary>
    Private WithEvents m_txtEdit As New TextBox
    ''' <summary>
    ''' Backing table named "TablaGrid". CrearGrid rebuilds it, and it is shown only after
    ''' ActualizarGrid binds it.
    ''' </summary>
    Private m_DataTable As DataTable
    Private m_vsb As VScrollBar
    Private m_hsb As HScrollBar
    Private m_TxtControl As TextBoxController
    ''' <summary>
    ''' True between StartEdit and StopEdit. The key and mouse overrides read it to decide whether
    ''' the grid or the text box handles input.
    ''' </summary>
    Private m_bEditing As Boolean = False
    ''' <summary>
    ''' Count of column definitions taken when CrearGrid runs. SeleccionarCelda, the navigation
    ''' methods and ArrayRowDefecto use it as the column bound.
    ''' </summary>
    Private m_NumeroColumnas As Integer = 0
    ''' <summary>
    ''' Row bound for selection and copying. CrearGrid sets it to the requested count, and
    ''' ActualizarGrid refreshes it from the table, so rows added in between are not reachable until
    ''' ActualizarGrid runs.
    ''' </summary>
    Private m_NumeroFilas As Integer = 0
    ''' <summary>
    ''' Holds ControlGridColumn items in grid column order. The Collection is 1-based, so grid
    ''' column c is read as Item(c + 1) throughout.
    ''' </summary>
    Private m_DefineColumns As New Collection


    ''' <summary>
    ''' Chooses the scope that CopiarCeldaSeleccionada fills with the current cell's value.
    ''' </summary>
    Public Enum eTipoCopia
        Grid
        Fila
        Columna
    End Enum
#Region "Get/Set Properties"

    Public Property TextBoxEdit() As TextBox
        Get
            Return m_txtEdit
        End Get
        Set(ByVal Value As TextBox)
            m_txtEdit = Value
        End Set
    End Property

    Public ReadOnly Property Editing() As Boolean
        Get
            Return m_bEditing
        End Get
    End Property

    Public ReadOnly Property NumeroColumnas() As Integer
        Get
            Return m_NumeroColumnas
        End Get
    End Property

    Public ReadOnly Property NumeroFilas() As Integer
        Get
            Return m_NumeroFilas
        End Get
    End Property

    Public Property DefineColumns() As Collection
        Get
            Return m_DefineColumns
        End Get
        Set(ByVal Value As Collection)
            ' A Nothing assignment is replaced with an empty collection, so the rest of the class
            ' can read Count without a null check.
            m_DefineColumns = Value
            If (m_DefineColumns Is Nothing) Then
                m_DefineColumns = New Collection
            End If
        End Set
    End Property

    Public ReadOnly Property TableStyle() As DataGridTableStyle
        Get
            Return TableStyles("TablaGrid")
        End Get
    End Property


#End Region

    ''' <summary>
    ''' Prepares the hidden editor as a child of the grid, so its bounds are in grid coordinates,
    ''' and grabs both scroll bars so editing can freeze scrolling.
    ''' </summary>
    Public Sub New()
        Me.m_txtEdit.Visible = False
        Me.m_txtEdit.Font = Font
        Me.m_txtEdit.Parent = Me

        'Obtenemos los 2 scrolls para poder modificarlos cuando se edita un control.
        m_vsb = CType(Me.VertScrollBar, VScrollBar)
        ' Both scroll bars come from the protected properties of the base DataGrid (the private
        ' fields m_sbVert/m_sbHorz read by reflection exist only in the Compact Framework's grid).
        m_hsb = CType(Me.HorizScrollBar, HScrollBar)

        ' Created with neutral settings; StartEdit overwrites its format, decimals, valid
        ' characters and limits from the column being edited.
        m_TxtControl = New TextBoxController(m_txtEdit, Nothing, TextBoxController.tbFormats.UserDefined, 0, "", 0, 0)
    End Sub

#Region "Creation of Grid"
    ' <CreateGrid>
    ' Central point of creation of all required controls in grid
    ' </CreateGrid>
    Public Overloads Function CrearGrid(ByVal NumeroFilas As Integer) As String()

        Try
            ' Negative counts become 0, which builds a table with columns but no rows.
            If (NumeroFilas < 0) Then
                NumeroFilas = 0
            End If

            m_NumeroColumnas = m_DefineColumns.Count
            m_NumeroFilas = NumeroFilas

            ' With no column definitions the grid is left as it was and Nothing is returned.
            If (m_DefineColumns Is Nothing OrElse m_DefineColumns.Count = 0) Then
                Return Nothing
            End If

            Me.m_DataTable = Nothing

            ' Clearing the styles and unbinding before building the new table keeps the grid from
            ' showing the old table during the rebuild.
            Me.TableStyles.Clear()
            Me.DataSource = Nothing
            Me.Refresh()


            Me.m_DataTable = New DataTable("TablaGrid")
            ' One default string per column. For example, columns with defaults "0" and "" and
            ' NumeroFilas 3 give three rows of ("0", "") and return {"0", ""}.
            Dim values(m_NumeroColumnas - 1) As String
            Dim i As Integer
            Dim Columna As ControlGridColumn

            For i = 1 To m_NumeroColumnas
                Columna = m_DefineColumns.Item(i)
                Me.m_DataTable.Columns.Add(Columna.Nombre)
                values(i - 1) = Columna.ValorPorDefecto
            Next

            AddRow(values, NumeroFilas)
            Return values
        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    ' <AddRow>
    ' add a new row
    ' </AddRow>
    Public Overloads Sub AddRow(ByVal Values() As Object, ByVal Cantidad As Integer)
        Dim i As Integer

        Try

            ' The values are taken as given, so any object array can be added as a row.
            Dim Auxdato() As Object = Values
            If (Auxdato Is Nothing) Then
                Auxdato = ArrayRowDefecto()
            End If

            'Creamos un nuevo objeto row con su propio schema y lo añadimos al table
            For i = 1 To Cantidad
                ' DataRowCollection.Add creates a new row from the array on each pass, so reusing
                ' the same array is fine.
                m_DataTable.Rows.Add(Auxdato)
            Next

        Catch ex As Exception
            Throw
        End Try

    End Sub


    ' <ActualizarGrid>
    ' Updating the properties of the grid
    ' </ActualizarGrid>
    Public Sub ActualizarGrid()

        Try

            ' Ponemos el estilo de la tabla.
            Dim Style As New DataGridTableStyle
            Me.TableStyles.Clear()
            Me.DataSource = m_DataTable
            Me.RowHeadersVisible = False

            ' Puesto que el numero de filas se puede modificar al insertarse registros en el DataGrid.
            m_NumeroFilas = m_DataTable.Rows.Count

            ' The mapping name equals the DataTable's name, which lets the style apply to this
            ' table and lets the TableStyle property find it.
            Style.MappingName = "TablaGrid"
            Me.TableStyles.Add(Style)
        Catch ex As System.Exception
            MsgBox(ex.ToString)
        End Try

    End Sub

#End Region

    ' <ArrayRowDefecto>
    ' Returns an array with new dafault values
    ' </ArrayRowDefecto>
    Public Function ArrayRowDefecto() As String()
        Dim values(m_NumeroColumnas - 1) As String
        Dim Columna As ControlGridColumn
        Dim i As Integer

        For i = 1 To m_NumeroColumnas
            Columna = m_DefineColumns.Item(i)
            values(i - 1) = Columna.ValorPorDefecto
        Next

        Return values
    End Function

#Region "Edit Text Box"
    ' <StopEdit>
    ' Stopping edit a text box cell
    ' </StopEdit>
    Public Sub StopEdit(ByVal Cancel As Boolean)
        Try

            ' Focus returns to the grid before anything else, so the editor is no longer focused
            ' when it is hidden.
            Me.Focus()
            If (Not m_bEditing) Then
                Exit Sub
            End If

            If Not Cancel Then
                Me(Me.CurrentCell.RowNumber, Me.CurrentCell.ColumnNumber) = Me.m_txtEdit.Text.Trim
            End If

        Catch ex As Exception
        Finally
            m_vsb.Enabled = True
            m_hsb.Enabled = True
            Me.m_txtEdit.Visible = False
            m_bEditing = False
            Me.m_txtEdit.Text = ""
        End Try
    End Sub

    ' <StartEdit>
    ' Starting edit a text box cell
    ' </StartEdit>
    Public Overloads Sub StartEdit(ByVal col As Integer, ByVal Row As Integer, ByVal SelectedText As Boolean, ByVal Value As String)
        Dim dgRect As Rectangle

        SeleccionarCelda(col, Row)
        Dim Column As ControlGridColumn = CType(m_DefineColumns.Item(Me.CurrentCell.ColumnNumber + 1), ControlGridColumn)

        If (Not Column.Editable) Then
            Exit Sub
        End If

        ' The column's Tamaño caps how many characters can be typed.
        Me.m_txtEdit.MaxLength = Column.Tamaño
        m_TxtControl.Decimals = CType(Column.Decimales, Byte)
        m_TxtControl.Format = Column.Formato
        m_TxtControl.UserValues = Column.CaracteresValidos
        m_TxtControl.ValorMaximo = Column.ValorMaximo
        m_TxtControl.ValorMinimo = Column.ValorMinimo

        m_bEditing = True ' flag we are editing
        ' Scrolling is frozen while editing so the grid cannot scroll away from the cell under the
        ' editor.
        m_vsb.Enabled = False        ' disable scroll bars
        m_hsb.Enabled = False

        dgRect = Me.GetCellBounds(Me.CurrentCell.RowNumber, Me.CurrentCell.ColumnNumber)

        ' The editor is a child of the grid, so the cell bounds are used in grid client
        ' coordinates.
        Me.m_txtEdit.Bounds = Me.RectangleToClient(Me.RectangleToScreen(dgRect))
        Me.m_txtEdit.Text = ""
        ' Value is handed to the controller rather than assigned to Text, so the initial text
        ' passes through the column's input rules.
        m_TxtControl.InsertText(Value.Trim)

        ' Enter re-edits an existing value with it all selected, so typing replaces it. A typed
        ' character starts with the caret after it so typing continues.
        If (SelectedText) Then
            Me.m_txtEdit.SelectAll()
        Else
            Me.m_txtEdit.SelectionStart = Me.m_txtEdit.TextLength()
        End If

        Me.m_txtEdit.Visible = True
        Me.m_txtEdit.Focus()
    End Sub

    ''' <summary>
    ''' Opens an empty editor on the given cell.
    ''' </summary>
    Public Overloads Sub StartEdit(ByVal col As Integer, ByVal row As Integer)
        Me.StartEdit(col, row, False, "")
    End Sub

#End Region

    ' <SeleccionarCelda>
    ' Selecting a cell
    ' </SeleccionarCelda>
    Public Sub SeleccionarCelda(ByVal Col As Integer, ByVal Row As Integer)
        Dim cellAux As DataGridCell = Me.CurrentCell

        If (m_NumeroColumnas = 0) Then
            Exit Sub
        End If

        If (Col >= m_NumeroColumnas) Then
            Col = m_NumeroColumnas - 1
        ElseIf (Col < 0) Then
            Col = 0
        End If

        If (m_NumeroFilas = 0) Then
            Exit Sub
        End If

        If (Row >= m_NumeroFilas) Then
            Row = m_NumeroFilas - 1
        ElseIf (Row < 0) Then
            Row = 0
        End If

        cellAux.ColumnNumber = Col
        cellAux.RowNumber = Row
        Me.CurrentCell = cellAux
    End Sub

    ' <SeleccionarCeldaSiguiente>
    ' Selecting next cell of the current one
    ' </SeleccionarCeldaSiguiente>
    Public Sub SeleccionarCeldaSiguiente()

        Dim SigColumnas As Integer = Me.CurrentCell.ColumnNumber
        Dim sigFilas As Integer = Me.CurrentCell.RowNumber
        SigColumnas += 1
        If SigColumnas >= m_NumeroColumnas Then
            sigFilas += 1
            SigColumnas = 0
        End If
        If sigFilas < m_NumeroFilas Then
            Me.SeleccionarCelda(SigColumnas, sigFilas)
        End If
    End Sub

    ' <SeleccionarCeldaAnterior>
    ' Selecting previous cell of the current one
    ' </SeleccionarCeldaAnterior>
    Public Sub SeleccionarCeldaAnterior()

        Dim SigColumnas As Integer = Me.CurrentCell.ColumnNumber
        Dim sigFilas As Integer = Me.CurrentCell.RowNumber
        sigFilas -= 1
        If sigFilas < 0 Then
            SigColumnas -= 1
            sigFilas = (m_NumeroFilas - 1)
        End If
        If SigColumnas >= 0 Then
            Me.SeleccionarCelda(SigColumnas, sigFilas)
        End If
    End Sub

    ' <CopiarCeldaSeleccionada>
    ' Copy the selected cell the grid or colum or row
    ' </CopiarCeldaSeleccionada>
    Public Sub CopiarCeldaSeleccionada(ByVal TipoCopia As eTipoCopia)

        Dim Row As Integer = Me.CurrentCell.RowNumber
        Dim Column As Integer = Me.CurrentCell.ColumnNumber
        Dim AuxColumn As ControlGridColumn
        Dim i As Integer
        Dim j As Integer
        Dim y As Integer
        Dim z As Integer
        Dim Value As String

        Try

            ' A pending edit is committed first, so the value copied is the one just typed; the
            ' cell is read again afterwards.
            Me.StopEdit(False)
            Row = Me.CurrentCell.RowNumber
            Column = Me.CurrentCell.ColumnNumber
            AuxColumn = CType(Me.m_DefineColumns.Item(Column + 1), ControlGridColumn)
            If (Not AuxColumn.Editable) Then
                Exit Sub
            End If
            Value = Me(Row, Column)

            ' The grid stays hidden while the loops write cells. The Finally block restores the
            ' original selection, shows the grid and gives it focus, even after an error.
            Me.Visible = False

            Select Case TipoCopia
                Case eTipoCopia.Fila
                    ' Row copy skips columns not marked editable.
                    For i = 0 To m_NumeroColumnas - 1
                        AuxColumn = CType(Me.m_DefineColumns.Item(i + 1), ControlGridColumn)
                        If (AuxColumn.Editable) Then
                            Me(Row, i) = Value
                        End If
                    Next
                Case eTipoCopia.Columna
                    ' Column copy needs no per-column check, because the source column was already
                    ' found editable.
                    For j = 0 To Me.m_NumeroFilas - 1
                        Me(j, Column) = Value
                    Next
                Case eTipoCopia.Grid
                    For y = 0 To m_NumeroColumnas - 1
                        AuxColumn = CType(Me.m_DefineColumns.Item(y + 1), ControlGridColumn)

                        If (AuxColumn.Editable) Then
                            For z = 0 To Me.m_NumeroFilas - 1
                                Me(z, y) = Value
                            Next
                        End If
                    Next
            End Select

        Catch ex As System.Exception
            MsgBox(ex.ToString)
        Finally
            SeleccionarCelda(Column, Row)
            Me.Visible = True
            Me.Focus()
        End Try
    End Sub

#Region "Actions"

    ' <OnKeyDown>
    ' Catch the key down action until our edit text is active or inactive
    ' </OnKeyDown>
    Private Sub m_txtEdit_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles m_txtEdit.KeyDown
        Select Case e.KeyCode
            Case Keys.Escape
                Me.StopEdit(True)
                e.Handled = True
            Case Keys.Down, Keys.Enter
                Me.StopEdit(False)
                Me.SeleccionarCeldaSiguiente()
                e.Handled = True
            Case Keys.Up
                Me.StopEdit(False)
                Me.SeleccionarCeldaAnterior()
                e.Handled = True
        End Select
    End Sub

    ' <OnKeyPress>
    ' Catch the key press action of the datagrid
    ' </OnKeyPress>
    Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
        Dim Row As Integer = Me.CurrentCell.RowNumber
        Dim Column As Integer = Me.CurrentCell.ColumnNumber

        If (Char.IsLetterOrDigit(e.KeyChar) OrElse e.KeyChar = ".") _
            OrElse e.KeyChar = "-" Then
            Me.StartEdit(Column, Row, False, e.KeyChar)
        ElseIf e.KeyChar = ControlChars.Cr Then
            Me.StartEdit(Column, Row, True, Me(Row, Column))
        End If
        MyBase.OnKeyPress(e)
    End Sub

    ' <ProcessDialogKey, ProcessKeyPreview>
    ' The desktop grid takes Enter, Escape and the arrows for its own editing: leave them to our
    ' edit text box while it edits, and Enter to OnKeyPress
    ' </ProcessDialogKey, ProcessKeyPreview>
    Protected Overrides Function ProcessDialogKey(ByVal keyData As Keys) As Boolean
        ' Returning False leaves the key unprocessed at this stage, so it reaches the normal key
        ' events instead of the grid's own handling.
        If m_bEditing OrElse keyData = Keys.Enter Then Return False
        Return MyBase.ProcessDialogKey(keyData)
    End Function

    Protected Overrides Function ProcessKeyPreview(ByRef m As Message) As Boolean
        If m_bEditing Then Return False
        Return MyBase.ProcessKeyPreview(m)
    End Function

    ' <OnMouseDown>
    ' Catch the mouse down of this control
    ' </OnMouseDown>
    Protected Overrides Sub OnMouseDown(ByVal mea As MouseEventArgs)
        'If we are editing a cell quit without updating it's value
        If (m_bEditing) Then
            Me.StopEdit(False)
        End If

        MyBase.OnMouseDown(mea)
    End Sub


#End Region
End Class

#Region "Columns Datagrid"

''' <summary>
''' Describes one grid column: its table column name, maximum input length, input format, decimals,
''' valid characters, value limits, default cell value and whether it can be edited. StartEdit,
''' CrearGrid and the copy routine read these values.
''' </summary>
Public Class ControlGridColumn
    Private m_Nombre As String
    Private m_Tamaño As Integer
    Private m_Formato As TextBoxController.tbFormats = TextBoxController.tbFormats.UserDefined
    Private m_Decimales As Integer = 0
    Private m_CaracteresValidos As String = ""
    Private m_ValorMin As Double = 0
    Private m_ValorMax As Double = 0
    Private m_ValorPorDefecto As String
    Private m_Editable As Boolean = True

    Public Property Nombre() As String
        Get
            Return m_Nombre
        End Get
        Set(ByVal Value As String)
            m_Nombre = Value
        End Set
    End Property

    Public Property Tamaño() As Integer
        Get
            Return m_Tamaño
        End Get
        Set(ByVal Value As Integer)
            m_Tamaño = Value
        End Set
    End Property

    Public Property Formato() As TextBoxController.tbFormats
        Get
            Return m_Formato
        End Get
        Set(ByVal Value As TextBoxController.tbFormats)
            m_Formato = Value
        End Set
    End Property

    Public Property Decimales() As Integer
        Get
            Return m_Decimales
        End Get
        Set(ByVal Value As Integer)
            m_Decimales = Value
        End Set
    End Property

    Public Property CaracteresValidos() As String
        Get
            Return m_CaracteresValidos
        End Get
        Set(ByVal Value As String)
            m_CaracteresValidos = Value
        End Set
    End Property

    Public Property ValorMinimo() As Double
        Get
            Return m_ValorMin
        End Get
        Set(ByVal Value As Double)
            m_ValorMin = Value
        End Set
    End Property

    Public Property ValorMaximo() As Double
        Get
            Return m_ValorMax
        End Get
        Set(ByVal Value As Double)
            m_ValorMax = Value
        End Set
    End Property


    Public Property ValorPorDefecto() As String
        Get
            Return m_ValorPorDefecto
        End Get
        Set(ByVal Value As String)
            m_ValorPorDefecto = Value
        End Set
    End Property


    Public Property Editable() As Boolean
        Get
            Return m_Editable
        End Get
        Set(ByVal Value As Boolean)
            m_Editable = Value
        End Set
    End Property

    ''' <summary>
    ''' Only the name, size and editable flag are required. Omitted options give the UserDefined
    ''' format, no decimals, limits of 0, a default value of "0" and no extra valid characters.
    ''' </summary>
    Public Sub New(ByVal strNombre As String, ByVal intTamaño As Integer, ByVal bEditable As Boolean, Optional ByVal tbFormato As TextBoxController.tbFormats = TextBoxController.tbFormats.UserDefined, Optional ByVal intDecimales As Integer = 0, Optional ByVal dblValorMin As Double = 0, Optional ByVal dblValorMax As Double = 0, Optional ByVal strValorPorDefecto As String = "0", Optional ByVal strCaracteresValidos As String = "")
        m_Nombre = strNombre
        m_Tamaño = intTamaño
        m_Formato = tbFormato
        m_Decimales = intDecimales
        m_CaracteresValidos = strCaracteresValidos
        m_ValorMin = dblValorMin
        m_ValorMax = dblValorMax
        m_ValorPorDefecto = strValorPorDefecto
        m_Editable = bEditable
    End Sub
End Class

#End Region


End Namespace
