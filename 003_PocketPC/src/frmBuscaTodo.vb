' A pick-list form that fills a list box with the rows of the company table or the FTP server
' table and lets the user choose one. Inicializado must fill the list before the form is shown
' through frmBase.MostrarForm, and ExitSeleccion and Seleccionado hold the outcome once it closes.
' Accepting, by menu or by Enter in the list, needs a selected item and stores its row with
' c_ES_OK. Cancelling stores c_ES_CANCEL, which is also the value before any choice.
#Region " Imports "
Imports System.IO

Imports PocketPC.Intersoft.Database
Imports PocketPC.Intersoft.Database.Tablas
Imports PocketPC.Intersoft.Database.Tablas.Configuracion
Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.Tools.PocketPC
Imports PocketPC.Intersoft.Controls
Imports PocketPC.Intersoft.CEWinAPI
#End Region

Partial Public Class frmBuscaTodo
    Inherits frmBase

#Region " Enumerados "

    Public Enum eExitSeleccion
        c_ES_CANCEL = 0
        c_ES_OK = 1
    End Enum

    Public Enum eTablas
        c_Empresa = 0
        c_Servidores = 1
    End Enum

#End Region

#Region " DECLARACIONES "
    ''' <summary>
    ''' Because the field starts as c_ES_CANCEL, a form closed without Aceptar reports a cancel.
    ''' </summary>
    Private m_ExitSeleccion As eExitSeleccion = eExitSeleccion.c_ES_CANCEL   'Exit tras seleccionar Objeto

    ''' <summary>
    ''' Stays Nothing until Aceptar stores the chosen row.
    ''' </summary>
    Private m_drSeleccionado As CFileRow

    Private m_bLoading As Boolean = True
#End Region

#Region " PROPIEDADES PUBLICAS EN LECTURA "

    Public ReadOnly Property ExitSeleccion() As eExitSeleccion
        Get
            Return m_ExitSeleccion
        End Get
    End Property
    Public ReadOnly Property Seleccionado() As CFileRow
        Get
            Return m_drSeleccionado
        End Get
    End Property

#End Region


    Public Sub New()
        MyBase.New()
        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Agregar cualquier inicialización después de la llamada a InitializeComponent()
        InicializarDisposicionControles()

        Traducir(Me.mnuAceptar, "Aceptar")
        Traducir(Me.mnuCancelar, "Cancelar")
        Traducir(Me.Label1, "Por Favor, Seleccione Un Elemento de la Lista")

        Traducir(Me, "Busqueda") ' Cambiar este texto para que se vea bien en el menú, si aparece en el menú de Preventa en Idioma

    End Sub

#Region " Inescindible hasta SEL_OK "
    Public Function Inicializado(ByVal Tabla As eTablas) As Boolean
        Dim strDescr As String
        Dim strCodigo As String

        Dim objFile As CFileTable
        Dim drFile As CFileRow
        Dim objItem As CListItem
        Dim objError As New CErrorDesc
        Dim nIndexAdd As Integer
        Dim nPos As Integer

        Try

            ' An eTablas value outside these two cases leaves objFile Nothing. The next call then
            ' throws, and the Catch reports it and returns False.
            Select Case Tabla
                Case eTablas.c_Empresa
                    objFile = New CEmpresaData

                Case eTablas.c_Servidores
                    objFile = New CServidorFTPData
            End Select


            'Rellenar Array
            objError = objFile.AbrirFichero(True, FileMode.OpenOrCreate)
            ' FileMode.OpenOrCreate is passed, so a missing file is asked to be created instead of
            ' failing the open.
            If objError.MsgBoxError Then Return False

            'Leer Datos
            nPos = 0
            ' Rows are read by position from 0 until LeerAleatorio leaves drFile Nothing, which
            ' ends the loop; nPos advances only after a returned row. A read error shows its
            ' message and returns False, and Finally still disposes the file.
            Do
                objError = objFile.LeerAleatorio(nPos, drFile)
                If objError.MsgBoxError Then Return False
                If Not drFile Is Nothing Then
                    Select Case Tabla
                        Case eTablas.c_Empresa
                            strCodigo = drFile.Value(0)
                            strDescr = CStr(drFile.Value(1)).Trim

                        Case eTablas.c_Servidores
                            strCodigo = drFile.Value(0)
                            strDescr = CStr(drFile.Value(1)).Trim
                    End Select
                    ' Both tables read column 0 as the code and column 1 as the description, and
                    ' only the description is trimmed. Example: code 3 with description "Central
                    ' " shows as "3 - Central", and the whole row is kept as item data for
                    ' Aceptar.
                    objItem = New CListItem(String.Concat(strCodigo, " - ", strDescr), drFile)

                    nIndexAdd = Me.lstDatos.Items.Add(objItem)
                    nPos += 1
                End If
            Loop While Not drFile Is Nothing

            'Salío sin errores
            Return True

        Catch ex As Exception
            ' The message is shown here because the method reports only success or failure as a
            ' Boolean.
            objError.Publish(ex, Nothing)
            objError.MsgBoxError()
            Return False

        Finally
            If Not objFile Is Nothing Then
                objFile.Dispose()
                objFile = Nothing
            End If
        End Try

    End Function
#End Region

#Region " ACEPTAR "
    Private Sub mnuAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAceptar.Click
        Aceptar()
    End Sub

    Private Sub Aceptar()
        Dim objError As New CErrorDesc

        ' The row attached to the selected item is what Seleccionado later returns.
        Dim objTempListItem As CListItem = CType(Me.lstDatos.SelectedItem, CListItem)

        ' Without a selection, the form stays open after the message.
        If objTempListItem Is Nothing Then
            MsgBox(Traducir("Debe seleccionar un elemento de la lista"))
            Exit Sub
        End If

        m_drSeleccionado = CType(objTempListItem.m_ItemData, CFileRow)
        m_ExitSeleccion = eExitSeleccion.c_ES_OK

        Me.CerrarForm()
    End Sub

#End Region

#Region " CANCELAR "
    Private Sub mnuCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCancelar.Click
        m_ExitSeleccion = eExitSeleccion.c_ES_CANCEL
        Me.CerrarForm()
    End Sub
#End Region

    Private Sub lstDatos_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles lstDatos.KeyPress

        ' Enter in the list box accepts just like the menu, with the same selection check.
        If e.KeyChar = Microsoft.VisualBasic.ChrW(Keys.Return) Then
            Aceptar()
        End If

    End Sub
End Class
