' Each test clicks Form1's buttons in a new working folder, with DONGLE naming a blank dongle there.
' Where a handler ends in a message box, the test makes that handler's verify call instead.
Public Class Form1Tests
    Private ReadOnly form As New Test.Form1
    Private ReadOnly verifier As New UseDongleClass

    Public Sub New()
        ' A new random folder per test keeps one test's key files and dongle.bin away from the
        ' others, since xUnit builds a new instance for each test.
        Dim folder = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(folder)
        Environment.CurrentDirectory = folder
        ' The relative name resolves against the folder set above, so the file starts out missing
        ' and Dongle.Plugged writes a random 16-byte serial.
        Environment.SetEnvironmentVariable("DONGLE", "dongle.bin")
        form.Show()
        ' Every test reads public.key, so Button1 must have written it here first.
        Click("Button1")
    End Sub

    Private Sub Click(ByVal name As String)
        DirectCast(form.Controls(name), Button).PerformClick()
    End Sub

    Private Function PublicKey() As Byte()
        Return File.ReadAllBytes("public.key")
    End Function

    <Fact>
    Public Sub GenerateKeyWritesAMatchingKeyPair()
        Using rsa As New Security.Cryptography.RSACryptoServiceProvider
            rsa.ImportCspBlob(File.ReadAllBytes("private.key"))
            ' PublicOnly is False only when the imported blob carries the private key.
            Assert.False(rsa.PublicOnly)
            ' The private blob's public half must equal public.key byte for byte, so both files
            ' come from one pair.
            Assert.Equal(PublicKey(), rsa.ExportCspBlob(False))
        End Using
    End Sub

    <Fact>
    Public Sub SignDongleThenVerifyDongleSucceeds()
        Click("Button2")
        Assert.True(verifier.VerifyDongle(PublicKey()))
    End Sub

    <Fact>
    Public Sub PasswordVerifyNeedsTheSignedText()
        form.Controls("TextBox1").Text = "secret"
        Click("Button4")
        Assert.True(verifier.VerifyDonglePassword(PublicKey(), form.Controls("TextBox1").Text))
        Assert.False(verifier.VerifyDonglePassword(PublicKey(), "other"))
        ' VerifyDongle signs over the bare serial with an empty password, so a signature that also
        ' covers "secret" fails.
        Assert.False(verifier.VerifyDongle(PublicKey()))
        ' Signing again replaces the signature.
        Click("Button2")
        Assert.True(verifier.VerifyDongle(PublicKey()))
        Assert.False(verifier.VerifyDonglePassword(PublicKey(), "secret"))
    End Sub

    <Fact>
    Public Sub VerifyFailsWithoutThisDonglesOwnSignature()
        ' A blank dongle holds nothing after its serial, so verification returns False before any
        ' signing.
        Assert.False(verifier.VerifyDongle(PublicKey()))
        Click("Button2")
        Dim signed = File.ReadAllBytes("dongle.bin")
        Environment.SetEnvironmentVariable("DONGLE", "other.bin")
        Assert.False(verifier.VerifyDongle(PublicKey()))
        Dim other = File.ReadAllBytes("other.bin")
        ' Puts dongle.bin's signature after other.bin's own 16-byte serial; it still fails because
        ' that signature covers the first serial.
        File.WriteAllBytes("other.bin", other.Concat(signed.Skip(other.Length)).ToArray())
        Assert.False(verifier.VerifyDongle(PublicKey()))
    End Sub

    <Fact>
    Public Sub WithNoDonglePluggedInSigningThrowsAndVerifyFails()
        ' With DONGLE unset, Plugged returns Nothing, so signing throws and verification returns
        ' False.
        Environment.SetEnvironmentVariable("DONGLE", Nothing)
        Assert.Throws(Of InvalidOperationException)(Sub() Click("Button2"))
        Assert.False(verifier.VerifyDongle(PublicKey()))
    End Sub
End Class
