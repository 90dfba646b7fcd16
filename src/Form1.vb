Public Class Form1

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim skey As New DongleControllerLib.SetupDongleClass
        Dim key As Byte()
        Dim pubkey As Byte()
        key = skey.GenerateKey
        ' GenerateKey's return value is saved as public.key and the PrivateKey property as
        ' private.key. Signing reads private.key and verifying reads public.key, so both files
        ' must come from the same run.
        pubkey = skey.PrivateKey
        Dim fs2 As New IO.FileStream("public.key", IO.FileMode.Create)
        fs2.Write(key, 0, key.Length)
        fs2.Close()
        Dim fs As New IO.FileStream("private.key", IO.FileMode.Create)
        fs.Write(pubkey, 0, pubkey.Length)
        fs.Close()

    End Sub

    Private Function read_file(ByVal name As String)
        ' FileMode.Open throws if the file does not exist, for example before Generate Key has
        ' been clicked.
        Dim fs As New IO.FileStream(name, IO.FileMode.Open)

        Dim i, j
        j = fs.Length
        Dim b(j - 1) As Byte
        i = 0
        ' Read may return fewer bytes than asked for, so keep reading at offset i until all j
        ' bytes are in. An empty file gives an empty array and skips the loop.
        While (i <> j)
            i += fs.Read(b, i, j - i)
        End While
        fs.Close()
        Return b
    End Function

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Dim d As New DongleControllerLib.SetupDongleClass
        d.PrivateKey = read_file("private.key")
        d.SignDongle()

    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Dim pk As Byte()
        Dim d As New DongleControllerLib.UseDongleClass
        pk = read_file("public.key")
        If (d.VerifyDongle(pk)) Then
            MessageBox.Show("Validation successful")
        Else
            MessageBox.Show("Validation failed")
        End If
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        Dim d As New DongleControllerLib.SetupDongleClass
        d.PrivateKey = read_file("private.key")
        d.SignDonglePassword(Me.TextBox1.Text)

    End Sub

    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        Dim d As New DongleControllerLib.UseDongleClass
        ' Passes the same TextBox1 text that Password Sign uses when signing.
        If (d.VerifyDonglePassword(read_file("public.key"), Me.TextBox1.Text)) Then
            MessageBox.Show("Validation successful")
        Else
            MessageBox.Show("Validation failed")
        End If
    End Sub
End Class
