Imports System.Windows.Forms

''' <summary>
''' Drives screens that the code under test shows in its own wait loop: a timer on the UI thread
''' waits for a visible form of a type, then runs the test's action on it.
''' </summary>
Public Class Pantallas

    Public Shared Sub AlAbrirse(Of T As Form)(ByVal Accion As Action(Of T))
        AlAbrirse(Function(f As Form) TypeOf f Is T, Sub(f As Form) Accion(CType(f, T)))
    End Sub

    ''' <summary>Closes the next message box and hands its text to Accion.</summary>
    Public Shared Sub AlMostrarMensaje(ByVal Accion As Action(Of String))
        AlAbrirse(Function(f As Form) f.GetType.Name = "MessageBoxForm", _
                  Sub(f As Form)
                      Dim Campo = f.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                      Accion(CStr(Campo.GetValue(f)))
                      f.Close()
                  End Sub)
    End Sub

    Private Shared Sub AlAbrirse(ByVal Buscar As Func(Of Form, Boolean), ByVal Accion As Action(Of Form))
        Dim tmr As New Timer With {.Interval = 50}
        AddHandler tmr.Tick, Sub()
                                 For Each f As Form In Application.OpenForms
                                     If f.Visible AndAlso Buscar(f) Then
                                         tmr.Stop()
                                         tmr.Dispose()
                                         Accion(f)
                                         Exit Sub
                                     End If
                                 Next
                             End Sub
        tmr.Start()
    End Sub

    ''' <summary>A click of the mouse at (x, y) on a control, as the control itself receives it.</summary>
    Public Shared Sub Pulsar(ByVal Control As Control, ByVal x As Integer, ByVal y As Integer)
        Dim Metodo = GetType(Control).GetMethod("OnMouseDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Metodo.Invoke(Control, New Object() {New MouseEventArgs(MouseButtons.Left, 1, x, y, 0)})
    End Sub
End Class
