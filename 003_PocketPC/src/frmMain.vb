''' <summary>
''' Main form that starts data jobs or closes itself: Download runs Comunicacion in the import
''' direction, Configure runs ComunicacionConfiguracion, and each passes the form and shows the
''' returned CErrorDesc through its MsgBoxError, while Exit closes with an OK result.
''' </summary>
Public Class frmMain

#Region "Constructors"

    Public Sub New()
        MyBase.New()

        'llamada requerida por el Diseñador de Windows Forms
        InitializeComponent()

        'Inicialización del formulario
        Me.InicializarDisposicionControles()
    End Sub

#End Region  'Constructors 

    Private Sub cmdExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExit.Click
        Me.CerrarForm(DialogResult.OK)
    End Sub

    Private Sub cmdDownload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDownload.Click
        Dim Err As Intersoft.Errors.CErrorDesc = New Intersoft.Errors.CErrorDesc

        ' The result of this import call, made with an empty string argument, replaces the
        ' CErrorDesc created above.
        Err = Comunicacion(Me, Intersoft.Preventa.FTP.eTXDirection.e_Importacion, "")

        Err.MsgBoxError()

    End Sub

    Private Sub cmdConfigurar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdConfigurar.Click

        Dim Err As Intersoft.Errors.CErrorDesc = New Intersoft.Errors.CErrorDesc

        ' Same pattern as download, with no direction or string argument.
        Err = ComunicacionConfiguracion(Me)

        Err.MsgBoxError()

    End Sub

#Region "Utilidades Privadas"

#End Region

#Region "Eventos del Formulario"

#End Region

End Class
