Option Explicit On 
Imports System
Imports System.Runtime.InteropServices

Namespace CEWinAPI.WindowsUIServices
''' <remarks>
'''     Clase con APIs relativas al manejo de ventanas
''' </remarks>
    Public Class Windows
#Region "Enumerado"
        ''' <summary>
        ''' These values are passed unchanged to ShowWindow as nCmdShow, so any member added must
        ''' use the number that API defines.
        ''' </summary>
        Public Enum CmdShow As Integer
            SW_HIDE = 0
            SW_SHOWNORMAL = 1
            SW_SHOW = 5
        End Enum
#End Region 'Enumerado

#Region "Declaraciones"
        ''' <param name="lpClassName">Es un puntero a un string que indica la clase Windows</param>
        ''' <param name="lpWindowName">Es un puntero a un string que indica el nombre del Windows</param>
        ''' <returns>Si la función tiene éxito, el valor devuelto es el hwnd de la ventana cuya
        ''' clase e igual al nombre indicados en los parametros.
        ''' Si la función falla, el valor devuelto es NULL.</returns>
        <DllImport("coredll.dll", ExactSpelling:=False, EntryPoint:="FindWindow")> _
        Public Overloads Shared Function FindWindow(ByVal lpClassName As String, ByVal lpWindowName As String) As IntPtr
        End Function

        ''' <summary>
        ''' This binds the same export as FindWindow but returns the handle as Integer, for code
        ''' that keeps handles in Integer, as GetFocus returns them. A result of zero means no
        ''' window matched.
        ''' </summary>
        <DllImport("coredll.dll", ExactSpelling:=False, EntryPoint:="FindWindow")> _
        Public Shared Function FindWindowChar(ByVal lpClassName() As Char, ByVal lpWindowName() As Char) As Integer
        End Function

        ''' <param name="hWnd">Especifica el hwnd de una ventana</param>
        ''' <returns>Si la ventana se ha traido al frente, el valor devuelto es NULO.
        ''' Si la ventana no viene al frente, el valor devuelto no es NULO.</returns>
        <DllImport("coredll.dll", EntryPoint:="SetForegroundWindow")> _
              Public Shared Function SetForegroundWindowInteger(ByVal hWnd As Integer) As Boolean
        End Function

        ''' <summary>
        ''' This is the IntPtr form of the export bound by SetForegroundWindowInteger. Use it where
        ''' the handle is already an IntPtr, such as a FindWindow or CreateWindowEx result, so no
        ''' conversion to Integer is needed.
        ''' </summary>
        <DllImport("coredll.dll")> _
              Public Shared Overloads Function SetForegroundWindow(ByVal hWnd As IntPtr) As Boolean
        End Function

        ''' <param name="hwnd">Identifica la ventana.</param>
        ''' <param name="nCmdShow">Para CE sólo valen SW_HIDE (oculta la ventana) o SW_SHOW que hace
        ''' visible la ventana.</param>
        ''' <returns>Si la ventana estaba visible anteriormente el valor devuelto es distinto de NULO.
        ''' Si la ventana estaba oculta anteriormente el valor devuelto es NULO.</returns>
        ''' <remarks>La aplicación debe llamar a la función ShowWindow una vez antes de que los siguientes
        ''' parametros se usen: SW_HIDE, SW_SHOWNORMAL, SW_SHOW</remarks>
        <DllImport("coredll.dll")> Public Shared Function ShowWindow(ByVal hWnd As IntPtr, ByVal nCmdShow As CmdShow) As Boolean
        End Function

        ''' <param name="hwnd">Identifica la ventana a destruir.</param>
        ''' <returns>Es no nulo si la ventana ha sido destruida. 
        ''' Es nulo si hay un error en la función. </returns>
        ''' <remarks>
        ''' La función DestroyWindow destroys the specified window. 
        ''' ***********************************************************************
        ''' La función envia un mensaje de WM_DESTROY y WM_NCDESTROY al window procedure 
        ''' para desactivar la ventana y remover el enfoque de teclado de la pantalla. 
        ''' La función también destruye el menu asociado a la ventana, destruye todos los 
        ''' timers creados por la ventana con funciones en las que colabora SetTimer, vacia 
        ''' la cola de mensajes de la aplicación, fuerza la destrucción del clipboard si 
        ''' la ventana abre el clipboard, elimina las propiedades de ventana, libera a la 
        ''' ventana de las cadenas de portapapeles y destruye cualquier ventana hija 
        ''' (llamando DestroyWindow a todas las ventanas owned).
        ''' ************************************************************************
        ''' Si la ventana indicada es ventana hija, la función elimina la ventana hija 
        ''' de la cadena familiar.
        ''' ************************************************************************
        ''' En CE: Ninguna.</remarks>
        <DllImport("Coredll", CharSet:=CharSet.Ansi, SetLastError:=True, ExactSpelling:=True)> _
        Public Shared Function DestroyWindow(ByVal hwnd As IntPtr) As Integer
        End Function

        ''' <param name="hwnd">Identifica la ventana</param>
        ''' <param name="lpString">Puntero al buffer en el que va a colocarse el titulo de la ventana</param>
        ''' <param name="cch">Número máximo de caracteres a copiar al buffer, incluyendo el NULL final.
        ''' Si el texto excede del máximo número de caracteres se trunca.</param>
        ''' <returns>Si la función tiene exito, el valor devuelto es la longitud del string copiado, sin
        ''' incluir el caracter terminador NULL.
        ''' Si la ventana no tiene título, la función devuelve 0.
        ''' Si la función falla, el valor devuelto es 0.</returns>
        ''' <remarks>Esta función no puede usarse para obtener le texto de un control en otra aplicación, excepto
        ''' para los controles Button y Static.</remarks>
        <DllImport("Coredll", EntryPoint:="GetWindowTextW", CharSet:=CharSet.Ansi, SetLastError:=True, ExactSpelling:=True)> _
        Public Shared Function GetWindowText(ByVal hwnd As IntPtr, ByVal lpString() As Char, ByVal cch As Integer) As Integer
        End Function

        ''' <param name="hwnd">Identifica la ventana base.</param>
        ''' <param name="wCmd">Especifica la relación entre la ventana base y la ventana que se pide.
        ''' Éste se puede usar para valores:
        ''' GW_CHILD - La ventana pedida es la primera ventana hija de export parent windows.
        ''' GW_HWNDNEXT - La ventana pedida es la siguiente ventana más baja de export window
        ''' GW_HWNDPREV - La ventana pedida es la siguiente ventana más alta de export window
        ''' GW_OWNER - La ventana pedida es la ventana de copropietario de export window. Si export window
        ''' es una ventana oculta, esta función devuelve la ventana de copropietario más alta de export window.</param>
        ''' <returns>Si la función tiene éxito, el valor devuelto es un identificador de export pedida
        ''' al window.
        ''' Si export window no tiene un ventana de copropietario, ógica próxima más alta , u hermana más baja
        ''' (dependiendo del valor del parámetro wCmd), el valor devuelto es NULO. 
        ''' Para obtener información extendida de error, llama GetLastError.</returns>
        ''' <remarks>Esta funcíon no es soportada por CE</remarks>
        <DllImport("Coredll", CharSet:=CharSet.Ansi, SetLastError:=True, ExactSpelling:=True)> _
        Public Shared Function GetWindow(ByVal hwnd As IntPtr, ByVal wCmd As Integer) As IntPtr
        End Function

        ''' <param name="lpClassName">En CE este parámetro puede ser NULO.</param>
        ''' <param name="lpWindowName">En CE el nombre debe ser el especificado cuando se creó la ventana.</param>
        ''' <returns>Si la función tiene éxito, el valor devuelto es el hwnd de la ventana.
        ''' Si la función falla el valor devuelto es NULO.</returns>
        ''' <remarks>En CE Devuelve el hwnd del primer Windows de nivel top cuyo nombre concuerda
        ''' con el dado.
        ''' Este Windows debe ser creado por el proceso actual.</remarks>
        <DllImport("Coredll", EntryPoint:="FindWindowW", CharSet:=CharSet.Ansi, SetLastError:=True, ExactSpelling:=True)> _
        Public Overloads Shared Function FindWindow(ByVal lpClassName() As Char, ByVal lpWindowName() As Char) As IntPtr
        End Function

        ''' <param name="hwnd">Es el hwnd de la ventana.</param>
        ''' <param name="hWndInsertAfter">Identifica la ventana antes de la cual la ventana dada
        ''' se va a colocar. Puede ser un hwnd o uno de los valores siguiente:
        ''' HWND_TOP -> Se coloca arriba del resto de las ventanas.
        ''' HWND_TOPMOST -> Se coloca arriba de cualquier ventana top no topmost. No se pierde el estado
        ''' topmost cuando se pierde el enfoque.
        ''' HWND_NOTOPMOST -> Se coloca abajo de todas las ventanas topmost. Proporciona una ventana 
        ''' top no topmost.</param>
        ''' <param name="x">Nueva coordenada x</param>
        ''' <param name="y">Nueva coordenada y</param>
        ''' <param name="cx">Nuevo ancho de la ventana en unidades de device</param>
        ''' <param name="cy">Nuevo alto de la ventana en unidades de device</param>
        ''' <param name="wFlags">Para CE los posibles valores son los siguiente:
        ''' SWP_NOACTIVE     -> Desactiva la ventana
        ''' SWP_SHOWWINDOW   -> Muestra la ventana
        ''' SWP_HIDEWINDOW   -> Oculta la ventana.
        ''' SWP_NOZORDER     -> Ignora el parámetro hWndInsertAfter
        ''' SWP_NOMOVE       -> Ignora los parámetros X e Y</param>
        ''' <returns>Si no hay error en la función el valor es nulo. 
        ''' Si hay error, el valor devuelto no es cero.</returns>
        ''' <remarks>La función cambia la posición o la dimensión, o ambas, de una ventana hija top o top.
        ''' Las ventanas hijas se mueven con respecto a su padre. Las ventanas top se mueven con respecto
        ''' a la pantalla. Si la ventana está activa, el sistema ordena la ventana al top de su grupo de
        ''' ventanas top o topmost.
        ''' En CE:
        ''' - wFlags no tiene un par SWP_DRAWFRAME
        ''' - wFlags no tiene un par SWP_FRAMECHANGED
        ''' - wFlags no tiene un par SWP_SHOWMINIMIZED
        ''' - wFlags no tiene un par SWP_SHOWWINDOW</remarks>
        <DllImport("Coredll", CharSet:=CharSet.Ansi, SetLastError:=True, ExactSpelling:=True)> _
        Public Shared Function SetWindowPos(ByVal hwnd As IntPtr, ByVal hWndInsertAfter As Integer, ByVal X As Integer, ByVal Y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal wFlags As Integer) As Integer
        End Function

        ''' <summary>
        ''' ExactSpelling is True, so the entry point is bound by the exact name given and the W
        ''' suffix must stay. A failure returns IntPtr.Zero, and SetLastError lets
        ''' Marshal.GetLastWin32Error report why. hWndParent is IntPtr while hMenu and hInstance are
        ''' Integer; a top-level window takes IntPtr.Zero as parent.
        ''' </summary>
        <DllImport("Coredll", EntryPoint:="CreateWindowExW", CharSet:=CharSet.Ansi, SetLastError:=True, ExactSpelling:=True)> _
        Public Shared Function CreateWindowEx(ByVal dwExStyle As Integer, ByVal lpClassName() As Char, ByVal lpWindowName() As Char, ByVal dwStyle As Integer, ByVal X As Integer, ByVal Y As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer, ByVal hWndParent As IntPtr, ByVal hMenu As Integer, ByVal hInstance As Integer, ByVal lpParam() As Char) As IntPtr
        End Function
#End Region 'Declaraciones
    End Class
End Namespace
