Public Class frmWait

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Agregar cualquier inicialización después de la llamada a InitializeComponent()
        InicializarDisposicionControles()

        ' Runs after InitializeComponent so it overrides the caption the designer set.
        Traducir(Me, "Espere...")
    End Sub

End Class
