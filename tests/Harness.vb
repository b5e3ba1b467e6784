Imports System.Reflection

'The forms share one registry stand-in and one message loop: one test at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Friend Module Harness

    'The working copy of the registry stand-in, as tests/run sets it; the other stand-ins keep their state beside it.
    Friend ReadOnly RegistryFolder As String = Environment.GetEnvironmentVariable("MONO_REGISTRY_PATH")

    Friend Function ShowForm() As frmSSD
        Dim Form As New frmSSD
        Form.Show()
        Application.DoEvents()
        Return Form
    End Function

    'Runs Action, answering each message box that it raises with Reply; gives the boxes' texts.
    Friend Function Answered(ByVal Action As Action, Optional ByVal Reply As DialogResult = DialogResult.No) As List(Of String)
        Dim Texts As New List(Of String)
        Dim Boxes As New HashSet(Of Form)
        Dim BoxTimer As New Timer With {.Interval = 50}
        AddHandler BoxTimer.Tick, Sub()
                                      For Each Box As Form In Application.OpenForms.Cast(Of Form).ToList()
                                          If Box.GetType().Name = "MessageBoxForm" AndAlso Boxes.Add(Box) Then
                                              Texts.Add(CStr(Box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Box)))
                                              Box.DialogResult = Reply
                                          End If
                                      Next
                                  End Sub
        BoxTimer.Start()
        Action()
        BoxTimer.Dispose()
        Return Texts
    End Function

    'Raises a control's event as Windows Forms does, for controls that a test cannot click or hover.
    Friend Sub Raise(ByVal Target As Control, ByVal OnEvent As String, ByVal Args As EventArgs)
        GetType(Control).GetMethod(OnEvent, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Target, {Args})
    End Sub

    Friend Function RegistryValue(ByVal KeyPath As String, ByVal ValueName As String) As Object
        Return Microsoft.Win32.Registry.LocalMachine.OpenSubKey(KeyPath).GetValue(ValueName)
    End Function

    'Waits up to ten seconds for a file that a stand-in writes to hold Expected.
    Friend Sub AssertStandInFile(ByVal RelativePath As String, ByVal Expected As String)
        Dim FilePath As String = IO.Path.Combine(RegistryFolder, RelativePath)
        Dim Content As String = ""
        Dim Deadline As Date = Now.AddSeconds(10)
        Do
            Application.DoEvents()
            If IO.File.Exists(FilePath) Then Content = IO.File.ReadAllText(FilePath)
            If Content.Contains(Expected) OrElse Now > Deadline Then Exit Do
            Threading.Thread.Sleep(50)
        Loop
        Assert.Contains(Expected, Content)
    End Sub

    'The Start value that the sc.exe stand-in recorded for a service.
    Friend Sub AssertServiceStart(ByVal ServiceName As String, ByVal Expected As Integer)
        AssertStandInFile("LocalMachine/system/currentcontrolset/services/" & ServiceName.ToLower() & "/values.xml", "type=""int"">" & Expected & "<")
    End Sub
End Module
