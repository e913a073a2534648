Imports PocketPC.Intersoft.Database.Tablas.Temporales
Imports PocketPC.Intersoft.Database

Namespace Intersoft.Preventa
''' <summary>
''' Working values for one order line while it is being edited. Properties only store and return
''' values, with no checks.
''' </summary>
Public Class CNotaLineaInfo

    ''' <summary>
    ''' Nothing until assigned; the CTools line methods return an error when given a Nothing article
    ''' row.
    ''' </summary>
    Private m_drArticulo As Database.CFileRow = Nothing

    ''' <summary>
    ''' Kept apart from Articulo. Setting the row does not fill in the code, so the two values can
    ''' disagree.
    ''' </summary>
    Private m_CodArticulo As String

    ''' <summary>
    ''' Price and the three discounts start at -1, not 0, so a value never assigned can be told
    ''' apart from an assigned zero.
    ''' </summary>
    Private m_Precio As Decimal = -1
    Private m_Desc1 As Decimal = -1
    Private m_Desc2 As Decimal = -1
    Private m_Desc3 As Decimal = -1
    ''' <summary>
    ''' Quantities and the sale unit start at zero.
    ''' </summary>
    Private m_Unidades1 As Decimal = Convert.ToDecimal(0)
    Private m_Unidades2 As Decimal = Convert.ToDecimal(0)
    Private m_Unidades3 As Decimal = Convert.ToDecimal(0)
    Private m_Unidades4 As Decimal = Convert.ToDecimal(0)
    Private m_UnidadVenta As Decimal = Convert.ToDecimal(0)
    ''' <summary>
    ''' Observaciones and Lote start as empty strings, so reading them before any assignment gives
    ''' "" rather than Nothing.
    ''' </summary>
    Private m_Observaciones As String = ""
    Private m_Lote As String = ""
    ''' <summary>
    ''' Not initialised, so it starts as False until a caller sets it.
    ''' </summary>
    Private m_bSePuedeVender As Boolean

    ''' <summary>
    ''' Nothing until the ModoGrupo setter runs.
    ''' </summary>
    Private m_objModoGrupo As CModoDatoGrupo
    ''' <summary>
    ''' A new line is a normal sale unless the caller sets another type.
    ''' </summary>
    Private m_TipoLinea As Database.Tablas.Temporales.CNotaLineaData.eNotaLineaTipo = Database.Tablas.Temporales.CNotaLineaData.eNotaLineaTipo.eNLT_VentaNormal

    ''' <summary>
    ''' Get and Set pass the row reference straight through, so any change made through the returned
    ''' row is seen by every holder of that row.
    ''' </summary>
    Public Property Articulo() As Database.CFileRow
        Get
            Return m_drArticulo
        End Get
        Set(ByVal Value As Database.CFileRow)
            m_drArticulo = Value
        End Set
    End Property

    ''' <summary>
    ''' Has no default, so CodArticulo is Nothing until set.
    ''' </summary>
    Public Property CodArticulo() As String
        Get
            Return m_CodArticulo
        End Get
        Set(ByVal Value As String)
            m_CodArticulo = Value
        End Set
    End Property
    ''' <summary>
    ''' The setter accepts any value, so writing -1 makes the price look never assigned again. For
    ''' example, setting Precio = -1 after a real price of 3.50 puts the line back in its unset
    ''' state.
    ''' </summary>
    Public Property Precio() As Decimal
        Get
            Return m_Precio
        End Get
        Set(ByVal Value As Decimal)
            m_Precio = Value
        End Set
    End Property
    ''' <summary>
    ''' Desc1, Desc2 and Desc3 follow the Precio rule: they are -1 until assigned, and a caller
    ''' comparing with -1 cannot tell an explicit -1 from the default.
    ''' </summary>
    Public Property Desc1() As Decimal
        Get
            Return m_Desc1
        End Get
        Set(ByVal Value As Decimal)
            m_Desc1 = Value
        End Set
    End Property
    Public Property Desc2() As Decimal
        Get
            Return m_Desc2
        End Get
        Set(ByVal Value As Decimal)
            m_Desc2 = Value
        End Set
    End Property
    Public Property Desc3() As Decimal
        Get
            Return m_Desc3
        End Get
        Set(ByVal Value As Decimal)
            m_Desc3 = Value
        End Set
    End Property
    ''' <summary>
    ''' Unidades1 to Unidades4 store any Decimal, negatives included, and nothing here ties them to
    ''' UnidadVenta or to each other.
    ''' </summary>
    Public Property Unidades1() As Decimal
        Get
            Return m_Unidades1
        End Get
        Set(ByVal Value As Decimal)
            m_Unidades1 = Value
        End Set
    End Property
    Public Property Unidades2() As Decimal
        Get
            Return m_Unidades2
        End Get
        Set(ByVal Value As Decimal)
            m_Unidades2 = Value
        End Set
    End Property
    Public Property Unidades3() As Decimal
        Get
            Return m_Unidades3
        End Get
        Set(ByVal Value As Decimal)
            m_Unidades3 = Value
        End Set
    End Property
    Public Property Unidades4() As Decimal
        Get
            Return m_Unidades4
        End Get
        Set(ByVal Value As Decimal)
            m_Unidades4 = Value
        End Set
    End Property
    ''' <summary>
    ''' Zero until assigned. This class does no conversion between units.
    ''' </summary>
    Public Property UnidadVenta() As Decimal
        Get
            Return m_UnidadVenta
        End Get
        Set(ByVal Value As Decimal)
            m_UnidadVenta = Value
        End Set
    End Property
    ''' <summary>
    ''' Assigning Nothing replaces the "" default, so after that the getter can return Nothing.
    ''' </summary>
    Public Property Observaciones() As String
        Get
            Return m_Observaciones
        End Get
        Set(ByVal Value As String)
            m_Observaciones = Value
        End Set
    End Property
    Public Property Lote() As String
        Get
            Return m_Lote
        End Get
        Set(ByVal Value As String)
            m_Lote = Value
        End Set
    End Property
    ''' <summary>
    ''' Stored as given. Nothing here derives it from the article row or the quantities.
    ''' </summary>
    Public Property SePuedeVender() As Boolean
        Get
            Return m_bSePuedeVender
        End Get
        Set(ByVal Value As Boolean)
            m_bSePuedeVender = Value
        End Set
    End Property
    Public Property ModoGrupo() As CModoDatoGrupo
        Get
            Return m_objModoGrupo
        End Get
        Set(Value As CModoDatoGrupo)
            m_objModoGrupo = Value
        End Set
    End Property
    ''' <summary>
    ''' Starts as eNLT_VentaNormal, and this setter is the only way it changes.
    ''' </summary>
    Public Property TipoLinea() As Database.Tablas.Temporales.CNotaLineaData.eNotaLineaTipo
        Get
            Return m_TipoLinea
        End Get
        Set(Value As Database.Tablas.Temporales.CNotaLineaData.eNotaLineaTipo)
            m_TipoLinea = Value
        End Set
    End Property
End Class
End Namespace
