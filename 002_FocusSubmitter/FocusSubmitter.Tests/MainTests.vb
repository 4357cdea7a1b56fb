Imports System.Data.SqlClient

' Jobs 2, 3, 4 and 6 against the SQL Server stand-in (.ci/run starts it with the demo rows).
Public Class MainTests
    <Fact>
    Public Sub LogInListMarkAndSaveKeyPassword()
        SetUpDatabase()
        changedata("Update flat_files SET isSubmitted='N', SubmittedBy=NULL where Job_No in (21,22,31)")
        changedata("Delete from Config where br_Code=2")
        Dim loginMessages As List(Of String) = Nothing
        Dim main = StartMain(loginMessages, {"", ""}, {"admin", "wrong"}, {"admin", "admin123"})

        Assert.Equal({"User Name cannot be blank!", "Invalid User Name or Password!"}, loginMessages)
        Assert.Equal("999999", EmployeeID)
        Assert.Equal("Focus Demo Logistics", main.lblCoName.Text)
        Assert.Equal("Administrator", main.txtUserName.Text)
        Assert.Equal({"Export", "Exp GR", "Exp Amendment", "Import", "Imp Amendment", "Imp Query"}, Items(main.cmbModule))
        Assert.Equal({"Mumbai", "Chennai"}, Items(main.txtBrName))
        Assert.Equal({"2023-2024", "2024-2025", "2025-2026"}, Items(main.cmbYear))
        Assert.Equal("Import", main.cmbModule.Text)
        Assert.Equal({"22", "21"}, Column(main.jobGrid, 1))
        Assert.Equal({"Western Foods", "Harbour Imports"}, Column(main.jobGrid, 5))

        ' The header check box selects all and enables the buttons; unchecking disables them.
        Dim header = Field(Of CheckBox)(main, "headerCheckBox")
        header.Checked = True
        Raise(main, "HeaderCheckBox_Clicked", EventArgs.Empty)
        Assert.True(main.jobGrid.Rows.Cast(Of DataGridViewRow).All(Function(r) CBool(r.Cells(0).Value)))
        Assert.True(main.btnSign.Enabled AndAlso main.btnMark.Enabled)
        header.Checked = False
        Raise(main, "HeaderCheckBox_Clicked", EventArgs.Empty)
        Assert.False(main.btnSign.Enabled OrElse main.btnMark.Enabled)

        ' Mark as Submitted: only the selected job, by this user, and it leaves the list.
        main.jobGrid.Rows(0).Cells(0).Value = True
        Raise(main, "btnMark_Click", EventArgs.Empty)
        Assert.Equal("Y|999999", ReturnFieldName("Select isSubmitted || '|' || SubmittedBY from flat_files where Job_No=22"))
        Assert.Equal("N", ReturnFieldName("Select isSubmitted from flat_files where Job_No=21"))
        Assert.Equal({"21"}, Column(main.jobGrid, 1))

        ' The refresh icon reloads the list.
        changedata("Update flat_files SET isSubmitted='N' where Job_No=22")
        Raise(main, "picRefresh_Click", EventArgs.Empty)
        Assert.Equal({"22", "21"}, Column(main.jobGrid, 1))

        ' Other module, branch and year pick their own pending rows.
        main.cmbModule.Text = "Export"
        Assert.Equal({"12", "11"}, Column(main.jobGrid, 1))
        Assert.Equal({"Coastal Traders", "Sagar Exports"}, Column(main.jobGrid, 5))
        main.cmbYear.Text = "2024-2025"
        Assert.Equal({"13"}, Column(main.jobGrid, 1))
        main.cmbModule.Text = "Import"
        main.txtBrName.SelectedIndex = 1
        main.cmbYear.Text = "2023-2024"
        Assert.Equal({"31"}, Column(main.jobGrid, 1))

        ' Digital Key Password: blank refused, then inserted for Chennai, then updated.
        Assert.Equal("", KeyPass)
        For Each typed In {"", "pin'2", "654321"}
            Dim shown = Messages(Sub() Raise(main, "btnKeyPass_Click", EventArgs.Empty),
                                 Sub(f)
                                     Dim keyForm = DirectCast(f, frmKeyPass)
                                     keyForm.txtKeyPass.Text = typed
                                     Raise(keyForm, "btnSave_Click", EventArgs.Empty)
                                     If typed = "" Then
                                         keyForm.txtKeyPass.Text = "pin'2"
                                         Raise(keyForm, "btnSave_Click", EventArgs.Empty)
                                     End If
                                 End Sub)
            Assert.Equal(If(typed = "", {"Key Password cannot be blank!"}, New String() {}), shown)
        Next
        Assert.Equal("654321", KeyPass)
        Assert.True(main.Enabled)
        Assert.Equal("1", ReturnFieldName("Select count(*) from Config where br_Code=2 and ConfigName='Digital_Key_Password'"))
        main.txtBrName.SelectedIndex = 0
        Assert.Equal("123456", KeyPass)
        main.txtBrName.SelectedIndex = 1
        Assert.Equal("654321", KeyPass)
        main.Dispose()
    End Sub

    <Fact>
    Public Sub ImportUserSeesOnlyItsModulesAndBranch()
        SetUpDatabase()
        Dim main = StartMain(Nothing, {"oneil", "imp'123"})
        Assert.Equal("Ann O'Neil", main.txtUserName.Text)
        Assert.Equal({"Import", "Imp Amendment", "Imp Query"}, Items(main.cmbModule))
        Assert.Equal({"Chennai"}, Items(main.txtBrName))
        main.Dispose()
    End Sub
End Class
