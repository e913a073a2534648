Namespace Intersoft.Preventa
''' <summary>
''' The shared tariff names under the plain name g_objNombreTarifa, as CCalculoPrecio.LlenarComboTarifas
''' writes it. It is the same object as cNombreTarifas.g_objNombreTarifa, the spelling of frmVenta and
''' frmTarifas.
''' </summary>
Public Module modNombreTarifas

    Public Property g_objNombreTarifa() As cNombreTarifas
        Get
            Return cNombreTarifas.g_objNombreTarifa
        End Get
        Set(ByVal Value As cNombreTarifas)
            cNombreTarifas.g_objNombreTarifa = Value
        End Set
    End Property

End Module
End Namespace
