Imports System.IO
Imports System.Threading.Tasks
Imports Xunit

' One test a job of shared/JOBS.md, then the rules the jobs rest on.
Public Class JobTests
    Inherits FormTest

    ''' <summary>
    ''' Matches ConnectErp's success text when the DIdbName setting names the ERPCompany folder the
    ''' base class creates; since InterfaceLog lists newest first, this line sits above the messages
    ''' the form logged before connecting.
    ''' </summary>
    Private Const Connected As String = "[0] Connected to ERP company ERPCompany"

    <Fact>
    Public Sub StartShowsTitleWatchedFolderAndBuildDate()
        ' The expected title joins the ERP company folder, the eSFA folder and the sync token list
        ' with " - ".
        Assert.Equal("eSFA to ERP - ERPCompany - eSFADocs - TI,CLI,INV,DEP,PYM,ORD,CN,NC,QT,REC,TRA", Form.Text)
        Assert.Equal("eSFADocs", Form.txtWatching.Text)
        ' The build date is the form assembly's last write time, day first and to the minute.
        Assert.Equal(File.GetLastWriteTime(GetType(eSFA_to_ERP.FrmMain).Assembly.Location).ToString("dd-MM-yyyy HH:mm"), Form.lblDateTime.Text)
    End Sub

    <Fact>
    Public Sub AutostartConnectsAndCloseThenExitsWithoutAsking()
        ' Tick calls the timer's OnTick directly, so no interval is waited for; read bottom-up,
        ' the log shows the autostart notice, then the connect notice, then the connector's
        ' result.
        Tick(Form.TAutostart)
        Assert.Equal({Connected, "Conectando a SAP espere un momento...", "Iniciando automaticamente ..."}, InterfaceLog)
        Assert.False(Form.TAutostart.Enabled)

        ' Closing disconnects without a prompt, and DisconnectErp's report reaches the connector's
        ' file log through AddToLog as its last line.
        Form.btnClose.PerformClick()
        Assert.False(Form.Visible)
        Assert.EndsWith("Disconnected from ERP company ERPCompany", ConnectorLog.Last())
    End Sub

    ' The connector's message raised inside ConnectErp shows, and the connect holds.
    <Fact>
    Public Sub StartInterfaceConnectsAndWatches()
        ' Connected lies above the form's own "Conectando" line, so the ToLs raised inside
        ' ConnectErp is logged while ConnectErp is still running.
        Form.btnStart.PerformClick()
        Assert.Equal({Connected, "Conectando a SAP espere un momento..."}, InterfaceLog)
        Assert.False(Form.btnStart.Enabled)
        Assert.True(Form.Watchfolder.EnableRaisingEvents)
    End Sub

    <Fact>
    Public Sub StartInterfaceThatFailsEnablesStartAgain()
        ' With the ERP folder gone, ConnectErp takes its "[-1]" branch, whose text ends in a full
        ' path, so only the start is compared.
        Directory.Delete(Erp)
        Form.btnStart.PerformClick()
        Assert.StartsWith("[-1] ERP company folder not found", InterfaceLog(0))
        Assert.True(Form.btnStart.Enabled)
        Assert.False(Form.Watchfolder.EnableRaisingEvents)
    End Sub

    <Fact>
    Public Sub StopInterfaceDisconnectsAndStopsWatching()
        Form.btnStart.PerformClick()
        Form.btnStop.PerformClick()
        Assert.True(Form.btnStart.Enabled)
        Assert.False(Form.Watchfolder.EnableRaisingEvents)

        ' Once stopped, RunInterface refuses to sync, and the document stays in the eSFA folder.
        Doc("INV-1.txt")
        Form.RunInterface()
        Assert.Equal("Debe Conectar Primero al ERP....", InterfaceLog(0))
        Assert.Equal({"INV-1.txt"}, Names(Esfa))
    End Sub

    <Fact>
    Public Sub NewFileInWatchedFolderRunsTheSync()
        Form.btnStart.PerformClick()
        ' The watcher's event comes on another thread, so WaitFor pumps the form's messages for up
        ' to ten seconds until the run ends.
        Doc("INV-1.txt")
        WaitFor(Function() WatchLog.Contains("Interface Finished"))
        Assert.Equal({"Interface Finished", "running Interface", "Archivo " & Path.Combine("eSFADocs", "INV-1.txt") & " fue procesado"}, WatchLog)
        Assert.Equal({"INV-1.txt"}, Names(Erp))
        Assert.Equal("All Sync Done", InterfaceLog(0))
    End Sub

    ' Every step runs, in the code's order whatever SyncParam's order, and only for its tokens;
    ' each document the connector sends shows in the Interface Log.
    <Fact>
    Public Sub SyncRunSendsTheListedKindsInTheFixedOrder()
        ' SyncParam lists the tokens in reverse and leaves out ORD, so of the eleven documents
        ' only ORD-1.txt stays and ten reach the ERP folder.
        SetSetting("SyncParam", "TRA,REC,QT,NC,CN,PYM,DEP,INV,CLI,TI")
        For Each Token In {"TI", "CLI", "INV", "DEP", "PYM", "ORD", "CN", "NC", "QT", "REC", "TRA"}
            Doc(Token & "-1.txt")
        Next
        Form.btnStart.PerformClick()
        Form.RunInterface()

        Assert.Equal({"ORD-1.txt"}, Names(Esfa))
        Assert.Equal(10, Names(Erp).Length)
        Dim Log As List(Of String) = InterfaceLog
        ' Reversed to oldest first, so the step messages can be compared in the order they ran.
        Log.Reverse()
        Assert.Equal({"Enviando Traslados de inventario Pendientes...", "Procesando Clientes Nuevos...",
                      "Enviando Facturas Pendientes...", "Procesando depósitos...", "Procesando pagos reenviados...",
                      "Procesando notas de crédito...", "Enviando Notas de credito Pendientes...",
                      "Procesando Cotizaciones de ventas...", "Procesando reconciliaciones...", "Procesando Transferencias..."},
                     Log.Where(Function(Line) Line.StartsWith("Enviando") OrElse Line.StartsWith("Procesando")))
        Assert.Contains("Invoice INV-1.txt sent to ERP company ERPCompany", Log)
        Assert.Equal("All Sync Done", Log.Last())
    End Sub

    ' A connector call that throws ends that run, and later runs still sync.
    <Fact>
    Public Sub SyncRunThatThrowsDoesNotStopLaterRuns()
        Doc("INV-1.txt")
        Form.btnStart.PerformClick()
        ' The handler runs after the form's and throws on the Invoice report, which Send raises
        ' only after File.Move. INV-1.txt is therefore already moved when the exception leaves
        ' RunInterface.
        OnConnectorMessage(Sub(Message) If Message.StartsWith("Invoice") Then Throw New TimeoutException("ERP no responde"))
        Assert.Throws(Of TimeoutException)(Sub() Form.RunInterface())
        Assert.True(Form.TProcess.Enabled)

        Doc("CLI-2.txt")
        ' The next run still syncs CLI-2.txt, which is why both files end up in the ERP folder.
        Form.RunInterface()
        Assert.Equal({"CLI-2.txt", "INV-1.txt"}, Names(Erp))
    End Sub

    <Fact>
    Public Sub SyncRunWithNothingPendingForSyncParamDoesNothing()
        ' SomethingToDo finds only the token ORD, and "INV".Contains("ORD") is false, so the run
        ' stops before any step.
        SetSetting("SyncParam", "INV")
        Doc("ORD-1.txt")
        Form.btnStart.PerformClick()
        Form.RunInterface()
        Assert.Equal("Nada que hacer....", InterfaceLog(0))
        Assert.Equal({"ORD-1.txt"}, Names(Esfa))
    End Sub

    ' The reconnect after a lost connection is not the day's disconnect: past the end time the
    ' timer still disconnects.
    <Fact>
    Public Sub LostConnectionReconnectsAndTheDaysDisconnectStillComes()
        Doc("INV-1.txt")
        Form.btnStart.PerformClick()
        ' The form still holds a connection, but CheckConnection fails once the folder is gone.
        ' The handler recreates the folder when the form disconnects, so the reconnect's
        ' ConnectErp succeeds.
        Directory.Delete(Erp)
        OnConnectorMessage(Sub(Message) If Message.StartsWith("Disconnected") Then Directory.CreateDirectory(Erp))
        Form.RunInterface()
        Assert.Equal({Connected, "Conectando a SAP espere un momento...", "Disconnected from ERP company ERPCompany",
                      "Intentando reconectar, espere un momento...", "Problema con la conexion encontrado..."}, InterfaceLog.Take(5))
        Assert.False(Form.btnStart.Enabled)

        ' A window of 0:00 to 0:00 puts the current time past the end, so the next tick
        ' disconnects even though the form has just reconnected.
        SetWindow(0, 0, 0, 0)
        Tick(Form.TProcess)
        Assert.Equal({"Disconnected from ERP company ERPCompany", "Intentando desconectar automaticamente ..."}, InterfaceLog.Take(2))
        Assert.True(Form.btnStart.Enabled)
    End Sub

    <Fact>
    Public Sub TimerConnectsThenSyncsInsideTheWindow()
        ' With the default window, the first tick connects and the second, with a document
        ' pending, syncs it.
        Tick(Form.TProcess)
        Assert.Equal({Connected, "Conectando a SAP espere un momento...", "Intentando conectar automaticamente ..."}, InterfaceLog)

        Doc("INV-1.txt")
        Tick(Form.TProcess)
        Assert.Contains("Ejecutando por Timer (5 minutos) ", InterfaceLog)
        Assert.Equal({"INV-1.txt"}, Names(Erp))
        Assert.False(Form.btnStart.Enabled)
    End Sub

    ' Outside the window, and after a connect earlier today, the timer does not connect.
    <Fact>
    Public Sub TimerDoesNotConnectOutsideTheWindowNorTwiceADay()
        ' With this window the tick neither connects nor logs anything.
        SetWindow(23, 59, 0, 0)
        Tick(Form.TProcess)
        Assert.Empty(InterfaceLog)

        SetWindow(0, 0, 23, 59)
        ' The manual connect earlier today is enough to keep the next tick from connecting again
        ' after the stop.
        Form.btnStart.PerformClick()
        Form.btnStop.PerformClick()
        Tick(Form.TProcess)
        Assert.DoesNotContain("Intentando conectar automaticamente ...", InterfaceLog)
        Assert.True(Form.btnStart.Enabled)
    End Sub

    <Fact>
    Public Sub TimerPastTheEndClosesTheProgramWhenCerrarAlDesconectarIsY()
        ' SetAppSetting rewrites the test host's config file, which outlives the Work folder, so
        ' the Finally block puts "N" back for later tests.
        SetAppSetting("CerrarAlDesconectar", "Y")
        Try
            Form.btnStart.PerformClick()
            SetWindow(0, 0, 0, 0)
            Tick(Form.TProcess)
            Assert.False(Form.Visible)
            Assert.Contains(ConnectorLog, Function(Line) Line.EndsWith("Cerrando aplicacion automaticamente ..."))
        Finally
            SetAppSetting("CerrarAlDesconectar", "N")
        End Try
    End Sub

    ' What the connector raises on another thread reaches the Interface Log, and each Interface
    ' Log line reaches the connector's AddToLog.
    <Fact>
    Public Sub ConnectorMessagesFromAnyThreadReachBothLogs()
        ' ToLs is called from a pool thread. WaitFor pumps the form's thread so that any call
        ' handed to it can finish, and a null exception shows the cross-thread call did not fail.
        Dim Raise As Task = Task.Run(Sub() Form.ToLs("Mensaje del conector", EventArgs.Empty))
        WaitFor(Function() Raise.IsCompleted)
        Assert.Null(Raise.Exception)
        Assert.Equal({"Mensaje del conector"}, InterfaceLog)
        Assert.EndsWith("Mensaje del conector", ConnectorLog.Last())
    End Sub

    <Fact>
    Public Sub LogsAreClearedAtMaxListItemsNewestOnTop()
        ' Four runs without a connection would leave eight Watch Log lines and four Interface Log
        ' lines. Only the last run's lines remain, so each list is emptied at MaxListItems rather
        ' than trimmed.
        SetSetting("MaxListItems", 3)
        For Run = 1 To 4
            Form.RunInterface()
        Next
        Assert.Equal({"Interface Finished", "running Interface"}, WatchLog)
        Assert.Equal({"Debe Conectar Primero al ERP...."}, InterfaceLog)
    End Sub

End Class
