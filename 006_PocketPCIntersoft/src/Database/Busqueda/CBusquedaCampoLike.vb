' Tests one column of a fixed-width record against a text pattern, using the kind of test chosen
' by TipoBusqueda: exact, prefix, suffix, contains or Like wildcard. Comparar returns 0 when the
' test passes. Otherwise it returns -1 or 1 from comparing the trimmed field with the pattern.
' Valor is stored upper-cased and the field is upper-cased in Comparar, so matching ignores letter
' case.
Option Explicit On 

Namespace Database.Busqueda
    Public Class CBusquedaCampoLike
        Implements IBusqueda


#Region "Declaraciones"

        Protected m_Col As CFileColumn
        Protected m_Value As String
        Protected m_TipoBusqueda As TipoBusqueda

#End Region

#Region "Enumeraciones"
        ''' <summary>
        ''' Contiene is the constructor default, and it is the case handled by the Case Else branch.
        ''' </summary>
        Public Enum TipoBusqueda
            Exacta
            ComienzaPor
            TerminaEn
            Contiene
            Comodin
        End Enum
#End Region

#Region "Propiedades"

        Public ReadOnly Property Columna() As CFileColumn
            Get
                Return m_Col
            End Get
        End Property

        Public Property Valor() As String
            Get
                Return m_Value
            End Get
            Set(ByVal Value As String)
                ' Upper-casing once here lets Comparar test each upper-cased field without
                ' converting the pattern for every record.
                m_Value = Value.ToUpper
            End Set
        End Property

        Public Property Tipo() As TipoBusqueda
            Get
                Return m_TipoBusqueda
            End Get
            Set(ByVal Value As TipoBusqueda)
                m_TipoBusqueda = Value
            End Set
        End Property

#End Region

#Region "Constructores"

        Public Sub New(ByVal Col As CFileColumn, Optional ByVal Tipo As TipoBusqueda = TipoBusqueda.Contiene)
            MyBase.New()
            m_Col = Col
            m_Value = ""
            m_TipoBusqueda = Tipo
        End Sub

#End Region

        Public Function Comparar(ByVal Texto As String) As Integer Implements IBusqueda.Comparar

            Dim Campo1 As String


            ' Blanks around the fixed-width slot are trimmed, so a padded field "ANA   " equals an
            ' Exacta pattern "ANA". The pattern itself is not trimmed.
            Campo1 = Texto.Substring(m_Col.Posicion, m_Col.Ancho).ToUpper.Trim

            Select Case m_TipoBusqueda

                Case TipoBusqueda.ComienzaPor
                    If Campo1.StartsWith(m_Value) Then
                        Return 0
                    End If

                Case TipoBusqueda.TerminaEn
                    If Campo1.EndsWith(m_Value) Then
                        Return 0
                    End If

                Case TipoBusqueda.Exacta
                    If Campo1 = m_Value Then
                        Return 0
                    End If

                Case TipoBusqueda.Comodin
                    ' The pattern is wrapped in asterisks, so it may match anywhere in the field
                    ' and may carry its own Like wildcards such as ? or #.
                    If Campo1 Like "*" & m_Value & "*" Then
                        Return 0
                    End If

                Case Else
                    If Campo1.IndexOf(m_Value) <> -1 Then
                        Return 0
                    End If

            End Select

            ' Reached only when the chosen test failed. A non-exact match returns 0 even though
            ' the strings differ, so this sign only orders records that did not match.
            If Campo1 < m_Value Then
                Return -1
            Else
                Return 1
            End If

        End Function


    End Class
End Namespace
