Imports ADODB
Imports System.Data.SqlClient
Imports System.Net
Imports System.IO
Imports System.Net.Mail
Imports System.ComponentModel
Public Class frmMain
    ''' <summary>
    ''' Mail domain suffix appended to a job's POF value to form the recipient address; doSign sets
    ''' it and filesubmit reads it, so filesubmit must run after doSign.
    ''' </summary>
    Public icegateURL As String = ""
    ''' <summary>
    ''' SMTP settings shared between doSign, which loads them from config_email for the chosen
    ''' company and branch, and filesubmit, which sends with them. An empty host makes filesubmit
    ''' skip email.
    ''' </summary>
    Dim host As String = ""
    Dim mailUser As String = ""
    Dim mailPwd As String = ""
    Dim enableSSL As Boolean = False
    ''' <summary>
    ''' Kept as text from the SendUsing column; filesubmit compares it with 465 and assigns it to
    ''' SmtpClient.Port, so it must hold a number.
    ''' </summary>
    Dim mailPort As String = ""
    Dim isSubmitted As Boolean = False
    Dim fName As String = ""
    ''' <summary>
    ''' Mirrors the isLog INI setting ("Y" turns it on). Most WriteLog calls in this form check it
    ''' first.
    ''' </summary>
    Public isLogCreated As Boolean = False
    ''' <summary>
    ''' Set only after the load-time login dialog has been shown, so frmMain_Activated can re-prompt
    ''' for login without doing so before startup finishes.
    ''' </summary>
    Dim actRun As Boolean = False

    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' An empty URL means the installation is not set up yet: only the passcode dialog is
        ' shown, and no connection, company, login or lists are loaded.
        Dim strURL As String = ReadIni("SETTINGS", "URL", "")
        If strURL = "" Then
            frmPassCode.ShowDialog()
        Else
            Dim VersionInfo As String = My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor & "." & My.Application.Info.Version.Build & "." & My.Application.Info.Version.Revision
            lblVersion.Text = "Version: " & VersionInfo
            Connection = openConnection()

            Try
                ' Adds an identity ID column to flat_Files. LoadJobs sorts by a.ID desc, so it
                ' needs this column. The error raised once the column already exists is swallowed,
                ' so the statement can run on every start.
                changedata("ALTER TABLE flat_Files ADD ID INT IDENTITY(1,1) ")

            Catch ex1 As Exception


            End Try


            Dim rs As New Recordset
            ' The configured URL is matched against the company's IP column. That row supplies
            ' mCoCode, which every later branch, year, job and config query filters on.
            rs = getdatatable("Select * from company where IP='" & ReadIni("SETTINGS", "URL", "") & "'")


            If Not rs.EOF Then
                mCoCode = rs.Fields("compID").Value & ""

                lblCoName.Text = rs.Fields("CompanyName").Value & ""

            Else
                MsgBox("URL " & ReadIni("SETTINGS", "URL", "") & " does not exists!", vbInformation, DrName)
                ' An unknown URL ends the process with exit code 7 before the login dialog is
                ' shown.
                System.Environment.Exit(7)
            End If
            If mCoCode <> "" Then
                ' The login dialog is expected to fill EmployeeID and EmployeeName. LoadModule and
                ' LoadBranch read EmployeeID right after it.
                frmLogin.ShowDialog()
                actRun = True
            End If

            txtUserName.Text = EmployeeName
            If mCoCode <> "" Then
                ' Order matters: modules first, then branches (which reads the module-driven
                ' access rights and also calls loadYear), then years again.
                LoadModule()
                LoadBranch()
                loadYear()
            End If

        End If
        ' On first run each INI flag is written with its default ("N", "NO", "N"), so later runs
        ' find an explicit value to edit.
        Dim strLog As String = ReadIni("SETTINGS", "isLog", "")
        If strLog = "" Then
            writeIni("SETTINGS", "isLog", "N")
            isLogCreated = False
        Else
            isLogCreated = (strLog = "Y")
        End If

        Dim strManualSubmit As String = ReadIni("SETTINGS", "Manual Submit", "")
        If strManualSubmit = "" Then
            writeIni("SETTINGS", "Manual Submit", "NO")
            cmbManualsubmit.Text = "NO"
        Else
            ' Any stored value other than exactly "YES" is treated as "NO".
            If strManualSubmit <> "YES" Then
                cmbManualsubmit.Text = "NO"
            Else
                cmbManualsubmit.Text = "YES"
            End If
        End If

        Dim strProduction As String = ReadIni("SETTINGS", "Production", "")
        If strProduction = "" Then
            writeIni("SETTINGS", "Production", "N")
            strProduction = "N"
        End If

    End Sub
    ''' <summary>
    ''' Fills the module list from the user's access rights and selects the default module. It also
    ''' empties the branch and year lists, so LoadBranch and loadYear must run after it to refill
    ''' them.
    ''' </summary>
    Public Function LoadModule()
        cmbModule.Items.Clear()
        txtBrName.Items.Clear()
        cmbYear.Items.Clear()
        If EmployeeID <> "" Then
            ' The ID "999999" skips the rights lookup and gets all six modules. Other users get
            ' the three export modules only with a modify right on menu 773, and the three import
            ' modules only with one on menu 591.
            If EmployeeID <> "999999" Then
                Dim rsBR As New Recordset
                rsBR = getdatatable("Select Branch from ADMIN_ACCESSRIGHT where MenuID='773' and UserID='" & EmployeeID & "' and Modify_Flag=1")
                If Not rsBR.EOF Then
                    cmbModule.Items.Add("Export")
                    cmbModule.Items.Add("Exp GR")
                    cmbModule.Items.Add("Exp Amendment")
                End If
                Dim rsIm As New Recordset
                rsIm = getdatatable("Select Branch from ADMIN_ACCESSRIGHT where MenuID='591' and UserID='" & EmployeeID & "' and Modify_Flag=1")
                If Not rsIm.EOF Then
                    cmbModule.Items.Add("Import")
                    cmbModule.Items.Add("Imp Amendment")
                    cmbModule.Items.Add("Imp Query")
                End If

            Else
                cmbModule.Items.Add("Export")
                cmbModule.Items.Add("Exp GR")
                cmbModule.Items.Add("Exp Amendment")
                cmbModule.Items.Add("Import")
                cmbModule.Items.Add("Imp Amendment")
                cmbModule.Items.Add("Imp Query")

            End If


            If cmbModule.Items.Count > 0 Then
                Dim DefModule As String
                ' The default module comes from the INI, and "Import" is written there on first
                ' use. If the stored name is not in the list, for example because the user lacks
                ' import rights, nothing is selected.
                DefModule = ReadIni("SETTINGS", "Default Module", "")
                If DefModule = "" Then
                    writeIni("SETTINGS", "Default Module", "Import")
                    DefModule = "Import"
                End If

                For cnt = 0 To cmbModule.Items.Count - 1
                    If cmbModule.Items(cnt).ToString = DefModule Then
                        cmbModule.Text = cmbModule.Items(cnt).ToString
                        Exit For
                    End If
                Next
            End If
        End If
    End Function
    ''' <summary>
    ''' Binds the branch combo to the branches the user may use for the current company, then
    ''' selects the first one and rebuilds the year list.
    ''' </summary>
    Sub LoadBranch()

        Dim rsBr As New Recordset

        If EmployeeID = "999999" Then
            ' "999999" sees every branch of the company. Other users are limited to the branches
            ' named in their 773 or 591 modify rights.
            rsBr = getdatatable("Select BranchID, BranchName from Branch_Master where CompanyID='" & mCoCode & "'")

        Else
            Dim rsBrAcc As New Recordset
            Dim strBrCode As String
            strBrCode = ""

            rsBrAcc = getdatatable("Select distinct Branch from ADMIN_ACCESSRIGHT where (MenuID='773' or MenuID='591') and UserID='" & EmployeeID & "' and Modify_Flag=1")
            If Not rsBrAcc.EOF Then
                rsBrAcc.MoveFirst()
                Do While Not rsBrAcc.EOF
                    strBrCode = strBrCode & rsBrAcc.Fields("Branch").Value & ","
                    rsBrAcc.MoveNext()
                Loop

            End If
            If strBrCode <> "" Then
                ' Drops the trailing comma. For example, rows 3 and 5 build "3,5," and then "3,5",
                ' which goes straight into the IN clause, so Branch values must be numeric.
                strBrCode = Strings.Left(strBrCode, Len(strBrCode) - 1)
                rsBr = getdatatable("Select BranchID, BranchName from Branch_Master where CompanyID='" & mCoCode & "' and BranchID in (" & strBrCode & ")")

            Else
                ' With no branch rights the method returns early. The combo keeps whatever it was
                ' bound to before, and no year list or jobs are loaded.
                MsgBox("No Branch access available for the user", vbInformation, DrName)
                cmbModule.Focus()
                Exit Sub
            End If

        End If


        If Not rsBr.EOF Then
            rsBr.MoveFirst()
            ' Unbinding first makes txtBrName_SelectedIndexChanged ignore the index changes caused
            ' while the new binding is set up.
            txtBrName.DataSource = Nothing

            Dim branch = New Dictionary(Of String, String)
            Do While Not rsBr.EOF
                ' Keyed by BranchID, so a duplicate BranchID from the query makes Dictionary.Add
                ' throw.
                branch.Add(rsBr.Fields("BranchID").Value & "", rsBr.Fields("BranchName").Value & "")
                rsBr.MoveNext()
            Loop
            ' Each item is a KeyValuePair(Of String, String). DisplayMember shows the branch name
            ' and ValueMember holds the ID, and txtBrName_SelectedIndexChanged casts SelectedItem
            ' back to that pair.
            txtBrName.DataSource = New BindingSource(branch, Nothing)
            txtBrName.DisplayMember = "Value"
            txtBrName.ValueMember = "Key"

        End If

        If txtBrName.Items.Count > 0 Then
            ' Selecting index 0 raises txtBrName_SelectedIndexChanged, which sets mBrCode, mBrName
            ' and KeyPass before loadYear runs.
            txtBrName.SelectedIndex = 0
            loadYear()
        End If

    End Sub
    ''' <summary>
    ''' Lists financial years from the company's starting scheme year up to the latest year in
    ''' Master_FinancYear. If either value does not parse (Val gives 0), the list stays empty.
    ''' </summary>
    Sub loadYear()
        cmbYear.Items.Clear()
        Dim intCoScheme As Integer = Val(ReturnFieldName("Select left(Scheme,4) from Company where CompID='" & mCoCode & "'"))
        Dim intLatestYear As Integer = Val(ReturnFieldName("Select top(1) right(FinancialYear,4) from Master_FinancYear order by FinID Desc"))

        If intCoScheme > 0 And intLatestYear > 0 Then

            ' Worked example with scheme 2018 and latest 2021: it adds "2018-2019", "2019-2020"
            ' and "2020-2021", and exits once strY reaches 2021. Because & binds looser than +,
            ' strY + 1 is added before concatenation.
            For year As Integer = intCoScheme To intLatestYear
                Dim strY As Integer = year
                cmbYear.Items.Add(strY & "-" & strY + 1)
                strY += 1
                If strY >= intLatestYear Then
                    Exit For
                End If
            Next
            ' Choosing the first, oldest year raises cmbYear_SelectedIndexChanged, which sets
            ' mYear and reloads the jobs.
            cmbYear.Text = cmbYear.Items(0).ToString
        End If
    End Sub

    Private Sub txtBrName_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtBrName.SelectedIndexChanged
        ' DataSource is Nothing while LoadBranch rebinds, so selection changes during rebinding
        ' are ignored here.
        If txtBrName.DataSource Is Nothing Then

        Else
            mBrCode = DirectCast(txtBrName.SelectedItem, System.Collections.Generic.KeyValuePair(Of String, String)).Key
            mBrName = DirectCast(txtBrName.SelectedItem, System.Collections.Generic.KeyValuePair(Of String, String)).Value
            ' KeyPass is the per-branch signing password. Execute_Submission passes it on the
            ' signer's command line, so it must be loaded before signing.
            KeyPass = ReturnFieldName("Select Config from Config where co_Code='" & mCoCode & "' and br_Code='" & mBrCode & "' and ConfigName='Digital_Key_Password'") & ""

            ' During start-up this event fires before the year list exists, so jobs are loaded
            ' only once module, branch and year all have items.
            If cmbModule.Items.Count > 0 And txtBrName.Items.Count > 0 And cmbYear.Items.Count > 0 Then
                LoadJobs()
            End If
        End If
    End Sub

    Private Sub cmbYear_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbYear.SelectedIndexChanged
        mYear = cmbYear.Text
        LoadJobs()
    End Sub

    ''' <summary>
    ''' Rebuilds the grid of unsubmitted flat files for the selected company, branch, year and
    ''' module, then adds a leading checkbox column with a header "select all" box.
    ''' </summary>
    Sub LoadJobs()

        If jobGrid.Columns.Count > 0 Then
            jobGrid.Columns.Clear()
        End If

        Dim dt As New DataTable
        If dt.Rows.Count <= 0 Then
            If dt.Columns.Count <= 0 Then
                dt.Columns.Add("EDI Job No")
                dt.Columns.Add("Job No")
                dt.Columns.Add("IEC")
                dt.Columns.Add("Branch")
                dt.Columns.Add("Name")
                dt.Columns.Add("PORT")
            End If
        End If

        ' The three export modules join flat_files to i_document_header and the others join
        ' b_header. Both queries return six columns in the same order (job, document, IEC, branch,
        ' name, POF), so the column indexes used below hold for either.
        If cmbModule.Text = "Export" Or cmbModule.Text = "Exp Amendment" Or cmbModule.Text = "Exp GR" Then
            ' Only rows with isSubmitted other than 'Y' are listed, newest ID first. Marking a job
            ' 'Y' in Execute_Submission or btnMark_Click drops it from the next load.
            dt = getsqldatatable("Select a.Job_No, b.DocNo, b.ImpExpCode, b.BranchNo, b.CHA_ExpName, a.POF from flat_files a LEFT JOIN i_document_header b on b.Co_Code=a.co_Code and b.Br_Code=a.br_Code and b.yCode=a.yCode and b.EDI_Job_No=a.Job_No where a.co_Code='" & mCoCode & "' and a.br_Code='" & mBrCode & "' and a.yCode='" & mYear & "' and a.Module='" & cmbModule.Text & "' and a.isSubmitted<>'Y' order by a.ID desc")
        Else
            dt = getsqldatatable("Select a.Job_No, b.BEDocNo, b.BEIECode, b.BEBrSrNo, b.BEImp_Name, a.POF from flat_files a LEFT JOIN b_header b on b.Co_Code=a.co_Code and b.Br_Code=a.br_Code and b.yCode=a.yCode and b.EDI_Job_No=a.Job_No where a.co_Code='" & mCoCode & "' and a.br_Code='" & mBrCode & "' and a.yCode='" & mYear & "' and a.Module='" & cmbModule.Text & "' and a.isSubmitted<>'Y' order by a.ID desc")

        End If

        jobGrid.DataSource = dt


        ' The new DataSource regenerates the columns, so the checkbox column is normally absent
        ' here and is inserted again. The handlers are removed before being added so repeated
        ' loads do not attach them twice.
        If jobGrid.Columns(0).Name <> "checkBoxColumn" Then
            Dim headerLocation As Point = jobGrid.GetCellDisplayRectangle(0, -1, True).Location
            ' Places the header checkbox over the first header cell, offset 8 px right and 2 px
            ' down.
            headerCheckBox.Location = New Point(headerLocation.X + 8, headerLocation.Y + 2)
            headerCheckBox.BackColor = Color.White
            headerCheckBox.Size = New Size(18, 18)
            RemoveHandler headerCheckBox.Click, AddressOf HeaderCheckBox_Clicked
            AddHandler headerCheckBox.Click, AddressOf HeaderCheckBox_Clicked
            jobGrid.Controls.Add(headerCheckBox)
            ' Add a CheckBox Column to the DataGridView at the first position
            Dim checkBoxColumn As New DataGridViewCheckBoxColumn()
            checkBoxColumn.HeaderText = ""
            checkBoxColumn.Width = 30
            checkBoxColumn.Name = "checkBoxColumn"
            jobGrid.Columns.Insert(0, checkBoxColumn)
            RemoveHandler jobGrid.CellContentClick, AddressOf jobGrid_CellClick
            AddHandler jobGrid.CellContentClick, AddressOf jobGrid_CellClick
        End If

        jobGrid.Columns(0).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter

        ' After the insert there are seven columns: checkbox, job no, document, IEC, branch, name,
        ' POF. Each gets 10% of (Width - Left) except the name column, which gets 40%. For
        ' example, Width 900 and Left 12 give 888, so about 89 px each and about 355 px for the
        ' name.
        jobGrid.Columns(0).Width = (jobGrid.Width - jobGrid.Left) * 0.1
        jobGrid.Columns(1).Width = (jobGrid.Width - jobGrid.Left) * 0.1
        jobGrid.Columns(2).Width = (jobGrid.Width - jobGrid.Left) * 0.1
        jobGrid.Columns(3).Width = (jobGrid.Width - jobGrid.Left) * 0.1
        jobGrid.Columns(4).Width = (jobGrid.Width - jobGrid.Left) * 0.1
        jobGrid.Columns(5).Width = (jobGrid.Width - jobGrid.Left) * 0.4
        jobGrid.Columns(6).Width = (jobGrid.Width - jobGrid.Left) * 0.1
        ' Every column except the checkbox is read-only, so only the selection can be edited.
        jobGrid.Columns(1).ReadOnly = True
        jobGrid.Columns(2).ReadOnly = True
        jobGrid.Columns(3).ReadOnly = True
        jobGrid.Columns(4).ReadOnly = True
        jobGrid.Columns(5).ReadOnly = True
        jobGrid.Columns(6).ReadOnly = True

    End Sub
    ''' <summary>
    ''' A single checkbox reused across reloads. LoadJobs re-positions it over the header cell and
    ''' re-attaches its Click handler.
    ''' </summary>
    Private headerCheckBox As New CheckBox()

    ' Event handler for when the header CheckBox is clicked
    Private Sub HeaderCheckBox_Clicked(sender As Object, e As EventArgs)
        ' Commit any pending changes
        jobGrid.EndEdit()

        ' Becomes True if any row ends up checked, which with a non-empty grid means the header
        ' box was checked. It enables or disables the Sign and Mark buttons together.
        Dim headerCheckBoxValue As Boolean = False

        ' Loop through all rows and set the CheckBox values based on the header CheckBox state
        For Each row As DataGridViewRow In jobGrid.Rows()
            Dim checkBox As DataGridViewCheckBoxCell = TryCast(row.Cells("checkBoxColumn"), DataGridViewCheckBoxCell)
            checkBox.Value = headerCheckBox.Checked
            If checkBox.Value = True Then
                headerCheckBoxValue = True
            End If
        Next
        If headerCheckBoxValue Then
            btnSign.Enabled = True
            btnMark.Enabled = True
        Else
            btnSign.Enabled = False
            btnMark.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Runs on clicks in the checkbox column. EditedFormattedValue is read because the clicked
    ''' cell's new state is not committed yet when CellContentClick fires.
    ''' </summary>
    Private Sub jobGrid_CellClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)
        If e.RowIndex >= 0 AndAlso e.ColumnIndex = 0 Then
            Dim allChecked As Boolean = True
            Dim anyChecked As Boolean = False
            For Each row As DataGridViewRow In jobGrid.Rows
                If Not Convert.ToBoolean(row.Cells("checkBoxColumn").EditedFormattedValue) Then
                    allChecked = False
                Else
                    anyChecked = True
                End If
            Next

            If anyChecked Then
                btnSign.Enabled = True
                btnMark.Enabled = True
            Else
                btnSign.Enabled = False
                btnMark.Enabled = False
            End If
            ' Keeps the header box in step with the rows: it is checked only when every row is
            ' checked. Setting Checked from code does not raise Click, so rows are not rewritten.
            headerCheckBox.Checked = allChecked
        End If
    End Sub

    Private Sub cmbModule_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbModule.SelectedIndexChanged
        ' Changing module rebuilds the branch list, because the user's branches depend on the
        ' module rights, and then reloads jobs if all three lists have items.
        LoadBranch()
        If cmbModule.Items.Count > 0 And txtBrName.Items.Count > 0 And cmbYear.Items.Count > 0 Then
            LoadJobs()
        End If
    End Sub

    Private Sub btnKeyPass_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnKeyPass.Click
        frmKeyPass.ShowDialog()
    End Sub

    Private Sub GroupBox1_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GroupBox1.Enter

    End Sub

    ''' <summary>
    ''' Collects the checked rows' job numbers (column 1, after the checkbox column) into a comma
    ''' list such as "101,102", then signs and submits them.
    ''' </summary>
    Private Sub btnSign_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSign.Click

        Dim jobList As String
        For Each row As DataGridViewRow In jobGrid.Rows()
            If Convert.ToBoolean(row.Cells("checkBoxColumn").EditedFormattedValue) Then
                ' jobList starts as Nothing. VB treats Nothing as "" in both the concatenation and
                ' the <> "" test, so no checked rows means nothing is done.
                jobList = jobList & row.Cells(1).FormattedValue & ","
            End If
        Next

        If jobList <> "" Then
            jobList = Strings.Left(jobList, Len(jobList) - 1)
            Dim coCode As String = mCoCode
            ' mBrCode holds the BranchID key as text and is converted to Integer here, so
            ' non-numeric branch IDs throw.
            Dim brCode As Integer = mBrCode
            Dim yCode As String = cmbYear.Text
            If doSign(coCode, brCode, yCode, jobList) Then
                LoadJobs()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Loads the SMTP settings for the company and branch into the shared fields, then runs
    ''' Execute_Submission. It returns True whenever the inputs are valid and no exception occurs,
    ''' even if the submission failed. On an exception it returns the default False.
    ''' </summary>
    Function doSign(ByVal coCode As String, ByVal brCode As Integer, ByVal yCode As String, ByVal JobNos As String) As Boolean

        Try
            If coCode <> "" And brCode > 0 And yCode <> "" And JobNos IsNot Nothing Then
                icegateURL = "@icegate.gov.in"
                Dim strEmail As String = ""
                strEmail = "Select * from config_email where co_Code='" & coCode & "' and br_Code=" & brCode

                Dim rs As Recordset = getdatatable(strEmail)
                If Not rs.EOF Then
                    host = rs.Fields("SMTPServer").Value & ""
                    mailUser = rs.Fields("UserName").Value & ""
                    ' The stored password is decrypted through Crypt before use.
                    mailPwd = Crypt(rs.Fields("Password").Value, "YOUR_PASSWORD_KEY")
                    enableSSL = (rs.Fields("smtpusessl").Value = 1)
                    mailPort = rs.Fields("SendUsing").Value & ""
                Else
                    MsgBox("Email Not Configured! You may have to manually upload the flat file!!!", vbInformation, DrName)
                    ' Without an email configuration, manual submission is forced on and host is
                    ' cleared. filesubmit then takes its non-email branch, which succeeds only
                    ' because manual mode is now "YES".
                    cmbManualsubmit.Text = "YES"
                    host = ""

                End If

                rs = Nothing

                If isLogCreated Then
                    WriteLog("Starting Signing process", "")
                End If

                ' Execute_Submission's result only decides this extra grid reload. btnSign_Click
                ' reloads again when True is returned.
                If Execute_Submission(coCode, brCode, yCode, JobNos) Then
                    LoadJobs()
                End If

                Return True
            Else
                Return False
            End If
        Catch ex As Exception

            Dim st As StackTrace = New StackTrace(ex, True)
            MsgBox(ex.Message & vbNewLine & "Error in BG_Dowork - Line number:" & st.GetFrame(0).GetFileLineNumber.ToString)
            If isLogCreated Then
                WriteLog(ex.ToString & vbNewLine & st.GetFrame(0).GetFileLineNumber.ToString, "")
            End If

        End Try

    End Function
    ''' <summary>
    ''' For each job number, it writes the stored flat file text to a working folder, signs it with
    ''' the external signer, then sends or leaves each signed file and marks the job submitted. A
    ''' signer failure ends the whole process. Any other exception returns False.
    ''' </summary>
    Function Execute_Submission(ByVal CoCode As String, ByVal brCode As String, ByVal yCode As String, ByVal JobNos As String) As Boolean
        Try
            Dim tmpPath As String

            If JobNos <> "" Then
                ' Manual mode keeps files in a lasting folder: the INI "Folder Name", or <drive of
                ' current dir>\Focus\FlatFiles\. For example, C:\App gives "C:" and then
                ' C:\Focus\FlatFiles\. The default is recorded as "Default Folder".
                If cmbManualsubmit.Text = "YES" Then
                    Dim sFolder As String = ReadIni("SETTINGS", "Folder Name", "")
                    If sFolder = "" Then
                        Dim strDrive As String = Path.GetPathRoot(Environment.CurrentDirectory).TrimEnd("\"c, "/"c)
                        If Not System.IO.Directory.Exists(strDrive & "\Focus\FlatFiles") Then
                            System.IO.Directory.CreateDirectory(strDrive & "\Focus\FlatFiles")
                            tmpPath = strDrive & "\Focus\FlatFiles" & "\"
                        Else
                            tmpPath = strDrive & "\Focus\FlatFiles" & "\"
                        End If
                        writeIni("SETTINGS", "Default Folder", tmpPath)
                    Else
                        If Strings.Right(Trim(sFolder), 1) = "\" Then
                            tmpPath = sFolder
                        Else
                            tmpPath = sFolder & "\"
                        End If
                    End If

                Else
                    ' Automatic mode uses a fresh GUID-named folder under the current directory,
                    ' which is deleted at the end.
                    tmpPath = Environment.CurrentDirectory & "\" & Guid.NewGuid.ToString & "\"
                End If

                If Not Directory.Exists(tmpPath) Then
                    Directory.CreateDirectory(tmpPath)
                End If

                Dim arrJobNos As String() = Split(JobNos, ",")
                If isLogCreated Then
                    WriteLog(arrJobNos.Count(), "")
                End If
                If arrJobNos.Count() > 0 Then
                    lblProgress.Text = "Generating Files....."

                    Dim sqlJobNos As String = ""
                    For iCounter = 0 To arrJobNos.Count() - 1
                        sqlJobNos = sqlJobNos & arrJobNos(iCounter) & ","
                        If isLogCreated Then
                            WriteLog("Job Nos:" & sqlJobNos, "")
                        End If
                    Next
                    Dim rs As New Recordset
                    Dim rsPOF As New Recordset
                    If sqlJobNos <> "" Then
                        sqlJobNos = Strings.Left(sqlJobNos, Len(sqlJobNos) - 1)
                        ' Fetches every selected job in one query. The loop below narrows this
                        ' recordset to one job at a time with Filter instead of querying again.
                        rs = getdatatable("Select distinct Job_No, FlatFileName, FlatFileText, ICEGATEID, POF from flat_files where co_Code='" & CoCode & "' and br_Code=" & brCode & " and yCode='" & yCode & "' and Module='" & cmbModule.Text & "' and isSubmitted<>'Y' and Job_No in (" & sqlJobNos & ") order by Job_No desc")
                        WriteLog("Select distinct Job_No, FlatFileName, FlatFileText, ICEGATEID, POF from flat_files where co_Code='" & CoCode & "' and br_Code=" & brCode & " and yCode='" & yCode & "' and Module='" & cmbModule.Text & "' and isSubmitted<>'Y' and Job_No in (" & sqlJobNos & ") order by Job_No desc", "")

                    End If
                    Dim dtFileNames(,) As String

                    For jCounter = 0 To arrJobNos.Count() - 1
                        If isLogCreated Then
                            WriteLog("Generating Flat File for " & arrJobNos(jCounter), "")
                        End If
                        lblProgress.Text = "Executing job no." & arrJobNos(jCounter)
                        rs.Filter = "Job_No=" & arrJobNos(jCounter)

                        If isLogCreated Then
                            WriteLog("filter for " & arrJobNos(jCounter), "")
                        End If
                        If Not rs.EOF Then
                            If isLogCreated Then
                                WriteLog(arrJobNos(jCounter) & " exists!", "")
                            End If
                            ' dtFileNames is a 3 x N table: row 0 job no, row 1 file name, row 2
                            ' POF. ReDim Preserve may change only the last dimension, so jobs are
                            ' the columns. A job missing from the recordset leaves its column
                            ' Nothing.
                            ReDim Preserve dtFileNames(2, jCounter)

                            dtFileNames(0, jCounter) = rs.Fields("job_No").Value & ""
                            dtFileNames(1, jCounter) = rs.Fields("FlatFileName").Value & ""
                            dtFileNames(2, jCounter) = rs.Fields("POF").Value & ""
                            Dim fileToWrite As String = tmpPath & "\" & rs.Fields("FlatFileName").Value & ""

                            writeFile(rs.Fields("FlatFileText").Value, fileToWrite)
                            If isLogCreated Then
                                WriteLog("File created!", "")
                            End If

                            Dim p As New Process()
                            p.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
                            p.StartInfo.FileName = Environment.CurrentDirectory & "\digisign\digisignXML.exe"
                            ' Arguments are the quoted file path, KeyPass, "PK:" plus the company
                            ' code, and an empty quoted argument. No value here may contain spaces
                            ' except the path.
                            p.StartInfo.Arguments = Trim("""" & fileToWrite & """") & Space(1) & KeyPass & Space(1) & "PK:" & Trim(mCoCode) & Space(1) & """" & """"
                            p.StartInfo.UseShellExecute = False
                            p.StartInfo.RedirectStandardOutput = True
                            p.StartInfo.CreateNoWindow = True
                            p.Start()
                            ' Standard output is read fully before WaitForExit. Waiting first
                            ' could block if the signer fills the redirected output pipe.
                            Dim output As String = p.StandardOutput.ReadToEnd()
                            p.WaitForExit()
                            p.Dispose()
                            WriteLog(output, "")
                            ' Output starting with "00" is treated as success. Anything else is
                            ' shown and ends the application with exit code 7, leaving the
                            ' remaining jobs unprocessed and none of this batch marked submitted.
                            If Strings.Left(output, 2) = "00" Then
                                If isLogCreated Then
                                    WriteLog("File created!", "")
                                End If
                            Else
                                If isLogCreated Then
                                    WriteLog(output, "")
                                End If
                                MsgBox(output, MsgBoxStyle.Critical, DrName)
                                System.Environment.Exit(7)
                            End If


                        End If

                    Next

                    lblProgress.Text = "Signing Files. This may take some time depends upon number of files ..."

                    If dtFileNames IsNot Nothing AndAlso dtFileNames.GetLength(1) > 0 Then
                        lblProgress.Text = "Uploading Files...."

                        For mCounter = 0 To dtFileNames.GetLength(1) - 1
                            Dim jobNo As Integer = Val(dtFileNames(0, mCounter))
                            ' An empty or Nothing file name, including a job the recordset lacked,
                            ' is only logged and skipped.
                            If dtFileNames(1, mCounter) <> "" Then
                                Dim origFile As String = tmpPath & "\" & dtFileNames(1, mCounter)
                                Dim OnlyFileName As String = Path.GetFileNameWithoutExtension(origFile)
                                Dim OnlyExtOfFile As String = Path.GetExtension(origFile)
                                ' Looks for the signed copy next to the original with "Signed"
                                ' before the extension. For example, BE123.txt becomes
                                ' BE123Signed.txt. A job whose signed file is absent is skipped
                                ' without a log entry.
                                Dim signedFile As String = tmpPath & OnlyFileName & "Signed" & OnlyExtOfFile
                                If File.Exists(signedFile) Then
                                    If isLogCreated Then
                                        WriteLog("signed File exists at " & signedFile, "")
                                    End If
                                    lblProgress.Text = "Submitting job " & jobNo
                                    isSubmitted = False
                                    ' The job's POF value is passed as the mailbox name. Only when
                                    ' filesubmit returns True is the row set to isSubmitted='Y',
                                    ' which removes it from LoadJobs.
                                    If filesubmit(signedFile, jobNo, dtFileNames(2, mCounter), cmbModule.Text) Then
                                        changedata("Update flat_files SET isSubmitted='Y',SubmittedBy=" & EmployeeID & " where co_Code='" & CoCode & "' and br_Code=" & brCode & " and yCode='" & mYear & "' and Job_No=" & jobNo & " and Module='" & cmbModule.Text & "'")
                                        If isLogCreated Then
                                            WriteLog("Update flat_files SET isSubmitted='Y',SubmittedBy=" & EmployeeID & " where co_Code='" & CoCode & "' and br_Code=" & brCode & " and yCode='" & mYear & "' and Job_No=" & jobNo & " and Module='" & cmbModule.Text & "'", "")
                                        End If

                                        Dim logMsg As String = ""
                                        If cmbModule.Text = "Export" Then
                                            logMsg = "Flat file submitted. "
                                        ElseIf cmbModule.Text = "Exp Amendment" Then
                                            logMsg = "Export Amendment Flat File submited"
                                        ElseIf cmbModule.Text = "Exp GR" Then
                                            logMsg = "Export GR Flat File Submitted."
                                        ElseIf cmbModule.Text = "Import" Then
                                            logMsg = "Flat file submitted."
                                        ElseIf cmbModule.Text = "Imp Amendment" Then
                                            logMsg = "Import Amendment Flat file submitted!"
                                        ElseIf cmbModule.Text = "Imp Query" Then
                                            logMsg = "Import Query Reply Submitted"
                                        End If

                                    End If
                                End If
                            Else
                                If isLogCreated Then
                                    WriteLog("Job No" & jobNo & " - Flat File Name does not exists!", "")
                                End If
                            End If
                        Next
                    End If
                    ' Only the temporary GUID folder is removed. In manual mode the plain and
                    ' signed files stay for manual upload.
                    If cmbManualsubmit.Text <> "YES" Then
                        deleteFolder(tmpPath)
                    End If
                    lblProgress.Text = "Selected Files Submitted"
                End If

            End If
            Return True
        Catch ex As Exception
            Dim st As StackTrace = New StackTrace(ex, True)
            MsgBox(ex.Message & vbNewLine & "Error in BG_Dowork - Line number:" & st.GetFrame(0).GetFileLineNumber.ToString)
            If isLogCreated Then
                WriteLog(ex.ToString & vbNewLine & st.GetFrame(0).GetFileLineNumber.ToString, "")
            End If
            Return False
        End Try



    End Function
    ''' <summary>
    ''' Emails one signed file, or, when email is off, reports success only if manual submission is
    ''' selected. The caller marks the job submitted only on True.
    ''' </summary>
    Function filesubmit(ByVal signedFile As String, ByVal jobNo As Integer, ByVal ICEGATEID As String, ByVal mModule As String) As Boolean
        Try


            Dim strProduction As String = ReadIni("SETTINGS", "Production", "")
            If strProduction = "" Then
                writeIni("SETTINGS", "Production", "N")
                strProduction = "N"
            End If

            ' Mail is sent only when an SMTP host is configured and the INI Production flag is
            ' "Y". In any other case nothing leaves the machine.
            If host <> "" And strProduction = "Y" Then
                Dim ToEmail As String = ICEGATEID & icegateURL
                WriteLog(ToEmail, "")

                Dim SmtpServer As New SmtpClient()
                Dim mail As New MailMessage()
                SmtpServer.Credentials = New Net.NetworkCredential(mailUser, mailPwd)
                ' SmtpClient supports only explicit TLS (STARTTLS), so a configured 465 (implicit
                ' TLS) is replaced with 587. mailPort text is converted to a number for the
                ' comparison and the assignment.
                If mailPort = 465 Then
                    SmtpServer.Port = 587
                Else
                    SmtpServer.Port = mailPort
                End If

                SmtpServer.Host = host
                SmtpServer.EnableSsl = enableSSL

                mail = New MailMessage()
                mail.From = New MailAddress(mailUser)
                mail.To.Add(ToEmail)
                mail.Subject = "SMTP Submission"
                mail.IsBodyHtml = True
                mail.Body = "<br></br><br></br>This is an auto-generated message. Please do not reply. Thank you.<br></br><br></br>"

                'Add Attachments
                Dim attachment As System.Net.Mail.Attachment
                attachment = New System.Net.Mail.Attachment(signedFile)
                mail.Attachments.Add(attachment)

                ' Send throws on any SMTP failure, which the Catch turns into False, so that job
                ' stays unsubmitted.
                SmtpServer.Send(mail)
                mail.Dispose()

                Return True
            Else
                WriteLog("Job No." & jobNo & " is not submitted through email. File Placed at default folder", "")
                ' With manual mode "NO" and email off (for example Production "N"), this returns
                ' False and the job stays in the grid.
                Return cmbManualsubmit.Text = "YES"
            End If
        Catch ex As Exception
            Dim st As StackTrace = New StackTrace(ex, True)
            MsgBox(ex.Message & vbNewLine & "Error in BG_Dowork - Line number:" & st.GetFrame(0).GetFileLineNumber.ToString)
            If isLogCreated Then
                WriteLog(ex.ToString & vbNewLine & st.GetFrame(0).GetFileLineNumber.ToString, "")
            End If
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Recursively empties and removes a folder: files first, then subfolders, then the now-empty
    ''' folder itself, since Directory.Delete without recursion needs it empty. Any error is
    ''' swallowed and the rest is left.
    ''' </summary>
    Public Sub deleteFolder(ByVal path As String)
        Try
            If Directory.Exists(path) Then
                For Each entry In Directory.GetFiles(path)
                    ' Resetting attributes to Normal clears read-only, which would otherwise make
                    ' File.Delete fail.
                    File.SetAttributes(entry, FileAttributes.Normal)
                    File.Delete(entry)
                Next

                For Each directoryPath In Directory.GetDirectories(path)
                    deleteFolder(directoryPath)
                Next
                Directory.Delete(path)
            End If
        Catch ex As Exception

        End Try
    End Sub
    Private Sub frmMain_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        If actRun Then
            ' After the initial login, any later activation with no EmployeeID opens the login
            ' dialog again.
            If EmployeeID = "" Then
                frmLogin.ShowDialog()

            End If
        End If


    End Sub
    Private Sub picRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picRefresh.Click
        ' Tests the combos' text rather than their item counts, so a refresh needs a visible
        ' module, branch and year.
        If cmbModule.Text <> "" And txtBrName.Text <> "" And cmbYear.Text <> "" Then
            LoadJobs()
        End If
    End Sub

    ''' <summary>
    ''' Marks the checked jobs as submitted without signing or sending anything, then reloads so
    ''' they leave the grid.
    ''' </summary>
    Private Sub btnMark_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMark.Click

        Dim jobList As String
        For Each row As DataGridViewRow In jobGrid.Rows()
            If Convert.ToBoolean(row.Cells("checkBoxColumn").EditedFormattedValue) Then
                jobList = jobList & row.Cells(1).FormattedValue & ","
            End If
        Next

        If jobList <> "" Then
            jobList = Strings.Left(jobList, Len(jobList) - 1)
            ' Unlike Execute_Submission, this updates every checked job in one statement through
            ' an IN list built from column 1.
            changedata("Update flat_files SET isSubmitted='Y', SubmittedBY='" & EmployeeID & "' where co_Code='" & mCoCode & "' and br_Code=" & mBrCode & " and yCode='" & mYear & "' and Job_No IN (" & jobList & ") and Module='" & cmbModule.Text & "'")

        End If

        LoadJobs()
    End Sub


End Class
