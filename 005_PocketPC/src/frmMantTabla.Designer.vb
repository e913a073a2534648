Partial Public Class frmMantTabla
    Inherits frmBase

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtCodigo As System.Windows.Forms.TextBox
    Friend WithEvents picBuscar As System.Windows.Forms.PictureBox
    Friend WithEvents picBusqueda As System.Windows.Forms.PictureBox
    Friend WithEvents pnlCampos As System.Windows.Forms.Panel
    Friend WithEvents mnuAceptar As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCancelar As System.Windows.Forms.MenuItem
    Friend WithEvents mnuBorrar As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSalir As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMain As System.Windows.Forms.MainMenu
    'NOTA: el Diseñador de Windows Forms requiere el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    Private Sub InitializeComponent()
        Me.mnuMain = New System.Windows.Forms.MainMenu
        Me.mnuAceptar = New System.Windows.Forms.MenuItem
        Me.mnuCancelar = New System.Windows.Forms.MenuItem
        Me.mnuBorrar = New System.Windows.Forms.MenuItem
        Me.mnuSalir = New System.Windows.Forms.MenuItem
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtCodigo = New System.Windows.Forms.TextBox
        Me.picBuscar = New System.Windows.Forms.PictureBox
        Me.picBusqueda = New System.Windows.Forms.PictureBox
        Me.pnlCampos = New System.Windows.Forms.Panel
        '
        'mnuMain
        '
        Me.mnuMain.MenuItems.Add(Me.mnuAceptar)
        Me.mnuMain.MenuItems.Add(Me.mnuCancelar)
        Me.mnuMain.MenuItems.Add(Me.mnuBorrar)
        Me.mnuMain.MenuItems.Add(Me.mnuSalir)
        '
        'mnuAceptar
        '
        Me.mnuAceptar.Text = "Grabar"
        '
        'mnuCancelar
        '
        Me.mnuCancelar.Text = "Cancelar"
        '
        'mnuBorrar
        '
        Me.mnuBorrar.Text = "Borrar"
        '
        'mnuSalir
        '
        Me.mnuSalir.Text = "Salir"
        '
        'Label1
        '
        Me.Label1.Bounds = New System.Drawing.Rectangle(8, 11, 64, 20)
        Me.Label1.Text = "Codigo:"
        '
        'txtCodigo
        '
        ' MaxLength is the width of the table's code column, set in Inicializar.
        Me.txtCodigo.Bounds = New System.Drawing.Rectangle(72, 11, 80, 20)
        Me.txtCodigo.Text = ""
        '
        'picBuscar
        '
        Me.picBuscar.Bounds = New System.Drawing.Rectangle(160, 10, 20, 20)
        '
        'picBusqueda
        '
        Me.picBusqueda.Bounds = New System.Drawing.Rectangle(185, 10, 20, 20)
        '
        'pnlCampos
        '
        ' One label and text box per column of the table after the code, added in Inicializar.
        Me.pnlCampos.AutoScroll = True
        Me.pnlCampos.Bounds = New System.Drawing.Rectangle(0, 36, 240, 232)
        '
        'frmMantTabla
        '
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.BackColor = System.Drawing.Color.FromArgb(CType(255, Byte), CType(224, Byte), CType(192, Byte))
        Me.ClientSize = New System.Drawing.Size(240, 268)
        Me.ControlBox = False

        Me.Label1.Parent = Me
        Me.txtCodigo.Parent = Me
        Me.picBuscar.Parent = Me
        Me.picBusqueda.Parent = Me
        Me.pnlCampos.Parent = Me

        Me.MaximizeBox = False
        Me.Menu = Me.mnuMain
        Me.MinimizeBox = False
    End Sub
End Class
