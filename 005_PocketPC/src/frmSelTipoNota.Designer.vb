Option Explicit On

Partial Class frmSelTipoNota
    Inherits frmBase

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents mnuMain As System.Windows.Forms.MainMenu
    Friend WithEvents mnuCancelar As System.Windows.Forms.MenuItem
    Friend WithEvents mnuAceptar As System.Windows.Forms.MenuItem
    Friend WithEvents listTipoNota As System.Windows.Forms.ListBox
    Friend WithEvents lstProveedor As System.Windows.Forms.ListBox
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.listTipoNota = New System.Windows.Forms.ListBox()
        Me.mnuMain = New System.Windows.Forms.MainMenu()
        Me.mnuAceptar = New System.Windows.Forms.MenuItem()
        Me.mnuCancelar = New System.Windows.Forms.MenuItem()
        Me.lstProveedor = New System.Windows.Forms.ListBox()
        '
        'listTipoNota
        '
        Me.listTipoNota.Bounds = New System.Drawing.Rectangle(14, 10, 216, 93)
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
        'lstProveedor
        '
        Me.lstProveedor.Bounds = New System.Drawing.Rectangle(14, 120, 216, 132)
        '
        'frmSelTipoNota
        '
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.BackColor = System.Drawing.Color.FromArgb(CType(255, Byte), CType(224, Byte), CType(192, Byte))
        Me.ControlBox = False
        Me.listTipoNota.Parent = Me
        Me.lstProveedor.Parent = Me
        Me.MaximizeBox = False
        Me.Menu = Me.mnuMain
        Me.MinimizeBox = False
        Me.Text = "Seleccion Tipo de Nota"

    End Sub

End Class
