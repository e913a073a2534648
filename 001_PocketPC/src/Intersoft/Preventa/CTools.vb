' Shared helpers for pricing a sales line. An article's sale-unit code is a bit mask over three
' units (1, 2, 4). The code "D" defers to the note type's own code, and 0 is read as unit 2.
' UnidadVenta uses that mask to choose which of three quantity strings applies, DescuentoAplicado
' zeroes a discount that the article or the note type marks with "I", and ImporteLinea chains both
' to compute the line amount. Redondear rounds to the company's configured decimals. The methods
' returning IErrorDesc report failures in it and publish caught exceptions instead of throwing
' them.
Imports PocketPC.Intersoft.Errors

Imports PocketPC.Intersoft.Database
Imports PocketPC.Intersoft.Database.Tablas.Configuracion
Imports PocketPC.Intersoft.Database.Tablas.Importacion
Imports PocketPC.Intersoft.Database.Tablas.Configuracion.CEmpresaData

Namespace Intersoft.Preventa
Public Class CTools
    ''' <summary>
    ''' Flags combine by Or: a code of 3 allows units 1 and 2, and 7 allows all three.
    ''' </summary>
    Enum eUnidadVenta
        UV_Unidad_Desconocida = 0
        UV_Unidad_1 = 1
        UV_Unidad_2 = 2
        UV_Unidad_3 = 4
        UV_Unidad_Todas = 7
    End Enum

    ''' <summary>
    ''' Resolves the article's code ("D" takes the note type's code, and "0" becomes "2"), then
    ''' tests that every bit of NumUnidad is set. For example, code "5" is 1 Or 4, so unit 3 is
    ''' allowed and unit 2 is not. A code that is not an integer makes Convert.ToInt32 throw, and
    ''' the exception reaches the caller.
    ''' </summary>
    Public Shared Function TieneUnidadVenta(ByVal objTipoNota As CFileRow, _
                                            ByVal drArticulo As CFileRow, _
                                            ByVal NumUnidad As eUnidadVenta) As Boolean

        Dim strUnidadVenta As String = drArticulo.Value(CArticuloData.CampoIndex.c_UNIDAD_VENTA)
        If strUnidadVenta.ToUpper() = "D" Then
            strUnidadVenta = objTipoNota.Value(CTipoNotaData.CampoIndex.c_UNIDAD_VENTA)
        End If

        If strUnidadVenta = "0" Then strUnidadVenta = "2"
        Dim UnidadVenta As Integer = Convert.ToInt32(strUnidadVenta)
        Return (UnidadVenta And NumUnidad) = NumUnidad
    End Function

    ''' <summary>
    ''' Tests the raw mask with no "D" or zero handling, so a code of 0 allows no unit here.
    ''' </summary>
    Public Shared Function TieneUnidadVenta(ByVal UnidadVenta As Integer, _
                                            ByVal NumUnidad As eUnidadVenta) As Boolean

        Return (UnidadVenta And NumUnidad) = NumUnidad
    End Function

    ''' <summary>
    ''' Checks both rows for Nothing, then passes the Decimal result to the Double overload below.
    ''' Visual Basic converts the value on the way in and again on return.
    ''' </summary>
    Public Shared Function UnidadVenta(ByVal objTipoNota As CFileRow, _
                                        ByVal drArticulo As CFileRow, _
                                        ByVal Unidad1 As String, ByVal Unidad2 As String, ByVal Unidad3 As String, _
                                        ByRef UnidadResultado As Decimal) As PocketPC.Intersoft.Errors.IErrorDesc

        Dim objErrHnd As New PocketPC.Intersoft.Errors.CErrorDesc
        Dim strMeth As String = "CCalculoPrecio::UnidadVenta(" & Unidad1 & ", " & Unidad2 & ", " & Unidad3 & ")"

        If objErrHnd.NotAssert(Not drArticulo Is Nothing, "(drArticulo is nothing) = False", strMeth) Then Return objErrHnd
        If objErrHnd.NotAssert(Not objTipoNota Is Nothing, "(objTipoNota is nothing) = False", strMeth) Then Return objErrHnd

        Try
            Dim strUnidadVenta As String = drArticulo.Value(CArticuloData.CampoIndex.c_UNIDAD_VENTA)

            objErrHnd = UnidadVenta(objTipoNota, strUnidadVenta, Unidad1, Unidad2, Unidad3, UnidadResultado)
        Catch cEx As Exception
            objErrHnd.Publish(cEx, strMeth)
        End Try

        Return objErrHnd
    End Function

    ''' <summary>
    ''' Tries the units from highest to lowest (3, then 2, then 1) and takes the first whose flag is
    ''' set and whose string is not empty. For a code of 3 with Unidad2 "" and Unidad1 "4", unit 2
    ''' is skipped and the result is 4. If no unit qualifies, UnidadResultado keeps its old value
    ''' and no error is returned.
    ''' </summary>
    Public Shared Function UnidadVenta(ByVal objTipoNota As CFileRow, _
                                        ByVal strUnidadVenta As String, _
                                        ByVal Unidad1 As String, ByVal Unidad2 As String, ByVal Unidad3 As String, _
                                        ByRef UnidadResultado As Double) As PocketPC.Intersoft.Errors.IErrorDesc

        Dim objErrHnd As New PocketPC.Intersoft.Errors.CErrorDesc
        Dim strMeth As String = "CCalculoPrecio::UnidadVenta(" & strUnidadVenta & ", " & Unidad1 & ", " & Unidad2 & ", " & Unidad3 & ")"

        Try
            If strUnidadVenta.ToUpper() = "D" Then
                strUnidadVenta = objTipoNota.Value(CTipoNotaData.CampoIndex.c_UNIDAD_VENTA)
            End If
            Dim lUnidadVenta As Long = Convert.ToInt32(strUnidadVenta)
            ' Zero means unit 2, the same default the row overload of TieneUnidadVenta applies.
            If lUnidadVenta = 0 Then lUnidadVenta = 2

            If TieneUnidadVenta(lUnidadVenta, eUnidadVenta.UV_Unidad_3) AndAlso Unidad3.Length > 0 Then
                UnidadResultado = Convert.ToDouble(Unidad3)
                Return objErrHnd
            End If
            If TieneUnidadVenta(lUnidadVenta, eUnidadVenta.UV_Unidad_2) AndAlso Unidad2.Length > 0 Then
                UnidadResultado = Convert.ToDouble(Unidad2)
                Return objErrHnd
            End If
            If TieneUnidadVenta(lUnidadVenta, eUnidadVenta.UV_Unidad_1) AndAlso Unidad1.Length > 0 Then
                UnidadResultado = Convert.ToDouble(Unidad1)
                Return objErrHnd
            End If
        Catch cEx As Exception
            objErrHnd.Publish(cEx, strMeth)
        End Try

        Return objErrHnd
    End Function

    ''' <summary>
    ''' Unlike UnidadVenta, this checks the units in ascending order, so a mask of 3 gives the text
    ''' of unit 1. The code is used as stored, with no "D" or zero mapping: a code of 0 leaves
    ''' TextoUnidadVenta unchanged. A value that cannot convert to Integer is published as an error.
    ''' </summary>
    Public Shared Function NombreUnidadVentaPorTipoNota(ByVal objTipoNota As CFileRow, _
                                                        ByRef TextoUnidadVenta As String) As PocketPC.Intersoft.Errors.IErrorDesc


        Dim objErrHnd As New PocketPC.Intersoft.Errors.CErrorDesc
        Dim strMeth As String = "CCalculoPrecio::NombreUnidadVentaPorTipoNota()"

        Try

            If TieneUnidadVenta(objTipoNota.Value(CTipoNotaData.CampoIndex.c_UNIDAD_VENTA), eUnidadVenta.UV_Unidad_1) Then
                TextoUnidadVenta = CStr(objTipoNota.Value(CTipoNotaData.CampoIndex.c_TEXTO_UNIDAD_1)).Trim
                Return objErrHnd
            End If
            If TieneUnidadVenta(objTipoNota.Value(CTipoNotaData.CampoIndex.c_UNIDAD_VENTA), eUnidadVenta.UV_Unidad_2) Then
                TextoUnidadVenta = CStr(objTipoNota.Value(CTipoNotaData.CampoIndex.c_TEXTO_UNIDAD_2)).Trim
                Return objErrHnd
            End If
            If TieneUnidadVenta(objTipoNota.Value(CTipoNotaData.CampoIndex.c_UNIDAD_VENTA), eUnidadVenta.UV_Unidad_3) Then
                TextoUnidadVenta = CStr(objTipoNota.Value(CTipoNotaData.CampoIndex.c_TEXTO_UNIDAD_3)).Trim
                Return objErrHnd
            End If
        Catch cEx As Exception
            objErrHnd.Publish(cEx, strMeth)
        End Try

        Return objErrHnd
    End Function
    '
    '30/03/2005: Asignamos la nota, el articulo y el precio que se le pasan en lugar de usar los que consta tener asignados la clase
    'de manera que no hay por qué asignarselos a la clase para poder usar este método
    '
    Public Shared Function ImporteLinea(ByVal objTipoNota As CFileRow, _
                                        ByVal drArticulo As CFileRow, _
                                        ByVal Unidad1 As String, ByVal Unidad2 As String, ByVal Unidad3 As String, _
                                        ByVal Precio As Double, ByVal Desc1 As Double, ByVal Desc2 As Double, ByVal Desc3 As Double, _
                                        ByRef Importe As Double) As PocketPC.Intersoft.Errors.IErrorDesc

        ' Gets the quantity from UnidadVenta, lets DescuentoAplicado zero any discount that does
        ' not apply, then computes the amount. The first error stops the chain and is returned,
        ' with Importe left untouched. objTipoNota is checked for Nothing only inside UnidadVenta.
        Dim objErrHnd As New PocketPC.Intersoft.Errors.CErrorDesc
        Dim strMeth As String = "CCalculoPrecio::ImporteLinea (" & Unidad1 & ", " & Unidad2 & ", " & Unidad3 & ")"

        If objErrHnd.NotAssert(Not drArticulo Is Nothing, "(m_drArticulo is nothing) = False", strMeth) Then Return objErrHnd

        Try
            Dim Unidades As Double

            ' An empty field becomes "0"; a number, a negative one too, is kept ("0" in front of
            ' "-5" would make "0-5"). Every string is then non-empty, so the highest unit the
            ' flags allow is always chosen, even when it is zero.
            If Unidad1 = "" Then Unidad1 = "0"
            If Unidad2 = "" Then Unidad2 = "0"
            If Unidad3 = "" Then Unidad3 = "0"

            objErrHnd = UnidadVenta(objTipoNota, drArticulo, Unidad1, Unidad2, Unidad3, Unidades)

            If objErrHnd.IsError Then Return objErrHnd

            objErrHnd = DescuentoAplicado(objTipoNota, drArticulo, Desc1, 1)
            If objErrHnd.IsError Then Return objErrHnd

            objErrHnd = DescuentoAplicado(objTipoNota, drArticulo, Desc2, 2)
            If objErrHnd.IsError Then Return objErrHnd

            objErrHnd = DescuentoAplicado(objTipoNota, drArticulo, Desc3, 3)
            If objErrHnd.IsError Then Return objErrHnd
            ' Desc1 is an amount taken off the unit price, Desc2 a percentage of the result, and
            ' Desc3 a percentage of what remains after Desc2. Example with Precio 10, Desc1 1, 5
            ' units, Desc2 10 and Desc3 20: 9 × 5 = 45, minus 4.5, minus (45 − 4.5) × 0.2 = 8.1,
            ' gives 32.4.
            Dim dbImporte As Double = (Precio - Desc1) * Unidades
            Dim ImporteDesc2 As Double = dbImporte * Desc2 / 100
            Dim ImporteDesc3 As Double = (dbImporte - ImporteDesc2) * Desc3 / 100
            Importe = dbImporte - ImporteDesc2 - ImporteDesc3

        Catch cEx As Exception
            objErrHnd.Publish(cEx, strMeth)
        End Try
        Return objErrHnd
    End Function

    ''' <summary>
    ''' Reads the article's flag for discount NumDescuento, and takes the note type's flag instead
    ''' when the article's is "D". Only a resolved "I", in either case of letter, sets Descuento to
    ''' 0; any other value leaves it as passed in. A NumDescuento outside 1 to 3 is rejected before
    ''' any row is read.
    ''' </summary>
    Public Shared Function DescuentoAplicado(ByVal objTipoNota As CFileRow, _
                                        ByVal drArticulo As CFileRow, _
                                        ByRef Descuento As Double, _
                                        ByVal NumDescuento As Long) As PocketPC.Intersoft.Errors.IErrorDesc

        Dim objErrHnd As New PocketPC.Intersoft.Errors.CErrorDesc
        Dim strMeth As String = "CCalculoPrecio::DescuentoAplicado(" & Descuento & "," & NumDescuento & ")"


        If objErrHnd.NotAssert(Not drArticulo Is Nothing, "(drArticulo is nothing) = False", strMeth) Then Return objErrHnd
        If objErrHnd.NotAssert(NumDescuento > 0 And NumDescuento < 4, "(NumDescuento > 0 and NumDescuento < 4)", strMeth) Then Return objErrHnd

        Try
            Dim idxDesc As Integer
            Dim idxDescNota As Integer

            Select Case NumDescuento
                Case 1
                    idxDesc = CArticuloData.CampoIndex.c_USA_DESCUENTO_1
                    idxDescNota = CTipoNotaData.CampoIndex.c_USA_DESCUENTO_1
                Case 2
                    idxDesc = CArticuloData.CampoIndex.c_USA_DESCUENTO_2
                    idxDescNota = CTipoNotaData.CampoIndex.c_USA_DESCUENTO_2
                Case 3
                    idxDesc = CArticuloData.CampoIndex.c_USA_DESCUENTO_3
                    idxDescNota = CTipoNotaData.CampoIndex.c_USA_DESCUENTO_3
            End Select

            Dim strUsaDescuento As String = drArticulo.Value(idxDesc)

            If strUsaDescuento.ToUpper() = "D" Then
                strUsaDescuento = objTipoNota.Value(idxDescNota)

                If strUsaDescuento.ToUpper() = "I" Then
                    Descuento = 0
                    Return objErrHnd
                End If
            Else
                If strUsaDescuento.ToUpper = "I" Then
                    Descuento = 0
                    Return objErrHnd
                End If
            End If
        Catch cEx As Exception
            objErrHnd.Publish(cEx, strMeth)
            Return objErrHnd
        End Try
        Return objErrHnd
    End Function
    ''' <summary>
    ''' NumDecimales must be one of the two decimal-count fields of the company data. It selects
    ''' whether NumDecimales1 or NumDecimales2 gives the number of digits.
    ''' </summary>
    Public Shared Function Redondear(ByVal Val As Decimal, ByVal NumDecimales As Database.Tablas.Configuracion.CEmpresaData.CampoIndex, ByRef Retorno As Decimal) As PocketPC.Intersoft.Errors.IErrorDesc
        Dim objErrHnd As New PocketPC.Intersoft.Errors.CErrorDesc
        Dim strMeth As String = "CCalculoPrecio::DescuentoAplicado(" & Val & ")"

        If objErrHnd.NotAssert( _
            NumDecimales = Tablas.Configuracion.CEmpresaData.CampoIndex.c_NUM_DECIMALES_1 Or _
            NumDecimales = Tablas.Configuracion.CEmpresaData.CampoIndex.c_NUM_DECIMALES_2, _
            "(NumDecimales = Tablas.Configuracion.CEmpresaData.CampoIndex.c_NUM_DECIMALES_1 Or NumDecimales = Tablas.Configuracion.CEmpresaData.CampoIndex.c_NUM_DECIMALES_2)", _
            strMeth) Then Return objErrHnd
        Try

            Dim iNumDigitos As Integer
            If NumDecimales = Tablas.Configuracion.CEmpresaData.CampoIndex.c_NUM_DECIMALES_1 Then
                iNumDigitos = CEmpresaData.NumDecimales1()
            Else
                iNumDigitos = CEmpresaData.NumDecimales2()
            End If

            ' Rounds by formatting and parsing the result back, both in the current culture. With
            ' 2 digits, 12.346 becomes "12.35" and then 12.35; with 0 digits, 7.6 becomes 8.
            If iNumDigitos = 0 Then
                Retorno = Convert.ToDecimal(Val.ToString("0"))
            Else
                Retorno = Convert.ToDecimal(Val.ToString("0." & New String("0", iNumDigitos)))
            End If
        Catch cEx As Exception
            objErrHnd.Publish(cEx, strMeth)
        End Try
        Return objErrHnd
    End Function

End Class
End Namespace
