Imports System.Windows.Forms

Public Class Form1Tests
    <Fact>
    Public Sub SettingsDialogOpensWithItsValuesAndCancels()
        Using dialog As New Form1
            Dim shown As String = ""
            ' Runs once the dialog is on screen. It reads the labels and boxes joined by single
            ' spaces, then clicks Button2, which must close the dialog with Cancel for ShowDialog
            ' to return.
            AddHandler dialog.Shown, Sub()
                                         shown = dialog.Label1.Text & " " & dialog.Label2.Text & " " & dialog.TextBox1.Text & " " & dialog.Label5.Text & " " & dialog.TextBox2.Text
                                         dialog.Button2.PerformClick()
                                     End Sub
            Assert.Equal(DialogResult.Cancel, dialog.ShowDialog())
            Assert.Equal("Dope Wars Settings Pack Size 0.8 Price 10", shown)
        End Using
    End Sub
End Class
