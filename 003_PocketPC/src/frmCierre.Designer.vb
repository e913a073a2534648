Partial Public Class frmCierre
    Inherits PocketPC.frmBase

#Region " Windows Form Designer generated code "

    Friend WithEvents lstPendiente As System.Windows.Forms.ListView
    Friend WithEvents rbtnVaciar As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnMantener As System.Windows.Forms.RadioButton
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnSalir As System.Windows.Forms.Button
    Friend WithEvents btnBorrar As System.Windows.Forms.Button
    Friend WithEvents mnuMain As System.Windows.Forms.MainMenu
    Friend WithEvents rbtnInventario As System.Windows.Forms.RadioButton
    Friend WithEvents Panel1 As System.Windows.Forms.Panel

    Friend WithEvents rbtNoActualizar As System.Windows.Forms.RadioButton
    Friend WithEvents rbtBorrarSoloMalos As System.Windows.Forms.RadioButton
    Friend WithEvents rbtMantenerSoloMalos As System.Windows.Forms.RadioButton
#End Region

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.btnSalir = New System.Windows.Forms.Button
        Me.btnBorrar = New System.Windows.Forms.Button
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.rbtnInventario = New System.Windows.Forms.RadioButton
        Me.rbtnVaciar = New System.Windows.Forms.RadioButton
        Me.rbtnMantener = New System.Windows.Forms.RadioButton
        Me.Label1 = New System.Windows.Forms.Label
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar
        Me.mnuMain = New System.Windows.Forms.MainMenu
        Me.rbtNoActualizar = New System.Windows.Forms.RadioButton
        Me.rbtBorrarSoloMalos = New System.Windows.Forms.RadioButton
        Me.rbtMantenerSoloMalos = New System.Windows.Forms.RadioButton
        '
        'btnSalir
        '
        Me.btnSalir.Location = New System.Drawing.Point(152, 234)
        '
        'btnBorrar
        '
        Me.btnBorrar.Location = New System.Drawing.Point(22, 234)
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.Panel1.Controls.Add(Me.rbtNoActualizar)
        Me.Panel1.Controls.Add(Me.rbtnInventario)
        Me.Panel1.Controls.Add(Me.rbtnVaciar)
        Me.Panel1.Controls.Add(Me.rbtnMantener)
        Me.Panel1.Controls.Add(Me.rbtBorrarSoloMalos)
        Me.Panel1.Controls.Add(Me.rbtMantenerSoloMalos)
        Me.Panel1.Location = New System.Drawing.Point(8, 90)
        Me.Panel1.Size = New System.Drawing.Size(224, 130)
        '
        'rbtnInventario
        '
        Me.rbtnInventario.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular)
        Me.rbtnInventario.Location = New System.Drawing.Point(10, 90)
        Me.rbtnInventario.Size = New System.Drawing.Size(200, 16)
        '
        'rbtnVaciar
        '
        Me.rbtnVaciar.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular)
        Me.rbtnVaciar.Location = New System.Drawing.Point(10, 50)
        Me.rbtnVaciar.Size = New System.Drawing.Size(200, 16)
        '
        'rbtnMantener
        '
        Me.rbtnMantener.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular)
        Me.rbtnMantener.Location = New System.Drawing.Point(10, 10)
        Me.rbtnMantener.Size = New System.Drawing.Size(200, 16)
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold)
        Me.Label1.Location = New System.Drawing.Point(8, 24)
        Me.Label1.Size = New System.Drawing.Size(228, 72)
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(8, 208)
        Me.ProgressBar1.Size = New System.Drawing.Size(224, 8)
        Me.ProgressBar1.Visible = False
        '
        'mnuMain
        '
        '
        'rbtNoActualizar
        '
        Me.rbtNoActualizar.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular)
        Me.rbtNoActualizar.Location = New System.Drawing.Point(10, 110)
        Me.rbtNoActualizar.Size = New System.Drawing.Size(200, 16)
        '
        'rbtBorrarSoloMalos
        '
        Me.rbtBorrarSoloMalos.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular)
        Me.rbtBorrarSoloMalos.Location = New System.Drawing.Point(10, 70)
        Me.rbtBorrarSoloMalos.Size = New System.Drawing.Size(200, 16)
        '
        'rbtMantenerSoloMalos
        '
        Me.rbtMantenerSoloMalos.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular)
        Me.rbtMantenerSoloMalos.Location = New System.Drawing.Point(10, 30)
        Me.rbtMantenerSoloMalos.Size = New System.Drawing.Size(200, 16)
        '
        'frmCierre
        '
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.ControlBox = False
        Me.Controls.Add(Me.btnSalir)
        Me.Controls.Add(Me.btnBorrar)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.ProgressBar1)
        Me.MaximizeBox = False
        Me.Menu = Me.mnuMain
        Me.MinimizeBox = False

    End Sub

End Class
