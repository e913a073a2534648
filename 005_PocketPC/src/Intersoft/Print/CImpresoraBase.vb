' Sends a prepared print file to a printer device, either on the calling thread or on a new
' background thread. Subclasses supply the transport through the abstract hooks. ThreadPrint calls
' InicializarDispositivo, then streams the file through SendLine, either one byte at a time after
' polling IsDeviceReady or in fixed-size blocks with a pause after each. It repeats this for each
' copy and calls FinalizarDispositivo from its Finally block. Errors are shown in a message box in
' background mode, and are rethrown to EnviarAImpresora otherwise.
Namespace Intersoft.Print
    Public MustInherit Class CImpresoraBase

#Region "Variables"

        Protected m_drImpresora As Database.CFileRow
        Protected m_strFilePath As String
        Protected m_bBackgroundPrinting As Boolean
        ''' <summary>
        ''' When True, the print file is deleted after a run that ended without an error.
        ''' </summary>
        Protected m_bBorrarAlFinalizar As Boolean
        ''' <summary>
        ''' Bytes passed to each SendLine call in block mode; 0 selects byte-by-byte sending
        ''' instead.
        ''' </summary>
        Protected m_iTamanoBloque As Integer
        ''' <summary>
        ''' Milliseconds to sleep after every block in block mode; not used in byte-by-byte mode.
        ''' </summary>
        Protected m_iEsperaBloque As Integer
        Protected m_iNumCopias As Integer
#End Region

#Region "Interfaces"

        Protected MustOverride Function SendLine(ByVal strLine As String) As Intersoft.Errors.IErrorDesc
        Protected MustOverride Function SendLine(ByVal bytes() As Byte, ByVal itamano As Integer) As Intersoft.Errors.IErrorDesc
        ''' <summary>
        ''' Polled before every byte in byte-by-byte mode only; block mode never calls it.
        ''' </summary>
        Protected MustOverride Function IsDeviceReady() As Boolean
        Protected MustOverride Function InicializarDispositivo() As Intersoft.Errors.IErrorDesc
        Protected MustOverride Function FinalizarDispositivo() As Intersoft.Errors.IErrorDesc

#End Region

#Region "Constructor"

        Public Sub New(ByVal drImpresora As Database.CFileRow, ByVal strFilePath As String, ByVal NumCopias As Integer, ByVal bBorrarAlFinalizar As Boolean, ByVal bBackgroundPrinting As Boolean)
            m_drImpresora = drImpresora
            m_strFilePath = strFilePath
            m_bBackgroundPrinting = bBackgroundPrinting
            m_bBorrarAlFinalizar = bBorrarAlFinalizar
            m_iNumCopias = NumCopias
            ' Columns 4 and 5 of the printer row give the block size and the pause between blocks;
            ' CType throws if either does not convert to Integer.
            m_iTamanoBloque = CType(m_drImpresora.Value(4), Integer)
            m_iEsperaBloque = CType(m_drImpresora.Value(5), Integer)
        End Sub

#End Region

#Region "Metodos"

        ''' <summary>
        ''' In background mode this returns as soon as the thread starts, so the descriptor reports
        ''' only a failure to start it. In foreground mode it holds whatever ThreadPrint rethrew.
        ''' </summary>
        Public Function EnviarAImpresora() As Intersoft.Errors.IErrorDesc
            Dim objErrDesc As New Intersoft.Errors.CErrorDesc
            Const strSubRutine As String = "CImpresoraBase::EnviarAImpresora"

            Try
                If m_bBackgroundPrinting Then
                    Dim objThread As New System.Threading.Thread(New System.Threading.ThreadStart(AddressOf ThreadPrint))
                    objThread.Start()
                Else
                    ThreadPrint()
                End If

            Catch ex As Exception
                objErrDesc.Publish(ex, strSubRutine)
            End Try
            Return objErrDesc

        End Function

        Private Sub ThreadPrint()
            Dim objFile As System.IO.FileStream
            Dim objErrDesc As New Intersoft.Errors.CErrorDesc
            Dim bytes() As Byte
            Dim strLine As String
            Dim strSubRutine As String = "CImpresoraBase:ThreadPrint"
            Dim bytesRead As Integer
            Dim x, iLongitud, iTotalBloques As Integer

            Try
                ' A failed initialization stops before the file is opened. The Finally block still
                ' calls FinalizarDispositivo, and because the descriptor holds the error, the file
                ' is not deleted.
                objErrDesc = CType(InicializarDispositivo(), Intersoft.Errors.CErrorDesc)
                If objErrDesc.IsError Then
                    If m_bBackgroundPrinting Then
                        objErrDesc.MsgBoxError()
                        Exit Sub
                    Else
                        Throw New Exception(objErrDesc.InnerException.Message)
                    End If
                End If

                objFile = New System.IO.FileStream(m_strFilePath, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.Read)
                Dim br As New System.IO.BinaryReader(objFile)

                ' The file length must fit in an Integer; CType throws OverflowException
                ' otherwise, and that exception lands in the Catch below.
                iLongitud = CType(objFile.Length, Integer)
                iTotalBloques = 0
                ' The copy loop tests its counter at the end, so a NumCopias of 0 or less still
                ' prints one copy. Each pass seeks back to the start of the file.
                x = m_iNumCopias

                Do
                    strLine = ""
                    objFile.Seek(0, System.IO.SeekOrigin.Begin)
                    iTotalBloques = 0

                    If m_iTamanoBloque > 0 Then
                        ReDim bytes(m_iTamanoBloque)
                    End If

                    If m_iTamanoBloque = 0 Then

                        ReDim bytes(0)
                        ' Byte-by-byte mode sends every byte up to the end of the file (PeekChar
                        ' decodes UTF-8: it stopped at a zero byte and threw on bytes above 127).
                        While objFile.Position < iLongitud

                            Dim bytByte As Byte = br.ReadByte
                            ' Waits in 50 ms steps until the device reports ready; a transport
                            ' that never does keeps this loop waiting.
                            Do Until IsDeviceReady()
                                System.Threading.Thread.Sleep(50)
                            Loop

                            bytes(0) = bytByte

                            objErrDesc = CType(SendLine(bytes, 1), Intersoft.Errors.CErrorDesc)
                            If objErrDesc.IsError Then
                                If m_bBackgroundPrinting Then
                                    objErrDesc.MsgBoxError()
                                    Exit Sub
                                Else
                                    Throw New Exception(objErrDesc.InnerException.Message)
                                End If
                            End If
                        End While

                    Else

                        ' Example: a 1000-byte file with block size 256 is sent as 256, 256, 256
                        ' and 232 bytes, with a pause after each block. iTotalBloques then reaches
                        ' 1000 and ends this copy.
                        While iTotalBloques < iLongitud
                            Array.Clear(bytes, 0, m_iTamanoBloque)

                            bytes = br.ReadBytes(m_iTamanoBloque) 'bytes a sacar por el puerto
                            bytesRead = bytes.Length

                            ' ReadBytes returns the actual count read, so the short final block is
                            ' sent with its real length.
                            If bytesRead > 0 Then
                                objErrDesc = CType(SendLine(bytes, bytesRead), Intersoft.Errors.CErrorDesc)
                                If objErrDesc.IsError Then
                                    If m_bBackgroundPrinting Then
                                        objErrDesc.MsgBoxError()
                                        Exit Sub
                                    Else
                                        Throw New Exception(objErrDesc.InnerException.Message)
                                    End If
                                End If

                                iTotalBloques += bytesRead
                            End If

                            System.Threading.Thread.Sleep(m_iEsperaBloque)

                        End While

                    End If

                    x -= 1
                Loop Until x <= 0

                objFile.Close()

            Catch ex As Exception
                ' In foreground mode the error is rethrown as a plain exception carrying only the
                ' inner message, and EnviarAImpresora publishes it. Exit Sub in background mode
                ' still runs the Finally block.
                objErrDesc.Publish(ex, strSubRutine)
                If objErrDesc.IsError Then
                    If m_bBackgroundPrinting Then
                        objErrDesc.MsgBoxError()
                        Exit Sub
                    Else
                        Throw New Exception(objErrDesc.InnerException.Message)
                    End If
                End If
            Finally
                If (objFile IsNot Nothing) Then
                    objFile.Close()
                    objFile = Nothing
                End If
                If bytes IsNot Nothing Then
                    bytes = Nothing
                End If
                ' Deletion depends on the descriptor holding no error, so any failed run leaves
                ' the file on disk.
                If m_bBorrarAlFinalizar And Not objErrDesc.IsError Then
                    System.IO.File.Delete(m_strFilePath)
                End If

                ' Invocación de la función de finalización del dispositvo
                Me.FinalizarDispositivo()
            End Try


        End Sub

#End Region

    End Class
End Namespace
