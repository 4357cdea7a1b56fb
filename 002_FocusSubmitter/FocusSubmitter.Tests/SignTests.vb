Imports System.IO

' Job 5: Sign & Submit with the SQL Server stand-in, the token (SoftHSM2) and the SMTP server running.
Public Class SignTests
    Shared ReadOnly Pin As String = If(Environment.GetEnvironmentVariable("TOKEN_PIN"), "123456")
    Shared ReadOnly Mailbox As String = If(Environment.GetEnvironmentVariable("FOCUS_MAILBOX"), "/tmp/mail")

    ' A working folder as the start command sets it up: Focus.ini and the built signer in digisign/.
    Private Shared Function SetUpSigning(production As String) As String
        SetUpDatabase()
        Dim built = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../src/bin", New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory).Parent.Name, "net48/digisign")
        Process.Start("ln", "-s """ & Path.GetFullPath(built) & """ digisign").WaitForExit()
        writeIni("SETTINGS", "isLog", "Y")
        writeIni("SETTINGS", "Production", production)
        changedata("Update Config SET Config='" & Pin & "' where ConfigName='Digital_Key_Password'")
        Return Environment.CurrentDirectory
    End Function

    Private Shared Function SignSelected(main As frmMain) As List(Of String)
        For Each row As DataGridViewRow In main.jobGrid.Rows
            row.Cells(0).Value = True
        Next
        Return Messages(Sub() Raise(main, "btnSign_Click", EventArgs.Empty))
    End Function

    Private Shared Function MailsTo(address As String) As String()
        Dim dir = Path.Combine(Mailbox, "new")
        If Not Directory.Exists(dir) Then Return {}
        Return Directory.GetFiles(dir).Select(Function(f) File.ReadAllText(f)).Where(Function(m) m.Contains("To: " & address)).ToArray()
    End Function

    <Fact>
    Public Sub SignsMailsAndMarksSelectedJobs()
        Dim dir = SetUpSigning("N")
        changedata("Update flat_files SET isSubmitted='N', SubmittedBy=NULL where Job_No in (21,22,31)")
        Dim before = MailsTo("INBOM4@icegate.gov.in").Length + MailsTo("INNSA1@icegate.gov.in").Length
        Dim main = StartMain(Nothing, {"admin", "admin123"})
        Assert.Equal({"22", "21"}, Column(main.jobGrid, 1))

        ' Not in production: nothing is mailed and the jobs stay pending.
        Assert.Empty(SignSelected(main))
        Assert.Equal(before, MailsTo("INBOM4@icegate.gov.in").Length + MailsTo("INNSA1@icegate.gov.in").Length)
        Assert.Equal({"22", "21"}, Column(main.jobGrid, 1))

        writeIni("SETTINGS", "Production", "Y")
        Assert.Empty(SignSelected(main))

        Dim mails = MailsTo("INBOM4@icegate.gov.in").Concat(MailsTo("INNSA1@icegate.gov.in")).ToArray()
        Assert.Equal(before + 2, mails.Length)
        Dim last = mails.Where(Function(m) m.Contains("BE0022Signed.be")).Single()
        Assert.Contains("Subject: SMTP Submission", last)
        Assert.Contains("To: INBOM4@icegate.gov.in", last)
        Dim attachment = System.Text.RegularExpressions.Regex.Match(last, "BE0022Signed\.be""?\s*\r?\n\r?\n([A-Za-z0-9+/=\r\n]+)").Groups(1).Value
        Dim signed = Text.Encoding.UTF8.GetString(Convert.FromBase64String(attachment))
        Assert.StartsWith("HREC ZZ BE 0022" & vbLf & "<START-SIGNATURE>", signed)
        Assert.Contains("<START-CERTIFICATE>", signed)

        Assert.Equal("Y|999999", ReturnFieldName("Select isSubmitted || '|' || SubmittedBy from flat_files where Job_No=22"))
        Assert.Equal("Y|999999", ReturnFieldName("Select isSubmitted || '|' || SubmittedBy from flat_files where Job_No=21"))
        Assert.Empty(Directory.GetDirectories(dir).Where(Function(d) Path.GetFileName(d) <> "digisign"))
        Assert.Equal(0, main.jobGrid.Rows.Count)

        ' Chennai has no mail settings: its job is not mailed with Mumbai's, but kept in the default folder.
        main.txtBrName.SelectedIndex = 1
        Assert.Equal({"31"}, Column(main.jobGrid, 1))
        Assert.Equal({"Email Not Configured! You may have to manually upload the flat file!!!"}, SignSelected(main))
        Assert.Empty(MailsTo("INMAA1@icegate.gov.in"))
        Assert.Equal("\Focus\FlatFiles\", ReadIni("SETTINGS", "Default Folder", ""))
        Assert.Equal("Y|999999", ReturnFieldName("Select isSubmitted || '|' || SubmittedBy from flat_files where Job_No=31"))
        main.Dispose()
    End Sub

    <Fact>
    Public Sub LogInFolderThatCannotBeWrittenFails()
        Environment.CurrentDirectory = "/proc"
        Assert.False(WriteLog("Starting Signing process"))
    End Sub

    <Fact>
    Public Sub WithoutMailSettingsFilesStayInFolderAndAreLogged()
        Dim dir = SetUpSigning("N")
        writeIni("SETTINGS", "Folder Name", Path.Combine(dir, "flat"))
        changedata("Update flat_files SET isSubmitted='N', SubmittedBy=NULL where Job_No=31")
        Dim before = Directory.Exists(Path.Combine(Mailbox, "new")) AndAlso Directory.GetFiles(Path.Combine(Mailbox, "new")).Length > 0
        Dim main = StartMain(Nothing, {"oneil", "imp'123"})
        Assert.Equal({"31"}, Column(main.jobGrid, 1))

        Assert.Equal({"Email Not Configured! You may have to manually upload the flat file!!!"}, SignSelected(main))

        Assert.Equal("YES", main.cmbManualsubmit.Text)
        Assert.Equal("HREC ZZ BE 0031", File.ReadAllText(Path.Combine(dir, "flat", "BE0031.be")))
        Assert.StartsWith("HREC ZZ BE 0031" & vbLf & "<START-SIGNATURE>", File.ReadAllText(Path.Combine(dir, "flat", "BE0031Signed.be")))
        Assert.Contains("Job No.31 is not submitted through email", File.ReadAllText(Path.Combine(dir, "SubmitterLog.log")))
        Assert.Empty(MailsTo("INMAA1@icegate.gov.in"))
        Assert.Equal("Y|101", ReturnFieldName("Select isSubmitted || '|' || SubmittedBy from flat_files where Job_No=31"))
        main.Dispose()
    End Sub
End Class
