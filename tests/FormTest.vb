Imports System.Configuration
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports eSFA_to_ERP
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Each test starts FrmMain as the program does, with the program's config and the stand-in
' connector, in a new folder that holds the ERP company and eSFA folders the config names.
Public MustInherit Class FormTest
    Implements IDisposable

    Protected ReadOnly Work As String = Path.Combine(Path.GetTempPath(), "eSFAtoERP-" & Guid.NewGuid().ToString("N"))
    Protected ReadOnly Erp As String = Path.Combine(Work, "ERPCompany")
    Protected ReadOnly Esfa As String = Path.Combine(Work, "eSFADocs")
    Friend ReadOnly Form As FrmMain

    Protected Sub New()
        Directory.CreateDirectory(Erp)
        Directory.CreateDirectory(Esfa)
        Directory.SetCurrentDirectory(Work)
        Form = New FrmMain()
        Form.Show()
        Application.DoEvents()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not Form.IsDisposed Then Form.Close()
        Form.Dispose()
        eSFA_to_ERP.My.MySettings.Default.Reload()
        Directory.SetCurrentDirectory(Path.GetTempPath())
        Directory.Delete(Work, True)
    End Sub

    ' Settings go through My.Settings' indexer.
    Protected Shared Sub SetSetting(ByVal Name As String, ByVal Value As Object)
        eSFA_to_ERP.My.MySettings.Default(Name) = Value
    End Sub

    Protected Shared Sub SetWindow(ByVal StartHour As Integer, ByVal StartMinute As Integer, ByVal EndHour As Integer, ByVal EndMinute As Integer)
        SetSetting("StartHour", StartHour)
        SetSetting("StartMinute", StartMinute)
        SetSetting("EndHour", EndHour)
        SetSetting("EndMinute", EndMinute)
    End Sub

    ' appSettings are read-only in memory: the test's config file is changed and read again.
    Protected Shared Sub SetAppSetting(ByVal Key As String, ByVal Value As String)
        Dim Map As New ExeConfigurationFileMap With {.ExeConfigFilename = AppDomain.CurrentDomain.SetupInformation.ConfigurationFile}
        Dim Config As Configuration = ConfigurationManager.OpenMappedExeConfiguration(Map, ConfigurationUserLevel.None)
        Config.AppSettings.Settings(Key).Value = Value
        Config.Save()
        ConfigurationManager.RefreshSection("appSettings")
        ' Mono's RefreshSection does nothing: its cached configuration is dropped to be read again.
        Dim System As Object = GetType(ConfigurationManager).GetField("configSystem", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
        Dim Cache As FieldInfo = System.GetType().GetField("cfg", BindingFlags.NonPublic Or BindingFlags.Instance)
        If Cache IsNot Nothing Then Cache.SetValue(System, Nothing)
    End Sub

    ' A log line is "yyyy-MM-dd HH:mm:ss| " and the message; the newest comes first.
    Private Shared Function Messages(ByVal List As ListBox) As List(Of String)
        Return List.Items.Cast(Of String)().Select(Function(Line) Line.Substring(21)).ToList()
    End Function

    Protected ReadOnly Property InterfaceLog As List(Of String)
        Get
            Return Messages(Form.lstLog)
        End Get
    End Property

    Protected ReadOnly Property WatchLog As List(Of String)
        Get
            Return Messages(Form.lstWatchLog)
        End Get
    End Property

    Protected ReadOnly Property ConnectorLog As String()
        Get
            Return File.ReadAllLines(Path.Combine(Work, "ErpConnector.log"))
        End Get
    End Property

    Protected Sub Doc(ByVal Name As String)
        File.WriteAllText(Path.Combine(Esfa, Name), Name)
    End Sub

    Protected Shared Function Names(ByVal Folder As String) As String()
        Return Directory.GetFiles(Folder).Select(Function(F) Path.GetFileName(F)).OrderBy(Function(F) F).ToArray()
    End Function

    ' What the timer does when its interval runs out.
    Protected Shared Sub Tick(ByVal Timer As Timer)
        GetType(Timer).GetMethod("OnTick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Timer, New Object() {EventArgs.Empty})
    End Sub

    ' Runs Action on each message that the connector the form loaded raises, after the form.
    Protected Sub OnConnectorMessage(ByVal Action As Action(Of String))
        Dim Impl = CType(GetType(FrmMain).GetField("Impl", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Form), [cInt].IIImplementation)
        AddHandler Impl.ToLs, Sub(Sender, E) Action(Sender.ToString())
    End Sub

    ' Lets the form's thread handle what other threads hand it, until Condition holds.
    Protected Shared Sub WaitFor(ByVal Condition As Func(Of Boolean))
        Dim Limit As DateTime = DateTime.Now.AddSeconds(10)
        While Not Condition() AndAlso DateTime.Now < Limit
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
        Assert.True(Condition())
    End Sub

End Class
