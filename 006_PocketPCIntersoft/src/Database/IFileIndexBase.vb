' Declares a file-backed index of CFileRow records. Callers can open, close, delete or regenerate
' the file, add, delete or modify rows, search with an IBusqueda criterion for the first, next,
' previous, last or all matches, and step through keys. Every row, row set and key comes back
' through the ByRef argument. Each operation except ActualizaIndexExterno and Dispose returns an
' IErrorDesc, whose IsError tells the caller whether it failed.
Imports System.IO
Namespace Database
Public Interface IFileIndexBase
    ''' <summary>
    ''' When no mode is given, the file is opened with OpenOrCreate.
    ''' </summary>
    Function AbrirFichero(Optional ByVal ModoApertura As System.IO.FileMode = System.IO.FileMode.OpenOrCreate) As Errors.IErrorDesc
    Function CerrarFichero() As Errors.IErrorDesc
    Function BorrarFichero() As Errors.IErrorDesc
    Function Regenerar(ByVal bForce As Boolean) As Errors.IErrorDesc

    Function Anadir(ByVal dr As CFileRow) As Errors.IErrorDesc
    Function Borrar(ByVal dr As CFileRow) As Errors.IErrorDesc
    ''' <summary>
    ''' Takes both the old and the new row, so an implementation can locate the existing entry
    ''' before replacing it.
    ''' </summary>
    Function Modificar(ByVal drAntiguo As CFileRow, ByVal drNuevo As CFileRow) As Errors.IErrorDesc

    Function BuscarPrimero(ByVal objBusqueda As Busqueda.IBusqueda, ByRef reg As CFileRow) As Errors.IErrorDesc
    Function BuscarSiguiente(ByVal objBusqueda As Busqueda.IBusqueda, ByRef reg As CFileRow) As Errors.IErrorDesc
    Function BuscarAnterior(ByVal objBusqueda As Busqueda.IBusqueda, ByRef reg As CFileRow) As Errors.IErrorDesc
    Function BuscarUltimo(ByVal objBusqueda As Busqueda.IBusqueda, ByRef reg As CFileRow) As Errors.IErrorDesc
    Function BuscarTodos(ByVal objBusqueda As Busqueda.IBusqueda, ByRef reg As CFileRows) As Errors.IErrorDesc

    Function BuscarPrimeraClave(ByRef strClave As String) As Errors.IErrorDesc
    Function BuscarSiguienteClave(ByRef strClave As String) As Errors.IErrorDesc
    Function BuscarAnteriorClave(ByRef strClave As String) As Errors.IErrorDesc
    Function BuscarUltimaClave(ByRef strClave As String) As Errors.IErrorDesc

    Function ActualizaIndexExterno() As Boolean

    Sub Dispose()
End Interface
End Namespace
