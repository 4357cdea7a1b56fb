Imports System.Data.SqlClient

Public Class frmKeyPass
    Private Sub frmKeyPass_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        txtKeyPass.Text = KeyPass
    End Sub

    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        If txtKeyPass.Text = "" Then
            MsgBox("Key Password cannot be blank!", vbInformation, DrName)
            txtKeyPass.Focus()
            Exit Sub
        End If

        If Connection.State = ConnectionState.Closed Then
            Connection.Open()
        End If
        Dim cmd As New SqlCommand("Update Config set Config=@Config where co_Code=@co_Code and br_Code=@br_Code and ConfigName='Digital_Key_Password'", Connection)
        cmd.Parameters.AddWithValue("@Config", txtKeyPass.Text)
        cmd.Parameters.AddWithValue("@co_Code", mCoCode)
        cmd.Parameters.AddWithValue("@br_Code", mBrCode)
        If cmd.ExecuteNonQuery() = 0 Then
            cmd.CommandText = "Insert into Config (co_Code, br_Code, ConfigName, Config) values (@co_Code, @br_Code, 'Digital_Key_Password', @Config)"
            cmd.ExecuteNonQuery()
        End If
        KeyPass = txtKeyPass.Text
        Me.Close()
    End Sub
End Class
