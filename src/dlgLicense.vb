Public Class dlgLicense

    Private Sub dlgLicense_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        txtRequestCode.Text = Licensing.RequestCode()
    End Sub

    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        Dim key As String = txtLicenseKey.Text.Trim()
        ' The same rule as FrmMain_Load: a digit 1-9 giving the start position in the hash,
        ' followed by the six characters found there
        If key.Length = 7 AndAlso "123456789".Contains(key.Substring(0, 1)) AndAlso
           key.Substring(1) = Mid(Licensing.GenerateHash(Licensing.RequestCode()), CInt(key.Substring(0, 1)), 6) Then
            My.Settings.LicenseKey = key
            My.Settings.Save()
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        Else
            MsgBox("Invalid License Key", MsgBoxStyle.Critical)
            ' Under Mono the closed message box stays owned by this dialog and undisposed, and its
            ' finalizer fails when End stops the program; it is disposed here
            For Each owned As Form In Me.OwnedForms
                owned.Dispose()
            Next
        End If
    End Sub

    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        End
    End Sub

    ' Closing the dialog without a valid key ends the program
    Private Sub dlgLicense_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        If Me.DialogResult <> System.Windows.Forms.DialogResult.OK Then End
    End Sub

End Class
