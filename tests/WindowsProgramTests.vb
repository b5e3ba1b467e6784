''' <summary>
''' Checks frmSSD controls that act through Windows programs by the effects those programs leave.
''' Service boxes must record a Start value of 2 when ticked and 4 when unticked. The TRIM box sets
''' DisableDeleteNotify and F9 reports it, while the hibernation box runs powercfg and stores
''' HibSetup. A missing UxSms key disables its box, and a wrong unlock code is refused yet saved.
''' The RAM, restore and exit controls show their texts. Answered replies to message boxes and
''' returns their texts, Raise calls protected On handlers, and AssertStandInFile polls for written
''' files. Settings are switched and then put back, and deleted service keys are recreated, so later
''' tests start alike.
''' </summary>
Public Class WindowsProgramTests

    <Fact>
    Public Sub ServiceBoxesSwitchTheirServicesThroughSc()
        Using Form As frmSSD = ShowForm()
            Assert.False(Form.chkXPIndexService.Enabled Or Form.chkXPSystemRestore.Enabled)
            Form.chkIndexService.CheckState = CheckState.Unchecked
            Assert.Equal("Service: WSearch set to disabled", Form.lblToolbarStatus.Text)
            AssertServiceStart("WSearch", 4)
            Form.chkIndexService.CheckState = CheckState.Checked
            AssertServiceStart("WSearch", 2)
            For Each Service In {Tuple.Create(Form.chkServiceApplicationExperience, "AeLookupSvc"), Tuple.Create(Form.chkServiceUxSms, "UxSms"), _
                                 Tuple.Create(Form.chkServiceTabletPC, "TabletInputService"), Tuple.Create(Form.chkServicesThemes, "Themes"), _
                                 Tuple.Create(Form.chkServiceWebClient, "WebClient")}
                For Each State As CheckState In {If(Service.Item1.Checked, CheckState.Unchecked, CheckState.Checked), Service.Item1.CheckState}
                    Service.Item1.CheckState = State
                    AssertServiceStart(Service.Item2, If(State = CheckState.Checked, 2, 4))
                Next
            Next
        End Using
        Microsoft.Win32.Registry.LocalMachine.DeleteSubKeyTree("SYSTEM\CurrentControlSet\Services\UxSms")
        Using Form As frmSSD = ShowForm()
            Assert.Equal({False, True}, {Form.chkServiceUxSms.Enabled, Form.chkServicesThemes.Checked})
        End Using
        For Each ServiceName As String In {"CiSvc", "srservice", "UxSms"}
            With Microsoft.Win32.Registry.LocalMachine.CreateSubKey("SYSTEM\CurrentControlSet\Services\" & ServiceName)
                .SetValue("Start", 2)
                .Flush()
            End With
        Next
        Using Form As frmSSD = ShowForm()
            Form.chkXPIndexService.CheckState = CheckState.Unchecked
            Form.chkXPSystemRestore.CheckState = CheckState.Unchecked
            AssertServiceStart("CiSvc", 4)
            AssertServiceStart("srservice", 4)
        End Using
    End Sub

    <Fact>
    Public Sub F9ReportsTrimAndTheBoxSetsIt()
        Dim Reminder As String = "Don't forget to Register for access to Features including TRIM Control, Windows Service Tweaking and Hibernation Control."
        Dim Form As frmSSD = ShowForm()
        Dim PressF9 As Action = Sub() Raise(Form, "OnKeyDown", New KeyEventArgs(Keys.F9))
        Using Form
            Assert.Equal({"Windows TRIM is Enabled", Reminder}, Answered(PressF9))
            Form.chkAdvancedTRIMDisable.Checked = True
            AssertStandInFile("../DisableDeleteNotify", "1")
            Assert.Equal({"Windows TRIM is Disabled", Reminder}, Answered(PressF9))
        End Using
        Form = ShowForm()
        Using Form
            Assert.True(Form.chkAdvancedTRIMDisable.Checked)
            Process.Start("cmd.exe", "/c fsutil behavior set DisableDeleteNotify 2").WaitForExit()
            Assert.Equal({"TRIM could not be detected.", Reminder}, Answered(PressF9))
            Form.chkAdvancedTRIMDisable.Checked = False
            AssertStandInFile("../DisableDeleteNotify", "0")
        End Using
    End Sub

    <Fact>
    Public Sub HibernationBoxRunsPowercfgAndKeepsHibSetup()
        Using Form As frmSSD = ShowForm()
            Form.chkAdvancedWHibernation.Checked = False
            Assert.Equal("Hibernation set to Off", Form.lblToolbarStatus.Text)
            AssertStandInFile("../Hibernation", "off")
            Assert.Equal("False", GetSetting("SSDMan", "Settings", "HibSetup"))
            Form.chkAdvancedWHibernation.Checked = True
            AssertStandInFile("../Hibernation", "on")
            Assert.Equal("True", GetSetting("SSDMan", "Settings", "HibSetup"))
        End Using
    End Sub

    <Fact>
    Public Sub WrongUnlockCodeIsRefusedAndKept()
        Using Form As frmSSD = ShowForm()
            Form.cmdRegister.PerformClick()
            Assert.True(Form.frameRegistration.Visible)
            For Each Code As String In {"", "ABCDE-12345"}
                Form.txtRegistrationEmail.Text = "user@example.com"
                Form.txtRegistrationCode.Text = Code
                Assert.Equal({"Sorry thats the wrong unlock code for your email address."}, Answered(AddressOf Form.cmdRegistrationUnlock.PerformClick))
                Assert.False(Form.frameAdvanced.Visible)
                Assert.Equal({"user@example.com", Code}, {GetSetting("SSDMan", "Settings", "Email"), GetSetting("SSDMan", "Settings", "Code")})
            Next
        End Using
    End Sub

    <Fact>
    Public Sub RamDiskSystemRestoreAndRamBarInform()
        Using Form As frmSSD = ShowForm()
            Raise(Form.cmdRAMDisk, "OnClick", EventArgs.Empty)
            Assert.StartsWith("You can download Dataram's RAMDisk", Form.txtAbout.Text)
            Assert.Equal({"Click 'System Restore' and Untick the 'Local Disk (C:)(System)' to Disable."}, Answered(Sub() Raise(Form.cmdVistaSystemRestore, "OnClick", EventArgs.Empty)))
            AssertStandInFile("../control.log", "System Properties opens")
            Raise(Form.pbRAM, "OnMouseHover", EventArgs.Empty)
            Assert.Contains(If(New Devices.ComputerInfo().TotalPhysicalMemory / 1024 / 1024 > 3000, "enough RAM", "upgrading your RAM"), Form.lblMoreInfo.Text)
        End Using
    End Sub

    <Fact>
    Public Sub SaveAndExitClosesTheWindow()
        Dim Form As frmSSD = ShowForm()
        Assert.Equal({"If you enjoyed this handy app don't forget to show your support by registering?"}, Answered(AddressOf Form.cmdExit.PerformClick))
        Assert.True(Form.IsDisposed)
    End Sub
End Class
