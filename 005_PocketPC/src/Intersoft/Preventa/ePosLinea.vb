Namespace Intersoft.Preventa
''' <summary>
''' Line of the note the sale screen shows when it opens (frmVenta.Inicializar). The value is the
''' line index the screen keeps in m_iCurLinea: -1 is the new, not yet saved line.
''' </summary>
Public Enum ePosLinea
    ePos_Nueva = -1
End Enum
End Namespace
