' Keeps an ordered list of controls and moves input focus forward along it. Hidden or disabled
' controls and read-only text boxes are skipped. Siguiente does the search and focusing, and
' Primero and the control overload both call it with a starting index.
Namespace Intersoft.Controls
Public Class cControlFocus

    Inherits CollectionBase

    Public Sub Agregar(ByVal objControl As Control)

        MyBase.List.Add(objControl)

    End Sub

    Public Sub Borrar(ByVal objControl As Control)

        MyBase.List.Remove(objControl)

    End Sub

    Public Function Item(ByVal Index As Integer) As Control

        Item = List.Item(Index)

    End Function

    Public Function Indice(ByVal objControl As Control) As Integer

        Indice = MyBase.InnerList.IndexOf(objControl)

    End Function

    Public Function Primero() As Integer

        ' Starting from -1 makes the search begin at index 0.
        Primero = Siguiente(-1)

    End Function

    ''' <summary>
    ''' Focuses the first control after index that is visible, enabled and, if it is a TextBox, not
    ''' read-only; that box's text is then selected so typing replaces it. It returns the index, or
    ''' -1 when none remains, without wrapping around. An exception while focusing is swallowed and
    ''' the search continues.
    ''' </summary>
    Public Function Siguiente(ByVal index As Integer) As Integer
        Dim Sel As Boolean
        Dim Recorrido As Integer
        Dim objPadre As Control

        For Recorrido = index + 1 To InnerList.Count - 1
            objPadre = List.Item(Recorrido)
            Sel = True
            If objPadre.Visible AndAlso objPadre.Enabled Then
                Try
                    If TypeOf objPadre Is TextBox Then
                        If CType(objPadre, TextBox).ReadOnly Then
                            Sel = False
                        End If
                    End If

                    If Sel Then
                        objPadre.Focus()
                        If TypeOf objPadre Is TextBox Then
                            CType(objPadre, TextBox).SelectAll()
                        End If
                        Siguiente = Recorrido
                        Exit Function
                    End If
                Catch ex As Exception

                End Try
            End If
        Next

        Siguiente = -1

    End Function

    ''' <summary>
    ''' A control that is not in the list gives Indice -1, so the search starts from the first
    ''' entry.
    ''' </summary>
    Public Function Siguiente(ByVal objControl As Control) As Integer

        Siguiente = Me.Siguiente(Me.Indice(objControl))

    End Function
End Class
End Namespace
