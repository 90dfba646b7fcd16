''' <summary>
''' Manages a dongle signing test from a form: one button creates a key pair and saves it as
''' public.key and private.key in the working directory. The signing buttons load private.key into a
''' SetupDongleClass, and the verifying buttons pass public.key to a UseDongleClass and show the
''' result. The password variants use the text in TextBox1 for both signing and verifying.
''' </summary>
Public Class Form1

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim skey As New DongleControllerLib.SetupDongleClass
        Dim publicKey As Byte()
        Dim privateKey As Byte()
        publicKey = skey.GenerateKey
        ' Signing reads private.key and verifying reads public.key, so both files must come
        ' from the same run.
        privateKey = skey.PrivateKey
        ' FileMode.Create overwrites existing files, so each run replaces both keys from any
        ' earlier run.
        Dim fs2 As New IO.FileStream("public.key", IO.FileMode.Create)
        fs2.Write(publicKey, 0, publicKey.Length)
        fs2.Close()
        Dim fs As New IO.FileStream("private.key", IO.FileMode.Create)
        fs.Write(privateKey, 0, privateKey.Length)
        fs.Close()

    End Sub

    ''' <summary>
    ''' Stream.Read may return fewer bytes than asked, so the loop adds each count to i until all j
    ''' bytes are read. An empty file gives an empty array.
    ''' </summary>
    Private Function read_file(ByVal name As String)
        ' FileMode.Open throws if the file is missing, so keys must be generated before signing or
        ' verifying.
        Dim fs As New IO.FileStream(name, IO.FileMode.Open)

        Dim i, j
        j = fs.Length
        Dim b(j - 1) As Byte
        i = 0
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
        Dim d As New DongleControllerLib.UseDongleClass
        If (d.VerifyDongle(read_file("public.key"))) Then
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
        If (d.VerifyDonglePassword(read_file("public.key"), Me.TextBox1.Text)) Then
            MessageBox.Show("Validation successful")
        Else
            MessageBox.Show("Validation failed")
        End If
    End Sub
End Class
