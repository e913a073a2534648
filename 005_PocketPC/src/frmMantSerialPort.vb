' Runs a modal dialog for editing serial port settings, plus a block size and a delay between
' blocks. The caller passes the current values to Inicializado, which fills the up-down fields and
' the device, speed, parity, data-bit and stop-bit combos and preselects the entries that match.
' Accept reads the controls back and builds a new CRs232Params. Both Accept and Cancel close with
' DialogResult.OK, so callers tell them apart only through ExitSeleccion. The picture button runs
' a port check that can overwrite the chosen device and port number.
Imports PocketPC.Intersoft.Controls
Imports PocketPC.Intersoft.IO.CRs232
Imports PocketPC.Intersoft.CEWinAPI.Comm

Public Class frmMantSerialPort
  Inherits frmBase

  ''' <summary>
  ''' Outcome reported to the caller. It is needed because both menu handlers close the form with
  ''' the same dialog result.
  ''' </summary>
  Public Enum eExitSeleccion As Integer
    c_ES_CANCEL = 0
    c_ES_OK = 1
  End Enum

  Public Sub New()
    MyBase.New()

    'This call is required by the Windows Form Designer.
    InitializeComponent()

    'Add any initialization after the InitializeComponent() call

    InicializarDisposicionControles()
    Dim img As Bitmap
    Dim strImageRes As String
    ' The image is an embedded resource found by namespace plus file name. It must be embedded
    ' under exactly this name, or no stream is found for the bitmap.
    strImageRes = CMenuArea.g_NamespaceName & ".btn_com.gif"
    img = New Bitmap( _
      System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream(strImageRes))
    picBuscarComm.Image = img
    img = Nothing

    Traducir(Label1, "Velocidad:")
    Traducir(Label2, "Paridad:")
    Traducir(Label3, "Bits de dato:")
    Traducir(Label4, "Bits de Stop:")
    Traducir(Label5, "Puerto:")
    Traducir(mnuAceptar, "Aceptar")
    Traducir(mnuCancel, "Cancelar")
    Traducir(Label6, "Tam. Bloque:")
    Traducir(Label7, "Tiempo entre Bloque:")
    Traducir(Me, "Mantenimiento Puerto Serie")
  End Sub

#Region "Atrubutos"
  ''' <summary>
  ''' These hold the values passed to Inicializado. Accept overwrites them, and the read-only
  ''' properties expose them once the dialog closes.
  ''' </summary>
  Protected m_objSerialParams As CRs232Params
  Protected m_iTamanoBloque As Integer
  Protected m_iTiempoBloque As Integer

  ''' <summary>
  ''' Starts as Cancel, so any way of closing other than a completed Accept reports cancel.
  ''' </summary>
  Private m_ExitSeleccion As eExitSeleccion = eExitSeleccion.c_ES_CANCEL
  Private m_drImpresora As Intersoft.Database.CFileRow
#End Region

#Region "Properties"
  Public ReadOnly Property SerialParams() As CRs232Params
    Get
      Return m_objSerialParams
    End Get
  End Property

  Public ReadOnly Property TamanoBloque() As Integer
    Get
      Return m_iTamanoBloque
    End Get
  End Property

  Public ReadOnly Property TiempoBloque() As Integer
    Get
      Return m_iTiempoBloque
    End Get
  End Property

  Public ReadOnly Property ExitSeleccion() As eExitSeleccion
    Get
      Return m_ExitSeleccion
    End Get
  End Property

  Public ReadOnly Property ImpresoraSeleccionada() As Intersoft.Database.CFileRow
    Get
      Return m_drImpresora
    End Get
  End Property
#End Region

#Region "Public Métodos"
  ''' <summary>
  ''' Must be called before the form is shown. objSerialParams and its Device must not be Nothing,
  ''' because Puerto and Device are read at once. The function always returns True.
  ''' </summary>
  Public Function Inicializado(ByVal strInfo As String, _
                               ByVal objSerialParams As CRs232Params, _
                               ByVal iTamanoBloque As Integer, _
                               ByVal iTiempoBloque As Integer) As Boolean
    m_objSerialParams = objSerialParams
    m_iTamanoBloque = iTamanoBloque
    m_iTiempoBloque = iTiempoBloque

    udPuerto.Text = m_objSerialParams.Puerto.ToString
    udTamBloque.Text = m_iTamanoBloque.ToString
    udTiempoBloque.Text = m_iTiempoBloque.ToString
    txtInfo.Text = strInfo

    ' Each combo entry pairs display text with item data. A combo's selection is set only when the
    ' current value equals an entry's data. A value with no match, such as a device other than COM
    ' or BSP, leaves that combo with no selection.
    Dim lItem As CListItem
    lItem = New CListItem("COM", "COM")
    cmbDispositivo.Items.Add(lItem)
    ' Device is upper-cased before the comparison, so "com" still selects the COM entry.
    If (m_objSerialParams.Device.ToUpper() = "COM") Then
      cmbDispositivo.SelectedItem = lItem
    End If


    lItem = New CListItem("BSP", "BSP")
    cmbDispositivo.Items.Add(lItem)
    If (m_objSerialParams.Device.ToUpper() = "BSP") Then
      cmbDispositivo.SelectedItem = lItem
    End If

    'Llenar combo velocidad
    lItem = New CListItem(eBaudRate.CBR_110.ToString, eBaudRate.CBR_110)
    cmbVelocidad.Items.Add(lItem)
    If (m_objSerialParams.Speed = eBaudRate.CBR_110) Then
      cmbVelocidad.SelectedItem = lItem
    End If

    lItem = New CListItem(eBaudRate.CBR_300.ToString, eBaudRate.CBR_300)
    cmbVelocidad.Items.Add(lItem)
    If (m_objSerialParams.Speed = eBaudRate.CBR_300) Then
      cmbVelocidad.SelectedItem = lItem
    End If

    lItem = New CListItem(eBaudRate.CBR_600.ToString, eBaudRate.CBR_600)
    cmbVelocidad.Items.Add(lItem)
    If (m_objSerialParams.Speed = eBaudRate.CBR_600) Then
      cmbVelocidad.SelectedItem = lItem
    End If

    lItem = New CListItem(eBaudRate.CBR_1200.ToString, eBaudRate.CBR_1200)
    cmbVelocidad.Items.Add(lItem)
    If (m_objSerialParams.Speed = eBaudRate.CBR_1200) Then
      cmbVelocidad.SelectedItem = lItem
    End If

    lItem = New CListItem(eBaudRate.CBR_2400.ToString, eBaudRate.CBR_2400)
    cmbVelocidad.Items.Add(lItem)
    If (m_objSerialParams.Speed = eBaudRate.CBR_2400) Then
      cmbVelocidad.SelectedItem = lItem
    End If

    lItem = New CListItem(eBaudRate.CBR_4800.ToString, eBaudRate.CBR_4800)
    cmbVelocidad.Items.Add(lItem)
    If (m_objSerialParams.Speed = eBaudRate.CBR_4800) Then
      cmbVelocidad.SelectedItem = lItem
    End If

    lItem = New CListItem(eBaudRate.CBR_9600.ToString, eBaudRate.CBR_9600)
    cmbVelocidad.Items.Add(lItem)
    If (m_objSerialParams.Speed = eBaudRate.CBR_9600) Then
      cmbVelocidad.SelectedItem = lItem
    End If

    lItem = New CListItem(eBaudRate.CBR_14400.ToString, eBaudRate.CBR_14400)
    cmbVelocidad.Items.Add(lItem)
    If (m_objSerialParams.Speed = eBaudRate.CBR_14400) Then
      cmbVelocidad.SelectedItem = lItem
    End If

    lItem = New CListItem(eBaudRate.CBR_19200.ToString, eBaudRate.CBR_19200)
    cmbVelocidad.Items.Add(lItem)
    If (m_objSerialParams.Speed = eBaudRate.CBR_19200) Then
      cmbVelocidad.SelectedItem = lItem
    End If

    lItem = New CListItem(eBaudRate.CBR_38400.ToString, eBaudRate.CBR_38400)
    cmbVelocidad.Items.Add(lItem)
    If (m_objSerialParams.Speed = eBaudRate.CBR_38400) Then
      cmbVelocidad.SelectedItem = lItem
    End If

    lItem = New CListItem(eBaudRate.CBR_56000.ToString, eBaudRate.CBR_56000)
    cmbVelocidad.Items.Add(lItem)
    If (m_objSerialParams.Speed = eBaudRate.CBR_56000) Then
      cmbVelocidad.SelectedItem = lItem
    End If

    lItem = New CListItem(eBaudRate.CBR_57600.ToString, eBaudRate.CBR_57600)
    cmbVelocidad.Items.Add(lItem)
    If (m_objSerialParams.Speed = eBaudRate.CBR_57600) Then
      cmbVelocidad.SelectedItem = lItem
    End If

    lItem = New CListItem(eBaudRate.CBR_115200.ToString, eBaudRate.CBR_115200)
    cmbVelocidad.Items.Add(lItem)
    If (m_objSerialParams.Speed = eBaudRate.CBR_115200) Then
      cmbVelocidad.SelectedItem = lItem
    End If

    lItem = New CListItem(eBaudRate.CBR_128000.ToString, eBaudRate.CBR_128000)
    cmbVelocidad.Items.Add(lItem)
    If (m_objSerialParams.Speed = eBaudRate.CBR_128000) Then
      cmbVelocidad.SelectedItem = lItem
    End If
    lItem = New CListItem(eBaudRate.CBR_256000.ToString, eBaudRate.CBR_256000)
    cmbVelocidad.Items.Add(lItem)
    If (m_objSerialParams.Speed = eBaudRate.CBR_256000) Then
      cmbVelocidad.SelectedItem = lItem
    End If

    'Llenar combo paridad
    lItem = New CListItem(Traducir("Par"), eParity.EVENPARITY)
    cmbParidad.Items.Add(lItem)
    If (m_objSerialParams.Parity = eParity.EVENPARITY) Then
      cmbParidad.SelectedItem = lItem
    End If

    lItem = New CListItem(Traducir("Marca"), eParity.MARKPARITY)
    cmbParidad.Items.Add(lItem)
    If (m_objSerialParams.Parity = eParity.MARKPARITY) Then
      cmbParidad.SelectedItem = lItem
    End If

    lItem = New CListItem(Traducir("Sin Paridad"), eParity.NOPARITY)
    cmbParidad.Items.Add(lItem)
    If (m_objSerialParams.Parity = eParity.NOPARITY) Then
      cmbParidad.SelectedItem = lItem
    End If

    lItem = New CListItem(Traducir("Impar"), eParity.ODDPARITY)
    cmbParidad.Items.Add(lItem)
    If (m_objSerialParams.Parity = eParity.ODDPARITY) Then
      cmbParidad.SelectedItem = lItem
    End If

    lItem = New CListItem(Traducir("Espacio"), eParity.SPACEPARITY)
    cmbParidad.Items.Add(lItem)
    If (m_objSerialParams.Parity = eParity.SPACEPARITY) Then
      cmbParidad.SelectedItem = lItem
    End If

    'Llenar combo bits de datos
    lItem = New CListItem("7", 7)
    cmbBitsDatos.Items.Add(lItem)
    If (m_objSerialParams.DataBits = 7) Then
      cmbBitsDatos.SelectedItem = lItem
    End If

    lItem = New CListItem("8", 8)
    cmbBitsDatos.Items.Add(lItem)
    If (m_objSerialParams.DataBits = 8) Then
      cmbBitsDatos.SelectedItem = lItem
    End If

    'Llenar combo bits de parada
    lItem = New CListItem("1.5", eStopBits.ONE5STOPBITS)
    cmbBitsStop.Items.Add(lItem)
    If (m_objSerialParams.StopBits = eStopBits.ONE5STOPBITS) Then
      cmbBitsStop.SelectedItem = lItem
    End If

    lItem = New CListItem("1", eStopBits.ONESTOPBIT)
    cmbBitsStop.Items.Add(lItem)
    If (m_objSerialParams.StopBits = eStopBits.ONESTOPBIT) Then
      cmbBitsStop.SelectedItem = lItem
    End If

    lItem = New CListItem("2", eStopBits.TWOSTOPBITS)
    cmbBitsStop.Items.Add(lItem)
    If (m_objSerialParams.StopBits = eStopBits.TWOSTOPBITS) Then
      cmbBitsStop.SelectedItem = lItem
    End If

    Inicializado = True
  End Function
#End Region

#Region "Handles"
  Private Sub mnuAceptar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuAceptar.Click
    Dim objErrorDesc As New Intersoft.Errors.CErrorDesc
    Try

      Dim iPuerto As Integer
      Dim strDispositivo As String
      Dim eVelocidad As eBaudRate
      Dim eParidad As eParity
      Dim iBitsDatos As Integer
      Dim eBitsParada As eStopBits
      Dim lItem As CListItem
      ' Convert.ToInt32 throws on empty or non-numeric text. The Catch below shows the error and
      ' leaves the form open.
      iPuerto = Convert.ToInt32(udPuerto.Text)
      ' Block size and block time are written straight to the fields. If a later step throws, they
      ' keep the new values while SerialParams still holds the previous object.
      m_iTamanoBloque = Convert.ToInt32(udTamBloque.Text)
      m_iTiempoBloque = Convert.ToInt32(udTiempoBloque.Text)

      ' A combo with no selection makes lItem Nothing. Reading m_ItemData then throws, which is
      ' reported through the Catch instead of closing.
      lItem = DirectCast(cmbDispositivo.SelectedItem, CListItem)
      strDispositivo = CType(lItem.m_ItemData, String)

      lItem = DirectCast(cmbVelocidad.SelectedItem, CListItem)
      eVelocidad = CType(lItem.m_ItemData, eBaudRate)

      lItem = DirectCast(cmbBitsDatos.SelectedItem, CListItem)
      iBitsDatos = CType(lItem.m_ItemData, Integer)

      lItem = DirectCast(cmbBitsStop.SelectedItem, CListItem)
      eBitsParada = CType(lItem.m_ItemData, eStopBits)

      lItem = DirectCast(cmbParidad.SelectedItem, CListItem)
      eParidad = CType(lItem.m_ItemData, eParity)
      If (Not m_objSerialParams Is Nothing) Then
        m_objSerialParams = Nothing
      End If

      ' A new parameter object is built from the controls rather than changing the instance that
      ' was passed in, so the caller's original object is not modified by this form.
      m_objSerialParams = New CRs232Params(strDispositivo, _
                                           iPuerto, eVelocidad, _
                                           eParidad, iBitsDatos, eBitsParada)

      ' Set just before closing, so c_ES_OK is reached only after every control has been read
      ' without an exception.
      m_ExitSeleccion = eExitSeleccion.c_ES_OK
      CerrarForm(DialogResult.OK)
    Catch ex As Exception
      objErrorDesc.Publish(ex, Nothing)
      objErrorDesc.MsgBoxError()
    End Try
  End Sub

  Private Sub mnuCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuCancel.Click
    m_ExitSeleccion = eExitSeleccion.c_ES_CANCEL
    ' Closes with DialogResult.OK as Accept does. Only m_ExitSeleccion records the cancel.
    CerrarForm(DialogResult.OK)
  End Sub

  ''' <summary>
  ''' Moves the picture one pixel down and right to look like a pressed button. DoEvents lets the
  ''' repaint show before the mouse is released.
  ''' </summary>
  Private Sub picBuscarComm_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picBuscarComm.MouseDown
    Dim pt As Point = picBuscarComm.Location
    picBuscarComm.Location = New Point(pt.X + 1, pt.Y + 1)
    picBuscarComm.Refresh()
    System.Windows.Forms.Application.DoEvents()
  End Sub

  ''' <summary>
  ''' Runs the port check on release. The Finally block moves the picture back by one pixel, so the
  ''' button returns to its place even if the check throws.
  ''' </summary>
  Private Sub picBuscarComm_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picBuscarComm.MouseUp
    Dim objErrorDesc As New Intersoft.Errors.CErrorDesc
    Dim pt As Point
    Try
      pt = picBuscarComm.Location
      objErrorDesc = OnSelPuertoSerie()

    Catch ex As Exception
      objErrorDesc.Publish(ex, Nothing)
    Finally
      picBuscarComm.Location = New Point(pt.X - 1, pt.Y - 1)
      picBuscarComm.Refresh()
      System.Windows.Forms.Application.DoEvents()
    End Try
    ' Called after the button is restored, using the descriptor returned by OnSelPuertoSerie or
    ' the one filled by the Catch.
    objErrorDesc.MsgBoxError()

  End Sub
#End Region

#Region "Métodos privados"

  ''' <summary>
  ''' Asks frmCheckSerialPorts to probe the ports, with this form as owner. Only the device combo
  ''' and the port number are updated. Speed, parity, data bits and stop bits keep their current
  ''' selection.
  ''' </summary>
  Private Function OnSelPuertoSerie() As Intersoft.Errors.CErrorDesc
    Dim objErrorDesc As New Intersoft.Errors.CErrorDesc
    Try

      Dim lItem As CListItem
      Dim objSerialPort As CRs232Params
      ' objSerialPort starts as Nothing, so nothing changes unless the check supplies a port.
      objErrorDesc = frmCheckSerialPorts.ComprobarPuertosSerie(CType(Me, Windows.Forms.Form), objSerialPort)
      If (Not objSerialPort Is Nothing) Then

        ' The loop does not stop at the first match. Any entry whose data equals the upper-cased
        ' device is selected, and with no match the previous selection stays.
        For Each lItem In cmbDispositivo.Items
          If (objSerialPort.Device.ToUpper() = lItem.m_ItemData) Then
            cmbDispositivo.SelectedItem = lItem
          End If
        Next
        udPuerto.Text = objSerialPort.Puerto.ToString

      End If
    Catch ex As Exception
      ' Errors are published and returned rather than thrown, so the MouseUp handler decides when
      ' to show them.
      objErrorDesc.Publish(ex, Nothing)
    End Try
    Return objErrorDesc
  End Function
#End Region
End Class
