Imports PocketPC.Intersoft.Database

''' <summary>
''' Read-only summary of a document header: one list row per used VAT slot, plus the overall
''' base, taxes, special taxes and the header's stored total.
''' </summary>
Public Class frmVerTotales

    'Clase genérica para el tratamiento de las Tablas
    Protected m_drAgente As CFileRow

    'Clase genérica para el tratamiento de las Tablas
    Protected m_dbAgente As PocketPC.Intersoft.Database.Tablas.Configuracion.CAgenteData

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Agregar cualquier inicialización después de la llamada a InitializeComponent()
        InicializarDisposicionControles()
        Traducir(mnuAceptar, "Aceptar")

        ' lblAgente labels the base sum, lblNombre the taxes and lblClave1 the special taxes,
        ' matching the text boxes placed beside them.
        Traducir(Me.lblAgente, "Suma Importes:")
        Traducir(Me.lblNombre, "Impuestos:")
        Traducir(Me.lblClave1, "Impuestos Especiales:")
        Traducir(Me.lblTotal, "Total:")

        Traducir(Me, "Totales de Nota")
    End Sub

    Private Sub mnuAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAceptar.Click
        CerrarForm(System.Windows.Forms.DialogResult.OK)
    End Sub

    Private Sub mnuCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        CerrarForm(System.Windows.Forms.DialogResult.OK)
    End Sub


    ''' <summary>
    ''' Inicializa el formulario
    ''' </summary>
    ''' <returns>Devuelve true si se ha podido crear el formulario
    ''' Devuelve False si surgio algún error o si se ha cancelado
    ''' </returns>
    Public Function Inicializar(ByVal Cabecera As CFileRow, ByVal IGIC As Boolean) As Boolean
        ' Cabecera is a working note header (Temporales.CNotaCabeceraData): per VAT slot 1..5 the
        ' gross (a slot with gross 0 is unused), base, VAT, surcharge (read only when not IGIC) and
        ' special taxes, and the note's total; the VAT rates come from CIVAData.
        Dim drTipo As CFileRow
        Dim objError As New Intersoft.Errors.CErrorDesc
        Dim sumaImporte As Decimal = 0
        Dim sumaImpuestos As Decimal = 0
        Dim TotalImpuestoEsp As Decimal = 0
        Dim sumaTotal As Decimal = 0
        Dim li As ListViewItem
        Dim dbTipo As Tablas.Configuracion.CIVAData
        Dim Aux As Decimal = 0


        Try

            ' Importe, Impuesto y Recargo darán la suma de cada concepto, a base imponible, Impuesto total, y Recargo total respectivamente
            ' SumaTotal será el total de la base imponible más los impuestos devengados

            lvwDetalles.View = Windows.Forms.View.Details
            ' Columns are added on every call, so call Inicializar once per form instance.
            ' Column order must match the subitems each row adds: type, base, tax, surcharge
            ' when present, total.
            lvwDetalles.Columns.Add(Traducir("Tipo"), 40, HorizontalAlignment.Left)
            lvwDetalles.Columns.Add(Traducir("base"), 70, HorizontalAlignment.Left)
            ' With IGIC there is no surcharge column, so each row adds one subitem fewer. The
            ' If Not IGIC blocks below keep rows and columns in step.
            If (Not IGIC) Then
                lvwDetalles.Columns.Add(Traducir("IVA"), 60, HorizontalAlignment.Left)
                lvwDetalles.Columns.Add(Traducir("RE"), 60, HorizontalAlignment.Left)
            Else
                lvwDetalles.Columns.Add(Traducir("IGIC"), 60, HorizontalAlignment.Left)
            End If
            lvwDetalles.Columns.Add(Traducir("TOTAL"), 70, HorizontalAlignment.Left)


            ' Slots 1 to 5 repeat the same steps. A slot whose TipoIVAn is 0 adds no row and
            ' contributes nothing to the base or tax sums.
            dbTipo = New Tablas.Configuracion.CIVAData

            ' T1 ( Bases e Impuestos )
            If Cabecera(Tablas.Temporales.CNotaCabeceraData.CampoIndex.c_BRUTO1) <> 0 Then

                ' Contendrá el total para cada tipo de IVA
                sumaTotal = 0

                ' Obtenemos el % de iva a aplicar
                dbTipo.BuscarPorCodigo("1", drTipo, True)

                ' If no rate with this code is found, the row is labelled with the slot name
                ' instead of a percentage.
                If drTipo Is Nothing Then
                    li = New ListViewItem("T1")
                Else
                    Aux = drTipo(Tablas.Configuracion.CIVAData.CampoIndex.c_PORCENTAJE)
                    ' Decimal.ToString follows the current culture, so 10.5 shows as "10,5%"
                    ' under a Spanish culture.
                    li = New ListViewItem(Aux.ToString + "%")
                End If


                ' Sumamos la base imponible
                Aux = Cabecera(Tablas.Temporales.CNotaCabeceraData.CampoIndex.c_B_IMPONIBLE1)
                ' sumaTotal is reset per slot and holds only this row's total, while
                ' sumaImporte and sumaImpuestos accumulate across all slots.
                sumaTotal += Aux
                sumaImporte += Aux
                li.SubItems.Add(Intersoft.Database.Tablas.Configuracion.CEmpresaData.FormatImporte(Aux))


                ' Sumamos el total del Impuesto
                Aux = Cabecera(Tablas.Temporales.CNotaCabeceraData.CampoIndex.c_IVA1)
                sumaTotal += Aux
                sumaImpuestos += Aux
                li.SubItems.Add(Intersoft.Database.Tablas.Configuracion.CEmpresaData.FormatImporte(Aux))


                ' Sumamos el total del Recargo siempre que no sea IGIC
                If (Not IGIC) Then
                    Aux = Cabecera(Tablas.Temporales.CNotaCabeceraData.CampoIndex.c_RECARGO1)
                    sumaTotal += Aux
                    ' The surcharge counts towards the overall taxes figure. For example, base
                    ' 100.00, tax 10.00 and surcharge 1.40 give a row total of 111.40 and add
                    ' 11.40 to sumaImpuestos.
                    sumaImpuestos += Aux
                    li.SubItems.Add(Intersoft.Database.Tablas.Configuracion.CEmpresaData.FormatImporte(Aux))
                End If

                ' Colocamos el total de la base imponible + Impuestos
                li.SubItems.Add(Intersoft.Database.Tablas.Configuracion.CEmpresaData.FormatImporte(sumaTotal))

                ' Insertamos el nueva fila en la listview
                lvwDetalles.Items.Add(li)
            End If


            ' T2 ( Bases e Impuestos )
            If Cabecera(Tablas.Temporales.CNotaCabeceraData.CampoIndex.c_BRUTO2) <> 0 Then

                ' Contendrá el total para cada tipo de IVA
                sumaTotal = 0

                ' Obtenemos el % de iva a aplicar
                dbTipo.BuscarPorCodigo("2", drTipo, True)

                If drTipo Is Nothing Then
                    li = New ListViewItem("T2")
                Else
                    Aux = drTipo(Tablas.Configuracion.CIVAData.CampoIndex.c_PORCENTAJE)
                    li = New ListViewItem(Aux.ToString + "%")
                End If

                ' Sumamos la base imponible
                Aux = Cabecera(Tablas.Temporales.CNotaCabeceraData.CampoIndex.c_B_IMPONIBLE2)
                sumaTotal += Aux
                sumaImporte += Aux
                li.SubItems.Add(Intersoft.Database.Tablas.Configuracion.CEmpresaData.FormatImporte(Aux))

                ' Sumamos el total del Impuesto
                Aux = Cabecera(Tablas.Temporales.CNotaCabeceraData.CampoIndex.c_IVA2)
                sumaTotal += Aux
                sumaImpuestos += Aux
                li.SubItems.Add(Intersoft.Database.Tablas.Configuracion.CEmpresaData.FormatImporte(Aux))

                ' Sumamos el total del Recargo
                If Not IGIC Then

                    Aux = Cabecera(Tablas.Temporales.CNotaCabeceraData.CampoIndex.c_RECARGO2)
                    sumaTotal += Aux
                    sumaImpuestos += Aux

                    li.SubItems.Add(Intersoft.Database.Tablas.Configuracion.CEmpresaData.FormatImporte(Aux))
                End If
                ' Colocamos el total de la base imponible + Impuestos
                li.SubItems.Add(Intersoft.Database.Tablas.Configuracion.CEmpresaData.FormatImporte(sumaTotal))

                ' Insertamos el nueva fila en la listview
                lvwDetalles.Items.Add(li)
            End If


            ' T3 ( Bases e Impuestos )
            If Cabecera(Tablas.Temporales.CNotaCabeceraData.CampoIndex.c_BRUTO3) <> 0 Then

                ' Contendrá el total para cada tipo de IVA
                sumaTotal = 0

                ' Obtenemos el % de iva a aplicar
                dbTipo.BuscarPorCodigo("3", drTipo, True)

                If drTipo Is Nothing Then
                    li = New ListViewItem("T3")
                Else
                    Aux = drTipo(Tablas.Configuracion.CIVAData.CampoIndex.c_PORCENTAJE)
                    li = New ListViewItem(Aux.ToString + "%")
                End If

                ' Sumamos la base imponible
                Aux = Cabecera(Tablas.Temporales.CNotaCabeceraData.CampoIndex.c_B_IMPONIBLE3)
                sumaTotal += Aux
                sumaImporte += Aux
                li.SubItems.Add(Intersoft.Database.Tablas.Configuracion.CEmpresaData.FormatImporte(Aux))

                ' Sumamos el total del Impuesto
                Aux = Cabecera(Tablas.Temporales.CNotaCabeceraData.CampoIndex.c_IVA3)
                sumaTotal += Aux
                sumaImpuestos += Aux
                li.SubItems.Add(Intersoft.Database.Tablas.Configuracion.CEmpresaData.FormatImporte(Aux))

                ' Sumamos el total del Recargo
                If Not IGIC Then

                    Aux = Cabecera(Tablas.Temporales.CNotaCabeceraData.CampoIndex.c_RECARGO3)
                    sumaTotal += Aux
                    sumaImpuestos += Aux

                    li.SubItems.Add(Intersoft.Database.Tablas.Configuracion.CEmpresaData.FormatImporte(Aux))
                End If
                ' Colocamos el total de la base imponible + Impuestos
                li.SubItems.Add(Intersoft.Database.Tablas.Configuracion.CEmpresaData.FormatImporte(sumaTotal))

                ' Insertamos el nueva fila en la listview
                lvwDetalles.Items.Add(li)
            End If


            ' T4 ( Bases e Impuestos )
            If Cabecera(Tablas.Temporales.CNotaCabeceraData.CampoIndex.c_BRUTO4) <> 0 Then

                ' Contendrá el total para cada tipo de IVA
                sumaTotal = 0

                ' Obtenemos el % de iva a aplicar
                dbTipo.BuscarPorCodigo("4", drTipo, True)

                If drTipo Is Nothing Then
                    li = New ListViewItem("T4")
                Else
                    Aux = drTipo(Tablas.Configuracion.CIVAData.CampoIndex.c_PORCENTAJE)
                    li = New ListViewItem(Aux.ToString + "%")
                End If

                ' Sumamos la base imponible
                Aux = Cabecera(Tablas.Temporales.CNotaCabeceraData.CampoIndex.c_B_IMPONIBLE4)
                sumaTotal += Aux
                sumaImporte += Aux
                li.SubItems.Add(Intersoft.Database.Tablas.Configuracion.CEmpresaData.FormatImporte(Aux))

                ' Sumamos el total del Impuesto
                Aux = Cabecera(Tablas.Temporales.CNotaCabeceraData.CampoIndex.c_IVA4)
                sumaTotal += Aux
                sumaImpuestos += Aux
                li.SubItems.Add(Intersoft.Database.Tablas.Configuracion.CEmpresaData.FormatImporte(Aux))

                ' Sumamos el total del Recargo
                If Not IGIC Then
                    Aux = Cabecera(Tablas.Temporales.CNotaCabeceraData.CampoIndex.c_RECARGO4)
                    sumaTotal += Aux
                    sumaImpuestos += Aux

                    li.SubItems.Add(Intersoft.Database.Tablas.Configuracion.CEmpresaData.FormatImporte(Aux))
                End If

                ' Colocamos el total de la base imponible + Impuestos
                li.SubItems.Add(Intersoft.Database.Tablas.Configuracion.CEmpresaData.FormatImporte(sumaTotal))

                ' Insertamos el nueva fila en la listview
                lvwDetalles.Items.Add(li)

            End If

            ' T5 ( Bases e Impuestos )
            If Cabecera(Tablas.Temporales.CNotaCabeceraData.CampoIndex.c_BRUTO5) <> 0 Then

                ' Contendrá el total para cada tipo de IVA
                sumaTotal = 0

                ' Obtenemos el % de iva a aplicar
                dbTipo.BuscarPorCodigo("5", drTipo, True)

                If drTipo Is Nothing Then
                    li = New ListViewItem("t5")
                Else
                    Aux = drTipo(Tablas.Configuracion.CIVAData.CampoIndex.c_PORCENTAJE)
                    li = New ListViewItem(Aux.ToString + "%")
                End If

                ' Sumamos la base imponible
                Aux = Cabecera(Tablas.Temporales.CNotaCabeceraData.CampoIndex.c_B_IMPONIBLE5)
                sumaTotal += Aux
                sumaImporte += Aux
                li.SubItems.Add(Intersoft.Database.Tablas.Configuracion.CEmpresaData.FormatImporte(Aux))

                ' Sumamos el total del Impuesto
                Aux = Cabecera(Tablas.Temporales.CNotaCabeceraData.CampoIndex.c_IVA5)
                sumaTotal += Aux
                sumaImpuestos += Aux
                li.SubItems.Add(Intersoft.Database.Tablas.Configuracion.CEmpresaData.FormatImporte(Aux))

                ' Sumamos el total del Recargo
                If Not IGIC Then
                    Aux = Cabecera(Tablas.Temporales.CNotaCabeceraData.CampoIndex.c_RECARGO5)
                    sumaTotal += Aux
                    sumaImpuestos += Aux

                    li.SubItems.Add(Intersoft.Database.Tablas.Configuracion.CEmpresaData.FormatImporte(Aux))
                End If
                ' Colocamos el total de la base imponible + Impuestos
                li.SubItems.Add(Intersoft.Database.Tablas.Configuracion.CEmpresaData.FormatImporte(sumaTotal))

                ' Insertamos el nueva fila en la listview
                lvwDetalles.Items.Add(li)

            End If

            ' Impuestos especiales
            Aux = Cabecera(Tablas.Temporales.CNotaCabeceraData.CampoIndex.c_IMP_ESP1)
            ' Special taxes are summed from all five slots regardless of TipoIVAn. They stay
            ' out of sumaImpuestos and out of the row totals.
            Aux += Cabecera(Tablas.Temporales.CNotaCabeceraData.CampoIndex.c_IMP_ESP2)
            Aux += Cabecera(Tablas.Temporales.CNotaCabeceraData.CampoIndex.c_IMP_ESP3)
            Aux += Cabecera(Tablas.Temporales.CNotaCabeceraData.CampoIndex.c_IMP_ESP4)
            Aux += Cabecera(Tablas.Temporales.CNotaCabeceraData.CampoIndex.c_IMP_ESP5)


            ' Ponemos todos los datos en la cabecera
            txtBaseImponible.Text = Intersoft.Database.Tablas.Configuracion.CEmpresaData.FormatImporte(sumaImporte)
            txtImpuestos.Text = Intersoft.Database.Tablas.Configuracion.CEmpresaData.FormatImporte(sumaImpuestos)

            ' Must run before Aux is reused for the grand total below.
            txtImpuestoEspeciales.Text = Intersoft.Database.Tablas.Configuracion.CEmpresaData.FormatImporte(Aux)

            ' The grand total comes from the header's stored Total and is not recomputed from
            ' the figures shown above.
            Aux = Cabecera(Tablas.Temporales.CNotaCabeceraData.CampoIndex.c_IMPORTE)
            txtTotal.Text = Intersoft.Database.Tablas.Configuracion.CEmpresaData.FormatImporte(Aux)


        Catch ex As Exception
            ' The error is reported to the user here. The caller only gets False, and the list
            ' may already hold some rows.
            objError.Publish(ex, Nothing)
            objError.MsgBoxError()

            Return False
        End Try

        Return True

    End Function

End Class
