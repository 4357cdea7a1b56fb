Imports System.ComponentModel
Imports System.IO

Public Class SetupTests
    <Fact>
    Public Sub SetupDialogRefusesBlanksAndWritesFocusIni()
        Dim dir = NewWorkFolder()
        Dim form As New frmPassCode()
        Dim cancel As New CancelEventArgs()
        Assert.Equal({"URL Cannot be blank"}, Messages(Sub() Raise(form, "txtURL_Validating", cancel)))
        Assert.True(cancel.Cancel)
        cancel = New CancelEventArgs()
        Assert.Equal({"DB Name cannot be blank!"}, Messages(Sub() Raise(form, "txtDBName_Validating", cancel)))
        Assert.True(cancel.Cancel)

        ' Without Focus.ini the main window starts the setup dialog: Save, then OK gives the window back.
        Dim main As New frmMain()
        Messages(Sub() main.Show(), Sub(f)
                                        Dim setup = DirectCast(f, frmPassCode)
                                        setup.txtURL.Text = "127.0.0.1"
                                        setup.txtDBName.Text = "FocusDB"
                                        setup.txtDBPass.Text = "s3cret"
                                        setup.txtDBPort.Text = "1433"
                                        Raise(setup, "btnSave_Click", EventArgs.Empty)
                                        Assert.Equal("&OK", setup.btnSave.Text)
                                        Raise(setup, "btnSave_Click", EventArgs.Empty)
                                    End Sub)
        Assert.True(main.Enabled)
        main.Dispose()
        Assert.Contains("[SETTINGS]", File.ReadAllText(Path.Combine(dir, "Focus.ini")))
        Assert.Equal("127.0.0.1", ReadIni("SETTINGS", "URL", ""))
        Assert.NotEqual("FocusDB", ReadIni("SETTINGS", "dbName", ""))
        Assert.Equal("FocusDB", Decrypt(ReadIni("SETTINGS", "dbName", ""), encText))
        Assert.Equal("s3cret", Decrypt(ReadIni("SETTINGS", "dbPass", ""), encText))
        Assert.Equal("1433", ReadIni("SETTINGS", "dbPort", ""))
    End Sub

    <Fact>
    Public Sub SetupDialogFetchesDatabaseDetailsFromVendorService()
        Dim dir = NewWorkFolder()
        Dim form As New frmPassCode()
        form.txtURL.Text = "127.0.0.2"
        Assert.Empty(Messages(Sub() Raise(form, "txtURL_Validating", New CancelEventArgs())))
        Assert.Equal("", form.txtDBName.Text & form.txtDBPass.Text)

        form.txtURL.Text = "127.0.0.1"
        Assert.Empty(Messages(Sub() Raise(form, "txtURL_Validating", New CancelEventArgs())))
        Assert.Equal({"FocusDB", "vendor-pass", "1433"}, {form.txtDBName.Text, form.txtDBPass.Text, form.txtDBPort.Text})
        Raise(form, "btnSave_Click", EventArgs.Empty)
        Assert.Equal("vendor-pass", Decrypt(ReadIni("SETTINGS", "dbPass", ""), encText))
    End Sub

    <Fact>
    Public Sub IniKeepsSectionsAndReplacesValues()
        Dim dir = NewWorkFolder()
        Assert.Equal("fallback", ReadIni("SETTINGS", "URL", "fallback"))
        writeIni("SETTINGS", "URL", "first")
        writeIni("OTHER", "URL", "other")
        writeIni("SETTINGS", "isLog", "Y")
        writeIni("SETTINGS", "URL", "second")
        Assert.Equal("second", ReadIni("SETTINGS", "URL", ""))
        Assert.Equal("Y", ReadIni("settings", "ISLOG", ""))
        Assert.Equal("other", ReadIni("OTHER", "URL", ""))
        Assert.Equal("none", ReadIni("OTHER", "isLog", "none"))
        Assert.Equal({"[SETTINGS]", "URL=second", "isLog=Y", "[OTHER]", "URL=other"}, File.ReadAllLines(Path.Combine(dir, "Focus.ini")))
    End Sub

    <Fact>
    Public Sub RecordsetFromDataTableFiltersAndWalks()
        Dim dt As New DataTable
        dt.Columns.Add("Job_No", GetType(Integer))
        dt.Columns.Add("FlatFileName", GetType(String))
        dt.Rows.Add(12, "a.txt")
        dt.Rows.Add(7, DBNull.Value)
        dt.Rows.Add(12, "c.txt")

        Dim rs = ConvertToRecordset(dt)
        rs.MoveFirst()
        Assert.Equal(12, rs.Fields("job_no").Value)
        rs.MoveNext()
        Assert.Equal("", rs.Fields(1).Value & "")

        rs.Filter = "Job_No=12"
        Dim names As New List(Of String)
        Do While Not rs.EOF
            names.Add(rs.Fields("FlatFileName").Value)
            rs.MoveNext()
        Loop
        Assert.Equal({"a.txt", "c.txt"}, names)
        rs.Filter = "Job_No=99"
        Assert.True(rs.EOF)
    End Sub
End Class
