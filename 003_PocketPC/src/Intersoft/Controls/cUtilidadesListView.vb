' For each column index of a ListView, sends LVM_SETCOLUMNWIDTH with the eTipoAjuste value as the
' width argument.
Imports System.Windows.Forms

Namespace Intersoft.Controls
Public Class cUtilidadesListView

  Enum eTipoAjuste As Integer
    AnchoCabecera = -2
    AnchoItem = -1
  End Enum

  Public Shared Sub ReSizeColumns(ByVal lst As ListView, ByVal TipoAjuste As eTipoAjuste)
    Dim LVM_SETCOLUMNWIDTH As Integer = 4126
    Dim intIndice As Integer

    ' The message goes to the window that Keyboard.GetFocus returns, so the list must take focus
    ' first.
    lst.Focus()
    For intIndice = 0 To lst.Columns.Count - 1
      PocketPC.Intersoft.CEWinAPI.WindowsUIServices.MessageQueues.SendMessage( _
      PocketPC.Intersoft.CEWinAPI.WindowsUIServices.Keyboard.GetFocus, _
      LVM_SETCOLUMNWIDTH, intIndice, TipoAjuste)
    Next
  End Sub

End Class
End Namespace
