''' <summary>
''' Opens a fresh frmSSD through ShowForm and checks what it shows at start: the stored fetch and
''' tweak settings, a RAM figure at the end of the Windows line, no error in the status bar, and
''' English captions. The language test writes Test.txt beside the program, with entries 1 to 44
''' reading "Test N", and selects it through CboLanguage. Captions and hover text must then follow
''' it by entry number, a new form must start in Test while the file exists, and after deletion a
''' new form falls back to English. Captions walks the control tree recursively, parent text first,
''' so no caption at any depth may begin with an underscore.
''' </summary>
Public Class StartTests

    <Fact>
    Public Sub StartShowsTheStoredSettingsAndTheWindowsLine()
        Using Form As frmSSD = ShowForm()
            Assert.Equal(3, Form.ddbPrefetcher.SelectedIndex)
            Assert.Equal(3, Form.ddbSuperfetch.SelectedIndex)
            Assert.Equal({True, True, True, True, False, False, True}, {Form.chkLargeSystemCache.Checked, Form.chkNtfsMemoryUsage.Checked, _
                Form.chkNtfsDisable8dot3NameCreation.Checked, Form.chkNtfsDisableLastAccessUpdate.Checked, Form.chkclearPageFilesAtShutdown.Checked, _
                Form.chkBootTracing.Checked, Form.chkIndexService.Checked})
            Assert.Matches("RAM: \d+MB$", Form.lblWindows.Text)
            Assert.DoesNotContain("Error:", Form.lblToolbarStatus.Text)
        End Using
    End Sub

    <Fact>
    Public Sub StartShowsTheEnglishCaptionsAndNoPlaceholder()
        Using Form As frmSSD = ShowForm()
            Assert.Equal("English", Form.CboLanguage.Text)
            Assert.Equal("Clear Page Files At Shutdown", Form.chkclearPageFilesAtShutdown.Text)
            Assert.Equal("Save and Exit", Form.cmdExit.Text)
            Assert.DoesNotContain(Captions(Form).Concat({Form.cmdDefault.Text, Form.cmdExit.Text, Form.cmdUpdate.Text}), Function(Caption) Caption.StartsWith("_"))
        End Using
    End Sub

    <Fact>
    Public Sub ChosenLanguageIsAppliedAndComesBackWhileItsFileIsThere()
        Dim LanguageFile As String = IO.Path.Combine(IO.Path.GetDirectoryName(GetType(frmSSD).Assembly.Location), "Languages", "Test.txt")
        IO.File.WriteAllLines(LanguageFile, Enumerable.Range(1, 44).Select(Function(Entry) Entry & "=Test " & Entry))
        Try
            Using Form As frmSSD = ShowForm()
                Raise(Form.chkNtfsDisable8dot3NameCreation, "OnMouseMove", New MouseEventArgs(MouseButtons.None, 0, 1, 1, 0))
                Assert.StartsWith("Ntfs 8.3 Name Creation:", Form.lblMoreInfo.Text)
                Form.CboLanguage.SelectedItem = "Test"
                Assert.Equal("Test 6", Form.chkclearPageFilesAtShutdown.Text)
                Raise(Form.chkNtfsDisable8dot3NameCreation, "OnMouseMove", New MouseEventArgs(MouseButtons.None, 0, 1, 1, 0))
                Assert.Equal("Test 40", Form.lblMoreInfo.Text)
            End Using
            Using Form As frmSSD = ShowForm()
                Assert.Equal("Test 24", Form.frameAdvanced.Text)
            End Using
        Finally
            IO.File.Delete(LanguageFile)
        End Try
        Using Form As frmSSD = ShowForm()
            Assert.Equal("Advanced Options", Form.frameAdvanced.Text)
        End Using
    End Sub

    Private Function Captions(ByVal Parent As Control) As IEnumerable(Of String)
        Return {Parent.Text}.Concat(Parent.Controls.Cast(Of Control).SelectMany(AddressOf Captions))
    End Function
End Class
