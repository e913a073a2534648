' Compares a fixed-width slice of a record, given by position and width, with TextoABuscar
' regardless of case, and returns 0, -1 or 1.
Option Explicit On 

Namespace Database.Busqueda
    Public Class CBusquedaTexto
        Implements IBusqueda


#Region "Declaraciones"

        Protected m_Posicion As Integer
        Protected m_Ancho As Integer
        Protected m_Texto As String

#End Region

#Region "Propiedades"

        ''' <summary>
        ''' Must be set before Comparar is called, because m_Texto starts as Nothing and Comparar
        ''' calls ToUpper on it.
        ''' </summary>
        Public Property TextoABuscar() As String
            Get
                Return m_Texto
            End Get
            Set(ByVal Value As String)
                m_Texto = Value
            End Set
        End Property

#End Region

#Region "Constructores"

        Public Sub New(ByVal Pos As Integer, ByVal Ancho As Integer)
            m_Posicion = Pos
            m_Ancho = Ancho
        End Sub

#End Region

        Public Function Comparar(ByVal Texto As String) As Integer Implements IBusqueda.Comparar

            Dim Campo1 As String

            ' No trimming is done, so the slice keeps its padding. TextoABuscar must include those
            ' blanks to compare equal; for example, width 5 needs "ANA  ".
            Campo1 = Texto.Substring(m_Posicion, m_Ancho).ToUpper

            If Campo1 = m_Texto.ToUpper Then
                Return 0
            ElseIf Campo1 < m_Texto.ToUpper Then
                Return -1
            Else
                Return 1
            End If


        End Function


    End Class
End Namespace
