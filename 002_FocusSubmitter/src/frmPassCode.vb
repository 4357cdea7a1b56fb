Imports System.ComponentModel
Imports System.Net
Imports Focus_Submitter.modMain
Imports Focus_Submitter.modINI

''' <summary>
''' Settings dialog: collects the server URL plus database name, password and port, tries to fill
''' the database fields from a remote lookup, and stores the values through writeIni.
''' </summary>
Public Class frmPassCode
    Private Sub frmPassCode_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub

    ''' <summary>
    ''' Escape closes the form; any other key turns the button back into Save, so edits made after
    ''' saving need another save before the button will close the form.
    ''' </summary>
    Private Sub frmPassCode_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then
            Me.Close()
        Else
            btnSave.Text = "&Save"
        End If
    End Sub

    ''' <summary>
    ''' While labelled Save, the button writes all four settings and becomes OK; the next click
    ''' closes the form. Name and password pass through Encrypt with encText, so readers need
    ''' Decrypt to get them back, while URL and port are stored as typed.
    ''' </summary>
    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        If btnSave.Text = "&Save" Then
            writeIni("SETTINGS", "URL", txtURL.Text)
            writeIni("SETTINGS", "dbName", Encrypt(txtDBName.Text, encText))
            writeIni("SETTINGS", "dbPass", Encrypt(txtDBPass.Text, encText))
            writeIni("SETTINGS", "dbPort", txtDBPort.Text)

            btnSave.Text = "&OK"
        Else
            Me.Close()
        End If
    End Sub

    Private Sub txtURL_TextChanged(sender As Object, e As EventArgs) Handles txtURL.TextChanged

    End Sub

    ''' <summary>
    ''' Blank input cancels validation, which keeps focus in the box. Otherwise only the first DNS
    ''' address of the host is sent to the lookup service. A reply of a^b^1433 would fill name a,
    ''' password b and port 1433. Any exception shows one message and leaves the fields for manual
    ''' entry.
    ''' </summary>
    Private Sub txtURL_Validating(sender As Object, e As CancelEventArgs) Handles txtURL.Validating
        Try
            If txtURL.Text = "" Then
                MsgBox("URL Cannot be blank", vbInformation, DrName)
                e.Cancel = True
                Exit Sub
            End If

            Dim ipAddresses As IPAddress() = Dns.GetHostAddresses(txtURL.Text)
            Dim strIP As String

            For Each ip As IPAddress In ipAddresses
                strIP = ip.ToString()
                Exit For
            Next

            If strIP <> "" Then
                Dim client As New WebClient()
                Dim dbDetails As String = client.DownloadString("https://erp.vendor.example/getDBDetails.aspx?i=" & Uri.EscapeDataString(strIP))

                If InStr(dbDetails, "^") > 0 Then
                    Dim arrDetails As String()
                    arrDetails = Split(dbDetails, "^")

                    If arrDetails.Count > 0 Then
                        txtDBName.Text = arrDetails(0)
                        txtDBPass.Text = arrDetails(1)
                        txtDBPort.Text = arrDetails(2)
                    End If
                End If
            End If
        Catch ex As Exception
            MsgBox("Unable to autofetch details!. However, you can manually fill the form", vbInformation, DrName)
        End Try
    End Sub

    Private Sub txtDBName_TextChanged(sender As Object, e As EventArgs) Handles txtDBName.TextChanged

    End Sub

    Private Sub txtDBName_Validating(sender As Object, e As CancelEventArgs) Handles txtDBName.Validating
        If txtDBName.Text = "" Then
            MsgBox("DB Name cannot be blank!", vbInformation, DrName)
            e.Cancel = True
            Exit Sub
        End If
    End Sub

    Private Sub txtDBPass_TextChanged(sender As Object, e As EventArgs) Handles txtDBPass.TextChanged

    End Sub

    Private Sub txtDBPass_Validating(sender As Object, e As CancelEventArgs) Handles txtDBPass.Validating
        If txtDBPass.Text = "" Then
            MsgBox("Password cannot be blank!", vbInformation, DrName)
            e.Cancel = True
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' With no URL saved in the INI file, closing the form ends the whole process with exit code 7,
    ''' so the program cannot continue unconfigured.
    ''' </summary>
    Private Sub frmPassCode_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Dim strURL As String = ReadIni("SETTINGS", "URL", "")

        If strURL = "" Then
            Environment.[Exit](7)
        End If
    End Sub
End Class
