' Hosts a loaded ERP connector in a Windows form and runs its sync calls when a file appears in a
' watched folder, on a timer inside a daily time window, or on demand. Load builds the connector
' by reflection from settings, and every other handler calls through Impl, so Load must finish
' first. Occupied and PendingFilesToProcess keep sync passes from nesting and queue a rerun.
' SapConnected, LastConnected and LastDisconnected let the timer connect and disconnect
' automatically at most once per day. Every log line goes both to the form's lists and to the
' connector.
Imports System.IO
Imports System.Reflection


Public Class FrmMain

    ''' <summary>
    ''' Set true only at the end of a normal Load, so FormClosing does not call into a connector
    ''' that was never created when a duplicate instance exits early.
    ''' </summary>
    Public AppLoaded As Boolean
    ''' <summary>
    ''' Set by TAutostart. Once true, the close button exits without asking, even if the connect
    ''' attempt failed.
    ''' </summary>
    Public AutoRun As Boolean
    Public Watchfolder As New FileSystemWatcher
    ''' <summary>
    ''' A file event sets this to 1. RunInterface clears it before syncing and runs again if it was
    ''' set during the pass.
    ''' </summary>
    Public PendingFilesToProcess As Integer = 0
    ''' <summary>
    ''' Holds 1 while a pass runs. DoEvents calls let timer ticks and file events run inside a pass,
    ''' and this flag turns those nested RunInterface calls into no-ops.
    ''' </summary>
    Public Occupied As Integer = 0
    Public SapConnected As Boolean
    ''' <summary>
    ''' LastConnected and LastDisconnected hold date-only values. TProcess_Tick compares them with
    ''' today's date to decide whether the day's automatic connect or disconnect has already
    ''' happened.
    ''' </summary>
    Public LastConnected As DateTime
    Public LastDisconnected As DateTime

    ''' <summary>
    ''' Matches Logchange so the watcher callback can be re-invoked on the UI thread.
    ''' </summary>
    Public Delegate Sub LogchangeCallBack(ByVal source As Object, ByVal e As FileSystemEventArgs)


    ' What I am watching for is files created, which should be a download,
    ' so just watch that event.
    Private Sub AddT(ByVal s As Object, ByVal e As EventArgs)
        ' The sender carries the message text. btnStart_Click passes a string directly, while ToLs
        ' forwards the connector's sender.
        WriteToLog(s.ToString)
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Handles the connector's ToLs event, which may be raised off the UI thread. Invoke runs AddT
    ''' on the UI thread and waits for it.
    ''' </summary>
    Public Sub ToLs(ByVal sender As Object, ByVal e As EventArgs)
        Me.Invoke(New EventHandler(AddressOf AddT), New Object() {sender, e})
    End Sub
    ''' <summary>
    ''' Nothing until Load creates it from the configured DLL and type name.
    ''' </summary>
    Protected Impl As [cInt].IIImplementation


    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Dim TitleName As String
        AppLoaded = False
        AutoRun = False
        SapConnected = False
        ' The title also serves as the single-instance key. A second copy with the same database
        ' names and sync parameter restores the first copy's window and exits.
        TitleName = "eSFA to ERP - " & System.Configuration.ConfigurationSettings.AppSettings("DIdbName") & " - " & System.Configuration.ConfigurationSettings.AppSettings("eSFADB") & " - " & My.Settings.SyncParam
        Me.Text = TitleName
        If CheckProcess(TitleName) Then
            Application.Exit()
        Else

            ' The connector DLL is resolved in the same folder as the running executable.
            Dim assemblyPath As String = Path.Combine(Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location), My.Settings.ImplDll)
            Dim assem = System.Reflection.Assembly.LoadFile(assemblyPath)
            Impl = CType(assem.CreateInstance(My.Settings.ImplTypeName), [cInt].IIImplementation)
            AddHandler Impl.ToLs, AddressOf Me.ToLs

            Watchfolder.Path = My.Settings.DirectoryToWatch
            txtWatching.Text = My.Settings.DirectoryToWatch

            Watchfolder.NotifyFilter = NotifyFilters.DirectoryName
            Watchfolder.NotifyFilter = Watchfolder.NotifyFilter Or NotifyFilters.FileName
            Watchfolder.NotifyFilter = Watchfolder.NotifyFilter Or NotifyFilters.Attributes

            ' Only Created is handled. The watcher stays off until a successful connect sets
            ' EnableRaisingEvents.
            AddHandler Watchfolder.Created, AddressOf Logchange

            lblDateTime.Text = GetAssemTime()


            AppLoaded = True

            ' Both stamps start as yesterday so the first tick of today can still connect and
            ' disconnect.
            LastConnected = New DateTime(DateTime.Now.Year, DateTime.Now.Month, DateTime.Now.Day).AddDays(-1)
            LastDisconnected = New DateTime(DateTime.Now.Year, DateTime.Now.Month, DateTime.Now.Day).AddDays(-1)
            ' The setting is in minutes; for example, 5 gives 300000 ms.
            TProcess.Interval = My.Settings.ProcessTimer * 60000
            TProcess.Enabled = True
            ' TAutostart fires once and then disables itself, giving a single automatic connect
            ' after startup.
            TAutostart.Enabled = True
        End If

    End Sub
    Private Sub frmMain_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles MyBase.FormClosing

        If AppLoaded Then
            ' Disconnects the connector and stops the watcher before the form goes away.
            btnStop_Click(Nothing, Nothing)
            Watchfolder.EnableRaisingEvents = False
        End If

    End Sub
    Private Sub btnClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnClose.Click
        Dim run As String

        ' Ask the user if they want to exit the programme.
        If AutoRun Then
            Application.Exit()
        Else

            run = MessageBox.Show( _
                                    "Esta seguro de cerrar el programa? se cerrará la interfaz", _
                                    "eSFA To ERP", _
                                    MessageBoxButtons.YesNo, _
                                    MessageBoxIcon.Exclamation, _
                                    MessageBoxDefaultButton.Button1)

            If (run = vbYes) Then
                ' (If the user elects to quit) exit the programme.
                Application.Exit()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Also called with Nothing arguments by the autostart timer, the process timer and the
    ''' reconnect path in SyncAll.
    ''' </summary>
    Private Sub btnStart_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnStart.Click
        ' Connect to Erp

        AddT("Conectando a SAP espere un momento...", Nothing)
        ' Start is disabled during the blocking connect so it cannot be pressed twice. DoEvents
        ' repaints the button and the log first.
        btnStart.Enabled = False
        Application.DoEvents()
        Cursor.Current = Cursors.WaitCursor
        Try

            ' ConnectErp reports success with a result starting "[0]". A result shorter than three
            ' characters throws here and is handled by the Catch, which logs it and re-enables Start.
            If Impl.ConnectErp.Substring(0, 3) = "[0]" Then
                Watchfolder.EnableRaisingEvents = True
                SapConnected = True
                ' Date-only stamp that stops TProcess_Tick from reconnecting again today. It is
                ' set only on success, so failed attempts are retried on later ticks.
                LastConnected = New DateTime(DateTime.Now.Year, DateTime.Now.Month, DateTime.Now.Day)
            Else
                btnStart.Enabled = True
            End If

        Catch ex As Exception
            btnStart.Enabled = True
            WriteToLog(ex.Message)
        Finally
            Cursor.Current = Cursors.Default
        End Try

    End Sub

    Private Sub btnStop_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnStop.Click
        'Disconect ERP
        Impl.DisconnectErp()
        SapConnected = False
        ' Marks today's disconnect so the timer's end-of-window disconnect is not repeated today.
        LastDisconnected = New DateTime(DateTime.Now.Year, DateTime.Now.Month, DateTime.Now.Day)
        btnStart.Enabled = True
        Watchfolder.EnableRaisingEvents = False


    End Sub

    ' Define the event handlers.
    Private Sub Logchange(ByVal source As Object, ByVal e As FileSystemEventArgs)


        ' Specify what is done when a file is created
        If (e.ChangeType = WatcherChangeTypes.Created) Then
            ' SynchronizingObject is not set, so the watcher raises this on a worker thread. The
            ' handler re-calls itself through Invoke to reach the UI thread.
            If lstWatchLog.InvokeRequired Then
                Dim d As New LogchangeCallBack(AddressOf Logchange)
                Me.Invoke(d, New Object() {source, e})
            Else
                Dim FileName As String = e.FullPath
                WriteToWatchLog("Archivo " & FileName & " fue procesado")
                ' If a pass is already running, RunInterface returns at once, and this flag makes
                ' the running pass repeat when it ends.
                PendingFilesToProcess = 1
                RunInterface()

            End If
        End If

    End Sub

    Public Sub RunInterface()
        If Occupied = 0 Then
            Occupied = 1
            ' The timer is paused during a pass so ticks do not queue up behind a long sync.
            TProcess.Enabled = False
            Application.DoEvents()
            ' Cleared before syncing, so only files created during this pass trigger the rerun
            ' below.
            PendingFilesToProcess = 0
            WriteToWatchLog("running Interface")
            ' A connector call that throws ends the pass, but the flag and the timer are still
            ' released so later syncs run.
            Try
                SyncAll()
                WriteToWatchLog("Interface Finished")
            Finally
                Occupied = 0
                TProcess.Enabled = True
            End Try
            Application.DoEvents()
            If PendingFilesToProcess > 0 Then
                ' Each rerun recurses one level deeper, continuing while files keep arriving
                ' during passes.
                RunInterface()
            End If

        End If
    End Sub


    Private Sub WriteToWatchLog(ByVal st As String)
        ' Once the list reaches MaxListItems, it is emptied completely rather than trimmed. With
        ' 500, the 501st write leaves a single line.
        If Not lstWatchLog.Items.Count < My.Settings.MaxListItems Then
            lstWatchLog.Items.Clear()
        End If
        ' Newest entries go on top.
        lstWatchLog.Items.Insert(0, TimeStamp() & st)
        Application.DoEvents()
    End Sub

    Private Sub WriteToLog(ByVal st As String)
        If Not lstLog.Items.Count < My.Settings.MaxListItems Then
            lstLog.Items.Clear()

        End If
        lstLog.Items.Insert(0, TimeStamp() & st)
        ' Every log line is also passed to the connector, so this needs Impl to exist.
        Impl.AddToLog(st)
        Application.DoEvents()

    End Sub

    Private Function TimeStamp() As String
        ' Produces a timestamp prefix ending in "| ", which is placed before each log message.
        Return Format(Now, "yyyy-MM-dd HH:mm:ss| ")
    End Function
    Private Function GetAssemTime() As String
        Dim Ass As Assembly
        Dim myFileInfo As FileInfo
        Ass = System.Reflection.Assembly.GetExecutingAssembly()
        myFileInfo = New FileInfo(Ass.Location)
        ' Shown as the build time: the last write time of the running executable file.
        Return myFileInfo.LastWriteTime.ToString("dd-MM-yyyy HH:mm")
    End Function


    ''' <summary>
    ''' Syncs only when the connector reports it is connected, has pending work for the parameter,
    ''' and passes a connection check. A failed check triggers a reconnect instead of a sync.
    ''' </summary>
    Private Sub SyncAll()
        Dim SyncParm As String
        SyncParm = My.Settings.SyncParam


        If Impl.IsErpConnected Then

            If Impl.SomethingToDo(SyncParm) Then


                If Impl.CheckConnection Then
                    ' Each code is tested as a substring of SyncParam, in this fixed order. A
                    ' value holding both TI and TRA runs the inventory transfer sync twice, and CN
                    ' with NC runs the credit notes sync twice.
                    If SyncParm.Contains("TI") Then
                        WriteToLog("Enviando Traslados de inventario Pendientes...")
                        Impl.SyncInventoryTranfers()
                        WriteToLog("Traslados Enviados...")
                    End If
                    If SyncParm.Contains("CLI") Then
                        WriteToLog("Procesando Clientes Nuevos...")
                        Impl.SyncBusinessPartners()
                        WriteToLog("Clientes Nuevos procesados...")
                    End If
                    If SyncParm.Contains("INV") Then
                        WriteToLog("Enviando Facturas Pendientes...")
                        Impl.SyncInvoices()
                        WriteToLog("Facturas Enviadas...")
                    End If
                    If SyncParm.Contains("DEP") Then
                        WriteToLog("Procesando depósitos...")
                        Impl.SyncPayments()
                        WriteToLog("Depósitos procesados...")
                    End If
                    If SyncParm.Contains("PYM") Then
                        WriteToLog("Procesando pagos reenviados...")
                        Impl.SyncResentPayments()
                        WriteToLog("pagos reenviados procesados...")
                    End If
                    If SyncParm.Contains("ORD") Then
                        WriteToLog("Procesando órdenes...")
                        Impl.SyncSalesOrders()
                        WriteToLog("órdenes procesadas...")
                    End If
                    If SyncParm.Contains("CN") Then
                        WriteToLog("Procesando notas de crédito...")
                        Impl.SyncCreditNotes()
                        WriteToLog("notas de crédito procesadas...")
                    End If
                    If SyncParm.Contains("NC") Then
                        WriteToLog("Enviando Notas de credito Pendientes...")
                        Impl.SyncCreditNotes()
                        WriteToLog("Notas de credito Enviadas...")
                    End If
                    If SyncParm.Contains("QT") Then
                        WriteToLog("Procesando Cotizaciones de ventas...")
                        Impl.SyncSalesQuotations()
                        WriteToLog("Cotizaciones de ventas procesadas...")
                    End If
                    If SyncParm.Contains("REC") Then
                        WriteToLog("Procesando reconciliaciones...")
                        Impl.SyncIntReconciliation()
                        WriteToLog("reconciliaciones procesadas...")
                    End If
                    If SyncParm.Contains("TRA") Then
                        WriteToLog("Procesando Transferencias...")
                        Impl.SyncInventoryTranfers()
                        WriteToLog("Transferencias procesadas...")
                    End If

                    WriteToLog("All Sync Done")

                Else
                    WriteToLog("Problema con la conexion encontrado...")
                    WriteToLog("Intentando reconectar, espere un momento...")
                    ' btnStop_Click stamps LastDisconnected with today's date; the reconnect is not
                    ' the day's disconnect, so the stamp is put back for TProcess_Tick.
                    Dim KeepDisconnected As DateTime = LastDisconnected
                    btnStop_Click(Nothing, Nothing)
                    LastDisconnected = KeepDisconnected
                    ' This runs while Occupied is still 1. A successful reconnect re-enables the
                    ' watcher and stamps LastConnected, but nothing is synced until the next pass.
                    btnStart_Click(Nothing, Nothing)
                End If
            Else
                WriteToLog("Nada que hacer....")
            End If
        Else
            WriteToLog("Debe Conectar Primero al ERP....")
        End If


    End Sub

    ''' <summary>
    ''' Runs a pass on demand after confirmation. If a pass is already running, it does nothing.
    ''' </summary>
    Private Sub pLogo_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles pLogo.DoubleClick

        Dim run As String

        ' Ask the user if they want to sync all objects now.
        run = MessageBox.Show( _
                                "Desea Sincronicar Todos los Objetos Ahora?", _
                                "eSFA To ERP", _
                                MessageBoxButtons.YesNo, _
                                MessageBoxIcon.Exclamation, _
                                MessageBoxDefaultButton.Button1)

        If (run = vbYes) Then
            RunInterface()
        End If
    End Sub

    ''' <summary>
    ''' Scans all processes and restores the first one whose main window title matches exactly.
    ''' </summary>
    Private Function CheckProcess(ByVal titletext As String) As Boolean
        Dim rCheckProcess As Boolean = False
        Dim Processes As Process()
        Dim P As Process
        Processes = Process.GetProcesses()
        For Each P In Processes
            If P.MainWindowTitle = titletext Then
                rCheckProcess = True
                ShowWindow(P.MainWindowHandle, 9)  ' SW_RESTORE
                Application.DoEvents()
                Exit For
            End If
        Next
        Return rCheckProcess
    End Function
    Private Declare Function ShowWindow Lib "user32" (ByVal handle As IntPtr, ByVal nCmdShow As Integer) As Integer

    ''' <summary>
    ''' Assume a window of 07:00 to 19:30. While connected, each tick strictly inside the window
    ''' runs a pass, so a tick at exactly 07:00 does not. Once past 19:30 with no pass running, it
    ''' disconnects once, because LastDisconnected becomes today. While disconnected, it tries to
    ''' connect from 07:00 onward until a connect succeeds today.
    ''' </summary>
    Private Sub TProcess_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles TProcess.Tick

        Dim pdatetime As DateTime = DateTime.Now
        Dim sDateTime As New DateTime(pdatetime.Year, pdatetime.Month, pdatetime.Day, My.Settings.StartHour, My.Settings.StartMinute, 0)
        Dim eDateTime As New DateTime(pdatetime.Year, pdatetime.Month, pdatetime.Day, My.Settings.EndHour, My.Settings.EndMinute, 0)

        If SapConnected Then
            If pdatetime > sDateTime AndAlso pdatetime < eDateTime Then
                WriteToLog("Ejecutando por Timer (" & My.Settings.ProcessTimer & " minutos) ")
                RunInterface()
            End If
            If Not LastDisconnected = (New DateTime(pdatetime.Year, pdatetime.Month, pdatetime.Day)) Then
                ' si ya paso la hora fin
                If pdatetime > eDateTime And Occupied = 0 Then
                    ' Se agrega manejo desconeccion por appconfig
                    Dim cerrarenhorafinYN As String
                    cerrarenhorafinYN = System.Configuration.ConfigurationManager.AppSettings("CerrarAlDesconectar")
                    ' Only the exact, case-sensitive value "Y" closes the application. Any other
                    ' value just disconnects.
                    If Not String.IsNullOrEmpty(cerrarenhorafinYN) AndAlso cerrarenhorafinYN = "Y" Then
                        WriteToLog("Cerrando aplicacion automaticamente ...")
                        btnStop_Click(Nothing, Nothing)
                        Application.Exit()
                    Else
                        WriteToLog("Intentando desconectar automaticamente ...")
                        btnStop_Click(Nothing, Nothing)
                    End If
                End If
            End If
        Else
            If Not LastConnected = (New DateTime(pdatetime.Year, pdatetime.Month, pdatetime.Day)) Then
                If pdatetime >= sDateTime AndAlso pdatetime < eDateTime Then
                    WriteToLog("Intentando conectar automaticamente ...")
                    btnStart_Click(Nothing, Nothing)
                End If
            End If
        End If

    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click

        ' Drops the last two "/"-separated segments of a fixed sample, turning "a/b/c/d" into
        ' "a/b". The result is discarded, and no state changes.
        Dim prueba As String = "CAN/FE8-166/B-49428675 BANRURAL/26-04-2019-03-05-2019/EFECTIVO"
        Dim trimmed As String = prueba.Substring(0, prueba.LastIndexOf("/"))
        trimmed = trimmed.Substring(0, trimmed.LastIndexOf("/"))


    End Sub


    Private Sub TAutostart_Tick(sender As Object, e As EventArgs) Handles TAutostart.Tick
        ' Disabled first, so this handler runs only once per application start.
        TAutostart.Enabled = False
        If Not SapConnected Then
            AutoRun = True
            WriteToLog("Iniciando automaticamente ...")
            btnStart_Click(Nothing, Nothing)
        End If

    End Sub

    Protected Overrides ReadOnly Property CreateParams() As System.Windows.Forms.CreateParams
        Get
            Dim cp As System.Windows.Forms.CreateParams = MyBase.CreateParams
            ' Adds one window class style bit to the base parameters before the window is created.
            cp.ClassStyle = cp.ClassStyle Or &H200
            Return cp
        End Get
    End Property

End Class
