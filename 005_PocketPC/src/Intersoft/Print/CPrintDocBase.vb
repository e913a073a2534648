' Builds a print file from report parts that subclasses supply. Generar writes the report header,
' the body lines returned by Linea until it signals the end, the page headers and footers, and the
' report footer, each encoded with the chosen Encoding. When a page length is set, it counts the
' line feeds on the current page to decide where pages break. It pads each page with blank lines
' to its full length and can place the final footer at a fixed line. Subclasses can also force a
' break from inside Linea through SaltarPagina.
Imports System.Text

Namespace Intersoft.Print
    Public MustInherit Class CPrintDocBase
        Implements IDisposable

#Region "CPrintDocBase: Variables"

        Protected m_FilePath As String
        ''' <summary>
        ''' Physical lines per page, used for padding; 0 turns pagination off entirely.
        ''' </summary>
        Protected m_iNumLineasPorPagina As Integer
        ''' <summary>
        ''' Line of the last page on which the closing page footer starts; 0 disables this
        ''' placement.
        ''' </summary>
        Protected m_iNumLineasHastaPie As Integer
        ''' <summary>
        ''' Running line count that triggers a page break; it defaults to the page length.
        ''' </summary>
        Protected m_iNumLineasSaltoPagina As Integer
        Protected m_encod As Encoding

        Protected m_bSaltarPagina As Boolean

#End Region

#Region "CPrintDocBase: Propiedades"

        ''' <summary>
        ''' Set by a subclass while it builds a line, to break the page before that line.
        ''' </summary>
        Protected Property SaltarPagina() As Boolean
            Get
                Return m_bSaltarPagina
            End Get
            Set(ByVal Value As Boolean)
                m_bSaltarPagina = Value
            End Set
        End Property

#End Region

#Region "CPrintDocBase: Constructor"

        Sub New(ByVal FilePath As String, _
                ByVal objEncoding As Encoding, _
                ByVal NumLineasPorPagina As Integer, _
                Optional ByVal NumLineasHastaPie As Integer = 0, _
                Optional ByVal NumLineasSaltoPagina As Integer = 0)

            m_FilePath = FilePath
            m_iNumLineasPorPagina = NumLineasPorPagina
            m_iNumLineasHastaPie = NumLineasHastaPie
            If (NumLineasSaltoPagina = 0) Then
                m_iNumLineasSaltoPagina = NumLineasPorPagina
            Else
                m_iNumLineasSaltoPagina = NumLineasSaltoPagina
            End If
            m_encod = objEncoding
        End Sub

#End Region

#Region "CPrintDocBase: Métodos"

        Public Overridable Function Generar() As Intersoft.Errors.IErrorDesc
            Dim bFinal As Boolean
            Dim objFile As System.IO.FileStream
            Dim data() As Byte
            Dim objErrDesc As New Intersoft.Errors.CErrorDesc
            Const strSubRutine As String = "CPrintDocBase::Generar"

            Try

                ' FileMode.Create truncates any existing file at this path.
                objFile = New System.IO.FileStream(Me.m_FilePath, System.IO.FileMode.Create, System.IO.FileAccess.Write)
                'Escribimos la cábecera
                Dim str As String = Me.CabeceraInforme()
                data = m_encod.GetBytes(str)
                objFile.Write(data, 0, data.GetLength(0))

                'Si no esta establecido el número de líneas por página, sacamos todo el informe.
                If (m_iNumLineasPorPagina = 0) Then
                    ' Without pagination, CabeceraPagina is never called, and the footers follow
                    ' the last line directly with page number 1 and no padding.
                    Dim x As Integer = 0
                    Do
                        x += 1
                        str = Linea(x, bFinal)
                        data = m_encod.GetBytes(str)
                        objFile.Write(data, 0, data.GetLength(0))

                    Loop Until bFinal = True
                    str = PiePagina(1)
                    data = m_encod.GetBytes(str)
                    objFile.Write(data, 0, data.GetLength(0))
                    str = PieInforme()
                    data = m_encod.GetBytes(str)
                    objFile.Write(data, 0, data.GetLength(0))
                Else
                    Dim iNumPagina As Integer = 1
                    Dim x As Integer = 0
                    Dim iNumLineasDeLaPagina As Integer
                    Dim iNumLineasDeLaLinea As Integer
                    Dim sLinea As String

                    'Escribimos la cábecera de la página
                    iNumLineasDeLaPagina = NumLineas(str)
                    ' The report header's line feeds, still in str, count toward the first page
                    ' before the page header is added.
                    str = CabeceraPagina(iNumPagina)
                    iNumLineasDeLaPagina += NumLineas(str)
                    data = m_encod.GetBytes(str)
                    objFile.Write(data, 0, data.GetLength(0))

                    Do
                        x += 1

                        ' Cleared before each call, so a break requested inside Linea applies only
                        ' to the line it returns.
                        m_bSaltarPagina = False
                        sLinea = Linea(x, bFinal)
                        iNumLineasDeLaLinea = NumLineas(sLinea)

                        ' A page breaks when the fetched line would push the count past the
                        ' threshold, or when one was requested; the fetched line then opens the
                        ' new page. Example: with page length 60, threshold 55, a 2-line footer
                        ' and a 3-line header, a 1-line entry at 55 lines gives 56 > 55. The
                        ' footer raises the count to 57, three CRLFs pad it to 60, and the new
                        ' page starts at 3 before the entry.
                        If iNumLineasDeLaPagina + iNumLineasDeLaLinea > m_iNumLineasSaltoPagina Or m_bSaltarPagina Then
                            'este if escribe el pie y la cabecera
                            'posteriormente escribemos la nueva página
                            str = PiePagina(iNumPagina)
                            data = m_encod.GetBytes(str)
                            objFile.Write(data, 0, data.GetLength(0))
                            iNumLineasDeLaPagina += NumLineas(str)

                            'Generamos páginas en blanco hasta completar el total de líneas de página
                            str = ""
                            ' Each CRLF adds one missing line; a footer that already reached or
                            ' passed the page length adds none.
                            Do While iNumLineasDeLaPagina < m_iNumLineasPorPagina
                                iNumLineasDeLaPagina += 1
                                str &= vbCrLf
                            Loop
                            If str <> "" Then
                                data = m_encod.GetBytes(str)
                                objFile.Write(data, 0, data.GetLength(0))
                            End If

                            iNumLineasDeLaPagina = 0
                            iNumPagina += 1
                            str = Me.CabeceraPagina(iNumPagina)
                            data = m_encod.GetBytes(str)
                            objFile.Write(data, 0, data.GetLength(0))
                            iNumLineasDeLaPagina += NumLineas(str)
                        End If
                        ' The line is written after any break and counted on the page that
                        ' received it; the line returned with bFinal set is still written.
                        data = m_encod.GetBytes(sLinea)
                        objFile.Write(data, 0, data.GetLength(0))
                        iNumLineasDeLaPagina += iNumLineasDeLaLinea
                    Loop Until bFinal = True

                    ' If the last page already runs past the footer line, that page is closed and
                    ' a fresh one started, so the final footer can sit at its fixed line.
                    If Me.m_iNumLineasHastaPie > 0 AndAlso iNumLineasDeLaPagina > Me.m_iNumLineasHastaPie Then
                        str = Me.PiePagina(iNumPagina)
                        data = m_encod.GetBytes(str)
                        objFile.Write(data, 0, data.GetLength(0))
                        iNumLineasDeLaPagina += NumLineas(str)

                        'Generamos páginas en blanco hasta completar el total de líneas de página
                        str = ""
                        Do While iNumLineasDeLaPagina < m_iNumLineasPorPagina
                            iNumLineasDeLaPagina += 1
                            str &= vbCrLf
                        Loop
                        If str <> "" Then
                            data = m_encod.GetBytes(str)
                            objFile.Write(data, 0, data.GetLength(0))
                        End If

                        iNumLineasDeLaPagina = 0
                        iNumPagina += 1
                        str = Me.CabeceraPagina(iNumPagina)
                        data = m_encod.GetBytes(str)
                        objFile.Write(data, 0, data.GetLength(0))
                        iNumLineasDeLaPagina += NumLineas(str)
                    End If

                    If Me.m_iNumLineasHastaPie > 0 Then
                        str = ""
                        ' Pads to one less than m_iNumLineasHastaPie, so the footer starts on that
                        ' line. For example, with 30 lines used and m_iNumLineasHastaPie at 50, 19
                        ' CRLFs are written.
                        Do While iNumLineasDeLaPagina < Me.m_iNumLineasHastaPie - 1
                            iNumLineasDeLaPagina += 1
                            str &= vbCrLf
                        Loop
                        If str <> "" Then
                            data = m_encod.GetBytes(str)
                            objFile.Write(data, 0, data.GetLength(0))
                        End If
                    End If

                    str = PiePagina(iNumPagina)
                    iNumLineasDeLaPagina += NumLineas(str)
                    data = m_encod.GetBytes(str)
                    objFile.Write(data, 0, data.GetLength(0))

                    ' The report footer counts toward the last page, so the final padding fills
                    ' the page after it.
                    str = PieInforme()
                    data = m_encod.GetBytes(str)
                    objFile.Write(data, 0, data.GetLength(0))
                    iNumLineasDeLaPagina += NumLineas(str)

                    'Generamos páginas en blanco hasta completar el total de líneas de página
                    str = ""
                    Do While iNumLineasDeLaPagina < m_iNumLineasPorPagina
                        iNumLineasDeLaPagina += 1
                        str &= vbCrLf
                    Loop
                    If str <> "" Then
                        data = m_encod.GetBytes(str)
                        objFile.Write(data, 0, data.GetLength(0))
                    End If
                End If
            Catch ex As Exception
                ' The file path is added to the subroutine name in the published error. The
                ' Finally block still flushes and closes the file, which keeps whatever was
                ' written.
                objErrDesc.Publish(ex, strSubRutine & vbNewLine & m_FilePath)
            Finally
                If (objFile IsNot Nothing) Then
                    objFile.Flush()
                    objFile.Close()
                    objFile = Nothing
                End If
            End Try

            Return objErrDesc

        End Function

        ''' <summary>
        ''' Counts LF characters only. "A\r\nB\r\n" gives 2, but "A\r\nB" gives 1 because the last
        ''' line has no feed, and breaks made of CR alone are not counted.
        ''' </summary>
        Private Function NumLineas(ByVal strRes As String) As Integer
            Dim x As Integer

            Dim iNumLineas As Integer
            Dim lastPos As Integer = 0

            x = strRes.IndexOf(vbLf, lastPos)
            Do While x >= 0
                iNumLineas += 1
                lastPos = x + 1
                x = strRes.IndexOf(vbLf, lastPos)
            Loop
            Return iNumLineas
        End Function

        Protected MustOverride Function CabeceraInforme() As String

        Protected MustOverride Function CabeceraPagina(ByVal NumPagina As Integer) As String

        ''' <summary>
        ''' NumLinea starts at 1 and rises by one per call. Generar keeps calling until bFinal is
        ''' True, and the line returned with it is still printed.
        ''' </summary>
        Protected MustOverride Function Linea(ByVal NumLinea As Integer, _
                            ByRef bFinal As Boolean) As String
        Protected MustOverride Function PiePagina(ByVal NumPagina As Integer) As String

        Protected MustOverride Function PieInforme() As String
#End Region

#Region "CPrintDocBase: IDisposable"

        Public MustOverride Sub Dispose() Implements IDisposable.Dispose

#End Region

    End Class
End Namespace
