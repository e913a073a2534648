''' <summary>
''' Dialog to edit an IrDA printer. An IrDA printer has no port settings (CImpresoraIrDA ignores the
''' parameters column), so only the block size and the wait between blocks are edited. Call
''' Inicializado before showing it, then read ExitSeleccion and, on c_ES_OK, TamanoBloque and
''' TiempoBloque.
''' </summary>
Public Class frmMantIrDA
  Inherits frmBase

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

    Traducir(mnuAceptar, "Aceptar")
    Traducir(mnuCancel, "Cancelar")
    Traducir(Label1, "Tam. Bloque:")
    Traducir(Label2, "Tiempo entre Bloque:")
    Traducir(Me, "Mantenimiento IrDA")
  End Sub

#Region "Atrubutos"
  Protected m_iTamanoBloque As Integer
  Protected m_iTiempoBloque As Integer

  ''' <summary>
  ''' Starts as cancel, so any close other than through Aceptar reports c_ES_CANCEL.
  ''' </summary>
  Private m_ExitSeleccion As eExitSeleccion = eExitSeleccion.c_ES_CANCEL
#End Region

#Region "Properties"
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
#End Region

#Region "Public Métodos"
  ''' <summary>
  ''' Loads the caller's values into the controls before the form is shown; it always returns
  ''' True.
  ''' </summary>
  Public Function Inicializado(ByVal strInfo As String, _
                               ByVal iTamanoBloque As Integer, _
                               ByVal iTiempoBloque As Integer) As Boolean
    m_iTamanoBloque = iTamanoBloque
    m_iTiempoBloque = iTiempoBloque

    udTamBloque.Text = m_iTamanoBloque.ToString
    udTiempoBloque.Text = m_iTiempoBloque.ToString
    txtInfo.Text = strInfo

    Inicializado = True
  End Function
#End Region

#Region "Handles"
  Private Sub mnuAceptar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuAceptar.Click
    Dim objErrorDesc As New Intersoft.Errors.CErrorDesc
    Try
      ' The designer limits block size to 0 to 10000 in steps of 10, and block time to 0 to 10000
      ' in steps of 100.
      m_iTamanoBloque = Convert.ToInt32(udTamBloque.Text)
      m_iTiempoBloque = Convert.ToInt32(udTiempoBloque.Text)

      m_ExitSeleccion = eExitSeleccion.c_ES_OK
      CerrarForm(DialogResult.OK)
    Catch ex As Exception
      objErrorDesc.Publish(ex, Nothing)
      objErrorDesc.MsgBoxError()
    End Try
  End Sub

  Private Sub mnuCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuCancel.Click
    m_ExitSeleccion = eExitSeleccion.c_ES_CANCEL
    ' Cancel also closes with DialogResult.OK, so callers must read ExitSeleccion rather than the
    ' dialog result to tell Aceptar from Cancelar.
    CerrarForm(DialogResult.OK)
  End Sub
#End Region
End Class
