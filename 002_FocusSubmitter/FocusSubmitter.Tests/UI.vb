Imports System.IO
Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Drives the forms as a user would, under Xvfb: runs their own handlers, closes the message boxes
' they show and gives back the texts, answers their dialogs, and gives each test its own working folder.
Module UI
    Function Messages(action As Action, Optional dialog As Action(Of Form) = Nothing) As List(Of String)
        Dim seen As New List(Of String)
        Dim answered As New HashSet(Of Form)
        Dim failure As Exception = Nothing
        Dim t As New Timer With {.Interval = 50}
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                   If f.GetType().Name = "MessageBoxForm" Then
                                       seen.Add(CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
                                       f.Close()
                                   ElseIf f.Modal AndAlso f.Visible AndAlso dialog IsNot Nothing AndAlso answered.Add(f) Then
                                       ' Answered after this tick, so that the timer goes on closing message boxes.
                                       f.BeginInvoke(Sub()
                                                         Try
                                                             dialog(f)
                                                         Catch ex As Exception
                                                             failure = ex
                                                             f.Dispose()
                                                         End Try
                                                     End Sub)
                                   End If
                               Next
                           End Sub
        t.Start()
        Try
            action()
        Finally
            t.Stop()
        End Try
        If failure IsNot Nothing Then Throw New Exception("The dialog's answer failed", failure)
        Return seen
    End Function

    Sub Raise(target As Object, handler As String, e As EventArgs)
        target.GetType().GetMethod(handler, BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.Public).Invoke(target, {target, e})
    End Sub

    Function Field(Of T)(target As Object, name As String) As T
        Return CType(target.GetType().GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(target), T)
    End Function

    ' A working folder whose Focus.ini points at the SQL Server stand-in, as the setup dialog writes it.
    Sub SetUpDatabase()
        NewWorkFolder()
        writeIni("SETTINGS", "URL", "127.0.0.1")
        writeIni("SETTINGS", "dbName", Encrypt("FocusDB", encText))
        writeIni("SETTINGS", "dbPass", Encrypt("sa-pass", encText))
        writeIni("SETTINGS", "dbPort", If(Environment.GetEnvironmentVariable("FOCUS_DB_PORT"), "1433"))
        Connection = openConnection()
    End Sub

    ' Starts frmMain as the program does, logging in through frmLogin with the answers given in turn.
    ' Each dialog is answered once per call: an answer that leaves it open goes on in the same call.
    Function StartMain(ByRef shown As List(Of String), ParamArray logins As String()()) As frmMain
        EmployeeID = ""
        Dim main As New frmMain()
        shown = Messages(Sub() main.Show(), Sub(f)
                                                For Each answer In logins
                                                    Dim login = DirectCast(f, frmLogin)
                                                    login.txtUserName.Text = answer(0)
                                                    login.txtPassword.Text = answer(1)
                                                    Raise(login, "btnLogin_Click", EventArgs.Empty)
                                                Next
                                            End Sub)
        Return main
    End Function

    Function Column(grid As DataGridView, index As Integer) As String()
        Return grid.Rows.Cast(Of DataGridViewRow).Select(Function(r) Convert.ToString(r.Cells(index).Value)).ToArray()
    End Function

    Function Items(box As ComboBox) As String()
        Return box.Items.Cast(Of Object).Select(Function(i) If(TypeOf i Is KeyValuePair(Of String, String), DirectCast(i, KeyValuePair(Of String, String)).Value, i.ToString())).ToArray()
    End Function

    Function NewWorkFolder() As String
        Dim dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())
        Directory.CreateDirectory(dir)
        Environment.CurrentDirectory = dir
        Return dir
    End Function
End Module
