Imports System.Reflection

''' <summary>
''' Drives frmSSD's prefetch, memory and NTFS controls, checks the values they write under
''' LocalMachine, and checks that GetSettingsFromReg reads those values back into the controls.
''' </summary>
Public Class RegistryTweakTests

    Const Prefetch As String = "SYSTEM\CurrentControlSet\Control\Session Manager\Memory Management\PrefetchParameters"
    Const MemoryManagement As String = "SYSTEM\CurrentControlSet\Control\Session Manager\Memory Management"
    Const FileSystem As String = "SYSTEM\CurrentControlSet\Control\FileSystem"

    <Fact>
    Public Sub PrefetcherAndSuperfetchListsWriteTheChosenEntry()
        Using Form As frmSSD = ShowForm()
            ' Selecting an entry writes its value at once, with no separate save step; here the
            ' Prefetcher list's fifth entry writes 5.
            Form.ddbSuperfetch.SelectedIndex = 1
            Form.ddbPrefetcher.SelectedIndex = 4
            Assert.Equal({1, 5}, {RegistryValue(Prefetch, "EnableSuperfetch"), RegistryValue(Prefetch, "EnablePrefetcher")})
            ' After Superfetch moves to index 0, rereading maps the stored 5 back to the
            ' Experimental entry, and the Superfetch list stays at 0.
            Form.ddbSuperfetch.SelectedIndex = 0
            Form.GetSettingsFromReg()
            Assert.Equal("Experimental", Form.ddbPrefetcher.Text)
            Assert.Equal(0, Form.ddbSuperfetch.SelectedIndex)
            ' Both lists go back to index 3, the selection a fresh form shows in StartTests, so
            ' later tests begin from the same registry values.
            Form.ddbSuperfetch.SelectedIndex = 3
            Form.ddbPrefetcher.SelectedIndex = 3
        End Using
    End Sub

    <Fact>
    Public Sub TweakBoxesWriteTheirValuesAndReadThemBack()
        Using Form As frmSSD = ShowForm()
            ' Each tuple holds the box, key, value name, value written when ticked and value
            ' written when unticked; LargeSystemCache and the two NtfsDisable boxes write 0 when
            ' ticked, and NtfsMemoryUsage writes 1 or 2.
            For Each Tweak In {Tuple.Create(Form.chkBootTracing, Prefetch, "EnableBootTrace", 1, 0), _
                               Tuple.Create(Form.chkclearPageFilesAtShutdown, MemoryManagement, "ClearPageFileAtShutdown", 1, 0), _
                               Tuple.Create(Form.chkLargeSystemCache, MemoryManagement, "LargeSystemCache", 0, 1), _
                               Tuple.Create(Form.chkNtfsMemoryUsage, FileSystem, "NtfsMemoryUsage", 1, 2), _
                               Tuple.Create(Form.chkNtfsDisable8dot3NameCreation, FileSystem, "NtfsDisable8dot3NameCreation", 0, 1), _
                               Tuple.Create(Form.chkNtfsDisableLastAccessUpdate, FileSystem, "NtfsDisableLastAccessUpdate", 0, 1)}
                Dim WasTicked As Boolean = Tweak.Item1.Checked
                ' Switching to the opposite state and then back leaves the box and its registry
                ' value as the test found them.
                For Each Ticked As Boolean In {Not WasTicked, WasTicked}
                    Tweak.Item1.Checked = Ticked
                    Assert.Equal(If(Ticked, Tweak.Item4, Tweak.Item5), RegistryValue(Tweak.Item2, Tweak.Item3))
                    ' Rereading must not flip the box, so each written value has to map back to
                    ' the same tick.
                    Form.GetSettingsFromReg()
                    Assert.Equal(Ticked, Tweak.Item1.Checked)
                Next
            Next
        End Using
    End Sub

    <Fact>
    Public Sub AutoTweakAndRestoreDefaultsSetEveryEnabledSetting()
        Using Form As frmSSD = ShowForm()
            ' Answered replies No to every message box the click raises; only the last text, the
            ' reboot request, is checked.
            Dim Boxes As List(Of String) = Answered(AddressOf Form.cmdAutoTweak.PerformClick)
            Assert.Equal("Please Reboot the Computer for changes to take effect.", Boxes.Last())
            ' In TweakValues order, Auto Tweak writes 0 for both fetch settings and 2 for
            ' NtfsMemoryUsage.
            Assert.Equal({0, 0, 0, 1, 2, 1, 1, 0}, TweakValues())
            Assert.Equal({False, False, False, False, False, True}, {Form.chkLargeSystemCache.Checked, Form.chkNtfsMemoryUsage.Checked, _
                Form.chkNtfsDisable8dot3NameCreation.Checked, Form.chkNtfsDisableLastAccessUpdate.Checked, Form.chkclearPageFilesAtShutdown.Checked, Form.chkIndexService.Checked})
            Boxes = Answered(AddressOf Form.cmdDefault.PerformClick)
            Assert.Equal("Please Reboot the Computer for changes to take effect.", Boxes.Last())
            ' Restore Defaults writes 3 back to both fetch settings, the start state the other
            ' tests expect.
            Assert.Equal({3, 3, 0, 0, 1, 0, 0, 0}, TweakValues())
        End Using
    End Sub

    <Fact>
    Public Sub ReadingWritesNothingAndFaultsAreShownInTheStatusBar()
        ' The key is opened writable outside the form so the test can plant values that the form's
        ' own lists cannot produce.
        Dim PrefetchKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(Prefetch, True)
        Using Form As frmSSD = ShowForm()
            PrefetchKey.SetValue("EnablePrefetcher", 4)
            Form.GetSettingsFromReg()
            Assert.Equal("Experimental", Form.ddbPrefetcher.Text)
            ' Reading the registry must leave the planted 4 unchanged.
            Assert.Equal(4, PrefetchKey.GetValue("EnablePrefetcher"))

            ' The value 6 matches no list entry, so GetSettingsFromReg reports it in the status
            ' bar and the list keeps its earlier Experimental selection.
            PrefetchKey.SetValue("EnablePrefetcher", 6)
            Form.GetSettingsFromReg()
            Assert.Equal("PrefetchBox Error: 6", Form.lblToolbarStatus.Text)
            Assert.Equal("Experimental", Form.ddbPrefetcher.Text)

            ' SaveValueDWORD is private, so it is reached through reflection; for a key that does
            ' not exist, it reports the failure in the status bar instead of throwing.
            GetType(frmSSD).GetMethod("SaveValueDWORD", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Form, {"SYSTEM\NoSuchKey", "NoSuchValue", 1})
            Assert.StartsWith("Error: 'SaveValueDWORD (NoSuchValue)", Form.lblToolbarStatus.Text)
        End Using
        ' Puts 3 back after the form is disposed, so later tests read the usual start state.
        PrefetchKey.SetValue("EnablePrefetcher", 3)
    End Sub

    ''' <summary>
    ''' Reads the eight values in a fixed order for the array comparisons in the Auto Tweak test.
    ''' </summary>
    Private Function TweakValues() As Object()
        Return {RegistryValue(Prefetch, "EnablePrefetcher"), RegistryValue(Prefetch, "EnableSuperfetch"), RegistryValue(MemoryManagement, "ClearPageFileAtShutdown"), _
            RegistryValue(MemoryManagement, "LargeSystemCache"), RegistryValue(FileSystem, "NtfsMemoryUsage"), RegistryValue(FileSystem, "NtfsDisable8dot3NameCreation"), _
            RegistryValue(FileSystem, "NtfsDisableLastAccessUpdate"), RegistryValue(Prefetch, "EnableBootTrace")}
    End Function
End Class
