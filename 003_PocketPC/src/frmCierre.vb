' Runs, as a dialog, either the terminal's end-of-sales wipe or, in stock-only mode, a stock
' maintenance step. Inicializar must run first: it counts the stock file's records, sets
' m_bSoloStock and fills the texts and radio buttons. btnBorrar_Click calls BorrarVentasYStock,
' which asks for confirmation. In sales mode it then has CopiarVentas move sales and signature
' files into a timestamped backup folder and prune old backups. It then applies the checked stock
' option through ActualizarStock or BorrarStock, and m_ExitSeleccion tells the caller how the
' dialog ended.
Imports PocketPC.Intersoft.Database
Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.Database.Tablas.Configuracion
Imports PocketPC.Intersoft.Database.Tablas.Temporales
Imports PocketPC.Intersoft.Database.Tablas.Importacion
Imports PocketPC.Intersoft.Globales
Imports PocketPC.Intersoft.Preventa.Tablas
Imports PocketPC.Intersoft.Preventa.Tablas.Temporales
Imports PocketPC.Intersoft.Preventa.Tablas.Configuracion
Imports PocketPC.Intersoft.Preventa.Config
Imports PocketPC.Intersoft.Tools.PocketPC
Imports PocketPC.Intersoft.Comn
Imports System.IO

Partial Public Class frmCierre
    Inherits PocketPC.frmBase

    ''' <summary>
    ''' Both buttons close the form with DialogResult.OK, so this value is the only way a caller can
    ''' tell a completed run from Salir.
    ''' </summary>
    Enum ExitSeleccion
        c_ES_CANCEL
        c_ES_OK
    End Enum
    ''' <summary>
    ''' BorrarVentasYStock picks one of these from the checked radio button: rbtnMantener gives
    ''' ActualizaBorraMalos, rbtMantenerSoloMalos gives ActualizaMantieneMalos, rbtBorrarSoloMalos
    ''' gives BorraSoloMalos and rbtnInventario gives ActualizaConInventario; rbtnVaciar goes
    ''' through BorrarStock instead.
    ''' </summary>
    Enum TipoActualizaStock
        ActualizaBorraMalos
        ActualizaMantieneMalos
        BorraSoloMalos
        ActualizaConInventario
    End Enum

    ''' <summary>
    ''' Stays c_ES_CANCEL unless btnBorrar_Click gets an error-free result from BorrarVentasYStock.
    ''' </summary>
    Public m_ExitSeleccion As ExitSeleccion = ExitSeleccion.c_ES_CANCEL

    ''' <summary>
    ''' Set by Inicializar; False makes BorrarVentasYStock back up sales before the stock option,
    ''' True applies the stock option only.
    ''' </summary>
    Private m_bSoloStock As Boolean = False
    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Agregar cualquier inicialización después de la llamada a InitializeComponent()
        InicializarDisposicionControles()
        ' These captions are set once; Inicializar later overwrites the form title and the
        ' btnBorrar caption to suit the chosen mode.
        Traducir(btnSalir, "Salir")
        Traducir(btnBorrar, "Borrar")
        Traducir(rbtnVaciar, "Vaciar el Camion Completo")
        Traducir(rbtBorrarSoloMalos, "Vaciar solo Malos")
        Traducir(rbtnMantener, "Mantener Stock. Vaciar Malos")
        Traducir(rbtMantenerSoloMalos, "Mantener Stock. Mantener Malos")
        Traducir(rbtnInventario, "Actualizar con el Inventario")
        Traducir(rbtNoActualizar, "No Actualizar")
    End Sub

    ''' <summary>
    ''' Returns False, and the caller should not show the form, when stock-only mode finds an empty
    ''' stock file or when an exception occurs (after a message box). OpenOrCreate means a missing
    ''' stock file is created empty and so counts as zero records.
    ''' </summary>
    Function Inicializar(ByVal bSoloStock As Boolean) As Boolean
        Dim Err As CErrorDesc = New CErrorDesc
        Dim StockData As CStockData
        Try
            m_bSoloStock = bSoloStock
            StockData = New CStockData
            StockData.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)

            Dim bStockBorrado As Boolean
            ' bStockBorrado ends up True exactly when the stock file holds at least one record.
            If StockData.NumRegs = 0 Then
                bStockBorrado = False
            Else
                bStockBorrado = True
            End If
            StockData.CerrarFichero()

            If bSoloStock = False Then  ' Seran Stock + Ventas
                ' In sales mode the panel is shown only when there is stock, but
                ' MostrarOpcionesStock still checks an option, and BorrarVentasYStock applies the
                ' checked option whether the panel is visible or not.
                Me.Panel1.Visible = bStockBorrado
                Traducir(Label1, "Esta opcion borra las ventas del terminal.")
                Label1.Text &= " " & Traducir("Verifique que la descarga se ha efectuado")
                Label1.Text &= " " & Traducir("correctamente antes del borrado.")
                Traducir(Me, "Borrado de Ventas")
                Traducir(Me.btnBorrar, "Borrar")
                MostrarOpcionesStock()
            Else
                ' An empty stock file leaves nothing to manage in stock-only mode; the Finally
                ' block still disposes the file object after this return.
                If bStockBorrado = False Then Return False
                Me.Panel1.Visible = True
                Traducir(Label1, "Esta opcion gestiona el Stock del terminal.")
                Label1.Text &= " " & Traducir("Seleccione la opcion deseada y")
                Label1.Text &= " " & Traducir("pulse el boton 'ACTUALIZAR'.")
                Traducir(Me, "Gestion de Stock")
                Traducir(Me.btnBorrar, "Actualizar")
                ' Stock-only mode hides rbtNoActualizar and preselects rbtnMantener without
                ' reading the STOCK setting used by MostrarOpcionesStock.
                Me.rbtNoActualizar.Visible = False
                rbtnMantener.Checked = True
            End If
        Catch ex As Exception
            Err.Publish(ex)
            Err.MsgBoxError()
            Return False
        Finally
            If Not StockData Is Nothing Then
                StockData.Dispose()
                StockData = Nothing
            End If
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Uses the company STOCK setting to decide which stock options the sales wipe offers and which
    ''' one starts checked, so the user's choice is limited to what the company allows.
    ''' </summary>
    Private Sub MostrarOpcionesStock()
        Dim Err As CErrorDesc = New CErrorDesc
        Const NOMBRE_FUNCION As String = "frmCierre:MostrarOpcionesStock()"
        Dim m_ConfigStock As String
        Try
            Err = CDatosConfigData.BuscarValor(CDatosConfigData.AmbitoTabla.eDatosEmpresa, "STOCK", "1SSSSSS", m_ConfigStock, True)

            ' Ir contrastando cada opcion visible con la configuracion del stock
            ' Solo visualizamos las visibles, el resto las ocultamos
            If m_ConfigStock.Substring(1, 1) = "N" Then Me.rbtnMantener.Visible = False
            ' Characters 1 to 6 of the setting map to rbtnMantener, rbtMantenerSoloMalos,
            ' rbtnVaciar, rbtBorrarSoloMalos, rbtnInventario and rbtNoActualizar in that order; an
            ' "N" hides that option.
            If m_ConfigStock.Substring(2, 1) = "N" Then Me.rbtMantenerSoloMalos.Visible = False
            If m_ConfigStock.Substring(3, 1) = "N" Then Me.rbtnVaciar.Visible = False
            If m_ConfigStock.Substring(4, 1) = "N" Then Me.rbtBorrarSoloMalos.Visible = False
            If m_ConfigStock.Substring(5, 1) = "N" Then Me.rbtnInventario.Visible = False
            If m_ConfigStock.Substring(6, 1) = "N" Then Me.rbtNoActualizar.Visible = False

            ' La opcion indicada por el primer caracter la marcamos y la hacemos visible
            Select Case m_ConfigStock.Substring(0, 1)
                ' The first character names the default option and makes it visible even if its
                ' flag was "N". For "3SNSSSN", rbtMantenerSoloMalos and rbtNoActualizar are hidden
                ' and rbtnVaciar is checked; any character other than 2 to 6 checks rbtnMantener.
                Case "2"
                    Me.rbtMantenerSoloMalos.Checked = True
                    Me.rbtMantenerSoloMalos.Visible = True
                Case "3"
                    Me.rbtnVaciar.Checked = True
                    Me.rbtnVaciar.Visible = True
                Case "4"
                    Me.rbtBorrarSoloMalos.Checked = True
                    Me.rbtBorrarSoloMalos.Visible = True
                Case "5"
                    Me.rbtnInventario.Checked = True
                    Me.rbtnInventario.Visible = True
                Case "6"
                    Me.rbtNoActualizar.Checked = True
                    Me.rbtNoActualizar.Visible = True
                Case Else
                    Me.rbtnMantener.Checked = True
                    Me.rbtnMantener.Visible = True
            End Select

        Catch ex As Exception
            ' The error is only published, not shown. A setting shorter than seven characters
            ' makes Substring throw, which keeps the hides already applied and leaves no option
            ' checked by this method.
            Err.Publish(ex, NOMBRE_FUNCION)
        End Try
    End Sub
    ''' <summary>
    ''' Clears temporary report files, then moves this company's signature and sales files into a
    ''' new backup folder and adds a copy of the stock file. It removes the folder if it stayed
    ''' empty and deletes the oldest backups beyond the configured count.
    ''' </summary>
    Function CopiarVentas() As IErrorDesc
        Dim Err As CErrorDesc = New CErrorDesc
        Dim nombreFich As String
        Dim f As FileInfo
        Dim nBorrados As Integer
        Try
            ' nBorrados is the number of backup folders that may remain after pruning; a negative
            ' value is treated as zero.
            Call CDatosConfigData.GetNumBorrados(nBorrados)
            If nBorrados < 0 Then nBorrados = 0

            Dim sDirBackup As String = CConfigDir.GetDirectorio(CConfigDir.eCodDir.c_DIR_VentaBackup)
            ' Example: backup dir + company code + "yyMMdd - HHmmss" + "\". The trailing backslash
            ' is kept because file names are appended by plain concatenation. Directory.Exists
            ' gets the path without it. The 24-hour clock keeps the names in date order, which the
            ' pruning below and frmSelBackup rely on.
            Dim sDirFirmaBackup As String = sDirBackup & CEmpresaData.CodigoEmpresa & Date.Now.ToString("yyMMdd - HHmmss") & "\"
            Dim sDirVentas As String = CConfigDir.GetDirectorio(CConfigDir.eCodDir.c_DIR_VENTA)
            Dim sDirTemp As String = CConfigDir.GetDirectorio(CConfigDir.eCodDir.c_DIR_TEMP)

            Dim dirinfo As DirectoryInfo = New DirectoryInfo(sDirTemp)
            ' Report files for this company and tmp?????.tmp files in the temp directory are
            ' deleted outright, not backed up.
            Dim arFiles As System.IO.FileInfo() = dirinfo.GetFiles(CEmpresaData.CodigoEmpresa & "*." & CConfigExtension.GetExtension(CConfigExtension.eCodExtension.c_DIR_INFORME))

            For Each f In arFiles
                f.Delete()
            Next

            arFiles = dirinfo.GetFiles("tmp?????.tmp")

            For Each f In arFiles
                f.Delete()
            Next
            dirinfo = Nothing

            'Borramos el fichero de borrados, si queda algun "Zaguan"
            Dim LoteUltimoData As CLoteUltimoData = New CLoteUltimoData
            Call LoteUltimoData.BorrarFichero()
            LoteUltimoData.Dispose()
            LoteUltimoData = Nothing


            ' A second run within the same second gives the same folder name, so the old folder is
            ' removed recursively and the new backup starts empty.
            If Directory.Exists(sDirFirmaBackup.Substring(0, sDirFirmaBackup.Length() - 1)) Then
                ' Ya esta creada lo que falla en un pda con Poco Me
                ' Path.Combine no esta implementada
                dirinfo = New DirectoryInfo(sDirFirmaBackup)
                dirinfo.Delete(True)
                dirinfo = Nothing
            End If
            Directory.CreateDirectory(sDirFirmaBackup)

            dirinfo = New DirectoryInfo(CConfigDir.GetDirectorio(CConfigDir.eCodDir.c_DIR_FIRMA))
            ' The signatures are written as <emp>....BMP; the pattern's case counts on Linux.
            arFiles = dirinfo.GetFiles(CEmpresaData.CodigoEmpresa & "*." & CConfigExtension.GetExtension(CConfigExtension.eCodExtension.c_DIR_FIRMA))

            For Each f In arFiles
                ' MoveTo takes the signatures out of their directory, so after a successful run
                ' none of this company's signature files remain there.
                f.MoveTo(sDirFirmaBackup + f.Name)
            Next
            dirinfo = Nothing

            dirinfo = New DirectoryInfo(sDirVentas)
            ' Matches any three characters followed by the company code, with any extension; these
            ' files are moved as well, not copied.
            arFiles = dirinfo.GetFiles("???" & CEmpresaData.CodigoEmpresa & ".*")

            For Each f In arFiles
                f.MoveTo(sDirFirmaBackup + f.Name)
            Next
            dirinfo = Nothing

            ' Si existe el fichero STOCK.NUM lo llevamos al backup
            nombreFich = CStockData.NombreFichero & "." & CConfigExtension.GetExtension(CConfigExtension.eCodExtension.c_DIR_TEMP)
            ' The stock file is copied, not moved, because ActualizarStock or BorrarStock works on
            ' it after this method. The backup copy gets the sales extension.
            If System.IO.File.Exists(CStockData.Directorio & nombreFich) Then
                System.IO.File.Copy(CStockData.Directorio & nombreFich, _
                sDirFirmaBackup & CStockData.NombreFichero & "." & CConfigExtension.GetExtension(CConfigExtension.eCodExtension.c_DIR_VENTA))
            End If

            'Borramos el directorio de backup si está vacío
            Dim arChildFilesInfo() As FileInfo
            ' Only files are counted; a run that found nothing to move or copy leaves no empty
            ' folder behind.
            If Directory.Exists(sDirFirmaBackup.Substring(0, sDirFirmaBackup.Length() - 1)) Then
                dirinfo = New DirectoryInfo(sDirFirmaBackup)
                dirinfo.GetFileSystemInfos()
                arChildFilesInfo = dirinfo.GetFiles()
                If arChildFilesInfo.GetLength(0) = 0 Then
                    dirinfo.Delete(True)
                End If
                dirinfo = Nothing
            End If


            sDirBackup = CConfigDir.GetDirectorio(CConfigDir.eCodDir.c_DIR_VentaBackup)

            Dim arChildDir() As String = Directory.GetDirectories(sDirBackup, CEmpresaData.CodigoEmpresa & "*")

            ' With nBorrados 3 and five matching folders, two passes delete the two lowest-sorting
            ' names. With 0, every matching folder goes, including the one just made. The list is
            ' sorted again on each pass because it is reloaded after every delete.
            While arChildDir.Length > nBorrados

                Array.Sort(arChildDir)
                Directory.Delete(arChildDir(0), True)

                arChildDir = Directory.GetDirectories(sDirBackup, CEmpresaData.CodigoEmpresa & "*")

            End While
        Catch ex As Exception
            Err.Publish(ex)
            ' The returned error makes BorrarVentasYStock stop before touching the stock. Files
            ' already moved at the time of the exception stay in the backup folder.
            MsgBox(ex.Message)
            Return Err
        End Try
        Return Err
    End Function

    ''' <summary>
    ''' Rewrites every stock record in place by position, according to Tipo. Errors are returned
    ''' rather than shown, and BorrarVentasYStock reports them.
    ''' </summary>
    Function ActualizarStock(ByVal Tipo As TipoActualizaStock) As IErrorDesc
        Dim StockData As CStockData
        Dim Fila As CFileRow, FilaNueva As CFileRow
        Dim Err As CErrorDesc = New CErrorDesc
        Dim fPapelEntrada As Decimal
        Dim fPapelMalos As Decimal
        Dim fPapelDevolucion As Decimal

        Dim fCajaEntrada As Decimal
        Dim fCajaMalos As Decimal
        Dim fCajaDevolucion As Decimal

        Dim fPapelBuenos As Decimal
        Dim fCajasBuenas As Decimal
        Dim fDevolucion As Decimal
        Dim nIndex As Integer = 0

        Try
            StockData = New CStockData
            StockData.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)

            Me.ProgressBar1.Visible = True
            Me.ProgressBar1.Minimum = 0
            Me.ProgressBar1.Maximum = StockData.NumRegs

            Do
                ' Records are read by index from 0 upward and the first Nothing row ends the loop.
                ' On a read error the early return still runs Finally, which disposes the file and
                ' hides the progress bar.
                Err = StockData.LeerAleatorio(nIndex, Fila)
                If Err.IsError Then Return Err

                If Not Fila Is Nothing Then
                    ' Columns 2 to 10 are converted for every Tipo, so a non-decimal value in any
                    ' of them throws and is published by the Catch block, even for the cases that
                    ' do not use them.
                    fPapelMalos = (CType(Fila.Value(8), Decimal))
                    fCajaMalos = (CType(Fila.Value(9), Decimal))
                    fCajaDevolucion = (CType(Fila.Value(10), Decimal))

                    fPapelEntrada = (CType(Fila.Value(2), Decimal))
                    fCajaEntrada = (CType(Fila.Value(3), Decimal))
                    fPapelDevolucion = (CType(Fila.Value(4), Decimal))

                    fPapelBuenos = (CType(Fila.Value(5), Decimal))
                    fCajasBuenas = (CType(Fila.Value(6), Decimal))
                    fDevolucion = (CType(Fila.Value(7), Decimal))

                    Select Case Tipo
                        Case TipoActualizaStock.ActualizaBorraMalos ' Actualiza=sumamos buenos-malos, borramos Malos
                            ' A fresh row gets only columns 0 to 4. Any later columns take
                            ' whatever CrearFileRow gives a new row, not the old values. Example:
                            ' column 2 = 10, column 5 = 4, column 8 = 1 gives a new column 2 of
                            ' 13.
                            StockData.CrearFileRow(FilaNueva)
                            FilaNueva.Value(0) = Fila.Value(0)
                            FilaNueva.Value(1) = Fila.Value(1)
                            ' Copying Posicion makes Modificar overwrite the same record rather
                            ' than add one.
                            FilaNueva.Posicion = Fila.Posicion
                            'Los contadores de cajas inicial
                            FilaNueva.Value(2) = fPapelEntrada + fPapelBuenos - fPapelMalos
                            FilaNueva.Value(3) = fCajaEntrada + fCajasBuenas - fCajaMalos
                            FilaNueva.Value(4) = fPapelDevolucion + fDevolucion - fCajaDevolucion
                            StockData.Modificar(FilaNueva)
                        Case TipoActualizaStock.ActualizaMantieneMalos ' Mantiene malos, buenos-malos
                            ' Same totals as ActualizaBorraMalos, but on the existing row: columns
                            ' 5 to 13 are zeroed while columns 14 onward, including 23 to 25, keep
                            ' their values.
                            Fila.Value(2) = fPapelEntrada + fPapelBuenos - fPapelMalos
                            Fila.Value(3) = fCajaEntrada + fCajasBuenas - fCajaMalos
                            Fila.Value(4) = fPapelDevolucion + fDevolucion - fCajaDevolucion
                            Fila.Value(5) = 0D
                            Fila.Value(6) = 0D
                            Fila.Value(7) = 0D
                            Fila.Value(8) = 0D
                            Fila.Value(9) = 0D
                            Fila.Value(10) = 0D
                            Fila.Value(11) = 0D
                            Fila.Value(12) = 0D
                            Fila.Value(13) = 0D
                            StockData.Modificar(Fila)
                        Case TipoActualizaStock.BorraSoloMalos
                            ' Only columns 14 to 22 are cleared; columns 2 to 13 keep their
                            ' values.
                            Fila.Value(14) = 0D
                            Fila.Value(15) = 0D
                            Fila.Value(16) = 0D
                            Fila.Value(17) = 0D
                            Fila.Value(18) = 0D
                            Fila.Value(19) = 0D
                            Fila.Value(20) = 0D
                            Fila.Value(21) = 0D
                            Fila.Value(22) = 0D
                            StockData.Modificar(Fila)
                        Case TipoActualizaStock.ActualizaConInventario
                            StockData.CrearFileRow(FilaNueva)
                            FilaNueva.Value(0) = Fila.Value(0)
                            FilaNueva.Value(1) = Fila.Value(1)
                            ' Columns 2 to 4 are replaced by the values in columns 23 to 25. As
                            ' with ActualizaBorraMalos, later columns come from the fresh row.
                            FilaNueva.Value(2) = Fila.Value(23)
                            FilaNueva.Value(3) = Fila.Value(24)
                            FilaNueva.Value(4) = Fila.Value(25)
                            FilaNueva.Posicion = Fila.Posicion
                            StockData.Modificar(FilaNueva)
                        Case Else
                    End Select

                End If

                nIndex += 1
            Loop While Not (Fila Is Nothing)

            ' The file is closed explicitly only on the normal path; Dispose in Finally covers the
            ' early-return and exception paths.
            StockData.CerrarFichero()
        Catch ex As Exception
            Err.Publish(ex)
        Finally
            If Not StockData Is Nothing Then
                StockData.Dispose()
                StockData = Nothing
            End If
            Fila = Nothing

            Me.ProgressBar1.Visible = False
        End Try
        Return Err
    End Function
    ''' <summary>
    ''' Deletes the whole stock file. A failure from BorrarFichero is shown here, and the error is
    ''' also returned to the caller.
    ''' </summary>
    Function BorrarStock() As IErrorDesc
        Dim StockData As CStockData
        Dim Err As CErrorDesc = New CErrorDesc
        Try
            StockData = New CStockData
            Err = StockData.BorrarFichero()
            If Err.IsError Then
                Err.MsgBoxError()
                Return Err
            End If
        Catch ex As Exception
            Err.Publish(ex)
        Finally
            If Not StockData Is Nothing Then
                StockData.Dispose()
                StockData = Nothing
            End If
        End Try
        Return Err
    End Function

    ''' <summary>
    ''' The form closes only after an error-free run; after an error it stays open so the user can
    ''' retry or leave with Salir.
    ''' </summary>
    Private Sub btnBorrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBorrar.Click
        Dim Err As CErrorDesc = New CErrorDesc
        Err = BorrarVentasYStock(True)
        If Not Err.IsError Then
            m_ExitSeleccion = ExitSeleccion.c_ES_OK
            CerrarForm(DialogResult.OK)
        End If
    End Sub
    ''' <summary>
    ''' Asks for confirmation and, in sales mode, backs up sales before applying the checked stock
    ''' option. Answering No shows a notice and returns the untouched error object.
    ''' </summary>
    Public Function BorrarVentasYStock(ByVal bPreguntaConfirmacion As Boolean) As IErrorDesc
        Dim Err As CErrorDesc = New CErrorDesc
        If m_bSoloStock = False Then
            If MsgBox(Traducir("¿Seguro que quieres borrar las ventas?"), MsgBoxStyle.YesNo Or MsgBoxStyle.Question, _
            Traducir("Confirmacion")) = MsgBoxResult.No Then
                MsgBox(Traducir("No se han borrado las ventas"), MsgBoxStyle.Critical, "")
                Return Err
            End If
            CWaitCursor.ShowWaitCursor(True)
            ' CopiarVentas has shown its error; the stock is not touched after a failed backup.
            Err = CopiarVentas()
            If Err.IsError Then
                CWaitCursor.ShowWaitCursor(False)
                Return Err
            End If
        Else
            If MsgBox(Traducir("¿Seguro que quieres actualizar el Stock?"), MsgBoxStyle.YesNo Or MsgBoxStyle.Question, _
            Traducir("Confirmacion")) = MsgBoxResult.No Then
                MsgBox(Traducir("No se ha actualizado el stock"), MsgBoxStyle.Critical, "")
                Return Err
            End If
            CWaitCursor.ShowWaitCursor(True)
        End If


        ' No branch handles rbtNoActualizar, so with it checked the stock is left as it is and Err
        ' keeps the result of CopiarVentas.
        If Me.rbtnMantener.Checked Then
            Err = ActualizarStock(TipoActualizaStock.ActualizaBorraMalos)
        ElseIf (rbtMantenerSoloMalos.Checked = True) Then
            Err = ActualizarStock(TipoActualizaStock.ActualizaMantieneMalos)
        ElseIf (rbtBorrarSoloMalos.Checked = True) Then
            Err = ActualizarStock(TipoActualizaStock.BorraSoloMalos)
        ElseIf (rbtnVaciar.Checked = True) Then
            Err = BorrarStock()
        ElseIf (rbtnInventario.Checked = True) Then
            Err = ActualizarStock(TipoActualizaStock.ActualizaConInventario)
        End If
        CWaitCursor.ShowWaitCursor(False)
        ' The result of MsgBoxError decides which summary is shown; only a False result leads to
        ' the success message.
        If Err.MsgBoxError() = False Then
            MsgBox(Traducir("Proceso concluido con exito"), MsgBoxStyle.Information, "")
            Return Err
        Else
            MsgBox(Traducir("Se han producido errores en el proceso.") & Chr(13) & Chr(10) & _
            Traducir("Proceso NO concluido"), MsgBoxStyle.Critical, "")
            Return Err
        End If
    End Function

    ''' <summary>
    ''' Closes with DialogResult.OK like btnBorrar, so callers must read m_ExitSeleccion to see that
    ''' nothing was done.
    ''' </summary>
    Private Sub btnSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSalir.Click
        m_ExitSeleccion = ExitSeleccion.c_ES_CANCEL
        CerrarForm(DialogResult.OK)
    End Sub
End Class
