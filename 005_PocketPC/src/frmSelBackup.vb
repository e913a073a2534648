' Builds a dialog that lists the current company's saved sales backups and returns the folder the
' user picks. Inicializar must run before the form is shown. It scans the backup directory for
' subfolders whose names start with the company code, decodes a timestamp from fixed positions in
' each name, and lists that timestamp with the full path as item data. Both buttons close with
' DialogResult.OK, so callers learn the outcome only from ExitSeleccion and Directorio.
Imports PocketPC.Intersoft.Database.Tablas.Configuracion
Imports PocketPC.Intersoft.Controls
Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.Database
Imports PocketPC.Intersoft.Preventa
Imports PocketPC.Intersoft.Preventa.Config

Public Class frmSelBackup

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        InicializarDisposicionControles()
        Traducir(Me.cmdAceptar, "Aceptar")
        Traducir(Me.Label1, "Seleccione la copia de backup:")
        Traducir(Me.cmdCancelar, "Cancelar")
        Traducir(Me, "Seleccionar Backup")

    End Sub

    Public Enum eExitSeleccion
        c_ES_CANCEL
        c_ES_OK
    End Enum

    ''' <summary>
    ''' Starts as cancel, so a form closed any other way reports no selection.
    ''' </summary>
    Private m_ExitSeleccion As eExitSeleccion = eExitSeleccion.c_ES_CANCEL
    Private m_Directorio As String
    Public ReadOnly Property ExitSeleccion() As eExitSeleccion
        Get
            Return m_ExitSeleccion
        End Get
    End Property
    Public ReadOnly Property Directorio() As String
        Get
            Return m_Directorio
        End Get
    End Property
    Public Function Inicializar() As Boolean
        Me.lstBackup.Items.Clear()

        Dim RutaBkp As String = CConfigDir.GetDirectorio(CConfigDir.eCodDir.c_DIR_VentaBackup)
        Dim Dir() As String = System.IO.Directory.GetDirectories(RutaBkp, CEmpresaData.CodigoEmpresa + "*")
        ' The full paths are sorted by string order and then read from the upper bound down, so
        ' they are listed in reverse name order. With no matches the upper bound is -1, the loop
        ' is skipped and the list stays empty.
        If Dir.Length > 0 Then Array.Sort(Dir)

        For i As Int32 = Dir.GetUpperBound(0) To 0 Step -1
            ' Buscar donde empieza el directorio a partir del último \ (o /, con Mono)
            Dim Carpeta As String = CStr(Dir(i))
            ' pos is the index just past the last separator, or 0 if there is none, so the offsets
            ' below count from the start of the folder's own name.
            Dim pos As Int32 = Carpeta.LastIndexOfAny(New Char() {"\"c, "/"c}) + 1

            ' Iniciar Valores
            Dim _año, _mes, _dia As Int32
            ' The name must hold yymmdd at offsets 2 to 7 and hhmmss at offsets 11 to 16, and "20"
            ' is put before the year. For example, "240315" and "143005" give 15-03-2024 14:30:05.
            ' A shorter name, non-digits or an impossible date throws out of Inicializar.
            Dim _hora, _minuto, _segundo As Int32

            ' Obtener Fechas
            _año = CInt("20" + Carpeta.Substring(pos + 2, 2))
            _mes = CInt(Carpeta.Substring(pos + 4, 2))
            _dia = CInt(Carpeta.Substring(pos + 6, 2))

            ' Obtener Hora
            _hora = CInt(Carpeta.Substring(pos + 11, 2))
            _minuto = CInt(Carpeta.Substring(pos + 13, 2))
            _segundo = CInt(Carpeta.Substring(pos + 15, 2))

            Dim FechaBackup As New Date(_año, _mes, _dia, _hora, _minuto, _segundo)

            Dim cItem As New CListItem(FechaBackup.ToString("dd-MM-yyyy HH:mm:ss"), Carpeta)
            Me.lstBackup.Items.Add(cItem)
        Next

        Return True
    End Function
    Private Sub cmdAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAceptar.Click
        ' With no row selected, the button is disabled instead of closing the form.
        ' lstBackup_SelectedIndexChanged enables it again.
        If Me.lstBackup.SelectedIndex < 0 Then
            Me.cmdAceptar.Enabled = False
        Else
            Dim cBackupSeleccionado As CListItem = CType(lstBackup.SelectedItem, CListItem)
            m_Directorio = CStr(cBackupSeleccionado.m_ItemData)
            m_ExitSeleccion = eExitSeleccion.c_ES_OK
            CerrarForm(System.Windows.Forms.DialogResult.OK)
        End If
    End Sub
    Private Sub lstBackup_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstBackup.SelectedIndexChanged
        Me.cmdAceptar.Enabled = (Me.lstBackup.SelectedIndex >= 0)
    End Sub
    Private Sub cmdCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancelar.Click
        m_Directorio = ""
        m_ExitSeleccion = eExitSeleccion.c_ES_CANCEL
        ' Closes with the same DialogResult as accepting does, so only the empty Directorio and
        ' the cancel value mark this path.
        CerrarForm(System.Windows.Forms.DialogResult.OK)
    End Sub

End Class
