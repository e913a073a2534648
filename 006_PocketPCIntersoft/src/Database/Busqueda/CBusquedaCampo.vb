' Compares one column of a fixed-width record with Valor and returns 0, -1 or 1. Comparar cuts the
' column out of the record, passes both sides through the column's StringToFormat, and uses the
' sign to place the record before, on or after the value.
Option Explicit On 

Imports PocketPC.Intersoft.Database
Namespace Database.Busqueda
    Public Class CBusquedaCampo
        Implements IBusqueda


#Region "Declaraciones"

        Protected m_Col As CFileColumn
        Protected m_Value As Object

#End Region

#Region "Propiedades"

        Public ReadOnly Property Columna() As CFileColumn
            Get
                Return m_Col
            End Get
        End Property

        Public Property Valor() As Object
            Get
                Return m_Value
            End Get
            Set(ByVal Value As Object)
                m_Value = Value
            End Set
        End Property

#End Region

#Region "Constructores"

        Public Sub New(ByVal Col As CFileColumn)
            m_Col = Col
            m_Value = ""
        End Sub

#End Region

        Public Function Comparar(ByVal Texto As String) As Integer Implements IBusqueda.Comparar

            Dim Campo1 As String

            ' The slice is upper-cased before formatting. For example, Posicion 3 and Ancho 3 over
            ' "abcdef" give "DEF". Substring throws ArgumentOutOfRangeException when the record is
            ' shorter than Posicion + Ancho.
            Campo1 = Texto.Substring(m_Col.Posicion, m_Col.Ancho).ToUpper

            Dim Campo1F As Object, Campo2F As Object
            Campo1F = m_Col.StringToFormat(Campo1, True)
            Campo2F = m_Col.StringToFormat(CStr(m_Value), True)

            ' Only for string columns is the search value upper-cased, and only after formatting,
            ' so that it lines up with the upper-cased record slice.
            If m_Col.Tipo = DbType.String Then
                Campo2F = CStr(Campo2F).ToUpper
            End If

            ' Both operands are Object, so this comparison is late-bound, and its meaning follows
            ' the types that StringToFormat returns.
            If Campo1F = Campo2F Then
                Return 0
            ElseIf Campo1F < Campo2F Then
                Return -1
            Else
                Return 1
            End If


        End Function


    End Class
End Namespace
