' Works out the unit price and three discounts for one article sold to one customer. It does this
' in three layers: a chosen offer, then a special-price record, then the customer's tariff column
' on the article row. RecalcularOfertas fills an offer list by probing the offer file with key
' combinations in priority order, keeping records whose date range covers the current moment.
' SeleccionarOferta, SeleccionarOfertaID or the offer dialog then pick one offer into the shared
' selection. ActualizarValores resets the four final values to -1 and runs the offer,
' special-price and tariff stages in that order, each filling what is still -1. Errors are
' returned as error descriptors rather than thrown, except from the constructor. The nested
' COfertaInfo holds one offer and its quantity rule, and COfertaInfoList is the collection of
' them.
Imports System.IO
Imports PocketPC.Intersoft.Database
Imports PocketPC.Intersoft.Database.Tablas.Importacion
Imports PocketPC.Intersoft.Errors

Namespace Intersoft.Preventa
''' <summary>
''' One instance serves one note type, article row and customer row, fixed at construction; offers
''' must be recalculated and selected before ActualizarValores reads them.
''' </summary>
Public Class CCalculoPrecio

    ' =======================================================================================
    ' CLASE QUE PROPORCIONA TODAS LAS FUNCIONALIDADES REFERENTES A OFERTAS Y PRECIOS
    ' =======================================================================================

#Region "Variables Globales"

    ''' <summary>
    ''' Note-type row whose ThRegAproofOffers and ThRegAproofPrices flags decide whether offers and
    ''' special prices are looked up at all.
    ''' </summary>
    Protected m_objTipoNota As CFileRow

    ''' <summary>
    ''' Article row read for the article code, family and the tariff price columns.
    ''' </summary>
    Protected m_drArticulo As CFileRow
    ''' <summary>
    ''' Customer row read for the customer code, the Poblacion field used as a secondary key, and
    ''' the customer's tariff number idTauxArt.
    ''' </summary>
    Protected m_drCliente As CFileRow

    ''' <summary>
    ''' Starts empty, so Count and the selection methods work before any recalculation;
    ''' RecalcularOfertas replaces it with a new list each time.
    ''' </summary>
    Private m_lstOfertaInfo As New COfertaInfoList
    ''' <summary>
    ''' Nothing means no offer is chosen, which makes AplicarOferta a no-op and
    ''' OfertaAplicadaCorrectamente report success.
    ''' </summary>
    Private m_objOfertaSel As COfertaInfo

    ''' <summary>
    ''' The four final values use -1 as a "not yet determined" marker, which the later pricing
    ''' stages test before filling a value.
    ''' </summary>
    Protected m_FinalPrecio As Decimal
    Protected m_FinalDesc1 As Decimal
    Protected m_FinalDesc2 As Decimal
    Protected m_FinalDesc3 As Decimal

    ''' <summary>
    ''' Shared and independent of instance state: the gift quantity is the number of whole Regalo1
    ''' blocks in CantArticulo times Regalo2. For example, 25 units with Regalo1 = 10 and Regalo2 =
    ''' 1 gives 25/10 = 2.5, truncated to 2, times 1 = 2 gift units.
    ''' </summary>
    Public Shared Function CantidadRegalo(ByVal CantArticulo As Decimal, ByVal Regalo1 As Decimal, ByVal Regalo2 As Decimal, ByRef CantRegalo As Decimal) As IErrorDesc

        Dim objError As New CErrorDesc
        ' The context text includes the incoming CantRegalo value, so a published error shows the
        ' state before the calculation.
        Dim strAccion As String = "CCalculoPrecio::CantidadRegalo(" & _
                                   CantArticulo & ", " & _
                                   Regalo1 & ", " & _
                                   Regalo2 & ", " & _
                                   CantRegalo & ")"


        Try
            ' Si regalo1 vale cero salimos:
            If Regalo1 = 0 Then
                ' A zero block size would divide by zero, so it is treated as "no gifts" and
                ' reported without error.
                CantRegalo = 0
                Return objError
            End If

            Dim division As Decimal
            ' Decimal division keeps the fraction so that Fix can drop it explicitly on the next
            ' line.
            division = CantArticulo / Regalo1

            ' Fix truncates toward zero, so a negative quantity also rounds toward zero: -25 with
            ' Regalo1 = 10 gives -2 blocks, not -3.
            CantRegalo = Fix(division) * Regalo2
        Catch e As Exception
            ' On an exception the error is recorded and returned; CantRegalo keeps whatever value
            ' it held at that point.
            objError.Publish(e, strAccion)
        End Try

        Return objError
    End Function

#End Region

#Region "Constructor"
    ''' <summary>
    ''' Returns the current list object itself; because RecalcularOfertas replaces the field, a
    ''' reference a caller kept from an earlier call no longer reflects later recalculations.
    ''' </summary>
    Public ReadOnly Property OfertaInfoList() As COfertaInfoList
        Get
            Return m_lstOfertaInfo
        End Get
    End Property

    ''' <summary>
    ''' Set by SeleccionarOferta, SeleccionarOfertaID or the offer dialog; Nothing when no offer is
    ''' chosen.
    ''' </summary>
    Public ReadOnly Property OfertaSeleccionada() As COfertaInfo
        Get
            Return m_objOfertaSel
        End Get
    End Property

    ' **************************************************************************************
    ' PROPIEDADES
    ' **************************************************************************************

    Public ReadOnly Property FinalPrecio() As Decimal
        Get
            ' Holds -1 until ActualizarValores has filled it, and it can still be -1 afterwards if
            ' no stage produced a price.
            Return m_FinalPrecio
        End Get
    End Property

    Public ReadOnly Property FinalDesc1() As Decimal
        Get
            Return m_FinalDesc1
        End Get
    End Property

    Public ReadOnly Property FinalDesc2() As Decimal
        Get
            Return m_FinalDesc2
        End Get
    End Property

    Public ReadOnly Property FinalDesc3() As Decimal
        Get
            Return m_FinalDesc3
        End Get
    End Property

    ' **************************************************************************************
    ' CONSTRUCTOR
    ' **************************************************************************************

    Public Sub New(ByVal objNotaTipo As CFileRow, _
                   ByVal drArticulo As CFileRow, _
                   ByVal drCliente As CFileRow)

        ' Construction only stores the three rows and marks every final value as undetermined; no
        ' file is read here.
        Dim objError As New CErrorDesc

        Dim strAccion As String = "CCalculoPrecio::New()"
        Try

            ' -1 is the marker that AplicarPrecioEspecial and AplicarTarifa test, so these initial
            ' values make every stage eligible to fill them.
            m_FinalPrecio = -1
            m_FinalDesc1 = -1
            m_FinalDesc2 = -1
            m_FinalDesc3 = -1
            m_objOfertaSel = Nothing

            m_drArticulo = drArticulo
            m_drCliente = drCliente

            m_objTipoNota = objNotaTipo

        Catch e As Exception
            objError.Publish(e, strAccion)

            ' Unlike the other methods, the constructor rethrows after publishing, so a failed
            ' construction never hands back a half-built object.
            Throw New Exception(strAccion, objError.InnerException)

        End Try

    End Sub

#End Region

#Region "Aplicar Oferta"

    ' **************************************************************************************
    ' METODOS
    ' **************************************************************************************
    ' Dado un articulo y un cliente recalcula la lista de ofertas y los precios que aplican
    Public Function RecalcularOfertas() As IErrorDesc

        ' Builds the list of offers that apply now to this article and customer, trying up to
        ' seven key combinations in priority order. The loop body returns as soon as a probe with
        ' at least one record is exhausted, so only the first probe that finds anything
        ' contributes offers.
        Dim objError As New CErrorDesc

        Const strAccion As String = "CCalculoPrecio::RecalcularOfertas"

        Dim strSeccionID As String = ""

        Dim objOfertas As Database.Tablas.Importacion.COfertaData = Nothing

        Try
            ' Enseñar el puntero del Mouse de WaitCursor:
            Tools.PocketPC.CWaitCursor.ShowWaitCursor(True)

            ' Incializamos las listas:
            If (m_lstOfertaInfo IsNot Nothing) Then m_lstOfertaInfo = Nothing
            ' The list is rebuilt from scratch on every call; m_objOfertaSel is not touched and
            ' can still point to an offer from the previous list.
            m_lstOfertaInfo = New COfertaInfoList

            ' Ver si el tipo de Nota permite grabar ofertas:
            ' Si el tipo de nota no modifica ofertas entonces devolvemos lista y precio = -1 (por defecto)
            Dim OK As Boolean

            ' All-zero codes of 18 and 10 characters used as key parts in the generic lookups of
            ' cases 5 to 7.
            Dim DctoZero As String = New String("0", 18)
            Dim ArtZero As String = New String("0", 10)

            ' Returning from inside Try still runs the Finally block, so the wait cursor is
            ' hidden; objOfertas is still Nothing here, so no file is closed.
            If Not Tools.CConversion.FromCharToBool(m_objTipoNota.Value(eNotaCabeceraTipos.ThRegAproofOffers)) Then
                Return objError
            End If

            Dim ClienteCodigo As String
            Dim ArticuloCodigo As String
            Dim ArticuloFamilia As String
            Dim ArticuloSubFamilia As String

            Dim nCodigo As String
            Dim nArticulo As String

            Dim drOferta As CFileRow

            ClienteCodigo = CType(m_drCliente.Value(eClientesCampos.CodClient), String)
            ArticuloCodigo = CType(m_drArticulo.Value(eArticuloCampos.CodArt), String)
            ArticuloFamilia = CType(m_drArticulo.Value(eArticuloCampos.Familia), String)
            ' The value used as "subfamily" in cases 3 and 4 comes from the customer row's
            ' Poblacion field.
            ArticuloSubFamilia = CType(m_drCliente.Value(eClientesCampos.Poblacion), String)

            ' Buscar Ofertas:
            objOfertas = New Database.Tablas.Importacion.COfertaData()

            ' The file is opened only once for all probes; if opening fails the method returns,
            ' and Finally still closes and disposes the object.
            objError = objOfertas.AbrirFichero(True, FileMode.OpenOrCreate)
            If objError.IsError Then Return objError

            ' Ordenes de oferta: (Se almacenan en TSeqCli_bis,idcodcli)
            ' DctoC+CodArt
            ' DctoC+ArtZero
            ' DctoC+Familia
            ' DctoC+Familia+SubFamilia
            ' DctoZero+CodArt
            ' ArtZero+CodArt

            Dim k As Long
            ' Probe order is the precedence order: customer and article first, generic all-zero
            ' combinations last. Cases 2 to 4 are skipped when the family or Poblacion value is
            ' empty, and cases 5 to 7 reuse section "1" with different key parts.
            For k = 1 To 7

                ' Reset each pass so that a probe skipped for missing data does not reuse the
                ' previous pass's keys.
                OK = False

                Select Case k
                    ' DctoC+CodArt
                    Case 1
                        strSeccionID = "1"
                        nCodigo = ClienteCodigo
                        nArticulo = ArticuloCodigo
                        OK = True
                        ' DctoC+Familia
                    Case 2
                        strSeccionID = "2"
                        ' Without a family code the customer-and-family probe has no meaningful
                        ' key, so it is skipped.
                        If ArticuloFamilia.Length > 0 Then
                            nCodigo = ClienteCodigo
                            nArticulo = ArticuloFamilia
                            OK = True
                        Else
                            OK = False
                        End If
                        ' DctoC+SubFamilia
                    Case 3
                        strSeccionID = "3"
                        ' Case 3 pairs the Poblacion value, in the code position, with the article
                        ' code.
                        If ArticuloSubFamilia.Length > 0 Then
                            nCodigo = ArticuloSubFamilia
                            nArticulo = ArticuloCodigo
                            OK = True
                        Else
                            OK = False
                        End If
                        ' # DctoC+Familia+SubFamilia
                    Case 4
                        strSeccionID = "4"
                        ' Both lengths are checked with the non-short-circuit And; it works here
                        ' because each side is a simple length test.
                        If ArticuloFamilia.Length > 0 And ArticuloSubFamilia.Length > 0 Then
                            nCodigo = ArticuloSubFamilia
                            nArticulo = ArticuloFamilia
                            OK = True
                        Else
                            OK = False
                        End If
                        ' # DctoZero+CodArt
                    Case 5
                        strSeccionID = "1"
                        nCodigo = ClienteCodigo
                        nArticulo = DctoZero
                        OK = True
                        ' # ArtZero+CodArt
                    Case 6
                        strSeccionID = "1"
                        nCodigo = ArtZero
                        nArticulo = ArticuloCodigo
                        OK = True
                        ' # ArtZero+DctoZero
                    Case 7
                        strSeccionID = "1"
                        nCodigo = ArtZero
                        nArticulo = DctoZero
                        OK = True
                End Select

                If OK Then

                    ' Buscar Ofertas:
                    objError = objOfertas.BuscarPorCodigo(strSeccionID, nCodigo, nArticulo, drOferta, True)
                    If objError.IsError Then Return objError

                    Do While Not drOferta Is Nothing
                        ' Both bounds are inclusive and compared against the full current date and
                        ' time; a record outside its date range is skipped but still counts as
                        ' found for ending the search.
                        If CType(drOferta.Value(eOfertaCampos.FechaInicio), Date) <= Date.Now And CType(drOferta.Value(eOfertaCampos.FechaFinal), Date) >= Date.Now Then
                            ' The error returned by AgregarOferta is not checked, so a record
                            ' whose fields fail to convert is simply left out of the list.
                            AgregarOferta(drOferta)
                        End If

                        objError = objOfertas.BuscarPorCodigo(strSeccionID, nCodigo, nArticulo, drOferta, False)
                        ' Running out of records returns from the whole method, not just the Do
                        ' loop. For example, if probe 1 finds two expired records, the list stays
                        ' empty and probes 2 to 7 are never tried.
                        If objError.IsError Or drOferta Is Nothing Then
                            Return objError
                        End If
                    Loop

                End If

            Next k

        Catch e As Exception
            ' An exception is recorded in the returned descriptor instead of propagating; offers
            ' already added stay in the list.
            objError.Publish(e, strAccion)

        Finally
            ' Desenseñar el puntero del Mouse de WaitCursor:
            Tools.PocketPC.CWaitCursor.ShowWaitCursor(False)

            ' The offer file is closed and disposed on every exit path, including the early
            ' returns inside the loop.
            If (Not objOfertas Is Nothing) Then
                objOfertas.CerrarFichero()
                objOfertas.Dispose()
                objOfertas = Nothing
            End If

        End Try

        Return objError

    End Function

    ' Agrega una nueva oferta a la lista...
    Private Function AgregarOferta(ByVal drOferta As CFileRow) As IErrorDesc

        ' Copies one offer record into the list, using the record's file position as the offer ID.
        ' SeleccionarOfertaID and the offer dialog's preselection match on that ID.
        Dim objError As New CErrorDesc

        Try

            ' Every field goes through CType, so a value that cannot convert throws and is caught
            ' below, leaving the list without that record.
            m_lstOfertaInfo.Agregar( _
                   drOferta.Posicion, _
                   CType(drOferta.Value(eOfertaCampos.Precio), Decimal), _
                   CType(drOferta.Value(eOfertaCampos.Dto1), Decimal), _
                   CType(drOferta.Value(eOfertaCampos.Dto2), Decimal), _
                   CType(drOferta.Value(eOfertaCampos.Dto3), Decimal), _
                   CType(drOferta.Value(eOfertaCampos.Acumulado), Decimal), _
                   CType(drOferta.Value(eOfertaCampos.unimin), Decimal), _
                   CType(drOferta.Value(eOfertaCampos.UniMAX), Decimal), _
                   CType(drOferta.Value(eOfertaCampos.Regalo1), Decimal), _
                   CType(drOferta.Value(eOfertaCampos.Regalo2), Decimal), _
                   CType(drOferta.Value(eOfertaCampos.CodRegalo), String) _
                )

        Catch e As Exception
            objError.Publish(e)
        End Try

        Return objError
    End Function

#End Region

#Region "Precios Especiales"

    ''' <summary>
    ''' Returns the first special price found through the ByRef arguments, probing six key
    ''' combinations and a final all-zero one in priority order. When the note-type flag is off, the
    ''' arguments keep the values the caller passed in. When no record is found, all four are -1.
    ''' </summary>
    Public Function PrecioEspecial(ByRef Precio As Decimal, _
                                   ByRef Desc1 As Decimal, _
                                   ByRef Desc2 As Decimal, _
                                   ByRef Desc3 As Decimal) As IErrorDesc


        Dim objError As New CErrorDesc

        Dim codArticulo As String
        Dim codArticulo2 As String
        Dim nArticulo As String
        Dim nCodigo As String
        Dim nArticulo2 As String
        Dim ClienteCodigo As String
        Dim suCodigo As String

        Dim drPrecio As CFileRow

        Dim objPrecioEsp As Database.Tablas.Importacion.CPrecioEspecialData = Nothing


        Dim strAccion As String = "CCalculoPrecio::PrecioEspecial(" & _
                                   Precio & ", " & _
                                   Desc1 & ", " & _
                                   Desc2 & ", " & _
                                   Desc3 & ")"

        Try
            ' Enseñar el puntero del Mouse de WaitCursor:
            Tools.PocketPC.CWaitCursor.ShowWaitCursor(True)

            ' Ver se el tipo de nota permite modificar precios:
            Dim bModificaOfertas As Boolean
            ' Reads the note type's price flag, as opposed to the offer flag used by
            ' RecalcularOfertas.
            bModificaOfertas = Tools.CConversion.FromCharToBool(m_objTipoNota.Value(eNotaCabeceraTipos.ThRegAproofPrices))

            ' Si el tipo de nota no modifica precios entonces devolvemos lista y precio = -1 (por defecto)
            If Not bModificaOfertas Then Return objError

            Dim iorden_codigo As String

            ClienteCodigo = CType(m_drCliente.Value(eClientesCampos.CodClient), String)

            codArticulo = CType(m_drArticulo.Value(eArticuloCampos.CodArt), String)
            codArticulo2 = CType(m_drArticulo.Value(eArticuloCampos.Familia), String)

            ' The secondary code for probes 3 and 4 is the customer row's Poblacion field.
            suCodigo = CType(m_drCliente.Value(eClientesCampos.Poblacion), String)

            ' Buscar Precios Especiales
            objPrecioEsp = New Database.Tablas.Importacion.CPrecioEspecialData()
            objError = objPrecioEsp.AbrirFichero(True, FileMode.OpenOrCreate)
            If objError.IsError Then Return objError

            ' Ordenes de precio especial: (Se almacenan en TSeqCli_bis,idcodcli)
            '
            ' DctoC+CodArt 
            ' DctoC+CodArt2
            ' SuCodigo+CodArt
            ' SuCodigo+CodArt2
            ' # DctoC+DctoZero
            ' # ArtZero+CodArt

            Dim i As Long
            ' Cases 1 to 6 are listed explicitly, and the seventh pass falls into Case Else with
            ' both codes all zeros, so every pass performs a lookup.
            For i = 1 To 7

                Select Case i
                    ' DctoC+CodArt
                    Case 1
                        ' iorden_codigo selects the section that BuscarPorCodigo searches; cases 5
                        ' to 7 reuse section "1" with zero-filled key parts.
                        iorden_codigo = "1" : nCodigo = ClienteCodigo : nArticulo = codArticulo
                        ' DctoC+CodArt2
                    Case 2
                        iorden_codigo = "2" : nCodigo = ClienteCodigo : nArticulo = codArticulo2
                        ' # SuCodigo+CodArt
                    Case 3
                        iorden_codigo = "3" : nCodigo = suCodigo : nArticulo = codArticulo
                        ' # SuCodigo+CodArt2
                    Case 4
                        iorden_codigo = "4" : nCodigo = suCodigo : nArticulo = codArticulo2
                        ' # DctoC+DctoZero
                    Case 5
                        iorden_codigo = "1" : nCodigo = ClienteCodigo : nArticulo = New String("0", 18)
                        ' # ArtZero+CodArt
                    Case 6
                        iorden_codigo = "1" : nCodigo = New String("0", 10) : nArticulo = codArticulo
                    Case Else
                        ' ERROR
                        iorden_codigo = "1" : nCodigo = New String("0", 10) : nArticulo = New String("0", 18)

                End Select

                ' Unlike the offer search, each combination is read once and only its first
                ' matching record is used; there is no date check here.
                objError = objPrecioEsp.BuscarPorCodigo(iorden_codigo, nCodigo, nArticulo, drPrecio)
                If objError.IsError Then Return objError

                ' The outputs are reset on every pass, so that after a full miss they end as -1
                ' rather than the caller's values.
                Precio = -1 : Desc1 = -1 : Desc2 = -1 : Desc3 = -1

                If drPrecio IsNot Nothing Then
                    Precio = CType(drPrecio.Value(ePrecioEspecialCampos.Precio), Decimal)
                    Desc1 = CType(drPrecio.Value(ePrecioEspecialCampos.Dto1), Decimal)
                    Desc2 = CType(drPrecio.Value(ePrecioEspecialCampos.Dto2), Decimal)
                    Desc3 = CType(drPrecio.Value(ePrecioEspecialCampos.Dto3), Decimal)

                    ' The first hit wins; returning here still runs Finally, which disposes the
                    ' file and hides the wait cursor.
                    Return objError

                End If

            Next i

            ' Si no econtro ningun precio especial caemos al final de procedimiento:

        Catch e As Exception
            ' On an exception the outputs hold whatever the last pass set, usually -1.
            objError.Publish(e, strAccion)

        Finally

            ' Cleanup runs on every exit path, including the early returns inside the loop.
            If Not (objPrecioEsp Is Nothing) Then
                objPrecioEsp.Dispose()
                objPrecioEsp = Nothing
            End If

            ' Desenseñar el puntero del Mouse de WaitCursor:
            Tools.PocketPC.CWaitCursor.ShowWaitCursor(False)

        End Try

        Return objError

    End Function

#End Region

    ' **************************************************************************************
    ' METODOS
    ' **************************************************************************************
    Public Function LlenarListaTarifas(ByVal lstLista As ListBox) As IErrorDesc

        ' Lists the article's tariff prices in tariff order 1 to 10 and selects the one matching
        ' the customer's tariff number. Tariffs whose price is -1 are omitted, so the list index
        ' can differ from the tariff number: with tariffs 1 and 2 unset and the customer on tariff
        ' 3, tariff 3 becomes item 0 and is selected.
        Dim objError As New CErrorDesc

        Const strAccion As String = "CCalculoPrecio::LlenarListaTarifas"

        Try
            Dim i As Integer
            Dim j As Integer
            Dim CampoIndice As Integer
            Dim ClientePrecio As Integer
            Dim Precio As Decimal

            ' Read before the cursor is shown; if the conversion throws, the error is returned and
            ' the cursor call after the Try still runs.
            ClientePrecio = CType(m_drCliente.Value(eClientesCampos.idTauxArt), Integer)

            ' Enseñar el puntero del Mouse de WaitCursor:
            Tools.PocketPC.CWaitCursor.ShowWaitCursor(True)

            lstLista.Items.Clear()

            ' Ordenadas de menor a mayor:
            For i = 1 To 10
                ' CampoIndexTarifa maps a tariff number to the article-row column holding that
                ' tariff's price.
                CampoIndice = CInt(CArticuloData.CampoIndexTarifa(i))

                Precio = CType(m_drArticulo.Value(CampoIndice), Decimal)
                If Precio = -1 Then Continue For

                ' Items.Add returns the new item's index, which is kept so the customer's tariff
                ' can be selected even when earlier tariffs were skipped.
                j = lstLista.Items.Add(Precio)
                If ClientePrecio = i Then lstLista.SelectedIndex = j
            Next i

        Catch e As Exception
            objError.Publish(e, strAccion)
        End Try

        ' Desenseñar el puntero del Mouse de WaitCursor:
        Tools.PocketPC.CWaitCursor.ShowWaitCursor(False)

        Return objError

    End Function

    ''' <summary>
    ''' Same filling and selection rule as LlenarListaTarifas, but each entry is a list item
    ''' carrying a display text and the price. The text is the custom tariff name when one is
    ''' defined, and the price itself otherwise.
    ''' </summary>
    Public Function LlenarComboTarifas(ByVal lstLista As ComboBox) As IErrorDesc

        Dim objError As New CErrorDesc

        Const strAccion As String = "CCalculoPrecio::LlenarComboTarifas"

        Try
            Dim i As Long
            Dim j As Long
            Dim CampoIndice As Long
            Dim ClientePrecio As Integer
            Dim Precio As Decimal


            ClientePrecio = CType(m_drCliente.Value(eClientesCampos.idTauxArt), Integer)

            ' A missing combo ends the method before the wait cursor is shown, so there is no
            ' cursor state to undo; the customer row has already been read.
            If lstLista Is Nothing Then Return objError

            ' Enseñar el puntero del Mouse de WaitCursor:
            Tools.PocketPC.CWaitCursor.ShowWaitCursor(True)

            lstLista.Items.Clear()

            ' Ordenadas de menor a mayor:
            For i = 1 To 10
                CampoIndice = CType(CArticuloData.CampoIndexTarifa(i), Long)

                Precio = CType(m_drArticulo.Value(CampoIndice), Decimal)
                If Precio = -1 Then Continue For

                ' Mirar si la tarifa esta personalizada:
                If g_objNombreTarifa.Nombre(CInt(i)).Length > 0 Then
                    j = lstLista.Items.Add(New Controls.CListItem(g_objNombreTarifa.Nombre(CInt(i)), Precio))
                Else
                    j = lstLista.Items.Add(New Controls.CListItem(Precio.ToString(), Precio))
                End If

                ' Selection matches on the tariff number, not on the position in the combo.
                If ClientePrecio = i Then lstLista.SelectedIndex = j
            Next i

        Catch e As Exception
            objError.Publish(e, strAccion)
        End Try

        ' Desenseñar el puntero del Mouse de WaitCursor:
        Tools.PocketPC.CWaitCursor.ShowWaitCursor(False)

        Return objError

    End Function

    ' Establece todos los datos al desdeseleccionar una oferta...
    Public Function SeleccionarOferta(ByVal frmParent As Form, _
                                      ByVal Cantidad As Decimal, _
                                      ByRef bOk As Boolean) As IErrorDesc

        ' Picks the offer to apply. With several offers, or a single offer that has a quantity
        ' range, the offer dialog is shown. A single offer without a range is selected silently,
        ' and an empty list clears the selection. bOk is written only when the dialog is shown;
        ' otherwise it keeps the caller's value.
        Dim objError As New CErrorDesc

        ' Count comes from the list built by the last RecalcularOfertas call, and is 0 if it has
        ' never run.
        If m_lstOfertaInfo.Count > 1 Then

            ' Mostrar las diferentes ofertas.
            objError = MostrarListaOfertas(frmParent, m_lstOfertaInfo, Cantidad, bOk)

        ElseIf m_lstOfertaInfo.Count = 1 Then

            ' Comprobar que es aplicable
            If m_lstOfertaInfo.Primero.EsOfertaDeCantidad Then
                ' A quantity offer depends on the amount ordered, so even a single one goes
                ' through the dialog, which receives Cantidad.
                objError = MostrarListaOfertas(frmParent, m_lstOfertaInfo, Cantidad, bOk)
            Else
                m_objOfertaSel = m_lstOfertaInfo.Primero
            End If

        Else
            m_objOfertaSel = Nothing
        End If

        Return objError

    End Function

    ' Seleciona una Oferta
    Public Function SeleccionarOfertaID(ByVal OfertaID As Integer) As IErrorDesc

        ' Selects by the ID stored from the offer record's file position; the first match wins,
        ' and an unknown ID clears the selection. No error is ever reported.
        Dim objError As New CErrorDesc

        Dim o As COfertaInfo

        For Each o In m_lstOfertaInfo

            If (o.ID = OfertaID) Then
                m_objOfertaSel = o
                Return objError
            End If

        Next

        m_objOfertaSel = Nothing

        Return objError

    End Function

    ' Selecciona una Oferta del formulario frmOfertas
    Private Function MostrarListaOfertas(ByVal frmParent As Form, _
                                         ByVal ListaOfertas As COfertaInfoList, _
                                         ByVal Cantidad As Decimal, _
                                         ByRef bOk As Boolean) As IErrorDesc

        ' Shows the offer dialog with the current selection preselected (-1 when none) and adopts
        ' the dialog's choice only on OK. On cancel the previous selection stays and bOk is False.
        Dim objError As New CErrorDesc
        Dim mtz As New frmOfertas

        Try
            Dim OfertaID_Sel As Long

            If Not m_objOfertaSel Is Nothing Then
                OfertaID_Sel = m_objOfertaSel.ID
            Else
                OfertaID_Sel = -1
            End If

            ' Enseñar el puntero del Mouse de WaitCursor:
            Tools.PocketPC.CWaitCursor.ShowWaitCursor(True)

            ' The dialog receives the article row and note type along with the list and quantity,
            ' so it can present the offers against this article.
            mtz.Inicializar(m_drArticulo, m_objTipoNota, ListaOfertas, Cantidad, OfertaID_Sel)

            'Desenseñar el puntero del Mouse de WaitCursor:
            Tools.PocketPC.CWaitCursor.ShowWaitCursor(False)

            mtz.MostrarForm(frmParent, True)

            If mtz.ExitSeleccion = frmOfertas.eExitSeleccion.c_ES_OK Then
                m_objOfertaSel = mtz.OfertaSeleccionada
                bOk = True
            Else
                bOk = False
            End If

            ' The dialog is disposed only after its result and selected offer have been read.
            mtz.Dispose()
            mtz = Nothing

        Catch e As Exception
            objError.Publish(e)
        End Try

        Return objError

    End Function

    ''' <summary>
    ''' Recomputes the four final values from scratch in a fixed order: offer, then special price
    ''' for anything still -1, then tariff when the price is still -1, stopping at the first stage
    ''' that reports an error. For example, an offer with price 12.5 and discounts 5, 0, 0 sets all
    ''' four values, so the special price is skipped and the tariff stage only fills the combo and
    ''' writes 12.5 into txtPrecio.
    ''' </summary>
    Public Function ActualizarValores(ByVal frmParent As Form, _
                                      ByVal cmbPrecios As ComboBox, _
                                      ByVal txtPrecio As TextBox) As CErrorDesc

        Dim objError As New CErrorDesc

        ' The values are reset first so that results from a previous call, or from a different
        ' offer selection, cannot leak into this one.
        m_FinalPrecio = -1
        m_FinalDesc1 = -1
        m_FinalDesc2 = -1
        m_FinalDesc3 = -1

        ' Aplicar Oferta seleccionada:
        objError = AplicarOferta()
        If objError.IsError Then Return objError

        ' Completar con el precio especial los valores que falten:
        objError = AplicarPrecioEspecial()
        If objError.IsError Then Return objError

        ' Aplicar Tarifa del cliente:
        objError = AplicarTarifa(frmParent, cmbPrecios, txtPrecio)
        If objError.IsError Then Return objError

        Return objError

    End Function

    Private Function AplicarOferta() As IErrorDesc

        Dim objError As New CErrorDesc

        ' With no selection all four values stay -1, leaving the next stages to fill them.
        If m_objOfertaSel Is Nothing Then Return objError

        ' All four values are copied as stored, including any -1 in the offer record, which the
        ' special-price stage then treats as missing.
        m_FinalPrecio = m_objOfertaSel.Precio
        m_FinalDesc1 = m_objOfertaSel.Desc1
        m_FinalDesc2 = m_objOfertaSel.Desc2
        m_FinalDesc3 = m_objOfertaSel.Desc3

        Return objError

    End Function

#Region "Aplicar Tarifa"

    ''' <summary>
    ''' Fills only the final values still at -1 from the special-price lookup. For example, an offer
    ''' giving price 10 but Desc1 = -1 keeps the price 10 and takes Desc1 from the special-price
    ''' record.
    ''' </summary>
    Private Function AplicarPrecioEspecial() As IErrorDesc

        Dim objError As New CErrorDesc

        ' The locals start at -1 so that, if the note type disallows special prices and
        ' PrecioEspecial returns without writing, the final values stay -1.
        Dim Precio As Decimal = -1
        Dim dto1 As Decimal = -1
        Dim dto2 As Decimal = -1
        Dim dto3 As Decimal = -1

        ' The lookup is skipped only when all four values are already set.
        If (m_FinalPrecio = -1) Or (m_FinalDesc1 = -1) Or (m_FinalDesc2 = -1) Or (m_FinalDesc3 = -1) Then

            objError = PrecioEspecial(Precio, dto1, dto2, dto3)
            If objError.MsgBoxError Then Return objError

            ' Si alguno de estos valores vale -1 es que el precio es especial:
            If m_FinalPrecio = -1 Then m_FinalPrecio = Precio
            If m_FinalDesc1 = -1 Then m_FinalDesc1 = dto1
            If m_FinalDesc2 = -1 Then m_FinalDesc2 = dto2
            If m_FinalDesc3 = -1 Then m_FinalDesc3 = dto3

        End If

        Return objError

    End Function

    ''' <summary>
    ''' Settles the final price only, never the discounts. A price already set is just shown.
    ''' Otherwise a tariff number of 0 opens the tariff dialog for the user to choose a price, and
    ''' any other number reads that tariff column from the article row. In every case the tariff
    ''' combo is refilled.
    ''' </summary>
    Private Function AplicarTarifa(ByVal frmParent As Form, _
                                   ByVal cmbPrecioFinal As ComboBox, _
                                   ByVal txtPrecioFinal As TextBox) As IErrorDesc

        Dim objError As New CErrorDesc

        ' LlenarComboTarifas hides the wait cursor at its own end, so later steps in this method
        ' may run without it.
        Tools.PocketPC.CWaitCursor.ShowWaitCursor(True)

        If (m_FinalPrecio <> -1) Then

            ' Cargar combo de Tarifas:
            LlenarComboTarifas(cmbPrecioFinal)
            ' The return value of LlenarComboTarifas is not checked, so the price text is written
            ' even if the combo could not be filled.
            If Not (txtPrecioFinal Is Nothing) Then txtPrecioFinal.Text = m_FinalPrecio.ToString()

        Else

            ' Obtener el numero de tarifa del cliente en la tabla Articulos.
            Dim iTarifa As Long = CType(m_drCliente.Value(eClientesCampos.idTauxArt), Long)

            ' Si no hay numero de tarifa se selecciona mantenidos y se da opcion para ponerle el precio.
            If iTarifa = 0 Then

                ' Si se selecciona mantenidos se solicita el precio:
                Dim frmTarifa As New frmTarifas

                ' When Inicializar returns False the dialog is not shown, and the price stays -1.
                If frmTarifa.Inicializar(m_drArticulo) Then
                    frmTarifa.MostrarForm(frmParent, True)
                    ' Cancelling the dialog leaves m_FinalPrecio at -1 and the text box unchanged.
                    If frmTarifa.ExitSeleccion = frmTarifas.eExitSeleccion.c_ES_OK Then
                        m_FinalPrecio = frmTarifa.Tarifa
                        If Not (txtPrecioFinal Is Nothing) Then txtPrecioFinal.Text = frmTarifa.Tarifa.ToString()
                    End If
                End If

                frmTarifa.Dispose()
                frmTarifa = Nothing

            Else

                ' For example, tariff number 2 with 4.75 in that tariff's column gives a final
                ' price of 4.75; an unset column, stored as -1, leaves the price at -1.
                m_FinalPrecio = CType(m_drArticulo.Value(CArticuloData.CampoIndexTarifa(iTarifa)), Decimal)
                If Not (txtPrecioFinal Is Nothing) Then txtPrecioFinal.Text = m_FinalPrecio.ToString()

            End If

            ' Cargar combo de Tarifas:
            LlenarComboTarifas(cmbPrecioFinal)

        End If

        Tools.PocketPC.CWaitCursor.ShowWaitCursor(False)

        Return objError

    End Function

    ''' <summary>
    ''' Checks whether the selected offer still fits the quantity ordered; with no selection the
    ''' answer is always yes.
    ''' </summary>
    Public Function OfertaAplicadaCorrectamente(ByVal Cantidad As Decimal, ByRef bOk As Boolean) As IErrorDesc

        Dim objError As New CErrorDesc

        ' Damos el Ok de oferta si no hay ninguna oferta seleccioada...
        ' ...o si esta seleccionada y es aplicable.
        If Not m_objOfertaSel Is Nothing Then
            ' CType from Decimal to Long rounds to the nearest integer, with halves going to even,
            ' before the range check: 2.5 becomes 2 and 3.5 becomes 4.
            If m_objOfertaSel.EsOfertaAplicable(CType(Cantidad, Long)) Then
                bOk = True
            Else
                bOk = False
            End If
        Else
            bOk = True
        End If

        Return objError

    End Function

#End Region

#Region "Definicion COfertaInfo"

    ' ==================================================================================================
    ' CLASE DEFINICION DEL OBJETO OFERTA INFO
    ' ==================================================================================================
    Public Class COfertaInfo

#Region "Variables Globales"

        ''' <summary>
        ''' Read-only copy of one offer record: price, three discounts and the quantity rule. The ID
        ''' is stored as Integer while the constructor takes Long, so an ID beyond the Integer range
        ''' throws on construction.
        ''' </summary>
        Private m_ID As Integer

        Private m_Precio As Decimal
        Private m_Desc1 As Decimal
        Private m_Desc2 As Decimal
        Private m_Desc3 As Decimal
        ''' <summary>
        ''' Quantity already accumulated, which EsOfertaAplicable adds to the new quantity before
        ''' checking the range.
        ''' </summary>
        Private m_Acumulado As Decimal
        ''' <summary>
        ''' Inclusive lower and upper bounds of the accumulated quantity; both zero means the offer
        ''' has no quantity rule.
        ''' </summary>
        Private m_UnidadesMin As Decimal
        Private m_UnidadesMax As Decimal
        ''' <summary>
        ''' Regalo1 is the block size and Regalo2 the gift units per block, in the sense used by
        ''' CantidadRegalo.
        ''' </summary>
        Private m_Regalo1 As Decimal
        Private m_Regalo2 As Decimal
        Private m_CodArticuloRegalo As String

#End Region

#Region "Propiedades"

        Public ReadOnly Property ID() As Integer
            Get
                Return m_ID
            End Get
        End Property

        Public ReadOnly Property Precio() As Decimal
            Get
                Return m_Precio
            End Get
        End Property

        Public ReadOnly Property Desc1() As Decimal
            Get
                Return m_Desc1
            End Get
        End Property

        Public ReadOnly Property Desc2() As Decimal
            Get
                Return m_Desc2
            End Get
        End Property

        Public ReadOnly Property Desc3() As Decimal
            Get
                Return m_Desc3
            End Get
        End Property

        Public ReadOnly Property Acumulado() As Decimal
            Get
                Return Me.m_Acumulado
            End Get
        End Property

        Public ReadOnly Property UnidadesMin() As Decimal
            Get
                Return Me.m_UnidadesMin
            End Get
        End Property

        Public ReadOnly Property UnidadesMax() As Decimal
            Get
                Return Me.m_UnidadesMax
            End Get
        End Property

        Public ReadOnly Property Regalo1() As Decimal
            Get
                Return Me.m_Regalo1
            End Get
        End Property

        Public ReadOnly Property Regalo2() As Decimal
            Get
                Return Me.m_Regalo2
            End Get
        End Property

        Public ReadOnly Property CodArticuloRegalo() As String
            Get
                Return Me.m_CodArticuloRegalo
            End Get
        End Property

#End Region

#Region "Constuctor"

        ''' <summary>
        ''' Only assigns fields, with no validation; every value is exposed through a read-only
        ''' property afterwards.
        ''' </summary>
        Public Sub New( _
                       ByVal ID As Long, _
                       ByVal Precio As Decimal, _
                       ByVal Desc1 As Decimal, _
                       ByVal Desc2 As Decimal, _
                       ByVal Desc3 As Decimal, _
                       ByVal Acumulado As Decimal, _
                       ByVal UnidadesMin As Decimal, _
                       ByVal UnidadesMax As Decimal, _
                       ByVal Regalo1 As Decimal, _
                       ByVal Regalo2 As Decimal, _
                       ByVal CodArticuloRegalo As String _
                    )

            Me.m_ID = ID
            Me.m_Precio = Precio
            Me.m_Desc1 = Desc1
            Me.m_Desc2 = Desc2
            Me.m_Desc3 = Desc3
            Me.m_Acumulado = Acumulado
            Me.m_UnidadesMin = UnidadesMin
            Me.m_UnidadesMax = UnidadesMax
            Me.m_Regalo1 = Regalo1
            Me.m_Regalo2 = Regalo2
            Me.m_CodArticuloRegalo = CodArticuloRegalo
        End Sub

        ' Dado una cantidad de articulo consuminos devuelve si se trata de una
        ' oferta aplicable.
        Public Function EsOfertaAplicable(ByVal Cantidad As Long) As Boolean

            ' Applies only when the accumulated quantity plus the new quantity falls inside the
            ' inclusive range; offers without a range always apply. For example, Acumulado 4 with
            ' range 10 to 20 accepts Cantidad 8 (total 12) and rejects Cantidad 17 (total 21).
            If Me.EsOfertaDeCantidad() Then

                ' Si la cantidad esta en el rango de las ofertas devuelve true, de lo contrario falso.
                If (m_Acumulado + Cantidad) <= Me.UnidadesMax And _
                    (m_Acumulado + Cantidad) >= Me.UnidadesMin Then
                    Return True
                Else
                    Return False
                End If

            Else
                Return True
            End If

        End Function

        ' Devuelve si una oferta es de cantidad o no...
        Public Function EsOfertaDeCantidad() As Boolean

            ' Only the pair 0 and 0 means "no quantity rule"; any other values, including the -1
            ' defaults of Agregar, make it a quantity offer.
            If Me.UnidadesMin = 0 And Me.UnidadesMax = 0 Then
                Return False
            End If

            Return True

        End Function

#End Region

    End Class

#End Region

#Region "Definicion de una Coleccion COfertaInfoList"

    ' ==================================================================================================
    ' COLECCION DEFINICION DEL OBJETO TABLA DE INFORMACION SOBRE OFERTAS
    ' ==================================================================================================
    Public Class COfertaInfoList
        Inherits System.Collections.CollectionBase

#Region "Funciones Compartidas"

        ' Agrega un objeto a la coleccion...
        Public Function Agregar( _
                                    ByVal ID As Long, _
                                    Optional ByVal Precio As Decimal = 1.0R, _
                                    Optional ByVal Desc1 As Decimal = -(1.0R), _
                                    Optional ByVal Desc2 As Decimal = -(1.0R), _
                                    Optional ByVal Desc3 As Decimal = -(1.0R), _
                                    Optional ByVal Acumulado As Decimal = 0.0R, _
                                    Optional ByVal UnidadesMin As Decimal = -(1.0R), _
                                    Optional ByVal UnidadesMax As Decimal = -(1.0R), _
                                    Optional ByVal Regalo1 As Decimal = -(1.0R), _
                                    Optional ByVal Regalo2 As Decimal = -(1.0R), _
                                    Optional ByVal CodArticuloRegalo As String = "" _
                               ) As IErrorDesc

            ' Collection of offers kept in CollectionBase's InnerList. This overload builds a new
            ' offer from separate values; omitted values default to -1, except Precio (1) and
            ' Acumulado (0).
            Dim objError As New CErrorDesc


            Dim strAccion As String = "COfertaInfoList::Agregar(" & _
                                       ID & ", " & _
                                       Precio & ", " & _
                                       Desc1 & ", " & _
                                       Desc2 & ", " & _
                                       Desc3 & ", " & _
                                       UnidadesMin & "," & _
                                       UnidadesMax & ", " & _
                                       Regalo1 & ", " & _
                                       Regalo2 & ", " & _
                                       CodArticuloRegalo & ")"

            Try
                ' The constructor's Long-to-Integer ID conversion can throw here; it is caught
                ' below and reported in the returned descriptor.
                Dim objOfertaInfo As New COfertaInfo(ID, _
                                                     Precio, _
                                                     Desc1, _
                                                     Desc2, _
                                                     Desc3, _
                                                     Acumulado, _
                                                     UnidadesMin, _
                                                     UnidadesMax, _
                                                     Regalo1, _
                                                     Regalo2, _
                                                     CodArticuloRegalo _
                                                    )

                ' Adding through InnerList bypasses CollectionBase's insert hooks.
                Me.InnerList.Add(objOfertaInfo)

            Catch e As Exception

                objError.Publish(e, strAccion)

            End Try

            Return objError

        End Function

        ' Agrega un objeto de oferta a la coleccion....
        Public Function Agregar(ByVal objOfertaInfo As COfertaInfo) As IErrorDesc

            ' Stores a fresh copy built from the given offer's properties, so later changes to the
            ' caller's instance are not reflected in the list. A Nothing argument fails while
            ' building the context text, which sits outside the Try, so that exception reaches the
            ' caller.
            Dim objError As New CErrorDesc

            Dim strAccion As String = "COfertaInfoList::Agregar(" & _
                                        objOfertaInfo.Precio & ", " & _
                                        objOfertaInfo.Desc1 & ", " & _
                                        objOfertaInfo.Desc2 & ", " & _
                                        objOfertaInfo.Desc3 & ", " & _
                                        objOfertaInfo.UnidadesMin & "," & _
                                        objOfertaInfo.UnidadesMax & ", " & _
                                        objOfertaInfo.Regalo1 & ", " & _
                                        objOfertaInfo.Regalo2 & ", " & _
                                        objOfertaInfo.CodArticuloRegalo & ")"

            Try

                Dim newOfertaInfo As New COfertaInfo(objOfertaInfo.ID, _
                                                     objOfertaInfo.Precio, _
                                                     objOfertaInfo.Desc1, _
                                                     objOfertaInfo.Desc2, _
                                                     objOfertaInfo.Desc3, _
                                                     objOfertaInfo.Acumulado, _
                                                     objOfertaInfo.UnidadesMin, _
                                                     objOfertaInfo.UnidadesMax, _
                                                     objOfertaInfo.Regalo1, _
                                                     objOfertaInfo.Regalo2, _
                                                     objOfertaInfo.CodArticuloRegalo _
                                                    )

                Me.InnerList.Add(newOfertaInfo)

            Catch e As Exception

                objError.Publish(e, strAccion)

            End Try

            Return objError

        End Function

        ' Devuelve el primer elemento...
        Public Function Primero() As COfertaInfo

            ' Throws on an empty list; SeleccionarOferta calls it only after checking that Count
            ' is 1.
            Return CType(Me.InnerList(0), COfertaInfo)

        End Function

        ' Devuelve el ultimo elemento...
        Public Function Ultimo() As COfertaInfo

            ' With an empty list the index becomes -1 and the InnerList access throws.
            Return CType(Me.InnerList(Me.Count - 1), COfertaInfo)

        End Function

        ' Devuelve un objeto perteneciente a la coleccion en una posicion indicada...
        Public Function Item(ByVal Index As Integer) As COfertaInfo

            Dim pos As Integer
            pos = Index

            ' Index is passed straight to InnerList, which throws for anything outside 0 to Count
            ' - 1.
            Return CType(Me.InnerList(pos), COfertaInfo)

        End Function


#End Region

    End Class

#End Region

End Class
End Namespace
