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

        Err = Comunicacion(Me, Intersoft.Preventa.FTP.eTXDirection.e_Importacion, "")

        Err.MsgBoxError()

    End Sub

    Private Sub cmdConfigurar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdConfigurar.Click

        Dim Err As Intersoft.Errors.CErrorDesc = New Intersoft.Errors.CErrorDesc

        Err = ComunicacionConfiguracion(Me)

        Err.MsgBoxError()

    End Sub

#Region "Utilidades Privadas"

    ''' <summary>
    ''' The three steps run in a fixed order: company, FTP server, then file transfer. The first
    ''' error from any step ends the chain and is returned.
    ''' </summary>
    Public Shared Function Comunicacion(ByVal frmParent As Form, _
                                        ByVal direccion As Intersoft.Preventa.FTP.eTXDirection, _
                                        ByVal DirBackup As String) As Intersoft.Errors.IErrorDesc

        Dim Err As Intersoft.Errors.CErrorDesc = New Intersoft.Errors.CErrorDesc
        Const ClassName As String = "CMain::Comunicacion"

        Try

            Dim bCancel As Boolean

            Err = frmSelEmpresa.SeleccionarEmpresa(frmParent, bCancel)

            If Err.IsError() Then
                Return Err
            End If

            ' Only a True bCancel lets the flow continue. When it is False, the function returns
            ' Err, which the step above has left without an error.
            If Not bCancel Then
                Return Err
            End If

            Dim FileServ As Intersoft.Database.CFileRow

            Err = Intersoft.Preventa.FTP.Comunicacion.SeleccionarServidorFTP(frmParent, FileServ, bCancel)

            If Err.IsError() Then
                Return Err
            End If

            If Not bCancel Then
                Return Err
            End If


            Dim com As Intersoft.Preventa.FTP.Comunicacion = New Intersoft.Preventa.FTP.Comunicacion

            Err = com.TransferirArchivos(frmParent, FileServ, DirBackup, direccion, bCancel)

            If Err.IsError() Then
                Return Err
            End If

            If Not bCancel Then
                Return Err
            End If

        Catch e As Exception
            ' The exception is published into Err and returned instead of rethrown, so the click
            ' handlers always get an error object to show.
            Err.Publish(e, ClassName)
        Finally

        End Try

        Return Err

    End Function

    Public Shared Function ComunicacionConfiguracion(ByVal frmParent As Form) As Intersoft.Errors.IErrorDesc
        Dim Err As Intersoft.Errors.CErrorDesc = New Intersoft.Errors.CErrorDesc
        Const ClassName As String = "CMain::ComunicacionConfiguracion"

        Dim frm As frmMantConexion = Nothing

        Try

            Dim bCancel As Boolean

            Err = frmSelEmpresa.SeleccionarEmpresa(frmParent, bCancel)

            If Err.IsError() Then
                Return Err
            End If

            If Not bCancel Then
                Return Err
            End If

            frm = New frmMantConexion
            ' When Inicializar returns False, no form is shown and no error is reported.
            If frm.Inicializar() Then
                frm.MostrarForm(frmParent, True)
            End If

        Catch e As Exception
            Err.Publish(e, ClassName)
        Finally
            ' This also runs on the early returns. At that point frm is still Nothing, because it
            ' is created only after the company is chosen.
            If Not frm Is Nothing Then
                frm.Dispose()
            End If
        End Try

        Return Err

    End Function

#End Region

#Region "Eventos del Formulario"

#End Region

End Class
