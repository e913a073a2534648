Imports PocketPC.Intersoft.Controls
Imports PocketPC.Intersoft.IO
Imports PocketPC.Intersoft.IO.CRs232
Imports PocketPC.Intersoft.CEWinAPI.Comm

''' <summary>
''' Tries the serial ports the serial printer screen can hold (devices COM and BSP, ports 1 to 9)
''' and lists the ones that open, so the user can pick one. Use it through ComprobarPuertosSerie.
''' </summary>
Public Class frmCheckSerialPorts
  Inherits frmBase

  Private Enum eExitSeleccion As Integer
    c_ES_CANCEL = 0
    c_ES_OK = 1
  End Enum

  Public Sub New()
    MyBase.New()

    'This call is required by the Windows Form Designer.
    InitializeComponent()

    'Add any initialization after the InitializeComponent() call

    InicializarDisposicionControles()

    Traducir(mnuAceptar, "Aceptar")
    Traducir(mnuCancel, "Cancelar")
    Traducir(Me, "Comprobar Puertos Serie")
  End Sub

#Region "Atrubutos"
  Protected m_objSerialParams As CRs232Params

  ''' <summary>
  ''' Starts as cancel, so any close other than through Aceptar reports c_ES_CANCEL.
  ''' </summary>
  Private m_ExitSeleccion As eExitSeleccion = eExitSeleccion.c_ES_CANCEL
#End Region

#Region "Public Métodos"
  ''' <summary>
  ''' Shows the list of serial ports that open. On Aceptar objSerialPort is the chosen port (device
  ''' and number, with 9600,n,8,1, the settings it was tried with); on Cancelar it keeps what was
  ''' passed in. Errors are returned, not shown.
  ''' </summary>
  Public Shared Function ComprobarPuertosSerie(ByVal frmParent As Form, ByRef objSerialPort As CRs232Params) As Intersoft.Errors.CErrorDesc
    Dim objErrorDesc As New Intersoft.Errors.CErrorDesc
    Dim frm As frmCheckSerialPorts
    Const strProc As String = "frmCheckSerialPorts::ComprobarPuertosSerie"

    Try
      frm = New frmCheckSerialPorts
      If frm.Inicializado() Then
        frm.MostrarForm(frmParent, True)
        If frm.m_ExitSeleccion = eExitSeleccion.c_ES_OK Then
          objSerialPort = frm.m_objSerialParams
        End If
      End If
    Catch ex As Exception
      objErrorDesc.Publish(ex, strProc)
    Finally
      If Not frm Is Nothing Then
        frm.Dispose()
        frm = Nothing
      End If
    End Try
    Return objErrorDesc
  End Function
#End Region

#Region "Métodos privados"
  ''' <summary>
  ''' Opens and closes each port in turn and adds the ones that opened to the list. The port
  ''' range is the one udPuerto of frmMantSerialPort allows. It shows any error itself and then
  ''' returns False, so the form is not shown.
  ''' </summary>
  Private Function Inicializado() As Boolean
    Dim objErrorDesc As New Intersoft.Errors.CErrorDesc
    Dim arrDispositivos() As String = {"COM", "BSP"}
    Dim strDispositivo As String
    Dim iPuerto As Integer
    Dim objParams As CRs232Params
    Dim objPuerto As CRs232
    Dim lvi As CListViewItem

    Try
      Intersoft.Tools.PocketPC.CWaitCursor.ShowWaitCursor(True)

      lvwPuertos.View = View.Details
      lvwPuertos.FullRowSelect = True
      lvwPuertos.Clear()
      lvwPuertos.Columns.Add(Traducir("Puerto:"), 200, HorizontalAlignment.Left)

      For Each strDispositivo In arrDispositivos
        For iPuerto = 1 To 9
          objParams = New CRs232Params(strDispositivo, iPuerto, eBaudRate.CBR_9600, _
                                       eParity.NOPARITY, 8, eStopBits.ONESTOPBIT)
          objPuerto = New CRs232
          ' Open reports its own errors in the returned descriptor; only whether the port got
          ' a handle counts here. A port already in use by another program does not open.
          objPuerto.Open(objParams)
          If objPuerto.IsOpen Then
            objPuerto.Close()
            ' Shown as the name the printer table keeps in its port column, e.g. "COM1:".
            lvi = New CListViewItem(objParams.GetPuertoString(), objParams)
            lvwPuertos.Items.Add(lvi)
          End If
          objPuerto = Nothing
        Next
      Next

      Inicializado = True
    Catch ex As Exception
      objErrorDesc.Publish(ex, "frmCheckSerialPorts::Inicializado")
      objErrorDesc.MsgBoxError()
      Inicializado = False
    Finally
      Intersoft.Tools.PocketPC.CWaitCursor.ShowWaitCursor(False)
    End Try
  End Function
#End Region

#Region "Handles"
  Private Sub mnuAceptar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuAceptar.Click
    If lvwPuertos.SelectedIndices.Count = 0 Then
      MsgBox(Traducir("Debe seleccionar un puerto de la lista"))
      Exit Sub
    End If

    Dim lvi As CListViewItem = CType(lvwPuertos.Items(lvwPuertos.SelectedIndices(0)), CListViewItem)
    m_objSerialParams = CType(lvi.ItemData, CRs232Params)

    m_ExitSeleccion = eExitSeleccion.c_ES_OK
    CerrarForm(DialogResult.OK)
  End Sub

  Private Sub mnuCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuCancel.Click
    m_ExitSeleccion = eExitSeleccion.c_ES_CANCEL
    ' Cancel also closes with DialogResult.OK; ComprobarPuertosSerie reads ExitSeleccion.
    CerrarForm(DialogResult.OK)
  End Sub
#End Region
End Class
