Imports PocketPC.Intersoft.Database
Imports PocketPC.Intersoft.Database.Tablas.Configuracion
Imports PocketPC.Intersoft.Errors

Namespace Intersoft.Preventa
''' <summary>
''' Names of the ten article tariffs, read once from the tariff name table (CNombreTarifaData,
''' NTA.CFG): record 0 names tariff 1, record 9 tariff 10. The screens share one instance,
''' g_objNombreTarifa, created on first use (frmVenta.Inicializar, frmTarifas.Inicializar).
''' </summary>
Public Class cNombreTarifas

    Public Shared g_objNombreTarifa As cNombreTarifas

    Private Const c_NUM_TARIFAS As Integer = 10

    ''' <summary>
    ''' Index 1 to 10 is the tariff number; a tariff with no record keeps "".
    ''' </summary>
    Private m_Nombres(c_NUM_TARIFAS) As String

    ''' <summary>
    ''' Reads the names. A failure is published and leaves the names empty, so the screens show the
    ''' tariffs by number.
    ''' </summary>
    Public Sub New()
        Dim oError As IErrorDesc = New CErrorDesc
        Const cFunctionName As String = "cNombreTarifas::New()"
        Dim objTabla As CNombreTarifaData = Nothing
        Dim dr As CFileRow = Nothing
        Dim i As Integer

        For i = 0 To c_NUM_TARIFAS
            m_Nombres(i) = ""
        Next

        Try
            objTabla = New CNombreTarifaData
            oError = objTabla.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
            If oError.IsError Then Return

            For i = 1 To c_NUM_TARIFAS
                oError = objTabla.LeerAleatorio(i - 1, dr)
                If oError.IsError Then Return
                If dr Is Nothing Then Exit For
                m_Nombres(i) = CStr(dr.Value(CNombreTarifaData.CampoIndex.c_NOMBRE)).Trim
            Next
        Catch ex As Exception
            oError.Publish(ex, cFunctionName)
        Finally
            If Not objTabla Is Nothing Then
                objTabla.Dispose()
                objTabla = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Name of tariff NumTarifa (1 to 10), trimmed; "" when the tariff has no name.
    ''' </summary>
    Public ReadOnly Property Nombre(ByVal NumTarifa As Integer) As String
        Get
            Return m_Nombres(NumTarifa)
        End Get
    End Property

End Class
End Namespace
