Namespace Preventa

''' <summary>
''' Fields of a note type row (CTipoNotaData, CTN&lt;emp&gt;.CFG) that CCalculoPrecio reads: the
''' "S"/"N" flags that let a note type use offers and special prices. Each value is the index of
''' that field in CTipoNotaData.CampoIndex. CCalculoPrecio, in namespace Intersoft.Preventa,
''' names the enum without qualifying it and imports only Database and Database.Tablas.Importacion,
''' so it is declared here, in its own namespace.
''' </summary>
Public Enum eNotaCabeceraTipos
    ThRegAproofOffers = 11          'CTipoNotaData.CampoIndex.c_OFERTAS
    ThRegAproofPrices = 12          'CTipoNotaData.CampoIndex.c_PRECIOS_ESPECIALES
End Enum

End Namespace
