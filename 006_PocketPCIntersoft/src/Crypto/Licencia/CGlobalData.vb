Option Strict On
Option Explicit On 

Namespace Crypto.Licencia
  Public Class CGlobalData
    Private Shared m_strNumSerie As String = ""

    ' Por defecto siempre DEShabilitado, a la espera de su habilitación vía Menu de Usuario Avanzado "FrmLogIn"
    Private Shared m_bEncriptarExportacion As Boolean = False

    Public Shared Property NumeroSerie() As String
      Get
        NumeroSerie = m_strNumSerie
      End Get
      Set(ByVal Value As String)
        m_strNumSerie = Value
      End Set
    End Property

    Public Shared Property EncriptarExportacion() As Boolean
      Get
        EncriptarExportacion = m_bEncriptarExportacion
      End Get
      Set(ByVal Value As Boolean)
        m_bEncriptarExportacion = Value
      End Set
    End Property
  End Class
End Namespace
