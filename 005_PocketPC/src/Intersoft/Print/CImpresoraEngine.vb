' Generates report files and sends files to configured printers. GenerarDocumento loads a report
' assembly from disk and creates its PocketPC.CMain type by reflection. It then invokes
' GenerarInforme with the caller's parameters and treats any nonzero integer result as a failure.
' ImprimirDocumento looks up the printer row by code, picks a serial, IrDA or raw TCP sender from
' the port prefix, and retries sending while the user agrees. CInformeDescripcion keeps one report
' instance loaded so its Descripcion method can be asked for text several times. Most failures
' come back in the returned IErrorDesc, but a missing report file throws.
Imports System.IO
Imports System.Reflection
Imports PocketPC.Intersoft.Database
Imports PocketPC.Intersoft.Tools.PocketPC

Namespace Intersoft.Print
Public Class CImpresoraEngine
    Public Shared Function GenerarDocumento(ByVal strDLLInforme As String, ByVal strFileName As String, ByVal Parametros() As Object) As Errors.IErrorDesc

        Dim objError As New Errors.CErrorDesc
        Dim strOrigen As String
        strOrigen = "CImpresoraEngine::GenerarDocumento"

        ' This check sits outside the Try, so a missing DLL reaches the caller as an exception
        ' instead of being published into the returned error object.
        If Not System.IO.File.Exists(strDLLInforme) Then
            Throw New Exception("El fichero con informe: " & strDLLInforme & " no existe.")
        End If

        Dim objTR As Object
        Dim m_asmb As Assembly
        Dim m_objType As Type
        Dim m_objTypeMethod As MethodInfo
        Try

            ' An old output file is deleted first, so any file present after the call was written
            ' by this report run.
            If System.IO.File.Exists(strFileName) Then
                System.IO.File.Delete(strFileName)
            End If

            objTR = New Object       ' Almacenará una instancia del informe
            m_asmb = Assembly.LoadFrom(strDLLInforme)
            ' Assembly.CreateInstance returns Nothing when the type is not found; the GetType call
            ' after it then throws, and the Catch publishes that as the error.
            objTR = m_asmb.CreateInstance("PocketPC.CMain")

            '---- Obtiene el tipo de la variable
            m_objType = objTR.GetType

            '-----------------------------------------------------
            '---- Obtenemos el método del objeto
            '-----------------------------------------------------
            m_objTypeMethod = m_objType.GetMethod("GenerarInforme")

            '-----------------------------------------------------
            '---- Ejecutamos el método del objeto
            '-----------------------------------------------------
            Dim objResult As Object
            ' The parameter array is passed as is, so its count and types must match the report's
            ' GenerarInforme signature or Invoke throws.
            objResult = m_objTypeMethod.Invoke(objTR, Parametros)

            'Liberamos el parametro
            Parametros = Nothing

            '-----------------------------------------------------
            '---- Obtenemos el resultado
            '-----------------------------------------------------
            Dim iRdo As Integer
            ' The report signals success with 0; for example a return value of 3 becomes the error
            ' "GenerarInforme devolvio error: 3" together with the DLL path.
            iRdo = CInt(objResult)
            If iRdo <> 0 Then
                Throw New Exception("GenerarInforme devolvio error: " & CStr(iRdo) & vbCrLf & "Informe usado: " & strDLLInforme)
            End If
        Catch ex As Exception
            objError.Publish(ex, strOrigen)
        Finally
            '---- Liberamos la clase
            m_objTypeMethod = Nothing
            m_objType = Nothing
            objTR = Nothing
            m_asmb = Nothing

            ' Forcing a collection after clearing the references releases the report instance now
            ' instead of at some later collection.
            System.GC.Collect()
        End Try
        Return objError
    End Function

    ''' <summary>
    ''' Returns an error object after a failed printer lookup, an unknown port type, or an
    ''' exception. A send failure only ends the call once the user declines to retry.
    ''' </summary>
    Public Shared Function ImprimirDocumento(ByVal CodImpresora As String, ByVal strFileName As String, ByVal NumCopias As Integer, _
                                             Optional ByVal bBorrarAlFinalizar As Boolean = False, Optional ByVal bBackground As Boolean = False) As Errors.IErrorDesc

        Dim objError As New Errors.CErrorDesc
        Dim strOrigen As String
        Dim objData As Database.Tablas.Configuracion.CImpresoraData
        Dim objDR As Database.CFileRow


        strOrigen = "CImpresoraEngine::ImprimirDocumento"
        Try
            CWaitCursor.ShowWaitCursor(True)

            objData = New Database.Tablas.Configuracion.CImpresoraData
            ' Returning here still runs the Finally block, so objData is disposed and the wait
            ' cursor is hidden.
            objError = objData.BuscarPorCodigo(CodImpresora, objDR, True)
            If objError.IsError() Then
                Return objError
            End If

            ' A lookup that reports no error but yields no row means the code has no printer
            ' configured.
            If objDR Is Nothing Then
                Throw New Exception("La impresora con codigo: '" & CodImpresora & "' no esta configurada")
            End If

            Dim objPrt As CImpresoraBase
            Dim strPort As String

            'Obtenemos el puerto COM
            strPort = CStr(objDR(2)).Trim
            ' Column 2 holds the port name, and its prefix picks the sender: "COM" or "BSP" mean
            ' serial, "IRDA" means infrared, "TCPR" means raw TCP. A name shorter than the
            ' characters tested makes Substring throw, and that ends up in the returned error.
            If strPort.Substring(0, 3).ToUpper = "COM" Or strPort.Substring(0, 3).ToUpper = "BSP" Then
                objPrt = New CImpresoraSerial(objDR, strFileName, NumCopias, bBorrarAlFinalizar, False)

            ElseIf strPort.Substring(0, 4).ToUpper = "IRDA" Then
                objPrt = New CImpresoraIrDA(objDR, strFileName, NumCopias, bBorrarAlFinalizar, False)
            ElseIf strPort.Substring(0, 4).ToUpper = "TCPR" Then
                objPrt = New CImpresoraRawTCP(objDR, strFileName, NumCopias, bBorrarAlFinalizar, False)
            Else
                Throw New Exception("La impresora con codigo: '" & CodImpresora & "' no esta soportada")
            End If

            'Ahora vamos a imprimir
            Dim bImprimir As Boolean = False
            ' Each pass shows the wait cursor and sends once. On failure the cursor is hidden
            ' before the dialog; answering Yes loops again and answering No ends the loop.
            Do
                CWaitCursor.ShowWaitCursor(True)
                objError = objPrt.EnviarAImpresora()
                If objError.IsError() Then
                    CWaitCursor.ShowWaitCursor(False)

                    If MsgBox(Database.Tablas.Configuracion.CIdiomaData.TRANS("Ha ocurrido un error al imprimir") & _
                              vbCrLf & "(" & objError.ToString() & ")" & vbCrLf & _
                              Database.Tablas.Configuracion.CIdiomaData.TRANS("¿Desea reintentar la impresion?"), MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                        bImprimir = True
                    End If
                Else
                    bImprimir = True
                End If
            Loop Until bImprimir

            ' The error is cleared both after a successful send and after the user declines a
            ' retry, because the failure has already been shown in the message box.
            objError.ResetError()
        Catch ex As Exception
            objError.Publish(ex, strOrigen)
        Finally
            ' objData is still Nothing if an exception happened before it was created.
            If Not objData Is Nothing Then
                objData.Dispose()
                objData = Nothing
            End If

            CWaitCursor.ShowWaitCursor(False)
        End Try
        Return objError
    End Function

    ''' <summary>
    ''' Loads the report DLL once in the constructor and keeps the instance, so each Descripcion
    ''' call only looks up and invokes the method.
    ''' </summary>
    Public Class CInformeDescripcion

        ''' <summary>
        ''' Passed to the report as its integer value, from c_GENERAL = 0 to c_ANCHO_PAPEL = 4.
        ''' </summary>
        Public Enum eTipoDescripcion
            c_GENERAL
            c_PARAMETROS
            c_LISTA_DOCUMENTOS
            c_IMPRESORA
            c_ANCHO_PAPEL
        End Enum

        Protected m_objTR As Object       ' Almacenará una instancia del informe
        Protected m_asmb As Assembly
        Protected m_objType As Type

        ''' <summary>
        ''' Unlike GenerarDocumento, load failures throw here, wrapped with a
        ''' "CInformeDescripcion::New" prefix in the message.
        ''' </summary>
        Public Sub New(ByVal strDLLInforme As String)
            If Not System.IO.File.Exists(strDLLInforme) Then
                Throw New Exception("El fichero con informe: " & strDLLInforme & " no existe.")
            End If

            Try
                m_objTR = New Object
                m_asmb = Assembly.LoadFrom(strDLLInforme)
                m_objTR = m_asmb.CreateInstance("PocketPC.CMain")
                ' ---- Obtiene el tipo de la variable
                m_objType = m_objTR.GetType
            Catch ex As Exception
                Throw New Exception("CInformeDescripcion::New - " & ex.Message)
            End Try
        End Sub

        Public Function Descripcion(ByVal TipoDescripcion As eTipoDescripcion) As String
            Dim AParameters() As Object
            Dim objResult As Object
            Dim strResult As String
            Try
                '-----------------------------------------------------
                '---- Simula el parámetro de entrada del informe
                '-----------------------------------------------------
                Try
                    ReDim AParameters(0)
                    ' The enum is converted to Integer, so the report's Descripcion method
                    ' receives a value from 0 to 4 rather than this nested enum type.
                    AParameters(0) = CInt(TipoDescripcion)

                    '-----------------------------------------------------
                    '---- Obtenemos el método del objeto
                    '-----------------------------------------------------
                    Dim m_objTypeMethod As MethodInfo
                    m_objTypeMethod = m_objType.GetMethod("Descripcion")

                    '-----------------------------------------------------
                    '---- Ejecutamos el método del objeto
                    '-----------------------------------------------------
                    objResult = m_objTypeMethod.Invoke(m_objTR, AParameters)

                    strResult = CStr(objResult)

                Catch ex As Exception
                    Throw New Exception("CInformeDescripcion::Descripcion - " & ex.Message)
                End Try
            Finally
                If Not AParameters Is Nothing Then
                    AParameters = Nothing
                End If
            End Try
            Return strResult
        End Function

    End Class


End Class
End Namespace
