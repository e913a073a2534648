' Shows a caption and a list of extra text values taken from a set of rows, then closes with an OK
' result when the menu item is chosen. The caller passes the rows and caption text to
' Inicializado, which rebuilds the list and reports whether it succeeded.
Option Strict On
Option Explicit On 
Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.Database
Public Class frmVerDatosExtra
    Inherits PocketPC.frmBase

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Añadir cualquier inicialización después de la llamada a InitializeComponent
        InicializarDisposicionControles()
        Traducir(mnuAceptar, "Aceptar")
        Traducir(Me, "Otros Datos")
    End Sub

    Public Shared g_frmVerDatosExtra As frmVerDatosExtra

#Region "Funciones Propias del Formulario"
    Public Function Inicializado(ByRef drs As CFileRows, ByVal TextoLabel As String) As Boolean
        Dim Err As New CErrorDesc
        Dim dr As CFileRow
        Dim Resultado As Boolean = False

        Try

            Me.Label1.Text = TextoLabel
            ' The list is hidden while it is refilled and shown again only after every row is
            ' added; if an exception occurs it stays hidden.
            Me.lstDatos.Visible = False
            Me.lstDatos.Items.Clear()
            For Each dr In drs
                If Not dr Is Nothing Then
                    ' Each row adds up to four entries in column order 2 to 5, skipping blank
                    ' values: "A", " ", "B ", "" give items "A" and "B".
                    Dim Texto As String = CType(dr.Value(2), String).Trim
                    If Texto.Length > 0 Then Me.lstDatos.Items.Add(Texto)

                    Texto = CType(dr.Value(3), String).Trim
                    If Texto.Length > 0 Then Me.lstDatos.Items.Add(Texto)

                    Texto = CType(dr.Value(4), String).Trim
                    If Texto.Length > 0 Then Me.lstDatos.Items.Add(Texto)

                    Texto = CType(dr.Value(5), String).Trim
                    If Texto.Length > 0 Then Me.lstDatos.Items.Add(Texto)
                End If
            Next
            Me.lstDatos.Visible = True
        Catch ex As Exception
            ' Any error is published and reported to the caller as False.
            Err.Publish(ex, Nothing)
            Return False
        End Try
        Return True
    End Function
#End Region

    Private Sub mnuAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAceptar.Click
        Me.CerrarForm(System.Windows.Forms.DialogResult.OK)
    End Sub
End Class
