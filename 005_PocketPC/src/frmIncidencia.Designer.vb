<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmIncidencia
    Inherits frmBase

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents lblLabel2 As System.Windows.Forms.Label
    Friend WithEvents lblLabel1 As System.Windows.Forms.Label
    Friend WithEvents txtObservacion As System.Windows.Forms.TextBox
    Friend WithEvents listIncidencias As System.Windows.Forms.ListBox
    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblLabel2 = New System.Windows.Forms.Label
        Me.lblLabel1 = New System.Windows.Forms.Label
        Me.txtObservacion = New System.Windows.Forms.TextBox
        Me.listIncidencias = New System.Windows.Forms.ListBox
        Me.txtInfo = New System.Windows.Forms.TextBox
        Me.mnuMain = New System.Windows.Forms.MainMenu
        Me.mnuAceptar = New System.Windows.Forms.MenuItem
        Me.mnuCancelar = New System.Windows.Forms.MenuItem
        '
        'lblLabel2
        '
        Me.lblLabel2.Bounds = New System.Drawing.Rectangle(24, 72, 200, 16)
        Me.lblLabel2.Text = "Tipo de Incidencia:"
        Me.lblLabel2.Visible = False
        '
        'lblLabel1
        '
        Me.lblLabel1.Bounds = New System.Drawing.Rectangle(24, 8, 200, 16)
        Me.lblLabel1.Text = "Observaciones"
        '
        'txtObservacion
        '
        Me.txtObservacion.MaxLength = 60
        Me.txtObservacion.Bounds = New System.Drawing.Rectangle(8, 24, 224, 20)
        Me.txtObservacion.Text = ""
        '
        'listIncidencias
        '
        Me.listIncidencias.Bounds = New System.Drawing.Rectangle(8, 88, 224, 93)
        '
        'txtInfo
        '
        Me.txtInfo.Multiline = True
        Me.txtInfo.ReadOnly = True
        Me.txtInfo.Bounds = New System.Drawing.Rectangle(0, 200, 240, 64)
        Me.txtInfo.Text = ""
        '
        'mnuMain
        '
        Me.mnuMain.MenuItems.Add(Me.mnuAceptar)
        Me.mnuMain.MenuItems.Add(Me.mnuCancelar)
        '
        'mnuAceptar
        '
        Me.mnuAceptar.Text = "Aceptar"
        '
        'mnuCancelar
        '
        Me.mnuCancelar.Text = "Cancelar"
        '
        'frmIncidencia
        '
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.BackColor = System.Drawing.Color.FromArgb(CType(255, Byte), CType(224, Byte), CType(192, Byte))
        Me.ControlBox = False
        Me.lblLabel2.Parent = Me
        Me.lblLabel1.Parent = Me
        Me.txtObservacion.Parent = Me
        Me.listIncidencias.Parent = Me
        Me.txtInfo.Parent = Me
        Me.MaximizeBox = False
        Me.Menu = Me.mnuMain
        Me.MinimizeBox = False
        Me.Text = "Incidencia"

    End Sub
    Friend WithEvents txtInfo As System.Windows.Forms.TextBox
    Friend WithEvents mnuMain As System.Windows.Forms.MainMenu
    Friend WithEvents mnuAceptar As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCancelar As System.Windows.Forms.MenuItem

End Class
