Option Compare Text
Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Main settings window. Each checkbox and drop-down mirrors one registry value, service start type
''' or command-line setting. Changing a control writes the change back straight away, unless
''' DontSave is set. Hovering a control fills the side info panel with help text.
''' </summary>
Friend Class frmSSD


    ''' <summary>
    ''' Guard flag. While it is True, every handler that writes to the registry, services, power or
    ''' TRIM state returns early. It stays True from form load until GetSettingsFromReg finishes
    ''' filling the controls, so loading values into controls does not write them back.
    ''' </summary>
    Dim DontSave As Boolean

    ''' <summary>
    ''' Set only by ShowAdvanced, from the result of RegistrationTest. CheckAdvancedMode and the F9
    ''' reminder read it.
    ''' </summary>
    Dim ProVersion As Boolean
    ''' <summary>
    ''' Built once by SystemCheckup from the installed RAM, then appended to the RAM bar's hover
    ''' text.
    ''' </summary>
    Dim RAMAdvice As String

    Private Sub chkclearPageFilesAtShutdown_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles _
        chkclearPageFilesAtShutdown.MouseMove

        ' Each of these MouseMove handlers passes an index into LanguageText and shows the result
        ' in the info panel. The index must line up with the matching text entry for that
        ' checkbox.
        MoreInfoShow(LanguageText(38))

    End Sub

    Private Sub chkIndexService_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles _
        chkIndexService.MouseMove

        MoreInfoShow(LanguageText(39))

    End Sub

    Private Sub chkNtfsDisable8dot3NameCreation_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles _
        chkNtfsDisable8dot3NameCreation.MouseMove

        MoreInfoShow(LanguageText(40))

    End Sub

    Private Sub chkNtfsDisableLastAccessUpdate_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles _
        chkNtfsDisableLastAccessUpdate.MouseMove

        MoreInfoShow(LanguageText(41))

    End Sub

    Private Sub chkNtfsMemoryUsage_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles _
        chkNtfsMemoryUsage.MouseMove

        MoreInfoShow(LanguageText(42))

    End Sub

    Private Sub chkPageFile_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs)

        MoreInfoShow(LanguageText(43))

    End Sub

    Private Sub chkXPSystemRestore_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles _
        chkXPSystemRestore.MouseMove

        MoreInfoShow(LanguageText(44))

    End Sub

    Private Sub chkServiceApplicationExperience_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkServiceApplicationExperience.MouseHover
        ' Unlike the LanguageText-based handlers above, the service hover texts are fixed English
        ' strings shown on MouseHover.
        MoreInfoShow("Application compatibility. Essentially a database of 3rd party apps that Microsoft maintains to automatically apply proper settings to get well known programs with issues to run without user intervention (running in compatibility mode)")
    End Sub
    Private Sub chkServiceUxSms_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkServiceUxSms.MouseHover
        MoreInfoShow("Desktop Windows Manager: This is the main fancy processor for Aero fancy bits. It is one of the heavier background services, and pretty consistantly uses CPU power. Expect several % of CPU power to be used at all times. Some may find it worth the resources")
    End Sub
    Private Sub chkServiceTabletPC_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkServiceTabletPC.MouseHover
        MoreInfoShow("Tablet PC Software")
    End Sub
    Private Sub chkServicesThemes_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkServicesThemes.MouseHover
        MoreInfoShow("Themes: Disabling it will default you to the classic Windows theme.")
    End Sub
    Private Sub chkServiceWebClient_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkServiceWebClient.MouseHover
        MoreInfoShow("Allows your programs to modify internet files via windows.")
    End Sub
    Private Sub frmSSD_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' F9 reports the current TRIM state on demand. It runs the same fsutil query that
        ' GetAdvancedCurrent uses, but shows a message box instead of setting the checkbox.
        If e.KeyCode = Keys.F9 Then
            Try
                Dim process As New Process()

                process.StartInfo.FileName = "cmd.exe"
                process.StartInfo.Arguments = "/c fsutil behavior query DisableDeleteNotify"
                process.StartInfo.UseShellExecute = False
                process.StartInfo.RedirectStandardOutput = True
                ' Output is redirected and no window is created, so the query runs silently and
                ' its text can be read back here.
                process.StartInfo.CreateNoWindow = True
                process.Start()
                ' ReadToEnd blocks until fsutil closes its output, so the process has finished
                ' before Close is called.
                Dim output As String = process.StandardOutput.ReadToEnd
                process.Close()
                ' The first 23 characters are exactly "DisableDeleteNotify = 0" or "= 1" in
                ' length. Because Option Compare Text is set, the match ignores case. Any other
                ' output, such as an error message, falls through to the "could not be detected"
                ' case.
                Select Case Strings.Left(output, 23)
                    Case "DisableDeleteNotify = 0"
                        MsgBox("Windows TRIM is Enabled", MsgBoxStyle.Information)

                    Case "DisableDeleteNotify = 1"
                        MsgBox("Windows TRIM is Disabled", MsgBoxStyle.Exclamation)
                    Case Else
                        MsgBox("TRIM could not be detected.", MsgBoxStyle.Critical)
                End Select
                ' Unregistered users get a reminder after the result, because the TRIM checkbox
                ' lives in the advanced frame that ShowAdvanced hides.
                If ProVersion = False Then
                    MsgBox("Don't forget to Register for access to Features including TRIM Control, Windows Service Tweaking and Hibernation Control.", MsgBoxStyle.Information)
                End If

            Catch ex As Exception
            End Try

        End If
    End Sub

    Private Sub frmSSD_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' Set before anything else so that the controls filled below do not trigger writes.
        ' GetSettingsFromReg clears it at the end.
        DontSave = True
        LanguageSelect(GetSetting("SSDMan", "Settings", "Language", "English"))
        ' The order matters. CheckAdvancedMode sets ProVersion and the caption. SetupForm must add
        ' the combo items before GetSettingsFromReg assigns SelectedIndex, because assigning an
        ' index to an empty combo throws. SystemCheckup then reads RAM and OS version.
        CheckAdvancedMode()
        SetupForm()
        GetSettingsFromReg()
        SystemCheckup()

    End Sub
    Private Sub chkclearPageFilesAtShutdown_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkclearPageFilesAtShutdown.CheckedChanged, chkclearPageFilesAtShutdown.CheckStateChanged

        ' Indeterminate arises when the registry holds 2, since GetSettingsFromReg casts the raw
        ' value to CheckState. It is skipped so that a third state is never written back.
        If chkclearPageFilesAtShutdown.CheckState = System.Windows.Forms.CheckState.Indeterminate Then

            Exit Sub

        End If

        ' CheckState is passed as its integer value, so Unchecked writes 0 and Checked writes 1.
        SaveValueDWORD("System\CurrentControlSet\Control\Session Manager\Memory Management", _
                       "ClearPageFileAtShutdown", chkclearPageFilesAtShutdown.CheckState)

    End Sub

    Private Sub chkIndexService_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkIndexService.CheckStateChanged

        ' Unchecked sets the service to disabled and stops it. Any other state sets it to
        ' automatic and starts it. ServiceManager does nothing while DontSave is True.
        If chkIndexService.CheckState = System.Windows.Forms.CheckState.Unchecked Then

            ServiceManager("WSearch", "disabled")

        Else

            ServiceManager("WSearch", "auto")

        End If

    End Sub

    Private Sub chkXPIndexService_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkXPIndexService.CheckStateChanged

        If chkXPIndexService.CheckState = System.Windows.Forms.CheckState.Unchecked Then

            ServiceManager("CiSvc", "disabled")

        Else

            ServiceManager("CiSvc", "auto")

        End If
    End Sub
    Private Sub chkXPSystemRestore_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkXPSystemRestore.CheckStateChanged

        If chkXPSystemRestore.CheckState = System.Windows.Forms.CheckState.Unchecked Then

            ServiceManager("srservice", "disabled")

        Else

            ServiceManager("srservice", "auto")

        End If
    End Sub

    ''' <summary>
    ''' Applies the tuned profile. Combos are only changed if they already hold a value, and
    ''' checkboxes only if enabled, so settings that were not found on this system are left alone.
    ''' Each assignment fires that control's change handler, which writes the registry at once.
    ''' </summary>
    Private Sub cmdAutoTweak_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAutoTweak.Click

        Dim Answer As Short

        ' SelectedIndex -1 means GetSettingsFromReg found no value, so that control is skipped
        ' rather than creating the value.
        If ddbSuperfetch.SelectedIndex <> -1 Then
            ddbSuperfetch.SelectedIndex = 0
        End If
        If ddbPrefetcher.SelectedIndex <> -1 Then
            ddbPrefetcher.SelectedIndex = 0
        End If
        ' The search service is set to checked (automatic), while the older indexing service below
        ' is unchecked (disabled).
        If chkIndexService.Enabled = True Then
            chkIndexService.CheckState = System.Windows.Forms.CheckState.Checked
        End If

        If chkXPIndexService.Enabled = True Then
            chkXPIndexService.CheckState = System.Windows.Forms.CheckState.Unchecked
        End If

        If chkXPSystemRestore.Enabled = True Then
            chkXPSystemRestore.CheckState = System.Windows.Forms.CheckState.Unchecked
        End If

        If chkclearPageFilesAtShutdown.Enabled = True Then
            chkclearPageFilesAtShutdown.CheckState = System.Windows.Forms.CheckState.Unchecked
        End If

        If chkLargeSystemCache.Enabled = True Then
            chkLargeSystemCache.CheckState = System.Windows.Forms.CheckState.Unchecked
        End If

        If chkNtfsMemoryUsage.Enabled = True Then
            chkNtfsMemoryUsage.CheckState = System.Windows.Forms.CheckState.Unchecked
        End If

        If chkNtfsDisable8dot3NameCreation.Enabled = True Then
            chkNtfsDisable8dot3NameCreation.CheckState = System.Windows.Forms.CheckState.Unchecked
        End If

        If chkNtfsDisableLastAccessUpdate.Enabled = True Then
            chkNtfsDisableLastAccessUpdate.CheckState = System.Windows.Forms.CheckState.Unchecked
        End If

        If chkBootTracing.Enabled = True Then
            chkBootTracing.CheckState = System.Windows.Forms.CheckState.Unchecked
        End If

        ' The defrag and system restore steps cannot be set from here. They only offer to open the
        ' matching Windows tool, by calling the button handlers directly.
        If cmdWindowsVistaDefrag.Enabled = True Then
            Answer = MsgBox("Do you Wish to View Information to Disable the Windows Defrag", MsgBoxStyle.YesNo, "Disable Windows Defrag")

            If Answer = MsgBoxResult.Yes Then
                cmdWindowsVistaDefrag_Click(cmdWindowsVistaDefrag, New System.EventArgs())
            End If
        End If

        If cmdVistaSystemRestore.Enabled = True Then
            Answer = MsgBox("Do you Wish to View Information to Disable the Windows System Restore", MsgBoxStyle.YesNo, "Disable Windows System Restore")

            If Answer = MsgBoxResult.Yes Then
                cmdVistaSystemRestore_Click(cmdVistaSystemRestore, New System.EventArgs())
            End If
        End If

        ' The defrag button is disabled on OS version 6.1 (see GetSettingsFromReg), so on that
        ' version the user is only reminded to check the defrag schedule by hand.
        If cmdWindowsVistaDefrag.Enabled = False Then
            MsgBox("Dont forget to Check the Windows Defrag Schedule to Disable it.", MsgBoxStyle.Information)
        End If

        MsgBox("Please Reboot the Computer for changes to take effect.", MsgBoxStyle.Information)

    End Sub

    ''' <summary>
    ''' Restores the default profile. It uses the same skip rules as cmdAutoTweak, but sets both
    ''' combos to index 3, which writes value 3, and checks most of the boxes.
    ''' </summary>
    Private Sub cmdDefault_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDefault.Click

        Dim Answer As Short

        If ddbSuperfetch.SelectedIndex <> -1 Then
            ddbSuperfetch.SelectedIndex = 3
        End If
        If ddbPrefetcher.SelectedIndex <> -1 Then
            ddbPrefetcher.SelectedIndex = 3
        End If
        If chkIndexService.Enabled = True Then
            chkIndexService.CheckState = System.Windows.Forms.CheckState.Checked

        End If

        If chkXPIndexService.Enabled = True Then
            chkXPIndexService.CheckState = System.Windows.Forms.CheckState.Checked
        End If

        If chkXPSystemRestore.Enabled = True Then
            chkXPSystemRestore.CheckState = System.Windows.Forms.CheckState.Checked
        End If

        ' Clearing the page file at shutdown is off in both profiles.
        If chkclearPageFilesAtShutdown.Enabled = True Then
            chkclearPageFilesAtShutdown.CheckState = System.Windows.Forms.CheckState.Unchecked
        End If

        If chkLargeSystemCache.Enabled = True Then
            chkLargeSystemCache.CheckState = System.Windows.Forms.CheckState.Checked
        End If

        If chkNtfsMemoryUsage.Enabled = True Then
            chkNtfsMemoryUsage.CheckState = System.Windows.Forms.CheckState.Checked
        End If

        If chkNtfsDisable8dot3NameCreation.Enabled = True Then
            chkNtfsDisable8dot3NameCreation.CheckState = System.Windows.Forms.CheckState.Checked
        End If

        If chkNtfsDisableLastAccessUpdate.Enabled = True Then
            chkNtfsDisableLastAccessUpdate.CheckState = System.Windows.Forms.CheckState.Checked
        End If

        If cmdWindowsVistaDefrag.Enabled = True Then

            Answer = MsgBox("Do you Wish to View Information to Enable the Windows Defrag", MsgBoxStyle.YesNo, "Enable Windows Defrag")
            If Answer = MsgBoxResult.Yes Then
                cmdWindowsVistaDefrag_Click(cmdWindowsVistaDefrag, New System.EventArgs())
            End If
        End If

        If cmdVistaSystemRestore.Enabled = True Then

            Answer = MsgBox("Do you Wish to View Information to Enable the Windows System Restore", MsgBoxStyle.YesNo, "Enable Windows System Restore")
            If Answer = MsgBoxResult.Yes Then
                cmdVistaSystemRestore_Click(cmdVistaSystemRestore, New System.EventArgs())
            End If
        End If

        ' This reminder depends on the system restore button being disabled, which happens on the
        ' same 6.1 versions where the defrag button is disabled.
        If cmdVistaSystemRestore.Enabled = False Then
            MsgBox("Dont forget to Check the Windows Scheduler for a Defrag Schedule to Delete it.", MsgBoxStyle.Information)
        End If

        MsgBox("Please Reboot the Computer for changes to take effect.", MsgBoxStyle.Information)

    End Sub


    Private Sub cmdExit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdExit.Click

        ' The stored value defaults to 0, so the support prompt appears on every exit until the
        ' user says Yes here or registers, since CheckRegistration also stores 1.
        If GetSetting("SSDMan", "Settings", "Donated", 0) = 0 Then '0 = no
            If MessageBox.Show("If you enjoyed this handy app don't forget to show your support by registering?", "SSD Tweaker Pro Offer", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Yes Then
                ShowBuyNow()
                ' This is stored as soon as the user says Yes, so the prompt does not return even
                ' if no purchase follows.
                SaveSetting("SSDMan", "Settings", "Donated", 1)
            End If
        End If

        Me.Close()

    End Sub

    Private Sub cmdRAMDisk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdRAMDisk.Click
        txtAbout.Text = "You can download Dataram's RAMDisk from the URL Below" & vbNewLine & "http://memory.dataram.com/products-and-services/software/ramdisk/download-ramdisk" & vbNewLine & "You can set your internet browser cache and Temp folder to this drive."

    End Sub

    Private Sub cmdReloadSettings_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        GetSettingsFromReg()

    End Sub

    ''' <summary>
    ''' The value is inverted: unchecked writes 1 and checked writes 0. GetSettingsFromReg reads it
    ''' back the same way, so a stored 0 shows as checked.
    ''' </summary>
    Private Sub chkLargeSystemCache_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkLargeSystemCache.CheckedChanged
        Dim LargeSystemCache As Short
        If chkLargeSystemCache.CheckState = System.Windows.Forms.CheckState.Unchecked Then
            LargeSystemCache = 1
        Else
            LargeSystemCache = 0
        End If

        SaveValueDWORD("System\CurrentControlSet\Control\Session Manager\Memory Management", "LargeSystemCache", LargeSystemCache)
    End Sub
    Private Sub chkLargeSystemCache_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles chkLargeSystemCache.MouseMove
        MoreInfoShow("If the Large Cache option is unchecked, the manager marks all the free memory, which isn't being used by the system and/or applications, as freely available for disk caching.")
    End Sub

    ''' <summary>
    ''' Unchecked writes 2 and checked writes 1. When reading, both 0 and 2 show as unchecked.
    ''' </summary>
    Private Sub chkNtfsMemoryUsage_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkNtfsMemoryUsage.CheckedChanged
        Dim NtfsMemoryUsage As Integer
        If chkNtfsMemoryUsage.CheckState = System.Windows.Forms.CheckState.Unchecked Then
            NtfsMemoryUsage = 2
        Else
            NtfsMemoryUsage = 1
        End If

        SaveValueDWORD("System\CurrentControlSet\Control\FileSystem", "NtfsMemoryUsage", NtfsMemoryUsage)
    End Sub

    ''' <summary>
    ''' Same inverted mapping as LargeSystemCache: checked writes 0 and unchecked writes 1.
    ''' GetSettingsFromReg reads 0 as checked and 1 as unchecked.
    ''' </summary>
    Private Sub chkNtfsDisable8dot3NameCreation_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkNtfsDisable8dot3NameCreation.CheckedChanged
        Dim NtfsDisable8dot3NameCreation As Short
        If chkNtfsDisable8dot3NameCreation.CheckState = System.Windows.Forms.CheckState.Unchecked Then
            NtfsDisable8dot3NameCreation = 1
        Else
            NtfsDisable8dot3NameCreation = 0
        End If

        SaveValueDWORD("System\CurrentControlSet\Control\FileSystem", "NtfsDisable8dot3NameCreation", NtfsDisable8dot3NameCreation)
    End Sub

    Private Sub chkNtfsDisableLastAccessUpdate_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkNtfsDisableLastAccessUpdate.CheckedChanged
        Dim NtfsDisableLastAccessUpdate As Short
        If chkNtfsDisableLastAccessUpdate.CheckState = System.Windows.Forms.CheckState.Unchecked Then
            NtfsDisableLastAccessUpdate = 1
        Else
            NtfsDisableLastAccessUpdate = 0
        End If

        SaveValueDWORD("System\CurrentControlSet\Control\FileSystem", "NtfsDisableLastAccessUpdate", NtfsDisableLastAccessUpdate)
    End Sub

    ''' <summary>
    ''' Re-reads every setting on each tick, so the form tracks changes made outside it.
    ''' GetSettingsFromReg raises DontSave while it does so, which keeps the re-read from writing
    ''' anything back.
    ''' </summary>
    Private Sub TimerGetSettings_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimerGetSettings.Tick
        GetSettingsFromReg()
    End Sub

    Private Sub chkBootTracing_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles chkBootTracing.MouseMove
        MoreInfoShow("EnableBootTrace: Enabling this will cause the system to analyze the next system boot and adapt the prefetching data. It should reset itself to 0 after the first boot.")
    End Sub
    Private Sub chkBootTracing_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkBootTracing.CheckedChanged
        ' EnableBootTrace is written as the raw CheckState value, 0 or 1.
        SaveValueDWORD("System\CurrentControlSet\Control\Session Manager\Memory Management\PrefetchParameters", "EnableBootTrace", chkBootTracing.CheckState)
    End Sub

    Private Sub PictureBoxDonate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ShowDonate()
    End Sub

    Private Sub CboLanguage_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CboLanguage.SelectedValueChanged
        ' Empty text occurs while the combo is being cleared or filled. It is skipped so that no
        ' blank language is saved or loaded.
        If CboLanguage.Text <> vbNullString Then
            SaveSetting("SSDMan", "Settings", "Language", CboLanguage.Text)
            LanguageLoad(CboLanguage.Text)
            LanguageApply()
        End If
    End Sub

    Private Sub BuyNowToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BuyNowToolStripMenuItem.Click
        ShowBuyNow()
    End Sub

    Private Sub cmdUpdate_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdUpdate.Click
        ' If Process.Start fails, for example because no browser is registered, control jumps to
        ' goweb and the user gets a plain text hint instead.
        On Error GoTo goweb
        ' The version parts are joined without separators, so version 1.2.3 is sent as "123".
        System.Diagnostics.Process.Start("http://www.mimetro.com/Downloads.aspx?Installed=" & My.Application.Info.Version.Major & _
                                         My.Application.Info.Version.Minor & My.Application.Info.Version.Build & "&Name=" & My.Application.Info.ProductName)
        txtAbout.Text = "Download from http://www.mimetro.com"
        Exit Sub
goweb:
        txtAbout.Text = "Please Visit www.mimetro.com"


    End Sub

    Private Sub cmdVistaSystemRestore_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdVistaSystemRestore.Click

        ' If Shell fails, GeneralError reports it on the status bar and Resume Next carries on at
        ' the message box, so the instructions still appear.
        On Error GoTo CannotRun

        Call Shell("control.exe sysdm.cpl", AppWinStyle.NormalFocus)
        MsgBox("Click 'System Restore' and Untick the 'Local Disk (C:)(System)' to Disable.", MsgBoxStyle.Information)
        Exit Sub
CannotRun:
        GeneralError("cmdVistaSystemRestore_Click", Err.GetException())
        Resume Next

    End Sub
    Private Sub cmdWhatIsIntelTurboMemory_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)

        txtAbout.Text = "Intel TurboMemory Info: http://www.intel.com/design/flash/nand/turbomemory/index.htm"

    End Sub

    Private Sub cmdWindowsVistaDefrag_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdWindowsVistaDefrag.Click

        On Error GoTo CannotRun

        ' Only the first character of OSVersion is used. For example, "6.1.7601..." gives 6, which
        ' opens dfrgui.exe, and "5.1..." gives 5, which opens Defrag.exe. A conversion error goes
        ' to CannotRun.
        Select Case CInt(Strings.Left(My.Computer.Info.OSVersion, 1))

            Case Is = 6
                System.Diagnostics.Process.Start(System.Environment.SystemDirectory & "\dfrgui.exe")
            Case Else

                Call Shell(System.Environment.SystemDirectory & "\Defrag.exe", vbNormalFocus)

        End Select

        Exit Sub
CannotRun:
        GeneralError("cmdWindowsVistaDefrag_Click", Err.GetException())
        Resume Next

    End Sub

    Private Sub ddbSuperfetch_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ddbSuperfetch.SelectedIndexChanged
        ' -1 is set while the combo is being filled or when no value exists. It is skipped so that
        ' -1 is never written.
        If ddbSuperfetch.SelectedIndex = -1 Then Exit Sub


        ' The list position is written as the value itself, so the four items map to values 0 to
        ' 3.
        SaveValueDWORD("System\CurrentControlSet\Control\Session Manager\Memory Management\PrefetchParameters", "EnableSuperfetch", ddbSuperfetch.SelectedIndex)

    End Sub

    Private Sub ddbPrefetcher_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ddbPrefetcher.SelectedIndexChanged
        If ddbPrefetcher.SelectedIndex = -1 Then Exit Sub

        ' Item 4 is a blank placeholder, so the list position can equal the registry value and
        ' "Experimental" sits at 5. Picking 4 moves to 5, which fires this handler again and
        ' writes 5. The outer call then reads SelectedIndex as 5 and writes 5 again.
        If ddbPrefetcher.SelectedIndex = 4 Then ddbPrefetcher.SelectedIndex = 5


        SaveValueDWORD("SYSTEM\CurrentControlSet\Control\Session Manager\Memory Management\PrefetchParameters", "EnablePrefetcher", ddbPrefetcher.SelectedIndex)

    End Sub

    Private Sub PictureBoxBuyNow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBoxBuyNow.Click
        ShowBuyNow()
    End Sub

    Private Sub linkWebsite_MouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles linkWebsite.MouseClick
        System.Diagnostics.Process.Start("http://www.mimetro.com")
    End Sub

    Private Sub pbRAM_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles pbRAM.MouseHover

        ' RAMAdvice is appended below the fixed text, so hovering before SystemCheckup has run
        ' shows only the general advice.
        MoreInfoShow("Make sure you have plenty of RAM for the best performance of your SSD drive, 4GB is recommended for Windows Vista and 7 and 2GB for Windows XP" & vbNewLine & vbNewLine & RAMAdvice)
    End Sub

    Private Sub chkTRIM_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkAdvancedTRIMDisable.MouseHover
        ' The checkbox is checked when TRIM is disabled, since checked writes DisableDeleteNotify
        ' 1.
        MoreInfoShow("This check box is used to change the TRIM setting for Windows 7." & vbNewLine & vbNewLine & "To query the current state press F9 on the keyboard to run: ""fsutil behavior query DisableDeleteNotify"" 0=Enabled 1=Disabled. " & vbNewLine & vbNewLine & "Note: This tells Windows 7 send TRIM commands or not and will not do anything if your drive does not support TRIM. ")
    End Sub
#Region "My Functions"
    ''' <summary>
    ''' Loads the saved email and code into the registration boxes so that ShowAdvanced can test
    ''' them. ShowAdvanced must run before the caption is built, because it sets ProVersion.
    ''' </summary>
    Public Sub CheckAdvancedMode()
        txtRegistrationEmail.Text = GetSetting("SSDMan", "Settings", "Email", "")
        txtRegistrationCode.Text = GetSetting("SSDMan", "Settings", "Code", "")
        ShowAdvanced()

        Dim fullCaption As String
        If ProVersion Then
            fullCaption = "SSD Tweaker Pro " & _
            My.Application.Info.Version.Major & "." & _
            My.Application.Info.Version.Minor & "." & _
            My.Application.Info.Version.Build
        Else
            fullCaption = "SSD Tweaker " & _
            My.Application.Info.Version.Major & "." & _
            My.Application.Info.Version.Minor & "." & _
            My.Application.Info.Version.Build
        End If

        Me.Text = fullCaption & " for Windows XP/Vista/7 x86 & x64 (Oct-2010)"

    End Sub

    ''' <summary>
    ''' The list order defines the registry value. Each item's position is written as
    ''' EnablePrefetcher or EnableSuperfetch, so items must not be reordered or removed. Calling
    ''' this twice would add the items twice.
    ''' </summary>
    Public Sub SetupForm()

        ddbPrefetcher.Items.Add("Disabled")
        ddbPrefetcher.Items.Add("Application launch prefetching enabled")
        ddbPrefetcher.Items.Add("Boot prefetching enabled")
        ddbPrefetcher.Items.Add("Application launch and boot enabled")
        ' Blank placeholder at position 4, which keeps "Experimental" at position 5.
        ddbPrefetcher.Items.Add("")
        ddbPrefetcher.Items.Add("Experimental")

        ddbSuperfetch.Items.Add("Disabled")
        ddbSuperfetch.Items.Add("Application launch prefetching enabled")
        ddbSuperfetch.Items.Add("Boot prefetching enabled")
        ddbSuperfetch.Items.Add("Application launch and boot enabled")

    End Sub

    ''' <summary>
    ''' Shows the OS and RAM, fills the RAM bar, builds RAMAdvice, and enables the TRIM checkbox
    ''' only on OS version 6.1.
    ''' </summary>
    Public Sub SystemCheckup()
        Dim WindowsVersion As String
        Dim TotalMemory As Integer
        Dim TotalMemoryMax As Integer
        TotalMemoryMax = 4000
        ' Bytes are divided down to megabytes and rounded. For example, 8,589,934,592 bytes gives
        ' 8192.
        TotalMemory = Math.Round(My.Computer.Info.TotalPhysicalMemory / 1024 / 1024)
        lblWindows.Text = My.Computer.Info.OSFullName & " " & My.Computer.Info.OSVersion & vbNewLine & "RAM: " & TotalMemory & "MB"
        pbRAM.Maximum = TotalMemoryMax

        ' The bar is capped at 4000, so 8192 MB shows a full bar, while 2048 MB shows about half.
        If TotalMemory > pbRAM.Maximum Then
            pbRAM.Value = pbRAM.Maximum
        Else
            pbRAM.Value = TotalMemory
        End If
        ' The threshold is 4000 / 2 + 1000 = 3000 MB. For example, 2048 MB gets the upgrade advice
        ' quoting 3000 MB, while 4096 MB is reported as enough.
        If TotalMemory > ((TotalMemoryMax / 2) + 1000) Then
            RAMAdvice = "Your computer has enough RAM for the best performance."
        Else
            RAMAdvice = "You may want to look at upgrading your RAM for better performance. You are currently running " & TotalMemory & "MB and it would be recommended to run around " & ((TotalMemoryMax / 2) + 1000) & "MB"
        End If

        ' The first three characters of OSVersion, such as "6.1" from "6.1.7601...", pick whether
        ' the TRIM checkbox is usable.
        WindowsVersion = Strings.Left(My.Computer.Info.OSVersion, 3)
        Select Case WindowsVersion
            Case Is = "6.1"
                chkAdvancedTRIMDisable.Enabled = True

            Case Else
                chkAdvancedTRIMDisable.Enabled = False

        End Select
    End Sub

    Public Sub ShowDonate()
        System.Diagnostics.Process.Start("https://www.paypal.com/cgi-bin/webscr?cmd=_s-xclick&hosted_button_id=PAYPAL_DONATE_BUTTON_ID")
    End Sub
    Public Sub ShowBuyNow()
        System.Diagnostics.Process.Start("https://www.paypal.com/cgi-bin/webscr?cmd=_s-xclick&hosted_button_id=PAYPAL_BUYNOW_BUTTON_ID")
    End Sub
    Public Sub FirstRun()

    End Sub

    ''' <summary>
    ''' Fills every control from the registry and services, then calls GetAdvancedCurrent. DontSave
    ''' is held True throughout, so the change events fired here do not write anything back. It is
    ''' called on load, by the refresh timer and by the reload handler.
    ''' </summary>
    Public Sub GetSettingsFromReg()
        Dim GetRegValue As Integer
        Dim GetRegValue2 As Decimal

        Dim RegistryManagement As Microsoft.Win32.RegistryKey = Nothing
        DontSave = True
        RegistryManagement = My.Computer.Registry.LocalMachine

        ' When the value is missing, the default "-1" becomes -1, so the combo is left unselected
        ' and then disabled below. Values of 6 or more cannot be shown and are only reported on
        ' the status bar.
        GetRegValue = CInt(RegistryManagement.OpenSubKey("SYSTEM\CurrentControlSet\Control\Session Manager\Memory Management\PrefetchParameters", True).GetValue("EnablePrefetcher", "-1"))
        If GetRegValue < 6 Then
            ddbPrefetcher.SelectedIndex = GetRegValue
        Else
            CurrentStatus("PrefetchBox Error: " & GetRegValue)
        End If
        If ddbPrefetcher.SelectedIndex = -1 Then ddbPrefetcher.Enabled = False

        GetRegValue = CInt(RegistryManagement.OpenSubKey("SYSTEM\CurrentControlSet\Control\Session Manager\Memory Management\PrefetchParameters", True).GetValue("EnableSuperfetch", "-1"))
        ' EnableSuperfetch has only four items, so only 0 to 3 can be selected. Larger values are
        ' reported instead.
        If GetRegValue < 4 Then
            ddbSuperfetch.SelectedIndex = GetRegValue
        Else
            CurrentStatus("ddbSuperfetchSelect Error: " & GetRegValue)
        End If
        If ddbSuperfetch.SelectedIndex = -1 Then ddbSuperfetch.Enabled = False


        ' The raw value is cast to CheckState: 0 is unchecked, 1 is checked and 2 would show as
        ' indeterminate.
        chkBootTracing.CheckState = CInt(RegistryManagement.OpenSubKey("SYSTEM\CurrentControlSet\Control\Session Manager\Memory Management\PrefetchParameters", True).GetValue("EnableBootTrace", "0"))


        chkclearPageFilesAtShutdown.CheckState = CInt(RegistryManagement.OpenSubKey("SYSTEM\CurrentControlSet\Control\Session Manager\Memory Management", True).GetValue("ClearPageFileAtShutdown", "0"))

        ' The default "2" matches neither branch, so a missing value leaves the checkbox as it
        ' was.
        GetRegValue2 = RegistryManagement.OpenSubKey("SYSTEM\CurrentControlSet\Control\Session Manager\Memory Management", True).GetValue("LargeSystemCache", "2")
        If GetRegValue2 = 0 Then
            chkLargeSystemCache.CheckState = System.Windows.Forms.CheckState.Checked
        End If
        If GetRegValue2 = 1 Then
            chkLargeSystemCache.CheckState = System.Windows.Forms.CheckState.Unchecked
        End If

        GetRegValue2 = RegistryManagement.OpenSubKey("SYSTEM\CurrentControlSet\Control\FileSystem", True).GetValue("NtfsMemoryUsage", "0")
        If GetRegValue2 = 1 Then
            chkNtfsMemoryUsage.CheckState = System.Windows.Forms.CheckState.Checked
        End If
        If GetRegValue2 = 2 Then chkNtfsMemoryUsage.CheckState = System.Windows.Forms.CheckState.Unchecked
        If GetRegValue2 = 0 Then chkNtfsMemoryUsage.CheckState = System.Windows.Forms.CheckState.Unchecked

        GetRegValue2 = RegistryManagement.OpenSubKey("SYSTEM\CurrentControlSet\Control\FileSystem", True).GetValue("NtfsDisableLastAccessUpdate", "2")
        If GetRegValue2 = 0 Then chkNtfsDisableLastAccessUpdate.CheckState = System.Windows.Forms.CheckState.Checked
        If GetRegValue2 = 1 Then chkNtfsDisableLastAccessUpdate.CheckState = System.Windows.Forms.CheckState.Unchecked

        GetRegValue2 = RegistryManagement.OpenSubKey("SYSTEM\CurrentControlSet\Control\FileSystem", True).GetValue("NtfsDisable8dot3NameCreation", "2")
        If GetRegValue2 = 0 Then chkNtfsDisable8dot3NameCreation.CheckState = System.Windows.Forms.CheckState.Checked
        If GetRegValue2 = 1 Then chkNtfsDisable8dot3NameCreation.CheckState = System.Windows.Forms.CheckState.Unchecked
        ' From here on, errors are skipped. A missing service key makes OpenSubKey return Nothing
        ' and the GetValue call throw, so the assignment is skipped and the preset 5 stays in
        ' place.
        On Error Resume Next
        ' The preset 5 has the same effect as a missing Start value: the checkbox is disabled and,
        ' through the mapping below, shown unchecked.
        GetRegValue2 = 5
        GetRegValue2 = RegistryManagement.OpenSubKey("System\CurrentControlSet\Services\srservice", True).GetValue("Start", "5")
        ' Comparisons between the Decimal and these strings are numeric. Start values 1 to 3
        ' become 1 (checked), and 4 or 5 become 0 (unchecked). For example, 2 shows checked and 4
        ' shows unchecked.
        If GetRegValue2 = "5" Then chkXPSystemRestore.Enabled = False
        If GetRegValue2 = "1" Then GetRegValue2 = "1"
        If GetRegValue2 = "2" Then GetRegValue2 = "1"
        If GetRegValue2 = "3" Then GetRegValue2 = "1"
        If GetRegValue2 = "4" Then GetRegValue2 = "0"
        If GetRegValue2 = "5" Then GetRegValue2 = "0"

        ' After the mapping the value is only 0 or 1, which casts to Unchecked or Checked.
        chkXPSystemRestore.CheckState = CType(Convert.ToInt16(GetRegValue2), CheckState)

        GetRegValue2 = 5
        GetRegValue2 = RegistryManagement.OpenSubKey("System\CurrentControlSet\Services\CiSvc", True).GetValue("Start", "5")
        If GetRegValue2 = "5" Then chkXPIndexService.Enabled = False
        If GetRegValue2 = "1" Then GetRegValue2 = "1"
        If GetRegValue2 = "2" Then GetRegValue2 = "1"
        If GetRegValue2 = "3" Then GetRegValue2 = "1"
        If GetRegValue2 = "4" Then GetRegValue2 = "0"
        If GetRegValue2 = "5" Then GetRegValue2 = "0"
        chkXPIndexService.CheckState = CType(Convert.ToInt16(GetRegValue2), CheckState)

        GetRegValue2 = 5
        GetRegValue2 = RegistryManagement.OpenSubKey("System\CurrentControlSet\Services\Wsearch", True).GetValue("Start", "5")
        If GetRegValue2 = "5" Then chkIndexService.Enabled = False
        If GetRegValue2 = "1" Then GetRegValue2 = "1"
        If GetRegValue2 = "2" Then GetRegValue2 = "1"
        If GetRegValue2 = "3" Then GetRegValue2 = "1"
        If GetRegValue2 = "4" Then GetRegValue2 = "0"
        If GetRegValue2 = "5" Then GetRegValue2 = "0"
        chkIndexService.CheckState = CType(Convert.ToInt16(GetRegValue2), CheckState)

        ' On OS version 6.1 the defrag and system restore helper buttons are disabled. The Auto
        ' Tweak and Default profiles check this state.
        If Strings.Left(My.Computer.Info.OSVersion, 3) = "6.1" Then
            cmdWindowsVistaDefrag.Enabled = False
            cmdVistaSystemRestore.Enabled = False
        End If
        GetAdvancedCurrent()
        ' Cleared only at the end, so user changes are written from this point on.
        DontSave = False

    End Sub

    ''' <summary>
    ''' Writes an Integer, which the registry stores as a DWORD, under HKEY_LOCAL_MACHINE. It does
    ''' nothing while DontSave is True. A missing key or lack of rights raises an error, which
    ''' GeneralError reports on the status bar.
    ''' </summary>
    Private Sub SaveValueDWORD(ByVal RegKeyPath As String, ByVal RegKeyName As String, ByVal RegKeyValue As Integer)
        On Error GoTo GeneralError
        If DontSave Then Exit Sub
        ' The status is set before the write, so if the write fails the error message replaces it.
        CurrentStatus(RegKeyName & " set to: " & RegKeyValue)
        My.Computer.Registry.LocalMachine.OpenSubKey(RegKeyPath, True).SetValue(RegKeyName, RegKeyValue)

        Exit Sub
GeneralError:
        GeneralError("SaveValueDWORD (" & RegKeyName & "): ", Err.GetException())

    End Sub

    ''' <summary>
    ''' Same guard and error path as SaveValueDWORD, but it writes a string value. Here the status
    ''' is set only after the write succeeds.
    ''' </summary>
    Private Sub SaveValueMULTI(ByVal RegKeyPath As String, ByVal RegKeyName As String, ByVal RegKeyValue As String)

        On Error GoTo GeneralError
        If DontSave Then Exit Sub

        My.Computer.Registry.LocalMachine.OpenSubKey(RegKeyPath, True).SetValue(RegKeyName, RegKeyValue)

        CurrentStatus(RegKeyName & " set to: " & RegKeyValue)

        Exit Sub
GeneralError:
        GeneralError("SaveValueMULTI (" & RegKeyName & "): ", Err.GetException())

    End Sub

    ''' <summary>
    ''' Changes a service's start type through sc.exe, then starts or stops it to match. StartupType
    ''' is passed to sc as typed, for example "disabled" or "auto".
    ''' </summary>
    Public Sub ServiceManager(ByVal ServiceName As String, ByVal StartupType As String)
        Try
            If DontSave Then Exit Sub
            ' Wait is True, so the config change finishes before the start or stop command below.
            ' sc requires the space after "start=".
            Shell("sc.exe config " & ServiceName & " start= " & StartupType, AppWinStyle.Hide, True)

            If StartupType = "disabled" Then
                ' The start and stop commands are not waited on, so the status message may appear
                ' before the service has actually changed state.
                Shell("sc.exe stop " & ServiceName, AppWinStyle.Hide)
            Else
                Shell("sc.exe start " & ServiceName, AppWinStyle.Hide)
            End If
            CurrentStatus("Service: " & ServiceName & " set to " & StartupType)

        Catch ex As Exception
            GeneralError("ServiceManager (" & ServiceName & "): ", ex)
            Exit Sub

        End Try

    End Sub


    Public Sub CurrentStatus(ByVal Status As String)
        lblToolbarStatus.Text = Status

    End Sub

    Public Sub MoreInfoShow(ByVal MoreInfo As String)

        lblMoreInfo.Text = MoreInfo
    End Sub

    ''' <summary>
    ''' Errors are only shown on the status bar. The failing routine returns without any dialog.
    ''' </summary>
    Public Sub GeneralError(ByVal routineName As String, ByVal theError As Exception)

        CurrentStatus("Error: '" & routineName & "': " & theError.Message)

    End Sub
    ''' <summary>
    ''' Fills the advanced controls: hibernation, the five optional services and TRIM. It is called
    ''' from GetSettingsFromReg while DontSave is still True, so the change handlers fired here
    ''' write nothing.
    ''' </summary>
    Public Sub GetAdvancedCurrent()
        Dim RegistryManagement As Microsoft.Win32.RegistryKey = My.Computer.Registry.LocalMachine


        ' The hibernation state comes from this app's own saved choice, with True as the default,
        ' not from the system's power settings.
        chkAdvancedWHibernation.Checked = GetSetting("SSDMan", "Settings", "HibSetup", True)

        With chkServiceApplicationExperience

            ' ?. turns a missing service key into Nothing, which falls to Case Else and disables
            ' the checkbox. A missing Start value defaults to "0", which also disables it. Values
            ' 1 and 2 show checked, and 3 and 4 show unchecked.
            Select Case RegistryManagement.OpenSubKey("System\CurrentControlSet\Services\AeLookupSvc", True)?.GetValue("Start", "0").ToString
                Case Is = "1"
                    .CheckState = CheckState.Checked
                Case Is = "2"
                    .CheckState = CheckState.Checked
                Case Is = "3"
                    .CheckState = CheckState.Unchecked
                Case Is = "4"
                    .Checked = False
                Case Else
                    .Enabled = False
            End Select

        End With

        With chkServiceUxSms
            Select Case RegistryManagement.OpenSubKey("System\CurrentControlSet\Services\UxSms", True)?.GetValue("Start", "0").ToString
                Case Is = "1"
                    .CheckState = CheckState.Checked
                Case Is = "2"
                    .CheckState = CheckState.Checked
                Case Is = "3"
                    .CheckState = CheckState.Unchecked
                Case Is = "4"
                    .Checked = False
                Case Else
                    .Enabled = False
            End Select

        End With

        With chkServiceTabletPC
            Select Case RegistryManagement.OpenSubKey("System\CurrentControlSet\Services\TabletInputService", True)?.GetValue("Start", "0").ToString
                Case Is = "1"
                    .CheckState = CheckState.Checked
                Case Is = "2"
                    .CheckState = CheckState.Checked
                Case Is = "3"
                    .CheckState = CheckState.Unchecked
                Case Is = "4"
                    .Checked = False
                Case Else
                    .Enabled = False
            End Select

        End With

        With chkServicesThemes
            Select Case RegistryManagement.OpenSubKey("System\CurrentControlSet\Services\Themes", True)?.GetValue("Start", "0").ToString
                Case Is = "1"
                    .CheckState = CheckState.Checked
                Case Is = "2"
                    .CheckState = CheckState.Checked
                Case Is = "3"
                    .CheckState = CheckState.Unchecked
                Case Is = "4"
                    .Checked = False
                Case Else
                    .Enabled = False
            End Select
        End With

        With chkServiceWebClient
            Select Case RegistryManagement.OpenSubKey("System\CurrentControlSet\Services\WebClient", True)?.GetValue("Start", "0").ToString
                Case Is = "1"
                    .CheckState = CheckState.Checked
                Case Is = "2"
                    .CheckState = CheckState.Checked
                Case Is = "3"
                    .CheckState = CheckState.Unchecked
                Case Is = "4"
                    .Checked = False
                Case Else
                    .Enabled = False
            End Select

        End With

        'TRIM
        Try
            Dim process As New Process()

            process.StartInfo.FileName = "cmd.exe"
            process.StartInfo.Arguments = "/c fsutil behavior query DisableDeleteNotify"
            process.StartInfo.UseShellExecute = False
            process.StartInfo.RedirectStandardOutput = True
            process.StartInfo.CreateNoWindow = True
            process.Start()
            Dim output As String = process.StandardOutput.ReadToEnd
            process.Close()
            ' Same 23-character prefix test as the F9 handler. 0 leaves the box unchecked (TRIM
            ' on) and 1 checks it (TRIM off). Any other output only updates the status bar, and a
            ' failure to run the command is ignored.
            Select Case Strings.Left(output, 23)
                Case "DisableDeleteNotify = 0"
                    chkAdvancedTRIMDisable.Checked = False

                Case "DisableDeleteNotify = 1"
                    chkAdvancedTRIMDisable.Checked = True
                Case Else
                    CurrentStatus("TRIM could not be detected.")

            End Select

        Catch ex As Exception
        End Try


    End Sub
    Private Sub chkServiceApplicationExperience_CheckStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkServiceApplicationExperience.CheckStateChanged

        ' Checked and Unchecked are tested separately, so the Indeterminate state makes no service
        ' change.
        If chkServiceApplicationExperience.CheckState = System.Windows.Forms.CheckState.Unchecked Then

            ServiceManager("AeLookupSvc", "disabled")

        End If

        If chkServiceApplicationExperience.CheckState = System.Windows.Forms.CheckState.Checked Then

            ServiceManager("AeLookupSvc", "auto")

        End If

    End Sub
    Private Sub chkServiceUxSms_CheckStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkServiceUxSms.CheckStateChanged

        If chkServiceUxSms.CheckState = System.Windows.Forms.CheckState.Unchecked Then

            ServiceManager("UxSms", "disabled")

        End If
        If chkServiceUxSms.CheckState = System.Windows.Forms.CheckState.Checked Then
            ServiceManager("UxSms", "auto")

        End If

    End Sub
    Private Sub chkServiceTabletPC_CheckStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkServiceTabletPC.CheckStateChanged

        If chkServiceTabletPC.CheckState = System.Windows.Forms.CheckState.Unchecked Then

            ServiceManager("TabletInputService", "disabled")

        End If
        If chkServiceTabletPC.CheckState = System.Windows.Forms.CheckState.Checked Then

            ServiceManager("TabletInputService", "auto")
        End If
    End Sub
    Private Sub chkServicesThemes_CheckStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkServicesThemes.CheckStateChanged

        If chkServicesThemes.CheckState = System.Windows.Forms.CheckState.Unchecked Then
            ServiceManager("Themes", "disabled")

        End If
        If chkServicesThemes.CheckState = System.Windows.Forms.CheckState.Checked Then
            ServiceManager("Themes", "auto")

        End If

    End Sub
    Private Sub chkServiceWebClient_CheckStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkServiceWebClient.CheckStateChanged

        If chkServiceWebClient.CheckState = System.Windows.Forms.CheckState.Unchecked Then

            ServiceManager("WebClient", "disabled")

        End If
        If chkServiceWebClient.CheckState = System.Windows.Forms.CheckState.Checked Then

            ServiceManager("WebClient", "auto")

        End If

    End Sub

    ''' <summary>
    ''' Turns hibernation on or off with powercfg in a hidden window, then saves the choice that
    ''' GetAdvancedCurrent reads back next time. Close does not wait for powercfg, so the status
    ''' text reports the request, not the outcome.
    ''' </summary>
    Private Sub chkAdvancedWHibernation_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAdvancedWHibernation.CheckedChanged
        If DontSave Then Exit Sub
        Try
            If chkAdvancedWHibernation.Checked Then
                Dim myProcess As New Process()
                myProcess.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
                myProcess.StartInfo.FileName = "cmd.exe"
                myProcess.StartInfo.Arguments = "/c powercfg -h on"
                myProcess.Start()
                myProcess.Close()
                CurrentStatus("Hibernation set to On")
                SaveSetting("SSDMan", "Settings", "HibSetup", True)
            Else
                Dim myProcess As New Process()
                myProcess.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
                myProcess.StartInfo.FileName = "cmd.exe"
                myProcess.StartInfo.Arguments = "/c powercfg -h off"
                myProcess.Start()
                myProcess.Close()
                CurrentStatus("Hibernation set to Off")
                SaveSetting("SSDMan", "Settings", "HibSetup", False)
            End If
        Catch ex As Exception
            GeneralError("HibernationCheckBox", ex)
        End Try
    End Sub


    ''' <summary>
    ''' Checked sets DisableDeleteNotify to 1 and unchecked sets it to 0. The command runs hidden
    ''' and is not waited on, so the status text reports the request, not the outcome.
    ''' </summary>
    Private Sub chkTRIM_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkAdvancedTRIMDisable.CheckedChanged

        If DontSave Then Exit Sub
        Try
            If chkAdvancedTRIMDisable.Checked Then
                Dim myProcess As New Process()
                myProcess.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
                myProcess.StartInfo.FileName = "cmd.exe"
                myProcess.StartInfo.Arguments = "/c fsutil behavior set DisableDeleteNotify 1"
                myProcess.Start()
                myProcess.Close()
                CurrentStatus("TRIM Set DisableDeleteNotify to 1")

            Else
                Dim myProcess As New Process()
                myProcess.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
                myProcess.StartInfo.FileName = "cmd.exe"
                myProcess.StartInfo.Arguments = "/c fsutil behavior set DisableDeleteNotify 0"
                myProcess.Start()
                myProcess.Close()
                CurrentStatus("TRIM Set DisableDeleteNotify to 0")

            End If
        Catch ex As Exception
            GeneralError("chkTRIM_CheckedChanged", ex)
        End Try
    End Sub

    Private Sub cmdRegistrationUnlock_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRegistrationUnlock.Click
        CheckRegistration()
    End Sub
    ''' <summary>
    ''' The email and code are saved before they are tested, so a wrong code is also stored and
    ''' tested again on the next start by CheckAdvancedMode.
    ''' </summary>
    Public Sub CheckRegistration()
        SaveSetting("SSDMan", "Settings", "Email", txtRegistrationEmail.Text)
        SaveSetting("SSDMan", "Settings", "Code", txtRegistrationCode.Text)

        If RegistrationTest(txtRegistrationEmail.Text, txtRegistrationCode.Text) Then
            SaveSetting("SSDMan", "Settings", "Donated", "1")
            frameRegistration.Visible = False
            MsgBox("Thanks for registering. Enjoy.")
            ' ShowAdvanced repeats the test and, now that it passes, sets ProVersion and shows the
            ' advanced frame.
            ShowAdvanced()
        Else
            MsgBox("Sorry thats the wrong unlock code for your email address.")
        End If

    End Sub

    ''' <summary>
    ''' The one place ProVersion is set. It also shows or hides the advanced frame and widens or
    ''' narrows the form to the right edge of whichever frame is last, plus a 12-pixel margin.
    ''' </summary>
    Public Sub ShowAdvanced()
        If RegistrationTest(txtRegistrationEmail.Text, txtRegistrationCode.Text) Then
            ProVersion = True

            frameAdvanced.Visible = True

            Me.Width = frameAdvanced.Left + frameAdvanced.Width + 12
            lblRegistrationBuyNow.Visible = False
            PictureBoxBuyNow.Visible = False
        Else

            ProVersion = False

            frameAdvanced.Visible = False
            Me.Width = frameMoreInfo.Left + frameMoreInfo.Width + 12


        End If
    End Sub

    ''' <summary>
    ''' Computes the expected code from the email and compares it case-insensitively, so
    ''' "ab12c-3de45" matches "AB12C-3DE45". An empty email still produces a code, because HMAC
    ''' accepts an empty key.
    ''' </summary>
    Protected Function RegistrationTest(ByVal EmailAddress As String, ByVal UnlockCode As String) As Boolean
        Dim UnlockCodeCheck As String

        UnlockCodeCheck = CryptKeyMaker(EmailAddress, "2")


        If UCase(UnlockCodeCheck) = UCase(UnlockCode) Then

            Return True

        End If

        Return False
    End Function
    ''' <summary>
    ''' Keys an HMAC-SHA1 with the UTF-16 bytes of the upper-cased email and hashes the UTF-16 bytes
    ''' of RegistrationVersion. The result is built from the hash's hex text. Because the email is
    ''' upper-cased first, differences in case do not change the code.
    ''' </summary>
    Protected Function CryptKeyMaker(ByVal EmailAddress As String, ByVal RegistrationVersion As String) As String
        Dim UnicodeEncoding As New UnicodeEncoding()
        Dim UnlockCode As String
        Dim key As Byte() = UnicodeEncoding.GetBytes(UCase(EmailAddress))
        UnlockCode = ""
        Dim StringValue As New UnicodeEncoding()
        Dim HMAC As New HMACSHA1(key, True)
        Dim Bytes As Byte() = HMAC.ComputeHash(StringValue.GetBytes(RegistrationVersion))
        For I As Integer = 0 To Bytes.Length - 1
            ' Hex does not pad, so byte 10 adds "A" and byte 255 adds "FF". The 20 hash bytes
            ' therefore give 20 to 40 characters, depending on the hash.
            UnlockCode = UnlockCode & Hex(Bytes(I))
        Next
        ' Only the first five and last five hex characters are kept, joined by a dash, which gives
        ' the 11-character unlock code format.
        Return Strings.Left(UnlockCode, 5) & "-" & Strings.Right(UnlockCode, 5)
    End Function
#End Region


    Private Sub cmdRegister_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRegister.Click
        ' This only reveals the registration panel. Unlocking happens in CheckRegistration, which
        ' cmdRegistrationUnlock calls.
        frameRegistration.Visible = True
    End Sub
End Class
