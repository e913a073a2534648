' Reads and writes fixed-width text records. Each CFileColumn describes one field by start offset,
' width, DbType, required flag, default text and padding side, and converts between typed values
' and padded field text. CFileRow holds one record as a StringBuilder together with its own cloned
' column definitions, and its default Value indexer slices or overwrites the record text at each
' column's offset through those conversions. Dates are stored as year, month and day text at fixed
' character positions, and decimals are written with a dot whatever the current culture uses.
' CFileRows is a list of rows whose add and remove report failures through a returned error
' description instead of throwing.
Imports System.Text

Namespace Database

    Public Class CFileColumn : Implements ICloneable
        Public Enum eAlineacion
            Izquierda = 0
            Derecha = 1
        End Enum

#Region " Atributos "
        Protected m_Index As Integer
        ''' <summary>
        ''' Zero-based character offset of the field within the record text; CFileRow.Value slices
        ''' the text with Substring(Posicion, Ancho).
        ''' </summary>
        Protected m_Posicion As Integer
        ''' <summary>
        ''' Field width in characters; it is also the padding length in Alinear and picks the date
        ''' layout in FechaToString (10, 16 or 19).
        ''' </summary>
        Protected m_Ancho As Integer
        Private m_Tipo As DbType
        Protected m_Default As String
        Protected m_Obligatorio As Boolean
        Protected m_Align As eAlineacion
#End Region

#Region " Propiedades "
        Public ReadOnly Property Index() As Integer
            Get
                Return m_Index
            End Get
        End Property

        Public ReadOnly Property Posicion() As Integer
            Get
                Return m_Posicion
            End Get
        End Property
        Public ReadOnly Property Ancho() As Integer
            Get
                Return m_Ancho
            End Get
        End Property

        Public ReadOnly Property Tipo() As DbType
            Get
                Return m_Tipo
            End Get
        End Property

        ''' <summary>
        ''' Maps the stored DbType to the .NET type that CFileRow.Value demands on assignment; Date
        ''' and DateTime both map to DateTime, and any other DbType throws.
        ''' </summary>
        Public ReadOnly Property Type() As Type
            Get
                Select Case m_Tipo
                    Case DbType.DateTime
                        Type = Type.GetType("System.DateTime")
                    Case DbType.Date
                        Type = Type.GetType("System.DateTime")
                    Case DbType.Decimal
                        Type = Type.GetType("System.Decimal")
                    Case DbType.Double
                        Type = Type.GetType("System.Double")
                    Case DbType.Int32
                        Type = Type.GetType("System.Int32")
                    Case DbType.String
                        Type = Type.GetType("System.String")
                    Case Else
                        Throw New Exception("Tipo no sosportado para la columna: '" & m_Index & "'")
                End Select
            End Get
        End Property

        Public ReadOnly Property ValorPorDefecto() As String
            Get
                Return m_Default
            End Get
        End Property

        Public ReadOnly Property Obligatorio() As Boolean
            Get
                Return m_Obligatorio
            End Get
        End Property

        Public ReadOnly Property Alineacion() As eAlineacion
            Get
                Return m_Align
            End Get
        End Property
#End Region

#Region " Metodos "
        Public Sub New(ByVal Index As Integer, ByVal Posicion As Integer, ByVal Ancho As Integer, ByVal Tipo As DbType, ByVal Obligatorio As Boolean, Optional ByVal Defecto As String = "", Optional ByVal Align As eAlineacion = eAlineacion.Izquierda)
            m_Index = Index
            m_Posicion = Posicion
            m_Tipo = Tipo
            m_Ancho = Ancho
            m_Obligatorio = Obligatorio
            m_Default = Defecto
            m_Align = Align
        End Sub

        ''' <summary>
        ''' Pads on the left for right alignment or on the right for left alignment; PadLeft and
        ''' PadRight never cut text, so input longer than m_Ancho comes back unchanged.
        ''' </summary>
        Protected Function Alinear(ByVal Texto As String) As String
            Dim str As String = ""
            Dim fill As String = ""

            Select Case m_Align
                Case eAlineacion.Derecha
                    Alinear = Texto.PadLeft(m_Ancho)
                Case eAlineacion.Izquierda
                    Alinear = Texto.PadRight(m_Ancho)
            End Select
        End Function

        ''' <summary>
        ''' Turns a typed value into field text. Doubles go through CDec, so they are written like
        ''' decimals with a dot separator. Nothing yields empty text, or throws for a required
        ''' column, and that text is then padded to full width, e.g. width 5 left-aligned gives five
        ''' spaces.
        ''' </summary>
        Public Function FormatToString(ByVal Value As Object) As String
            Dim str As String = ""

            If Not Value Is Nothing Then
                Select Case m_Tipo
                    Case DbType.DateTime, DbType.Date
                        str = FechaToString(CDate(Value), m_Ancho)
                    Case DbType.Decimal, DbType.Double
                        str = DecimalToString(CDec(Value))
                    Case DbType.Int32
                        str = Int32ToString(CInt(Value))
                    Case DbType.String
                        str = Value.ToString()
                    Case Else
                        Throw New Exception("Tipo no soportado para la columna: '" & m_Index & "'")
                End Select
            Else
                If m_Obligatorio Then Throw New Exception("Se debe especificar un valor para la columna: '" & m_Index & "'")
            End If

            ' Only text whose length differs from the width is padded; text that is too long stays
            ' too long, and CFileRow.Value's setter rejects it.
            If str.Length <> m_Ancho Then str = Alinear(str)

            Return str

        End Function

        ''' <summary>
        ''' Parses field text back into a typed value. For non-string columns, text that is blank or
        ''' all spaces counts as empty; a string column is empty only at zero length, so its spaces
        ''' are kept and padded again.
        ''' </summary>
        Public Function StringToFormat(ByVal Value As String, Optional ByVal ChequearRequerido As Boolean = True) As Object
            If Value.Length > 0 AndAlso (m_Tipo = DbType.String OrElse Value.Trim().Length > 0) Then
                Select Case m_Tipo
                    Case DbType.DateTime
                        ' A DateTime column 10 characters wide holds a date only, so no time part
                        ' is read.
                        If m_Ancho = 10 Then
                            StringToFormat = StringToFecha(Value, False)
                        Else
                            StringToFormat = StringToFecha(Value, True)
                        End If
                    Case DbType.Date
                        StringToFormat = StringToFecha(Value, False)
                    Case DbType.Decimal
                        StringToFormat = StringToDecimal(Value)
                    Case DbType.Double
                        StringToFormat = StringToDecimal(Value)
                    Case DbType.Int32
                        StringToFormat = StringToInt32(Value)
                    Case DbType.String
                        StringToFormat = Alinear(Value)
                    Case Else
                        Throw New Exception("Tipo no soportado para la columna: '" & m_Index & "'")
                End Select
            Else
                ' An empty field throws for a required column when checking is on; otherwise each
                ' type returns a marker value: DateTime.MinValue, Decimal.MinusOne,
                ' Double.MinValue, Int32.MinValue, or a blank padded string. Readers must test for
                ' these markers, not for Nothing.
                If ChequearRequerido And Obligatorio Then Throw New Exception("Se debe especificar un valor para la columna: '" & m_Index & "'")

                Select Case m_Tipo
                    Case DbType.DateTime
                        StringToFormat = DateTime.MinValue
                    Case DbType.Date
                        StringToFormat = DateTime.MinValue
                    Case DbType.Decimal
                        StringToFormat = Decimal.MinusOne
                    Case DbType.Double
                        StringToFormat = Double.MinValue
                    Case DbType.Int32
                        StringToFormat = Int32.MinValue
                    Case DbType.String
                        StringToFormat = Alinear("")
                    Case Else
                        Throw New Exception("Tipo no soportado para la columna: '" & m_Index & "'")
                End Select
            End If
        End Function

        ''' <summary>
        ''' The width decides the layout: 10 gives the date only, 16 adds hours and minutes, 19 adds
        ''' seconds, and any other width throws. In a .NET custom format, '/' is replaced by the
        ''' current culture's date separator.
        ''' </summary>
        Public Shared Function FechaToString(ByVal Fecha As Date, ByVal Ancho As Integer) As String
            Select Case Ancho
                Case 10
                    FechaToString = Fecha.ToString("yyyy/MM/dd")
                Case 16
                    FechaToString = Fecha.ToString("yyyy/MM/dd HH:mm")
                Case 19
                    FechaToString = Fecha.ToString("yyyy/MM/dd HH:mm:ss")
                Case Else
                    Throw New Exception("El ancho de la columna de Fecha/Hora tiene un valor no soportado: " & Ancho)
            End Select
        End Function

        ''' <summary>
        ''' Swaps the culture's decimal separator for a dot, e.g. under a comma culture 12,5 is
        ''' written as 12.5, so the file text does not depend on regional settings.
        ''' </summary>
        Public Shared Function DecimalToString(ByVal Val As Decimal) As String
            Dim sep As Char = CType(Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator, Char)

            If sep = "." Then
                DecimalToString = Val.ToString()
            Else
                DecimalToString = Val.ToString().Replace(sep, ".")
            End If
        End Function

        Public Shared Function Int32ToString(ByVal Val As Integer) As String
            Return Val.ToString()
        End Function

        ''' <summary>
        ''' Reads fixed positions: chars 0-3 are the year, 5-6 the month and 8-9 the day; with
        ''' bConHora and text longer than 10, chars 11-12 are the hour and 14-15 the minute, and
        ''' past 16 chars, 17-18 are the seconds. It rebuilds day-monthname-year text and lets
        ''' Convert.ToDateTime parse it under the current culture; text shorter than 10 characters
        ''' makes Substring throw.
        ''' </summary>
        Public Shared Function StringToFecha(ByVal val As String, ByVal bConHora As Boolean) As DateTime
            Dim sep As Char = CType(Globalization.CultureInfo.CurrentUICulture.NumberFormat.CurrencyDecimalSeparator, Char)
            ' The month is parsed first because every branch below needs its name.
            Dim month As Integer = Convert.ToInt32(val.Substring(5, 2))
            Dim sqlDate As String

            If bConHora Then
                If val.Length > 10 Then
                    If val.Length > 16 Then
                        sqlDate = val.Substring(8, 2) & "-" & MonthName(month) & "-" & val.Substring(0, 4) & " " & val.Substring(11, 2) & ":" & val.Substring(14, 2) & ":" & val.Substring(17, 2)
                    Else
                        sqlDate = val.Substring(8, 2) & "-" & MonthName(month) & "-" & val.Substring(0, 4) & " " & val.Substring(11, 2) & ":" & val.Substring(14, 2)
                    End If
                Else
                    sqlDate = val.Substring(8, 2) & "-" & MonthName(month) & "-" & val.Substring(0, 4)
                End If
            Else
                sqlDate = val.Substring(8, 2) & "-" & MonthName(month) & "-" & val.Substring(0, 4)
            End If

            'Pasar a formato fecha
            StringToFecha = Convert.ToDateTime(sqlDate)
        End Function

        ''' <summary>
        ''' Builds a date literal whose month and day are both Month, so it reads the same whether
        ''' the culture puts day or month first, then formats it as the culture's abbreviated month
        ''' name.
        ''' </summary>
        Public Shared Function MonthName(ByVal Month As Integer) As String
            Dim d As Date = CDate("#" & Month & "/" & Month & "/2000#")

            MonthName = d.ToString("MMM")
        End Function

        ''' <summary>
        ''' Inverse of DecimalToString: dots in the file text become the culture's separator before
        ''' Convert.ToDecimal parses it, e.g. 12.5 becomes 12,5 under a comma culture.
        ''' </summary>
        Public Shared Function StringToDecimal(ByVal Val As String) As Decimal
            Dim sep As Char = CType(Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator, Char)
            If sep = "." Then
                StringToDecimal = Convert.ToDecimal(Val)
            Else
                StringToDecimal = Convert.ToDecimal(Val.Replace(".", sep))
            End If
        End Function

        Public Shared Function StringToInt32(ByVal Val As String) As Int32
            StringToInt32 = Convert.ToInt32(Val)
        End Function

#Region " ICloneable "
        ''' <summary>
        ''' Copies every definition field into a new column, so a row can hold columns apart from
        ''' the array its caller passed in.
        ''' </summary>
        Public Function Clone() As Object Implements ICloneable.Clone
            Return New CFileColumn(m_Index, m_Posicion, m_Ancho, m_Tipo, m_Obligatorio, m_Default, m_Align)
        End Function
#End Region
#End Region

    End Class


    Public Class CFileRow : Implements ICloneable

#Region " Atributos "
        Protected m_DefTabla As String
        Protected m_Posicion As Integer
        ''' <summary>
        ''' Row-owned copies of the column definitions, filled by cloning in the constructors.
        ''' </summary>
        Protected m_Columnas() As CFileColumn
        ''' <summary>
        ''' The whole record text; Value reads and overwrites slices of it in place, so its length
        ''' must cover each column's Posicion + Ancho.
        ''' </summary>
        Protected m_strRow As StringBuilder
#End Region

#Region " Propiedades "
        ''' <summary>
        ''' Both constructors set this to -1; nothing in this class reads it.
        ''' </summary>
        Public Property Posicion() As Integer
            Get
                Return m_Posicion
            End Get
            Set(ByVal Value As Integer)
                m_Posicion = Value
            End Set
        End Property

        ''' <summary>
        ''' The column definition. The default property is Value, the column's data.
        ''' </summary>
        Public ReadOnly Property Columna(ByVal index As Integer) As CFileColumn
            Get
                Return m_Columnas(index)
            End Get
        End Property

        Public ReadOnly Property Columnas() As CFileColumn()
            Get
                Return m_Columnas
            End Get
        End Property

        ''' <summary>
        ''' The getter cuts the column's slice from the record text and parses it with
        ''' StringToFormat, so empty fields come back as that method's marker values and empty
        ''' required fields throw.
        ''' </summary>
        Default Public Property Value(ByVal index As Integer) As Object
            Get
                Return m_Columnas(index).StringToFormat(m_strRow.ToString().Substring(m_Columnas(index).Posicion, m_Columnas(index).Ancho))
            End Get
            Set(ByVal Value As Object)
                Dim str As String
                Dim pos As Integer

                ' Assignment needs Nothing or an exact match with the column's Type; e.g. an
                ' Integer assigned to a Decimal column throws rather than being converted.
                If Value Is Nothing OrElse m_Columnas(index).Type Is Value.GetType Then
                    str = m_Columnas(index).FormatToString(Value)
                    ' FormatToString has already padded shorter text to Ancho, so when this holds
                    ' the text is exactly Ancho long and the loop copies one character into each
                    ' position of the field.
                    If str.Length <= m_Columnas(index).Ancho Then
                        For pos = 0 To m_Columnas(index).Ancho - 1
                            m_strRow.Chars(m_Columnas(index).Posicion + pos) = str.Chars(pos)
                        Next
                    Else
                        str = "Se ha intentado establecer el valor: " & str & ControlChars.CrLf & "Pero el valor del campo: " & index & " permite un ancho maximo de: " & m_Columnas(index).Ancho
                        str = "TABLA: " & m_DefTabla & ControlChars.CrLf & str
                        Throw New Exception(str)

                    End If
                Else
                    str = "TABLA: " & m_DefTabla & ControlChars.CrLf
                    str = str & "El tipo de dato pasado a la columna con indice '" & index & "' no coincide con el defnido en la columna"
                    Throw New Exception(str)

                End If
            End Set
        End Property
#End Region

#Region " Metodos "
        ''' <summary>
        ''' Builds a new record from defaults: each cloned column's default is padded to its width
        ''' and appended in array order, so the text lines up with Value only when each Posicion
        ''' equals the sum of the widths before it.
        ''' </summary>
        Public Sub New(ByVal DefTabla As String, ByVal Columnas() As CFileColumn)
            Dim lngCols As Integer

            m_DefTabla = DefTabla
            m_Posicion = -1
            m_Columnas = Columnas
            m_strRow = New StringBuilder

            ' ReDim without Preserve puts a new empty array of the same upper bound in place, so
            ' nothing is written into the caller's array.
            ReDim m_Columnas(Columnas.GetUpperBound(0))

            For lngCols = 0 To m_Columnas.GetUpperBound(0) - 1
                m_Columnas(lngCols) = CType(Columnas(lngCols).Clone(), CFileColumn)
                m_strRow.Append(Alinear(m_Columnas(lngCols), m_Columnas(lngCols).ValorPorDefecto))
            Next
        End Sub

        ''' <summary>
        ''' Wraps existing record text as it is, with no length check against the columns; a
        ''' mismatch shows up later when Value slices the text.
        ''' </summary>
        Public Sub New(ByVal DefTabla As String, ByVal Columnas() As CFileColumn, ByVal Cadena As String)
            Dim lngCols As Integer

            Try
                m_DefTabla = DefTabla
                m_Posicion = -1
                m_strRow = New StringBuilder(Cadena)

                ReDim m_Columnas(Columnas.GetUpperBound(0))

                For lngCols = 0 To m_Columnas.GetUpperBound(0) - 1
                    m_Columnas(lngCols) = CType(Columnas(lngCols).Clone(), CFileColumn)
                Next
            Catch ex As Exception
                ' Rethrows as a new exception whose message adds the table name, the column index
                ' reached and that column's slice of Cadena; the original exception is not
                ' attached.
                Dim strError As String = "CFileRow::New ()" & ControlChars.CrLf
                strError &= "TABLA: " & m_DefTabla & ControlChars.CrLf
                strError &= "Error en la columna con indice: " & lngCols & vbCrLf
                strError &= "Pos:" & m_Columnas(lngCols).Posicion & " Ancho: " & m_Columnas(lngCols).Ancho & vbCrLf
                strError &= "Valor pasado: " & Cadena.Substring(m_Columnas(lngCols).Posicion, m_Columnas(lngCols).Ancho)
                Throw New Exception(strError)
            End Try
        End Sub

        Public Overrides Function ToString() As String
            Return m_strRow.ToString()
        End Function

        ''' <summary>
        ''' Same padding rule as CFileColumn.Alinear, but for a given column, because that method is
        ''' Protected and cannot be called from here.
        ''' </summary>
        Protected Function Alinear(ByVal Col As CFileColumn, ByVal Texto As String) As String
            Dim str As String = ""
            Dim fill As String = ""

            Select Case Col.Alineacion
                Case CFileColumn.eAlineacion.Derecha
                    Alinear = Texto.PadLeft(Col.Ancho)
                Case CFileColumn.eAlineacion.Izquierda
                    Alinear = Texto.PadRight(Col.Ancho)
            End Select
        End Function

#Region " ICloneable "
        ''' <summary>
        ''' Rebuilds the row through the text constructor, which clones the columns again, so the
        ''' copy shares neither the text buffer nor the column objects.
        ''' </summary>
        Public Function Clone() As Object Implements ICloneable.Clone
            Return New CFileRow(m_DefTabla, m_Columnas, m_strRow.ToString())
        End Function
#End Region
#End Region

    End Class

    Public Class CFileRows : Inherits CollectionBase

        ''' <summary>
        ''' Never throws: any exception from the add is published into the returned CErrorDesc, so
        ''' callers must inspect the result to detect failure.
        ''' </summary>
        Public Function Agregar(ByVal dr As CFileRow) As Intersoft.Errors.IErrorDesc
            Dim ed As New Intersoft.Errors.CErrorDesc
            Dim str As String = "CFileRows::Agregar()"
            Try
                Me.InnerList.Add(dr)
            Catch ex As Exception
                ed.Publish(ex, str)
            End Try
            Return ed
        End Function

        ''' <summary>
        ''' On an ArrayList, removing a row that is not in the list does nothing; any exception is
        ''' published into the returned error description.
        ''' </summary>
        Public Function Quitar(ByVal dr As CFileRow) As Intersoft.Errors.IErrorDesc
            Dim ed As New Intersoft.Errors.CErrorDesc
            Dim str As String = "CFileRows::Quitar()"
            Try
                Me.InnerList.Remove(dr)
            Catch ex As Exception
                ed.Publish(ex, str)
            End Try
            Return ed
        End Function

        ''' <summary>
        ''' Casts the stored item back to CFileRow; an index outside the list throws from InnerList.
        ''' </summary>
        Public Function Item(ByVal Index As Integer) As CFileRow
            Return CType(InnerList.Item(Index), CFileRow)
        End Function

    End Class

End Namespace
