' Totals notes by type, receipts and expenses for a chosen date range, reading them from local
' data files, and shows the results in two list views with options to print a summary or a
' detailed report. Inicializar prepares the date pickers and enables only the print menus that
' have a report defined. It also loads the payment-method names and collected flags into arrays
' indexed through Convertir, sets the dates and calls Recalcular. Recalcular zeroes the shared
' accumulators, runs LeerNotas, LeerCobros and LeerGastos in that order to add into them, then
' ActualizarPantalla redraws both lists from those arrays. MostrarLiquidacion creates one shared
' instance and reuses it on later calls.
Partial Public Class frmLiqPantalla

    ''' <summary>
    ''' InitializeComponent must run first, because the layout and Traducir calls below work on
    ''' controls it creates.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Inicializar Disposición Controles
        InicializarDisposicionControles()

        ' Traducir menús
        Me.Traducir(mnuAceptar, "Aceptar")
        Me.Traducir(mnuImprimir, "Imprimir")
        Me.Traducir(mnuImprResumen, "Resumen")
        Me.Traducir(mnuImprDetallada, "Detallada")
        Me.Traducir(btnCalcular, "Calcular")
        'Traducir
        Me.Traducir(Me, "Liquidacion")
    End Sub

#Region " Métodos Miembro "
    Private Sub mnuAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAceptar.Click
        ' Hands an OK result to CerrarForm; the instance stays referenced by g_frmLiqPantalla, so
        ' it can be shown again.
        CerrarForm(DialogResult.OK)
    End Sub

    'Declaraciones
    Public Shared g_frmLiqPantalla As PocketPC.frmLiqPantalla

    ''' <summary>
    ''' Returns False, after showing the error, when a report lookup or opening the payment-method
    ''' file fails. On True the lists already hold figures for the default range, because
    ''' AsignarFechas sets the pickers before Recalcular reads them back. The wait cursor is cleared
    ''' and the payment file disposed in Finally on every path.
    ''' </summary>
    Public Function Inicializar() As Boolean

        Dim Error_ As New Intersoft.Errors.CErrorDesc

        Dim bOkInf As Boolean
        Dim dbFPago As Intersoft.Database.Tablas.Configuracion.CFormaPagoData
        Dim drTmp As Intersoft.Database.CFileRow
        Dim iFormaPago As Integer
        Dim i As Integer

        Try

            ' hay que ver que existen los documentos necesarios para imprimir
            Intersoft.Tools.PocketPC.CWaitCursor.ShowWaitCursor(True)

            ' ponemos los datepickers para las fechas
            If dpFechaIni Is Nothing Then
                ' The picker wrappers are created only on the first call, so later calls on the
                ' reused screen keep the same wrappers around dpDesde and dpHasta.
                dpFechaIni = New Intersoft.Controls.DTPicker.CDTPicker(dpDesde)
                dpFechaIni.setFormat("dd/MM/yy")
            End If

            If dpFechaFin Is Nothing Then
                dpFechaFin = New Intersoft.Controls.DTPicker.CDTPicker(dpHasta)
                dpFechaFin.setFormat("dd/MM/yy")
            End If

            ' HayInforme reports through bOkInf whether a report of that type exists, and the menu
            ' is enabled only when it does; bOkInf is then reused for the summary lookup.
            Error_ = Intersoft.Database.Tablas.Configuracion.CDocImprimirData.HayInforme(Intersoft.Database.Tablas.Configuracion.CDocImprimirData.eTipoDocumento.c_Liquidacion_Detallada, bOkInf)
            ' When MsgBoxError reports true, initialisation stops here and the payment methods are
            ' not loaded.
            If Error_.MsgBoxError Then Return False
            mnuImprDetallada.Enabled = bOkInf

            Error_ = Intersoft.Database.Tablas.Configuracion.CDocImprimirData.HayInforme(Intersoft.Database.Tablas.Configuracion.CDocImprimirData.eTipoDocumento.c_Liquidacion_Resumen, bOkInf)
            If Error_.MsgBoxError Then Return False
            mnuImprResumen.Enabled = bOkInf

            'Cargar las formas de Pago.
            dbFPago = New Intersoft.Database.Tablas.Configuracion.CFormaPagoData

            ' The file is opened with OpenOrCreate rather than plain Open.
            Error_ = dbFPago.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
            If Error_.IsError Then
                Error_.MsgBoxError()
                Return False
            End If

            ' Reset before the scan, so a reload works out the bound only from the codes read this
            ' time.
            m_MaxCodFPago = 0
            If dbFPago.NumRegistros > 0 Then
                For i = 0 To dbFPago.NumRegistros - 1
                    ' A record that comes back as Nothing is skipped.
                    Error_ = dbFPago.LeerAleatorio(i, drTmp)
                    If Not drTmp Is Nothing Then
                        ' Column 0 holds the code, column 1 the name and column 3 the collected
                        ' flag. For example, code "B" maps to slot 2, its name goes to
                        ' NombreFPago(2), and a flag of " 1 " trims to "1" and marks EsCobrado(2)
                        ' True.
                        iFormaPago = Convertir(drTmp.Value(0))
                        NombreFPago(iFormaPago) = CStr(drTmp.Value(1))
                        EsCobrado(iFormaPago) = (CStr(drTmp.Value(3)).Trim = "1")
                        ' This holds the highest code read.
                        ' ActualizarPantalla lists payment methods only from 1 up to it.
                        m_MaxCodFPago = Math.Max(m_MaxCodFPago, iFormaPago)
                    End If
                Next
            End If

            ' pongo las fechas
            AsignarFechas()

            ' realizo los calculos
            Recalcular()

            Return True

        Catch ex As Exception
            ' The exception is published into Error_ and then shown before returning False.
            Error_.Publish(ex)
            Error_.MsgBoxError()
            Return False

        Finally

            ' dbFPago is still Nothing if the constructor threw, hence the check before Dispose.
            If dbFPago Is Nothing = False Then
                dbFPago.Dispose()
                dbFPago = Nothing
            End If

            ' cancelamos el reloj de espera
            Intersoft.Tools.PocketPC.CWaitCursor.ShowWaitCursor(False)
        End Try

    End Function

    ''' <summary>
    ''' Turns a code into an array index. Empty gives 0. A code starting with a character above
    ''' ASCII 64 gives its ASCII value minus 64, so "A" gives 1 and "C" gives 3. Anything else goes
    ''' through Val, so "3" gives 3. The index must fit the 0..40 arrays.
    ''' </summary>
    Private Function Convertir(ByVal Codigo As String) As Integer
        ' Esta funcion la he diservado para indexar 
        ' con enteros las maticez de facturación 
        ' en realidad se indexa por el valor ASCII -64
        ' para calcular con precisión sin necesidad de declarar un array haciendo calculos en el indice
        Dim nIndice As Integer

        ' Asc looks only at the first character, so "AB" gives 1 just as "A" does. A leading space
        ' has code 32, so " 3" goes to Val, which skips blanks and gives 3.
        If Codigo.Length = 0 Then
            nIndice = 0
        ElseIf Microsoft.VisualBasic.Asc(Codigo) > 64 Then
            nIndice = Microsoft.VisualBasic.Asc(Codigo) - 64
        Else
            ' Val reads leading digits and stops at the first non-digit, so "7x" gives 7 and a
            ' string with no digits gives 0.
            nIndice = CInt(Microsoft.VisualBasic.Val(Codigo))
        End If

        Return nIndice

    End Function

    ''' <summary>
    ''' Adds each note dated (column 36) inside the inclusive day range into per-type slots keyed by
    ''' column 2: column 32 into Importe and a count into NumNotas. Column 33 goes to Cobrado or
    ''' Pendiente according to the first payment method in column 34. Column 32 minus 33 is split
    ''' the same way by the second method in column 35. The caller must have zeroed the arrays,
    ''' because this only adds.
    ''' </summary>
    Private Function LeerNotas(ByVal FechaIni As Date, ByVal FechaFin As Date) As Intersoft.Errors.CErrorDesc

        Dim Error_ As New Intersoft.Errors.CErrorDesc
        Dim Tipo As String
        Dim iFormaPago As Integer
        Dim CodTipo As String

        Try

            ' The m_dbCabecera field is shared with AsignarFechas; Finally sets it back to
            ' Nothing, so it is valid only during this call.
            m_dbCabecera = New Intersoft.Database.Tablas.Exportacion.CNotaCabeceraData()

            Error_ = m_dbCabecera.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
            If Error_.IsError Then
                Error_.MsgBoxError()
                Return Error_
            End If

            ' With no records the file is closed and cleared here, so Finally sees Nothing and
            ' does nothing more.
            If m_dbCabecera.NumRegistros = 0 Then
                m_dbCabecera.CerrarFichero()
                m_dbCabecera.Dispose()
                m_dbCabecera = Nothing

                Return Error_
            End If

            ' mostramos el progress bar y ponemos los limites
            ProgressBar1.Visible = True
            ProgressBar1.Minimum = 0
            ProgressBar1.Maximum = m_dbCabecera.NumRegistros

            ' lo recorremos
            For iRecor As Integer = 0 To m_dbCabecera.NumRegistros - 1
                ' actualizamos el progress bar
                ProgressBar1.Value = iRecor

                ' leemos
                Error_ = m_dbCabecera.LeerAleatorio(iRecor, m_drCabecera)

                ' A failed read is shown and the loop goes on; only a row that is not Nothing is
                ' counted.
                If Error_.IsError Then
                    Error_.MsgBoxError()
                End If

                If Not (m_drCabecera Is Nothing) Then

                    ' comprobamos si el documento esta dentro del rango
                    If (CDate(m_drCabecera.Value(36)).Date >= FechaIni.Date) And (CDate(m_drCabecera.Value(36)).Date <= FechaFin.Date) Then
                        ' sumamos al tipo de documento
                        CodTipo = CStr(m_drCabecera.Value(2)).Trim

                        ' The type code is trimmed and converted with Convert.ToInt32, so "2" maps
                        ' to slot 2. A non-numeric code or one outside 0..10 throws, and the Catch
                        ' below ends the whole scan. Example: a type "2" note with column 32 = 100
                        ' adds 100 to Importe(2) and 1 to NumNotas(2).
                        Importe(Convert.ToInt32(CodTipo)) = CDec(Importe(Convert.ToInt32(CodTipo)) + m_drCabecera.Value(32))
                        NumNotas(Convert.ToInt32(CodTipo)) = NumNotas(Convert.ToInt32(CodTipo)) + 1

                        'Sumamos al Total por FormaPago
                        Tipo = CStr(m_drCabecera.Value(34))

                        ' Worked example: column 32 = 100, column 33 = 60, first method "A"
                        ' collected, second method "C" not collected. FormaPago(1) and Cobrado
                        ' gain 60, and Pendiente gains the remaining 40.
                        If EsCobrado(Convertir(Tipo)) Then
                            FormaPago(Convertir(Tipo)) = CDec(FormaPago(Convertir(Tipo)) + m_drCabecera.Value(33))
                            ' sumamos lo cobrado de este tipo de documento
                            Cobrado(Convert.ToInt32(CodTipo)) = CDec(Cobrado(Convert.ToInt32(CodTipo)) + m_drCabecera.Value(33))
                        Else
                            ' An amount under an uncollected method goes only to Pendiente and
                            ' never to a FormaPago slot.
                            Pendiente(Convert.ToInt32(CodTipo)) = CDec(Pendiente(Convert.ToInt32(CodTipo)) + m_drCabecera.Value(33))
                        End If

                        Tipo = CStr(m_drCabecera.Value(35))

                        ' An empty second code means the remainder (column 32 minus 33) is not
                        ' split at all.
                        If Tipo.Length > 0 Then
                            iFormaPago = Convertir(Tipo)
                            ' A code that converts to 0 ends this note's handling; since this is
                            ' the last step, the figures already added stay.
                            If iFormaPago = 0 Then
                                Continue For
                            End If
                            If EsCobrado(Convertir(Tipo)) Then
                                FormaPago(Convertir(Tipo)) = CDec(FormaPago(Convertir(Tipo)) + (m_drCabecera.Value(32) - m_drCabecera.Value(33)))
                                ' sumamos lo cobrado de este tipo de documento
                                Cobrado(Convert.ToInt32(CodTipo)) = CDec(Cobrado(Convert.ToInt32(CodTipo)) + (m_drCabecera.Value(32) - m_drCabecera.Value(33)))
                            Else
                                Pendiente(Convert.ToInt32(CodTipo)) = CDec(Pendiente(Convert.ToInt32(CodTipo)) + (m_drCabecera.Value(32) - m_drCabecera.Value(33)))
                            End If

                        End If
                    End If
                End If
            Next

            ProgressBar1.Visible = False

        Catch ex As Exception
            Error_.Publish(ex)
            Error_.MsgBoxError()
            Return Error_
        Finally

            If m_dbCabecera Is Nothing = False Then
                m_dbCabecera.CerrarFichero()
                m_dbCabecera.Dispose()
                m_dbCabecera = Nothing
            End If

            ProgressBar1.Visible = False
        End Try

    End Function

    ''' <summary>
    ''' Sums column 6 of each receipt dated (column 7) inside the range into Cobros, into the slot
    ''' of its payment code from column 8, and into the NumCobros count. Like LeerNotas it only
    ''' adds, so it relies on Recalcular's reset to avoid totals carrying over between runs.
    ''' </summary>
    Private Function LeerCobros(ByVal FechaIni As Date, ByVal FechaFin As Date) As Intersoft.Errors.CErrorDesc
        Dim Error_ As New Intersoft.Errors.CErrorDesc
        Dim dbCobro As Intersoft.Database.Tablas.Exportacion.CCobroData
        Dim drCobro As Intersoft.Database.CFileRow
        Dim iFormaPago As Integer

        Try

            dbCobro = New Intersoft.Database.Tablas.Exportacion.CCobroData()

            Error_ = dbCobro.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
            If Error_.IsError Then
                Error_.MsgBoxError()
                Return Error_
            End If

            ' Empty file: closed and cleared here, so Finally finds Nothing.
            If dbCobro.NumRegistros = 0 Then
                dbCobro.CerrarFichero()
                dbCobro.Dispose()
                dbCobro = Nothing

                Return Error_
            End If

            ' mostramos el progress bar y ponemos los limites
            ProgressBar1.Visible = True
            ProgressBar1.Minimum = 0
            ProgressBar1.Maximum = dbCobro.NumRegistros
            ' Value is reset to 0 before the loop, so a bar left over from LeerNotas does not
            ' start past the new Maximum.
            ProgressBar1.Value = 0

            ' lo recorremos
            For irecor As Integer = 0 To dbCobro.NumRegistros - 1
                ' actualizamos el progress bar
                ProgressBar1.Value = irecor

                ' leemos
                Error_ = dbCobro.LeerAleatorio(irecor, drCobro)

                If Error_.IsError Then
                    Error_.MsgBoxError()
                End If

                If Not (drCobro Is Nothing) Then

                    ' comprobamos si el documento esta dentro del rango
                    If (CDate(drCobro.Value(7)).Date >= FechaIni.Date) And (CDate(drCobro.Value(7)).Date <= FechaFin.Date) Then
                        ' sumamos al cobro y a la forma de pago
                        Cobros = CDec(Cobros + drCobro.Value(6))
                        ' The payment code goes through Convertir like the notes' codes, so a letter
                        ' code finds its slot too. Receipts add to their method's slot without
                        ' checking EsCobrado.
                        iFormaPago = Convertir(CStr(drCobro.Value(8)))
                        FormaPago(iFormaPago) = CDec(FormaPago(iFormaPago) + drCobro.Value(6))
                        NumCobros = NumCobros + 1
                    End If
                End If
            Next

            ProgressBar1.Visible = False

        Catch ex As Exception
            Error_.Publish(ex)
            Error_.MsgBoxError()
            Return Error_
        Finally

            If dbCobro Is Nothing = False Then
                dbCobro.CerrarFichero()
                dbCobro.Dispose()
                dbCobro = Nothing
            End If

            ProgressBar1.Visible = False
        End Try

    End Function

    ''' <summary>
    ''' Sums column 2 of each expense dated (column 3) inside the range into Gastos and counts them
    ''' in NumGastos; ActualizarPantalla subtracts Gastos from the amount to hand over.
    ''' </summary>
    Private Function LeerGastos(ByVal FechaIni As Date, ByVal FechaFin As Date) As Intersoft.Errors.CErrorDesc
        Dim Error_ As New Intersoft.Errors.CErrorDesc
        Dim dbGastos As Intersoft.Database.Tablas.Exportacion.CGastoData
        Dim drGastos As Intersoft.Database.CFileRow

        Try

            dbGastos = New Intersoft.Database.Tablas.Exportacion.CGastoData()

            Error_ = dbGastos.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
            If Error_.IsError Then
                Error_.MsgBoxError()
                Return Error_
            End If

            ' Empty file: closed and cleared here, so Finally finds Nothing.
            If dbGastos.NumRegistros = 0 Then
                dbGastos.CerrarFichero()
                dbGastos.Dispose()
                dbGastos = Nothing

                Return Error_
            End If

            ' mostramos el progress bar y ponemos los limites
            ProgressBar1.Visible = True
            ProgressBar1.Minimum = 0
            ProgressBar1.Maximum = dbGastos.NumRegistros
            ProgressBar1.Value = 0

            ' lo recorremos
            For iRecor As Integer = 0 To dbGastos.NumRegistros - 1
                ' actualizamos el progress bar
                ProgressBar1.Value = iRecor

                ' leemos
                Error_ = dbGastos.LeerAleatorio(iRecor, drGastos)

                If Error_.IsError Then
                    Error_.MsgBoxError()
                End If

                If Not (drGastos Is Nothing) Then

                    ' comprobamos si el documento esta dentro del rango
                    If (CDate(drGastos.Value(3)).Date >= FechaIni.Date) And (CDate(drGastos.Value(3)).Date <= FechaFin.Date) Then
                        ' sumamos el gasto
                        Gastos = CDec(Gastos + drGastos.Value(2))
                        NumGastos = NumGastos + 1
                    End If
                End If
            Next

            ProgressBar1.Visible = False

        Catch ex As Exception
            Error_.Publish(ex)
            Error_.MsgBoxError()
            Return Error_
        Finally

            If dbGastos Is Nothing = False Then
                dbGastos.CerrarFichero()
                dbGastos.Dispose()
                dbGastos = Nothing
            End If

            ProgressBar1.Visible = False
        End Try

    End Function

    ''' <summary>
    ''' Rebuilds both lists from the arrays. The details list gets one row for each note type from 1
    ''' to 10 that has notes, then rows for receipts and expenses when there are any. The totals
    ''' list is headed by the summed Importe, shows each collected payment method with a non-zero
    ''' sum, and ends with the amount to hand over.
    ''' </summary>
    Private Function ActualizarPantalla() As Intersoft.Errors.CErrorDesc

        Dim Error_ As New Intersoft.Errors.CErrorDesc
        Dim ItemAUX As ListViewItem
        Dim i As Integer
        Dim Descripcion As String
        Dim Total As Decimal = New Decimal(0)

        ' limpiamos la pantalla
        lvwDetalles.Clear()
        lvwDetalles.View = View.Details

        lvwDetalles.Columns.Add(Me.Traducir("Num"), CInt(40), HorizontalAlignment.Right)
        lvwDetalles.Columns.Add(Me.Traducir("Tip"), CInt(80), HorizontalAlignment.Left)
        lvwDetalles.Columns.Add(Me.Traducir("Importe"), CInt(70), HorizontalAlignment.Right)
        lvwDetalles.Columns.Add(Me.Traducir("Cobrado"), CInt(70), HorizontalAlignment.Right)
        lvwDetalles.Columns.Add(Me.Traducir("Pendiente"), CInt(70), HorizontalAlignment.Right)

        ' Only slots 1 to 10 are listed, and a type with no notes in range is left out.
        For i = 1 To 10
            If NumNotas(i) <= 0 Then
                Continue For
            End If

            ItemAUX = New ListViewItem(NumNotas(i).ToString)
            ' The error from the name lookup is not checked; concatenating with "" turns a Nothing
            ' description into an empty string.
            Error_ = Intersoft.Database.Tablas.Configuracion.CTipoNotaData.NombreTipoNota(i.ToString, Descripcion)
            ItemAUX.SubItems.Add(Descripcion & "")
            ItemAUX.SubItems.Add(Intersoft.Database.Tablas.Configuracion.CEmpresaData.FormatImporte(Importe(i)))
            ItemAUX.SubItems.Add(Intersoft.Database.Tablas.Configuracion.CEmpresaData.FormatImporte(Cobrado(i)))
            ItemAUX.SubItems.Add(Intersoft.Database.Tablas.Configuracion.CEmpresaData.FormatImporte(Pendiente(i)))

            lvwDetalles.Items.Add(ItemAUX)
            ' Total adds only note amounts; receipts and expenses are shown on their own rows but
            ' not summed here.
            Total = Total + Importe(i)

        Next

        If NumCobros > 0 Then
            ItemAUX = New ListViewItem(NumCobros.ToString)
            ItemAUX.SubItems.Add(Traducir("Cobros"))
            ItemAUX.SubItems.Add(Intersoft.Database.Tablas.Configuracion.CEmpresaData.FormatImporte(Cobros))
            lvwDetalles.Items.Add(ItemAUX)
        End If

        If NumGastos > 0 Then
            ItemAUX = New ListViewItem(NumGastos.ToString)
            ItemAUX.SubItems.Add(Traducir("Gastos"))
            ItemAUX.SubItems.Add(Intersoft.Database.Tablas.Configuracion.CEmpresaData.FormatImporte(Gastos))
            lvwDetalles.Items.Add(ItemAUX)
        End If

        lvwTotales.Clear()
        lvwTotales.View = View.Details

        lvwTotales.Columns.Add(Me.Traducir("Venta Total:"), CInt(100), HorizontalAlignment.Left)
        ' The sale total becomes the second column's header text, written with Decimal.ToString
        ' rather than FormatImporte.
        lvwTotales.Columns.Add(Total.ToString, CInt(70), HorizontalAlignment.Right)

        ' Example: if codes "A", "B" and "C" were loaded, m_MaxCodFPago is 3 and slots 1 to 3 are
        ' checked.
        For i = 1 To m_MaxCodFPago
            If FormaPago(i) <> 0 And EsCobrado(i) Then
                ItemAUX = New ListViewItem(NombreFPago(i))
                ItemAUX.SubItems.Add(Intersoft.Database.Tablas.Configuracion.CEmpresaData.FormatImporte(FormaPago(i)))
                lvwTotales.Items.Add(ItemAUX)
            End If
        Next

        ItemAUX = New ListViewItem(Me.Traducir("A ENTREGAR:"))
        ' Adds slots 1 to 3 whatever their EsCobrado flag and subtracts Gastos. Example:
        ' FormaPago(1) = 60, FormaPago(2) = 0, FormaPago(3) = 25 and Gastos = 15 give 70.
        ItemAUX.SubItems.Add(Intersoft.Database.Tablas.Configuracion.CEmpresaData.FormatImporte((CDec(FormaPago(1) + FormaPago(2) + FormaPago(3)) - Gastos)))
        lvwTotales.Items.Add(ItemAUX)

    End Function

    ''' <summary>
    ''' Reads the range from the pickers, zeroes every accumulator, then runs the three readers in
    ''' order and redraws the lists. The readers only add, so this reset is what keeps totals from
    ''' building up over repeated presses of Calcular. NombreFPago and EsCobrado are not touched,
    ''' because they come from Inicializar.
    ''' </summary>
    Private Sub Recalcular()
        Dim i As Integer = 0 'Contador
        Try
            Intersoft.Tools.PocketPC.CWaitCursor.ShowWaitCursor(True)

            'leer la fechas de los datepickers.
            FechaIni = CDate(dpFechaIni.getDBTime)
            FechaFin = CDate(dpFechaFin.getDBTime)

            'Imprem, Venta, cobro (Inicializar los arrays).
            For i = 0 To 10
                ' Looping from 0 to 10 covers all eleven slots of the per-type arrays.
                NumNotas(i) = 0
                Importe(i) = 0
                Cobrado(i) = 0
                Pendiente(i) = 0
            Next
            For i = 0 To FormaPago.Length - 1
                ' FormaPago is cleared by its Length, so all 41 slots (0 to 40) are reset.
                FormaPago(i) = 0
            Next

            'Gastos y Cobros
            NumCobros = 0
            Cobros = 0
            NumGastos = 0
            Gastos = 0

            'Llamar a LeerNotas, LeerCobros y LeerGastos.
            LeerNotas(FechaIni, FechaFin)
            LeerCobros(FechaIni, FechaFin)
            LeerGastos(FechaIni, FechaFin)

            ' Runs whatever the readers returned, so the lists show whatever was summed before any
            ' failure.
            ActualizarPantalla()
        Finally
            Intersoft.Tools.PocketPC.CWaitCursor.ShowWaitCursor(False)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the start picker to the date of record 0 in the notes file, which is its first stored
    ''' record and not necessarily the earliest date, and sets the end picker to now. If the file
    ''' cannot be opened, neither picker changes; if it is empty, only the end date is set.
    ''' </summary>
    Private Sub AsignarFechas()
        Dim Error_ As New Intersoft.Errors.CErrorDesc
        Dim dcTmp As Decimal = 0

        Try

            m_dbCabecera = New Intersoft.Database.Tablas.Exportacion.CNotaCabeceraData()

            Error_ = m_dbCabecera.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
            If Error_.IsError Then
                ' Returning inside Try still runs Finally, which closes and clears m_dbCabecera.
                Return
            End If

            If m_dbCabecera.NumRegistros > 0 Then
                ' leemos el primer documento para tener la primera fecha
                Error_ = m_dbCabecera.LeerAleatorio(0, m_drCabecera)
                If Error_.IsError Then
                    Error_.MsgBoxError()
                End If

                If Not (m_drCabecera Is Nothing) Then
                    FechaIni = CDate(m_drCabecera.Value(36))
                    dpFechaIni.setDate(FechaIni)
                End If

            End If

            ' The readers compare by .Date, so the time of day carried by Now does not shorten the
            ' last day of the range.
            dpFechaFin.setDate(Date.Now)

            Return

        Catch ex As Exception
            Error_.Publish(ex)
            Error_.MsgBoxError()
            Return
        Finally
            If m_dbCabecera Is Nothing = False Then
                m_dbCabecera.CerrarFichero()
                m_dbCabecera.Dispose()
                m_dbCabecera = Nothing
            End If
        End Try

    End Sub
#End Region

#Region " Members "
    'Members
    Protected m_drCabecera As Intersoft.Database.CFileRow
    ''' <summary>
    ''' LeerNotas and AsignarFechas each assign this field, close it and clear it within one call,
    ''' so it is Nothing between calls.
    ''' </summary>
    Protected m_dbCabecera As Intersoft.Database.Tablas.Exportacion.CNotaCabeceraData

    ''' <summary>
    ''' Per-type accumulators indexed 0 to 10 by the note type code; LeerNotas fills them and
    ''' Recalcular resets them.
    ''' </summary>
    Private NumNotas(10) As Integer
    Private Importe(10) As Decimal
    Private Cobrado(10) As Decimal
    Private Pendiente(10) As Decimal
    ''' <summary>
    ''' Per-payment-method arrays indexed 0 to 40 through Convertir. FormaPago is reset on each
    ''' Recalcular, while NombreFPago and EsCobrado are loaded in Inicializar.
    ''' </summary>
    Private FormaPago(40) As Decimal
    Private NombreFPago(40) As String
    ''' <summary>
    ''' Counts and sums for receipts and expenses; they are reset in Recalcular and filled by
    ''' LeerCobros and LeerGastos.
    ''' </summary>
    Private NumCobros As Integer
    Private Cobros As Decimal
    Private NumGastos As Integer
    Private Gastos As Decimal
    Private EsCobrado(40) As Boolean
    Private m_MaxCodFPago As Integer

    ''' <summary>
    ''' The range last read from the pickers, by either Recalcular or OnImprimir.
    ''' </summary>
    Private FechaIni As Date
    Private FechaFin As Date

    ''' <summary>
    ''' Wrappers around the dpDesde and dpHasta controls, created once in Inicializar.
    ''' </summary>
    Private dpFechaIni As Intersoft.Controls.DTPicker.CDTPicker
    Private dpFechaFin As Intersoft.Controls.DTPicker.CDTPicker

#End Region

#Region " Manejadores Control "
    ' Datos
    Private Sub btnCalcular_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCalcular.Click
        ' Re-reads the pickers and rebuilds every total from the files.
        Recalcular()
    End Sub

    ' This screen is reused, and Inicializar fills the lists while it is hidden; Mono only lays a
    ' list's header out while it is shown, so the view is set again each time the screen shows.
    Private Sub frmLiqPantalla_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        If Not Visible Then Exit Sub
        lvwDetalles.View = View.List : lvwDetalles.View = View.Details
        lvwTotales.View = View.List : lvwTotales.View = View.Details
    End Sub
#End Region

#Region " Manejadores Aplicacion "

#End Region

#Region " Manejadores Menu "
    ''' <summary>
    ''' Inicializar enables this menu only when a summary report is defined; the outcome of printing
    ''' is passed to MsgBoxError.
    ''' </summary>
    Private Sub mnuImprResumen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuImprResumen.Click
        Dim Error_ As New Intersoft.Errors.CErrorDesc

        Error_ = OnImprimir(Me, Intersoft.Database.Tablas.Configuracion.CDocImprimirData.eTipoDocumento.c_Liquidacion_Resumen)
        Error_.MsgBoxError()
    End Sub

    ''' <summary>
    ''' Inicializar enables this menu only when a detailed report is defined.
    ''' </summary>
    Private Sub mnuImprDetallada_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuImprDetallada.Click
        Dim Error_ As New Intersoft.Errors.CErrorDesc

        Error_ = OnImprimir(Me, Intersoft.Database.Tablas.Configuracion.CDocImprimirData.eTipoDocumento.c_Liquidacion_Detallada)
        Error_.MsgBoxError()
    End Sub
#End Region

#Region " Impresion "
    ''' <summary>
    ''' Asks the user to pick a report of TipoDoc and gets a temporary data file name. When the
    ''' chosen row names both a report file (column 3) and a printer (column 2), it generates the
    ''' document and prints one copy. A cancelled selection or an empty name ends with no error.
    ''' </summary>
    Private Function OnImprimir(ByVal frmParent As System.Windows.Forms.Form, ByVal TipoDoc As Intersoft.Database.Tablas.Configuracion.CDocImprimirData.eTipoDocumento) As Intersoft.Errors.IErrorDesc
        Const k_Sub As String = "frmLiqPantalla::OnImprimir"

        Dim Error_ As New Intersoft.Errors.CErrorDesc
        Dim bOk As Boolean
        Dim drTmp As Intersoft.Database.CFileRow
        Dim sNombreFichero As String
        Dim sNombreFDatos As String
        Dim sImpresora As String
        Dim aTags() As Object
        Dim aParam() As Object

        Try
            Intersoft.Tools.PocketPC.CWaitCursor.ShowWaitCursor(True)

            ' vemos que informe quiere generar
            Error_ = frmSelInforme.SelInforme(Me, TipoDoc, drTmp, bOk)
            If Error_.IsError Then
                Return Error_
            End If

            If bOk = False Then
                Return Error_
            End If

            ' obtenemos un fichero temporal
            Error_ = Intersoft.Preventa.Config.CConfigDir.FicheroTemporal(Intersoft.Preventa.Config.CConfigDir.eCodDir.c_DIR_TEMP, sNombreFDatos)
            If Error_.IsError Then
                Return Error_
            End If

            ' The pickers are read again so the printed range matches what is on screen even if
            ' Calcular was not pressed; this also updates the fields Recalcular uses.
            FechaIni = CDate(dpFechaIni.getDBTime)
            FechaFin = CDate(dpFechaFin.getDBTime)

            ' obtenemos el fichero de informes
            sNombreFichero = CStr(drTmp.Value(3)).Trim
            sImpresora = CStr(drTmp.Value(2)).Trim

            If (sNombreFichero.Length = 0 Or sImpresora.Length = 0) Then
                Return Error_
            End If

            ' generamos los parametros del proceso
            aTags = New Object() {Intersoft.Preventa.Config.CConfigDir.AppPath, sNombreFDatos, Intersoft.Database.Tablas.Configuracion.CEmpresaData.CodigoEmpresa, _
                                  Intersoft.Database.Tablas.Configuracion.CDocImprimirData.GetCodigoDocPorTipo(TipoDoc), FechaIni, FechaFin}
            ' The tag array is wrapped as a single element so the engine receives it as one
            ' argument. Its order is app path, data file, company code, document code, start date,
            ' end date.
            aParam = New Object() {aTags}

            ' The stored report name is joined directly to the reports directory path.
            sNombreFichero = Intersoft.Preventa.Config.CConfigDir.GetDirectorio(Intersoft.Preventa.Config.CConfigDir.eCodDir.c_DIR_INFORME) & sNombreFichero

            ' hacemos el documento
            Error_ = Intersoft.Print.CImpresoraEngine.GenerarDocumento(sNombreFichero, sNombreFDatos, aParam)
            If Error_.IsError Then
                Return Error_
            End If

            Error_ = Intersoft.Print.CImpresoraEngine.ImprimirDocumento(sImpresora, sNombreFDatos, 1, True, True)
            If Error_.IsError Then
                Return Error_
            End If
        Catch ex As Exception
            ' Exceptions are published into Error_ and returned to the caller rather than shown
            ' here.
            Error_.Publish(ex, k_Sub)
        Finally
            Intersoft.Tools.PocketPC.CWaitCursor.ShowWaitCursor(False)
        End Try

        Return Error_
    End Function
#End Region

#Region " Menu Main "
    ''' <summary>
    ''' Asks for a company first and returns without error if the user cancels. Exceptions are
    ''' published into the returned error rather than shown here.
    ''' </summary>
    Public Shared Function MostrarLiquidacion(ByVal frmParent As System.Windows.Forms.Form) As Intersoft.Errors.IErrorDesc
        Dim Error_ As New Intersoft.Errors.CErrorDesc
        Const k_Sub As String = "MostrarLiquidacion"

        Dim bOk As Boolean

        Try

            ' seleccionamos la empresa
            Error_ = frmSelEmpresa.SeleccionarEmpresa(frmParent, bOk)
            If Error_.IsError Then
                Return Error_
            End If

            If Not bOk Then Return Error_

            ' The one screen is created on first use and kept for later calls. The form is shown
            ' only when initialisation succeeds.
            If g_frmLiqPantalla Is Nothing Then g_frmLiqPantalla = New frmLiqPantalla
            If g_frmLiqPantalla.Inicializar() Then
                g_frmLiqPantalla.MostrarForm(frmParent, True)
            End If

        Catch ex As Exception
            Error_.Publish(ex, k_Sub)
        End Try

        Return Error_
    End Function
#End Region

End Class
