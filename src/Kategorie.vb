' Closes the window when its close button is clicked.
Imports System.Data.SqlClient
Imports System.Windows.Forms.DataGridViewColumn
Public Class Kategorie
    Private Sub CloseButton_Click(sender As Object, e As EventArgs) Handles CloseButton.Click
        Me.Close()
    End Sub

End Class
