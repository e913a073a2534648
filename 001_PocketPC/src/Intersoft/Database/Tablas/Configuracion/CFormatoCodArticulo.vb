Imports PocketPC.Intersoft.Errors
Imports ConfigDir = PocketPC.Intersoft.Preventa.Config.CConfigDir

Namespace Intersoft.Database.Tablas.Configuracion
''' <summary>
''' Article-code format table in FMT.CFG. Unlike the other tables, the constructor does not create
''' the file.
''' </summary>
Public Class CFormatoCodArticulo
    Inherits CFileTable

    ''' <summary>
    ''' Each value doubles as the slot in m_Columnas that the constructor fills, from c_CODIGO at 0
    ''' to c_ALINEACION at 6. Adding a field means a new value here, a new column below and a new
    ''' offset after 406.
    ''' </summary>
    Public Enum CampoIndex
        c_CODIGO = 0
        c_ID_FORMATO
        c_FORMATO
        c_CHAR_LTRIM
        c_ANCHO_CAMPO
        c_CHAR_RELLENO
        c_ALINEACION
    End Enum

    ''' <summary>
    ''' Shared, so every instance returns the same row.
    ''' </summary>
    Private Shared m_dr As CFileRow

    Public ReadOnly Property FormatoCodArticulo() As CFileRow
        Get
            Return m_dr
        End Get
    End Property

    ''' <summary>
    ''' Resolved through ConfigDir on every read rather than cached, so the table path follows
    ''' whatever application directory the configuration reports when the constructor runs.
    ''' </summary>
    Public Shared ReadOnly Property Directorio() As String
        Get
            Dim folder As String
            folder = ConfigDir.GetDirectorio(ConfigDir.eCodDir.c_DIR_APP)
            Return folder
        End Get
    End Property
    ''' <summary>
    ''' Together with m_NombreFichero and Directorio, these give the base table its path: the FMT
    ''' file with the CFG extension in the application directory.
    ''' </summary>
    Protected Shared m_ExtensionFichero As String = "CFG"
    Protected Shared m_NombreFichero As String = "FMT"

    Public Shared ReadOnly Property NombreFichero() As String
        Get
            Return m_NombreFichero
        End Get
    End Property

    ''' <summary>
    ''' After passing directory, name, extension and False to the base, the constructor only defines
    ''' the seven columns and then sets the record size from them.
    ''' </summary>
    Public Sub New()
        MyBase.New(CFormatoCodArticulo.Directorio, CFormatoCodArticulo.NombreFichero, m_ExtensionFichero, False)
        Dim objErr As New PocketPC.Intersoft.Errors.CErrorDesc

        ReDim m_Columnas(7)
        ' Byte layout: code 0-1, id 2-201, format 202-400, trim char 401, width 402-404, fill char
        ' 405, alignment 406, 407 characters in all. Changing one width means shifting every later
        ' offset.
        m_Columnas(CampoIndex.c_CODIGO) = New CFileColumn(CampoIndex.c_CODIGO, _
                                            0, 2, _
                                            Data.DbType.String, True, "", _
                                            CFileColumn.eAlineacion.Derecha)

        ' Code and id are the only columns that pass True as the fifth argument. The id spans 200
        ' characters, positions 2 through 201.
        m_Columnas(CampoIndex.c_ID_FORMATO) = New CFileColumn(CampoIndex.c_ID_FORMATO, _
                                            2, 200, _
                                            Data.DbType.String, True, "", _
                                            CFileColumn.eAlineacion.Izquierda)

        ' Starts at 202 with width 199, so its last character is at 202 + 199 - 1 = 400.
        m_Columnas(CampoIndex.c_FORMATO) = New CFileColumn(CampoIndex.c_FORMATO, _
                                            202, 199, _
                                            Data.DbType.String, False, "", _
                                            CFileColumn.eAlineacion.Izquierda)

        ' 201 + 200 = 401, directly after the format column (202 + 199).
        m_Columnas(CampoIndex.c_CHAR_LTRIM) = New CFileColumn(CampoIndex.c_CHAR_LTRIM, _
                                            201 + 200, 1, _
                                            Data.DbType.String, False, "", _
                                            CFileColumn.eAlineacion.Izquierda)

        ' Read as Int32 from three right-aligned characters, so the field holds at most three
        ' digits. 402 + 3 = 405 is where the fill character begins.
        m_Columnas(CampoIndex.c_ANCHO_CAMPO) = New CFileColumn(CampoIndex.c_ANCHO_CAMPO, _
                                           402, 3, _
                                           Data.DbType.Int32, False, "", _
                                           CFileColumn.eAlineacion.Derecha)

        ' One character at 405. The alignment flag follows at 406, the last position of the
        ' 407-character record.
        m_Columnas(CampoIndex.c_CHAR_RELLENO) = New CFileColumn(CampoIndex.c_CHAR_RELLENO, _
                                            405, 1, _
                                            Data.DbType.String, False, "", _
                                            CFileColumn.eAlineacion.Izquierda)

        m_Columnas(CampoIndex.c_ALINEACION) = New CFileColumn(CampoIndex.c_ALINEACION, _
                                            406, 1, _
                                            Data.DbType.String, False, "", _
                                            CFileColumn.eAlineacion.Izquierda)

        ' Must follow the column setup, because the record size is computed from the columns.
        TamanoRegistro(m_TamanoReg)


    End Sub

End Class
End Namespace
