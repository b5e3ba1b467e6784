Partial Class frmSSD

    'The loaded language's entries, by number.
    Dim LanguageTable As New Dictionary(Of Integer, String)

    ''' <summary>
    ''' Fills the language list with the name of each .txt file in the Languages folder beside the
    ''' program, then selects LanguageName; when no file has that name, SelectedIndex stays -1 and
    ''' English is selected instead.
    ''' </summary>
    Public Sub LanguageSelect(ByVal LanguageName As String)
        CboLanguage.Items.Clear()
        For Each LanguageFile As String In IO.Directory.GetFiles(IO.Path.Combine(My.Application.Info.DirectoryPath, "Languages"), "*.txt")
            CboLanguage.Items.Add(IO.Path.GetFileNameWithoutExtension(LanguageFile))
        Next
        CboLanguage.SelectedItem = LanguageName
        If CboLanguage.SelectedIndex = -1 Then CboLanguage.SelectedItem = "English"

    End Sub

    ''' <summary>
    ''' Rebuilds LanguageTable from LanguageName.txt. Each line is split at its first "=" only, so
    ''' "6=a=b" stores "a=b" under 6. Lines without "=" or with a non-numeric left part are skipped,
    ''' and a repeated number keeps the later line's text.
    ''' </summary>
    Public Sub LanguageLoad(ByVal LanguageName As String)
        Dim Entry() As String
        LanguageTable.Clear()
        For Each LanguageLine As String In IO.File.ReadAllLines(IO.Path.Combine(My.Application.Info.DirectoryPath, "Languages", LanguageName & ".txt"))
            Entry = Split(LanguageLine, "=", 2)
            If Entry.Length = 2 AndAlso IsNumeric(Entry(0)) Then LanguageTable(CInt(Entry(0))) = Entry(1)
        Next

    End Sub

    Public Sub LanguageApply()
        Dim Captions() As Object = {cmdWindowsVistaDefrag, chkIndexService, chkNtfsDisableLastAccessUpdate, chkNtfsDisable8dot3NameCreation, _
            chkNtfsMemoryUsage, chkclearPageFilesAtShutdown, chkLargeSystemCache, chkXPSystemRestore, chkXPIndexService, chkBootTracing, _
            frameMoreInfo, cmdAutoTweak, FrameTop, txtAbout, FrameVista7, cmdVistaSystemRestore, lblSuperfetch, cmdRAMDisk, FrameXPVista, _
            lblPrefetcher, cmdDefault, cmdExit, cmdUpdate, frameAdvanced}

        For I As Integer = 0 To Captions.Length - 1
            Captions(I).Text = LanguageText(I + 1)
        Next

    End Sub

    ''' <summary>
    ''' Looks up EntryNumber in the table that LanguageLoad filled; TryGetValue raises no exception
    ''' when the number is absent.
    ''' </summary>
    Public Function LanguageText(ByVal EntryNumber As Integer) As String
        Dim EntryText As String = ""
        LanguageTable.TryGetValue(EntryNumber, EntryText)
        Return EntryText
    End Function
End Class
