' The contract between FrmMain and an ERP connector DLL. The program loads the connector named by
' My.Settings.ImplDll / ImplTypeName at run time and drives it only through these members.
Public Interface IIImplementation

    ' Raised with the message as the sender; FrmMain shows it in the Interface Log.
    Event ToLs As EventHandler

    ' Returns a result starting "[0]" when connected.
    Function ConnectErp() As String
    Sub DisconnectErp()
    Sub AddToLog(ByVal Line As String)
    Function IsErpConnected() As Boolean
    Function SomethingToDo(ByVal SyncParam As String) As Boolean
    Function CheckConnection() As Boolean

    Sub SyncInventoryTranfers()
    Sub SyncBusinessPartners()
    Sub SyncInvoices()
    Sub SyncPayments()
    Sub SyncResentPayments()
    Sub SyncSalesOrders()
    Sub SyncCreditNotes()
    Sub SyncSalesQuotations()
    Sub SyncIntReconciliation()

End Interface
