' Replacement for the COM class of the same name: makes the key pair and signs the dongle.
Public Class SetupDongleClass
    Public Property PrivateKey As Byte()

    ' Returns the public key and keeps the private key in PrivateKey.
    Public Function GenerateKey() As Byte()
        Using rsa As New Security.Cryptography.RSACryptoServiceProvider(2048)
            PrivateKey = rsa.ExportCspBlob(True)
            Return rsa.ExportCspBlob(False)
        End Using
    End Function

    Public Sub SignDongle()
        SignDonglePassword("")
    End Sub

    ' Writes onto the dongle a signature over its serial number and the password, replacing the
    ' one it held.
    Public Sub SignDonglePassword(ByVal password As String)
        Dim device = Dongle.Plugged()
        If device Is Nothing Then Throw New InvalidOperationException("No dongle is plugged in.")
        Using rsa As New Security.Cryptography.RSACryptoServiceProvider
            rsa.ImportCspBlob(PrivateKey)
            device.Memory = rsa.SignData(device.SignedData(password), "SHA256")
        End Using
    End Sub
End Class
