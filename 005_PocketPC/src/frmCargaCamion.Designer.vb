Partial Class frmCargaCamion
    Inherits frmBase

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents mnuMain As System.Windows.Forms.MainMenu
    Friend WithEvents mnuAceptar As System.Windows.Forms.MenuItem
    Friend WithEvents mnuNuevaLinea As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCancelar As System.Windows.Forms.MenuItem
    Friend WithEvents grdLineas As PocketPC.Intersoft.Controls.ControlGrid
    Friend WithEvents lblObservaciones As System.Windows.Forms.Label
    Friend WithEvents txtObservaciones As System.Windows.Forms.TextBox

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.mnuMain = New System.Windows.Forms.MainMenu
        Me.mnuAceptar = New System.Windows.Forms.MenuItem
        Me.mnuNuevaLinea = New System.Windows.Forms.MenuItem
        Me.mnuCancelar = New System.Windows.Forms.MenuItem
        Me.grdLineas = New PocketPC.Intersoft.Controls.ControlGrid
        Me.lblObservaciones = New System.Windows.Forms.Label
        Me.txtObservaciones = New System.Windows.Forms.TextBox
        '
        'mnuMain
        '
        Me.mnuMain.MenuItems.Add(Me.mnuAceptar)
        Me.mnuMain.MenuItems.Add(Me.mnuNuevaLinea)
        Me.mnuMain.MenuItems.Add(Me.mnuCancelar)
        '
        'mnuAceptar
        '
        Me.mnuAceptar.Text = "Aceptar"
        '
        'mnuNuevaLinea
        '
        Me.mnuNuevaLinea.Text = "Nueva Linea"
        '
        'mnuCancelar
        '
        Me.mnuCancelar.Text = "Cancelar"
        '
        'grdLineas
        '
        Me.grdLineas.Bounds = New System.Drawing.Rectangle(0, 0, 240, 216)
        '
        'lblObservaciones
        '
        Me.lblObservaciones.Bounds = New System.Drawing.Rectangle(4, 220, 232, 16)
        Me.lblObservaciones.Text = "Observaciones:"
        '
        'txtObservaciones
        '
        Me.txtObservaciones.MaxLength = 60
        Me.txtObservaciones.Bounds = New System.Drawing.Rectangle(4, 238, 232, 20)
        Me.txtObservaciones.Text = ""
        '
        'frmCargaCamion
        '
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.BackColor = System.Drawing.Color.FromArgb(CType(255, Byte), CType(224, Byte), CType(192, Byte))
        Me.ControlBox = False
        Me.grdLineas.Parent = Me
        Me.lblObservaciones.Parent = Me
        Me.txtObservaciones.Parent = Me
        Me.MaximizeBox = False
        Me.Menu = Me.mnuMain
        Me.MinimizeBox = False
        Me.Text = "Carga"

    End Sub
End Class
