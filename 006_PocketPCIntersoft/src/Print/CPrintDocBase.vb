' Writes a text report to a file from pieces supplied by a derived class: report header, page
' headers, body lines, page footers and report footer. Generar calls Linea with increasing numbers
' until the derived class sets bFinal, and encodes each piece with the given Encoding as it writes
' it. When a page length is set, it counts used lines by line feeds, starts a new page when a body
' line would pass the break threshold or SaltarPagina is set, and pads each page with blank lines.
' Exceptions are not thrown out; they are reported through the returned error object.
Imports PocketPC.Intersoft.Errors

Namespace Print

    Public MustInherit Class CPrintDocBase
        Implements IDisposable

        Protected m_FilePath As String
        ''' <summary>
        ''' m_iNumLineasPorPagina is the physical page length used for padding, and 0 turns paging
        ''' off. m_iNumLineasSaltoPagina is the count beyond which a new page starts, and it equals
        ''' the page length unless another value is given.
        ''' </summary>
        Protected m_iNumLineasPorPagina As Integer, m_iNumLineasSaltoPagina As Integer
        ''' <summary>
        ''' When above 0, the last page footer is placed to start on this line. If the body has
        ''' already run past that line, a new page is started first.
        ''' </summary>
        Protected m_iNumLineasHastaPie As Integer
        Protected m_encod As System.Text.Encoding
        ''' <summary>
        ''' Reset to False before every Linea call, so a derived class can force a break before the
        ''' line it returns by setting SaltarPagina inside Linea.
        ''' </summary>
        Protected m_bSaltarPagina As Boolean

        Protected MustOverride Function CabeceraInforme() As String
        Protected MustOverride Function CabeceraPagina(ByVal NumPagina As Integer) As String
        ''' <summary>
        ''' Called with 1-based line numbers. The implementation sets bFinal to True on the last
        ''' line, and that line is still written.
        ''' </summary>
        Protected MustOverride Function Linea(ByVal NumLinea As Integer, ByRef bFinal As Boolean) As String
        Protected MustOverride Function PiePagina(ByVal NumPagina As Integer) As String
        Protected MustOverride Function PieInforme() As String

        Public MustOverride Sub Dispose() Implements IDisposable.Dispose

        Protected Property SaltarPagina() As Boolean
            Get
                Return m_bSaltarPagina
            End Get
            Set(ByVal Value As Boolean)
                m_bSaltarPagina = Value
            End Set
        End Property

        Public Sub New(ByVal FilePath As String, ByVal objEncoding As System.Text.Encoding, ByVal NumLineasPorPagina As Integer, Optional ByVal NumLineasHastaPie As Integer = 0, Optional ByVal NumLineasSaltoPagina As Integer = 0)
            m_FilePath = FilePath
            m_iNumLineasPorPagina = NumLineasPorPagina
            m_iNumLineasHastaPie = NumLineasHastaPie
            If NumLineasSaltoPagina = 0 Then
                m_iNumLineasSaltoPagina = NumLineasPorPagina
            Else
                m_iNumLineasSaltoPagina = NumLineasSaltoPagina
            End If
            m_encod = objEncoding
        End Sub

        Public Overridable Function Generar() As IErrorDesc
            Dim ErrorDesc As New CErrorDesc
            Const strProc As String = "CPrintDocBase::Generar"
            Dim objStream As System.IO.FileStream = Nothing

            Try
                ' FileMode.Create replaces any existing file, so a run that fails midway leaves a
                ' partial report.
                objStream = New System.IO.FileStream(m_FilePath, System.IO.FileMode.Create, System.IO.FileAccess.Write)

                Dim iNumLin As Integer
                Dim bFinal As Boolean
                Dim strCabeceraInforme As String
                Dim bufCabeceraInforme() As Byte

                'Cabecera Informe
                strCabeceraInforme = CabeceraInforme()
                bufCabeceraInforme = m_encod.GetBytes(strCabeceraInforme)
                objStream.Write(bufCabeceraInforme, 0, bufCabeceraInforme.GetLength(0))

                Dim strLinea As String
                Dim bufLinea() As Byte

                ' Without a page length, CabeceraPagina is never called, and one footer for page 1
                ' follows all the lines.
                If m_iNumLineasPorPagina = 0 Then

                    'Colocamos datos sin paginas con cabecera, pie y saltos de página
                    iNumLin = 0
                    Do
                        iNumLin += 1
                        strLinea = Linea(iNumLin, bFinal)
                        bufLinea = m_encod.GetBytes(strLinea)
                        objStream.Write(bufLinea, 0, bufLinea.GetLength(0))
                    Loop While bFinal = False

                    strLinea = PiePagina(1)
                    bufLinea = m_encod.GetBytes(strLinea)
                    objStream.Write(bufLinea, 0, bufLinea.GetLength(0))
                    strLinea = PieInforme()
                    bufLinea = m_encod.GetBytes(strLinea)
                    objStream.Write(bufLinea, 0, bufLinea.GetLength(0))

                Else

                    Dim iNumPag As Integer = 1
                    Dim strCabeceraPagina As String
                    Dim bufCabeceraPagina() As Byte
                    Dim iNumLineasCabeceras As Integer

                    ' The count for the first page includes the report header as well as the page
                    ' header.
                    iNumLineasCabeceras = NumLineas(strCabeceraInforme)

                    'Cabeceras de página
                    strCabeceraPagina = CabeceraPagina(iNumPag)
                    iNumLineasCabeceras += NumLineas(strCabeceraPagina)
                    bufCabeceraPagina = m_encod.GetBytes(strCabeceraPagina)
                    objStream.Write(bufCabeceraPagina, 0, bufCabeceraPagina.GetLength(0))

                    iNumLin = 0
                    Dim strLineaTratar As String
                    Dim iNumLin2 As Integer
                    Do
                        iNumLin += 1
                        m_bSaltarPagina = False
                        strLineaTratar = Linea(iNumLin, bFinal)
                        iNumLin2 = NumLineas(strLineaTratar)
                        ' A line that does not fit moves whole to the next page. For example, with
                        ' a threshold of 60, 58 lines used and a line holding 3 line feeds, 61 >
                        ' 60, so the footer is written, the page is padded, and the line follows
                        ' the new header.
                        If iNumLineasCabeceras + iNumLin2 > m_iNumLineasSaltoPagina Or m_bSaltarPagina = True Then
                            'Han acabado la página, seguimos en otra 
                            'Pie de la página anterior
                            strLinea = PiePagina(iNumPag)
                            bufLinea = m_encod.GetBytes(strLinea)
                            objStream.Write(bufLinea, 0, bufLinea.GetLength(0))

                            iNumLineasCabeceras += NumLineas(strLinea)

                            'Control de hoja cuerpo
                            strLinea = ""
                            ' Blank lines fill the page to its full length. If the footer already
                            ' overran that length, nothing is added.
                            While iNumLineasCabeceras < m_iNumLineasPorPagina
                                iNumLineasCabeceras += 1
                                strLinea += vbCrLf
                            End While
                            If Not strLinea = "" Then
                                bufLinea = m_encod.GetBytes(strLinea)
                                objStream.Write(bufLinea, 0, bufLinea.GetLength(0))
                            End If
                            iNumLineasCabeceras = 0

                            iNumPag += 1
                            strCabeceraPagina = CabeceraPagina(iNumPag)
                            bufCabeceraPagina = m_encod.GetBytes(strCabeceraPagina)
                            objStream.Write(bufCabeceraPagina, 0, bufCabeceraPagina.GetLength(0))
                            iNumLineasCabeceras += NumLineas(strCabeceraPagina)
                        End If
                        ' The body line is written after any break, and its lines are counted on
                        ' the page where it landed.
                        bufLinea = m_encod.GetBytes(strLineaTratar)
                        objStream.Write(bufLinea, 0, bufLinea.GetLength(0))
                        iNumLineasCabeceras += iNumLin2
                    Loop While bFinal = False

                    'Ha sobrepasado el numero de lineas del pie
                    If m_iNumLineasHastaPie > 0 AndAlso iNumLineasCabeceras > m_iNumLineasHastaPie Then
                        'Pie de la página anterior
                        strLinea = PiePagina(iNumPag)
                        ' This repeats the in-loop break after the last line. The count passed
                        ' m_iNumLineasHastaPie, so the final footer is moved onto a fresh page.
                        bufLinea = m_encod.GetBytes(strLinea)
                        objStream.Write(bufLinea, 0, bufLinea.GetLength(0))

                        iNumLineasCabeceras += NumLineas(strLinea)

                        'Control de hoja cuerpo
                        strLinea = ""
                        While iNumLineasCabeceras < m_iNumLineasPorPagina
                            iNumLineasCabeceras += 1
                            strLinea += vbCrLf
                        End While
                        If Not strLinea = "" Then
                            bufLinea = m_encod.GetBytes(strLinea)
                            objStream.Write(bufLinea, 0, bufLinea.GetLength(0))
                        End If
                        iNumLineasCabeceras = 0

                        iNumPag += 1
                        strCabeceraPagina = CabeceraPagina(iNumPag)
                        bufCabeceraPagina = m_encod.GetBytes(strCabeceraPagina)
                        objStream.Write(bufCabeceraPagina, 0, bufCabeceraPagina.GetLength(0))
                        iNumLineasCabeceras += NumLineas(strCabeceraPagina)
                    End If

                    If m_iNumLineasHastaPie > 0 Then
                        strLinea = ""
                        ' Padding stops one line short, so the footer begins on line
                        ' m_iNumLineasHastaPie. For example, with 55 and a count of 40, 14 blank
                        ' lines bring the count to 54.
                        While iNumLineasCabeceras < m_iNumLineasHastaPie - 1
                            iNumLineasCabeceras += 1
                            strLinea += vbCrLf
                        End While
                        If Not strLinea = "" Then
                            bufLinea = m_encod.GetBytes(strLinea)
                            objStream.Write(bufLinea, 0, bufLinea.GetLength(0))
                        End If
                    End If

                    strLinea = PiePagina(iNumPag)
                    iNumLineasCabeceras += NumLineas(strLinea)
                    bufLinea = m_encod.GetBytes(strLinea)
                    objStream.Write(bufLinea, 0, bufLinea.GetLength(0))

                    'Pie Informe
                    strLinea = PieInforme()
                    bufLinea = m_encod.GetBytes(strLinea)
                    objStream.Write(bufLinea, 0, bufLinea.GetLength(0))
                    iNumLineasCabeceras += NumLineas(strLinea)

                    'Control de hoja final cuerpo
                    strLinea = ""
                    ' Fills the last page to full length after the report footer, unless the
                    ' content already overran it.
                    While iNumLineasCabeceras < m_iNumLineasPorPagina
                        iNumLineasCabeceras += 1
                        strLinea += vbCrLf
                    End While
                    If Not strLinea = "" Then
                        bufLinea = m_encod.GetBytes(strLinea)
                        objStream.Write(bufLinea, 0, bufLinea.GetLength(0))
                    End If

                End If

            Catch ex As Exception
                ' Any exception, including one raised by a derived piece method, stops generation.
                ' It is passed to Publish with the procedure name and file path, and the same
                ' object is returned either way, so callers inspect the result instead of
                ' catching.
                ErrorDesc.Publish(ex, strProc & vbCrLf & m_FilePath)
            Finally
                ' Runs on success and failure alike so that the file is flushed and closed.
                ' objStream is Nothing only when the FileStream constructor itself failed.
                If Not IsNothing(objStream) Then
                    objStream.Flush()
                    objStream.Close()
                    objStream = Nothing
                End If
            End Try

            Return ErrorDesc
        End Function

        ''' <summary>
        ''' Counts line feed characters, not visible lines. For example,
        ''' "A"&amp;vbCrLf&amp;"B"&amp;vbCrLf gives 2, "A"&amp;vbCrLf&amp;"B" gives 1, and an empty
        ''' string gives 0, because text after the last line feed is not counted.
        ''' </summary>
        Private Function NumLineas(ByVal strRes As String) As Integer
            Dim iNumLineas As Integer
            Dim string1 As Integer = 0
            Dim nextstring As Integer = strRes.IndexOf(vbLf, string1)

            Do While nextstring >= 0
                iNumLineas += 1
                string1 = nextstring + 1
                nextstring = strRes.IndexOf(vbLf, string1)
            Loop

            NumLineas = iNumLineas


        End Function

    End Class

End Namespace
