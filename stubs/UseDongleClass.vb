' Replacement for the COM class of the same name: verifies the signature on the dongle.
Public Class UseDongleClass
    Public Function VerifyDongle(ByVal publicKey As Byte()) As Boolean
        Return VerifyDonglePassword(publicKey, "")
    End Function

    ' False where no dongle is plugged in, it holds no signature, or the signature is not the
    ' public key's over this dongle's serial number and the password.
    Public Function VerifyDonglePassword(ByVal publicKey As Byte(), ByVal password As String) As Boolean
        Dim device = Dongle.Plugged()
        If device Is Nothing Then Return False
        Dim signature = device.Memory
        If signature.Length = 0 Then Return False
        Using rsa As New Security.Cryptography.RSACryptoServiceProvider
            rsa.ImportCspBlob(publicKey)
            Return rsa.VerifyData(device.SignedData(password), "SHA256", signature)
        End Using
    End Function
End Class
