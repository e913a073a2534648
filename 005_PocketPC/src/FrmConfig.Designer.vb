Option Strict Off
Partial Class frmConfig
    Inherits PocketPC.frmBase

    Friend WithEvents chkActivarBoton3 As System.Windows.Forms.CheckBox
    Friend WithEvents chkActivarBoton2 As System.Windows.Forms.CheckBox
    Friend WithEvents chkActivarBoton4 As System.Windows.Forms.CheckBox
    Friend WithEvents chkExclusivo As System.Windows.Forms.CheckBox
    Friend WithEvents mnuCancelar As System.Windows.Forms.MenuItem
    Friend WithEvents chkActivarBoton5 As System.Windows.Forms.CheckBox
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents mnuAceptar As System.Windows.Forms.MenuItem
    Friend WithEvents chkActivarBoton1 As System.Windows.Forms.CheckBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
#Region "Código generado por el Diseñador de Windows Forms "
    'Form reemplaza al Dispose para limpiar la lista de componentes.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
        'CODEGEN: el Diseñador de Windows Forms requiere el siguiente procedimiento
        'Puede modificarse utilizando el Diseñador de Windows Forms.  
        'No lo modifique con el editor de código.
    End Sub
    'NOTA: el Diseñador de Windows Forms requiere el siguiente procedimiento
    'Puede modificarse utilizando el Diseñador de Windows Forms. 
    'No lo modifique con el editor de código.
    Friend WithEvents lblCompilacion As System.Windows.Forms.Label
    Friend WithEvents cbCompilacion As System.Windows.Forms.ComboBox
    Friend WithEvents chkActivarMonocromo As System.Windows.Forms.CheckBox
    Friend WithEvents chkNuevoClienteFTP As System.Windows.Forms.CheckBox
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmConfig))
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.mnuAceptar = New System.Windows.Forms.MenuItem
        Me.mnuCancelar = New System.Windows.Forms.MenuItem
        Me.lblCompilacion = New System.Windows.Forms.Label
        Me.cbCompilacion = New System.Windows.Forms.ComboBox
        Me.chkActivarBoton1 = New System.Windows.Forms.CheckBox
        Me.chkActivarBoton5 = New System.Windows.Forms.CheckBox
        Me.chkActivarBoton4 = New System.Windows.Forms.CheckBox
        Me.chkActivarBoton3 = New System.Windows.Forms.CheckBox
        Me.chkActivarBoton2 = New System.Windows.Forms.CheckBox
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.chkExclusivo = New System.Windows.Forms.CheckBox
        Me.chkActivarMonocromo = New System.Windows.Forms.CheckBox
        Me.chkNuevoClienteFTP = New System.Windows.Forms.CheckBox
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.Add(Me.mnuAceptar)
        Me.MainMenu1.MenuItems.Add(Me.mnuCancelar)
        '
        'mnuAceptar
        '
        Me.mnuAceptar.Text = ""
        '
        'mnuCancelar
        '
        Me.mnuCancelar.Text = ""
        '
        'lblCompilacion
        '
        Me.lblCompilacion.Location = New System.Drawing.Point(13, 8)
        Me.lblCompilacion.Size = New System.Drawing.Size(72, 16)
        '
        'cbCompilacion
        '
        Me.cbCompilacion.Items.Add("Pocket PC")
        Me.cbCompilacion.Items.Add("Windows CE")
        Me.cbCompilacion.Location = New System.Drawing.Point(85, 8)
        Me.cbCompilacion.Size = New System.Drawing.Size(120, 21)
        '
        'chkActivarBoton1
        '
        Me.chkActivarBoton1.Location = New System.Drawing.Point(8, 8)
        Me.chkActivarBoton1.Size = New System.Drawing.Size(184, 12)
        '
        'chkActivarBoton5
        '
        Me.chkActivarBoton5.Location = New System.Drawing.Point(8, 96)
        Me.chkActivarBoton5.Size = New System.Drawing.Size(184, 12)
        '
        'chkActivarBoton4
        '
        Me.chkActivarBoton4.Location = New System.Drawing.Point(8, 74)
        Me.chkActivarBoton4.Size = New System.Drawing.Size(184, 12)
        '
        'chkActivarBoton3
        '
        Me.chkActivarBoton3.Location = New System.Drawing.Point(8, 52)
        Me.chkActivarBoton3.Size = New System.Drawing.Size(184, 12)
        '
        'chkActivarBoton2
        '
        Me.chkActivarBoton2.Location = New System.Drawing.Point(8, 30)
        Me.chkActivarBoton2.Size = New System.Drawing.Size(184, 12)
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.chkActivarBoton5)
        Me.Panel1.Controls.Add(Me.chkActivarBoton3)
        Me.Panel1.Controls.Add(Me.chkActivarBoton2)
        Me.Panel1.Controls.Add(Me.chkActivarBoton1)
        Me.Panel1.Controls.Add(Me.chkActivarBoton4)
        Me.Panel1.Location = New System.Drawing.Point(4, 64)
        Me.Panel1.Size = New System.Drawing.Size(231, 120)
        '
        'chkExclusivo
        '
        Me.chkExclusivo.Location = New System.Drawing.Point(13, 32)
        Me.chkExclusivo.Size = New System.Drawing.Size(190, 20)
        '
        'chkActivarMonocromo
        '
        Me.chkActivarMonocromo.Location = New System.Drawing.Point(16, 192)
        Me.chkActivarMonocromo.Size = New System.Drawing.Size(180, 20)
        '
        'chkNuevoClienteFTP
        '
        Me.chkNuevoClienteFTP.Location = New System.Drawing.Point(16, 216)
        Me.chkNuevoClienteFTP.Size = New System.Drawing.Size(180, 20)
        '
        'frmConfig
        '
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.BackColor = System.Drawing.Color.FromArgb(CType(143, Byte), CType(163, Byte), CType(178, Byte))
        Me.ClientSize = New System.Drawing.Size(240, 499)
        Me.ControlBox = False
        Me.Controls.Add(Me.chkNuevoClienteFTP)
        Me.Controls.Add(Me.chkActivarMonocromo)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.chkExclusivo)
        Me.Controls.Add(Me.lblCompilacion)
        Me.Controls.Add(Me.cbCompilacion)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Menu = Me.MainMenu1
        Me.MinimizeBox = False

    End Sub

#End Region
End Class
