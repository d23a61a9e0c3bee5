' STAND-IN for the ERP connector. The real connector joins the ERP company through its DI API and
' the eSFA database, neither of which can be had here. This one keeps both as folders: the ERP
' company is the folder named by appSetting DIdbName, the eSFA database the folder named by
' appSetting eSFADB (relative to the current folder, or absolute). A pending eSFA document is a
' file in the eSFA folder whose name starts with its kind's token and a dash (INV-1001.txt); each
' sync step moves its own kinds of documents into the ERP folder and reports each one.
Imports System.Configuration
Imports System.IO

Public Class ErpConnector
    Implements [cInt].IIImplementation

    Public Event ToLs As EventHandler Implements [cInt].IIImplementation.ToLs

    Private Connected As Boolean

    Private ReadOnly Property ErpFolder As String
        Get
            Return ConfigurationSettings.AppSettings("DIdbName")
        End Get
    End Property

    Private ReadOnly Property EsfaFolder As String
        Get
            Return ConfigurationSettings.AppSettings("eSFADB")
        End Get
    End Property

    Private Sub Report(ByVal Message As String)
        RaiseEvent ToLs(Message, EventArgs.Empty)
    End Sub

    Public Function ConnectErp() As String Implements [cInt].IIImplementation.ConnectErp
        Dim Result As String
        If Directory.Exists(ErpFolder) Then
            Connected = True
            Result = "[0] Connected to ERP company " & ErpFolder
        Else
            Result = "[-1] ERP company folder not found: " & Path.GetFullPath(ErpFolder)
        End If
        Report(Result)
        Return Result
    End Function

    Public Sub DisconnectErp() Implements [cInt].IIImplementation.DisconnectErp
        Connected = False
        Report("Disconnected from ERP company " & ErpFolder)
    End Sub

    Public Sub AddToLog(ByVal Line As String) Implements [cInt].IIImplementation.AddToLog
        File.AppendAllText("ErpConnector.log", Format(Now, "yyyy-MM-dd HH:mm:ss ") & Line & Environment.NewLine)
    End Sub

    Public Function IsErpConnected() As Boolean Implements [cInt].IIImplementation.IsErpConnected
        Return Connected
    End Function

    Public Function CheckConnection() As Boolean Implements [cInt].IIImplementation.CheckConnection
        Return Connected AndAlso Directory.Exists(ErpFolder)
    End Function

    ' Tokens are matched in SyncParam as substrings, as FrmMain.SyncAll matches them.
    Public Function SomethingToDo(ByVal SyncParam As String) As Boolean Implements [cInt].IIImplementation.SomethingToDo
        For Each Document In PendingDocuments()
            Dim Token As String = TokenOf(Document)
            If Token <> "" AndAlso SyncParam.Contains(Token) Then Return True
        Next
        Return False
    End Function

    Private Function PendingDocuments() As String()
        If Not Directory.Exists(EsfaFolder) Then Return New String() {}
        Return Directory.GetFiles(EsfaFolder)
    End Function

    Private Function TokenOf(ByVal Document As String) As String
        Dim Name As String = Path.GetFileName(Document)
        Dim Dash As Integer = Name.IndexOf("-"c)
        If Dash < 1 Then Return ""
        Return Name.Substring(0, Dash)
    End Function

    Private Sub Send(ByVal Kind As String, ByVal ParamArray Tokens() As String)
        For Each Document In PendingDocuments()
            If Array.IndexOf(Tokens, TokenOf(Document)) < 0 Then Continue For
            Dim Name As String = Path.GetFileName(Document)
            Try
                File.Move(Document, Path.Combine(ErpFolder, Name))
                Report(Kind & " " & Name & " sent to ERP company " & ErpFolder)
            Catch ex As IOException
                Report(Kind & " " & Name & " not sent: " & ex.Message)
            End Try
        Next
    End Sub

    Public Sub SyncInventoryTranfers() Implements [cInt].IIImplementation.SyncInventoryTranfers
        Send("Inventory transfer", "TI", "TRA")
    End Sub

    Public Sub SyncBusinessPartners() Implements [cInt].IIImplementation.SyncBusinessPartners
        Send("Business partner", "CLI")
    End Sub

    Public Sub SyncInvoices() Implements [cInt].IIImplementation.SyncInvoices
        Send("Invoice", "INV")
    End Sub

    Public Sub SyncPayments() Implements [cInt].IIImplementation.SyncPayments
        Send("Deposit", "DEP")
    End Sub

    Public Sub SyncResentPayments() Implements [cInt].IIImplementation.SyncResentPayments
        Send("Resent payment", "PYM")
    End Sub

    Public Sub SyncSalesOrders() Implements [cInt].IIImplementation.SyncSalesOrders
        Send("Sales order", "ORD")
    End Sub

    Public Sub SyncCreditNotes() Implements [cInt].IIImplementation.SyncCreditNotes
        Send("Credit note", "CN", "NC")
    End Sub

    Public Sub SyncSalesQuotations() Implements [cInt].IIImplementation.SyncSalesQuotations
        Send("Sales quotation", "QT")
    End Sub

    Public Sub SyncIntReconciliation() Implements [cInt].IIImplementation.SyncIntReconciliation
        Send("Reconciliation", "REC")
    End Sub

End Class
