Imports PocketPC.Intersoft.Errors
Imports ConfigDir = PocketPC.Intersoft.Preventa.Config.CConfigDir

Namespace Intersoft.Database.Tablas.Configuracion
''' <summary>
''' Tariff name table in NTA.CFG: one 10-character name per record.
''' </summary>
Public Class CNombreTarifaData
    Inherits CFileTable

    ''' <summary>
    ''' The only column index, because the record holds nothing but the name.
    ''' </summary>
    Public Enum CampoIndex
        c_NOMBRE = 0
    End Enum

    Private Shared m_dr As CFileRow

    Public ReadOnly Property NombreTarifa() As CFileRow
        Get
            Return m_dr
        End Get
    End Property

    ''' <summary>
    ''' Same lookup as CFormatoCodArticulo.Directorio, run again on every read.
    ''' </summary>
    Public Shared ReadOnly Property Directorio() As String
        Get
            Dim folder As String
            folder = ConfigDir.GetDirectorio(ConfigDir.eCodDir.c_DIR_APP)
            Return folder
        End Get
    End Property
    Protected Shared m_ExtensionFichero As String = "CFG"
    Protected Shared m_NombreFichero As String = "NTA"

    Public Shared ReadOnly Property NombreFichero() As String
        Get
            Return m_NombreFichero
        End Get
    End Property

    Public Sub New()
        MyBase.New(CNombreTarifaData.Directorio, CNombreTarifaData.NombreFichero, m_ExtensionFichero, False)
        Dim objErr As New PocketPC.Intersoft.Errors.CErrorDesc

        ' Makes two slots, 0 and 1, but only slot 0 is filled.
        ReDim m_Columnas(1)
        ' The literal 0 here equals CampoIndex.c_NOMBRE.
        m_Columnas(CampoIndex.c_NOMBRE) = New CFileColumn(0, _
                                           0, 10, _
                                           Data.DbType.String, True, "", _
                                           CFileColumn.eAlineacion.Izquierda)



        ' The size comes from the one 10-character column and is set before the existence check
        ' that may call Inicializado.
        TamanoRegistro(m_TamanoReg)

        ' Runs on every construction while the file is missing. A failure throws from the
        ' constructor.
        If Not System.IO.File.Exists(Ruta()) Then
            ' A descriptor that reports an error becomes an exception carrying its text, so the
            ' caller never gets an instance after a failed initialisation.
            objErr = Inicializado()
            If objErr.IsError() Then Throw New Exception(objErr.ToString())
        End If
    End Sub
    ''' <summary>
    ''' The Try body is empty, so the only work done is the CerrarFichero call in Finally. The
    ''' descriptor comes back with whatever Publish recorded, and the constructor tests it with
    ''' IsError.
    ''' </summary>
    Public Function Inicializado() As PocketPC.Intersoft.Errors.IErrorDesc
        Dim objErrHnd As New PocketPC.Intersoft.Errors.CErrorDesc
        Dim strMeth As String = GetType(CContadorData).Name & "::Inicializado()"
        Try

        Catch cEx As Exception
            objErrHnd.Publish(cEx, strMeth)
        Finally
            ' Runs on both the normal path and the Catch path.
            CerrarFichero()
        End Try
        Return objErrHnd
    End Function

End Class
End Namespace
