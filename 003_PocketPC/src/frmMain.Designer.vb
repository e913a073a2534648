Partial Public Class frmMain
    Inherits frmBase

    'El Form reemplaza al método Dispose para limpiar la lista de componentes.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    'NOTA: el Diseñador de Windows Forms requiere el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    Friend WithEvents cmdDownload As System.Windows.Forms.Button
    Friend WithEvents cmdExit As System.Windows.Forms.Button
    Friend WithEvents cmdConfigurar As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.cmdDownload = New System.Windows.Forms.Button
        Me.cmdExit = New System.Windows.Forms.Button
        Me.cmdConfigurar = New System.Windows.Forms.Button
        '
        'cmdDownload
        '
        Me.cmdDownload.Location = New System.Drawing.Point(120, 24)
        Me.cmdDownload.Size = New System.Drawing.Size(104, 20)
        Me.cmdDownload.Text = "Descargar"
        '
        'cmdExit
        '
        Me.cmdExit.Location = New System.Drawing.Point(120, 256)
        Me.cmdExit.Size = New System.Drawing.Size(104, 20)
        Me.cmdExit.Text = "Salir"
        '
        'cmdConfigurar
        '
        Me.cmdConfigurar.Location = New System.Drawing.Point(120, 216)
        Me.cmdConfigurar.Size = New System.Drawing.Size(104, 20)
        Me.cmdConfigurar.Text = "Configurar"
        '
        'frmMain
        '
        Me.ClientSize = New System.Drawing.Size(234, 295)
        Me.Controls.Add(Me.cmdConfigurar)
        Me.Controls.Add(Me.cmdDownload)
        Me.Controls.Add(Me.cmdExit)
        Me.Text = "Actualizacion del Programa"

    End Sub

End Class
