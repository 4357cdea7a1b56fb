Imports System.Data.SqlClient

Public Class frmLogin
    Private Sub btnLogin_Click(sender As Object, e As EventArgs) Handles btnLogin.Click
        If txtUserName.Text = "" Then
            MsgBox("User Name cannot be blank!", vbInformation, DrName)
            txtUserName.Focus()
            Exit Sub
        End If

        If Connection.State = ConnectionState.Closed Then
            Connection.Open()
        End If
        Dim cmd As New SqlCommand("Select EmployeeID, EmployeeName from Employee_Master where UserName=@UserName and Password=@Password", Connection)
        cmd.Parameters.AddWithValue("@UserName", txtUserName.Text)
        cmd.Parameters.AddWithValue("@Password", Encrypt(txtPassword.Text, encText))
        Dim dt As New DataTable
        Dim da As New SqlDataAdapter(cmd)
        da.Fill(dt)

        If dt.Rows.Count > 0 Then
            EmployeeID = dt.Rows(0).Item("EmployeeID").ToString
            EmployeeName = dt.Rows(0).Item("EmployeeName").ToString
            Me.Close()
        Else
            MsgBox("Invalid User Name or Password!", vbInformation, DrName)
        End If
    End Sub

    Private Sub frmLogin_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If EmployeeID = "" Then
            Environment.[Exit](7)
        End If
    End Sub
End Class
