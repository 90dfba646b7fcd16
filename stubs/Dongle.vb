' Stand-in for the USB dongle device, which is not rebuilt here: one dongle's serial number and
' memory are kept in the file that the environment variable DONGLE names.
Friend Class Dongle
    Private Const SerialLength As Integer = 16
    Private ReadOnly path As String

    Private Sub New(ByVal path As String)
        Me.path = path
    End Sub

    ' The plugged-in dongle, or Nothing when DONGLE is not set. A file that does not exist yet is
    ' a blank dongle, which gets a random serial number when first used.
    Public Shared Function Plugged() As Dongle
        Dim path = Environment.GetEnvironmentVariable("DONGLE")
        If String.IsNullOrEmpty(path) Then Return Nothing
        If Not IO.File.Exists(path) Then
            Dim serial(SerialLength - 1) As Byte
            Using random As New Security.Cryptography.RNGCryptoServiceProvider
                random.GetBytes(serial)
            End Using
            IO.File.WriteAllBytes(path, serial)
        End If
        Return New Dongle(path)
    End Function

    Public ReadOnly Property Serial As Byte()
        Get
            Return IO.File.ReadAllBytes(path).Take(SerialLength).ToArray()
        End Get
    End Property

    ' What the dongle holds beside its serial number: the signature, empty on a blank dongle.
    Public Property Memory As Byte()
        Get
            Return IO.File.ReadAllBytes(path).Skip(SerialLength).ToArray()
        End Get
        Set(ByVal value As Byte())
            IO.File.WriteAllBytes(path, Serial.Concat(value).ToArray())
        End Set
    End Property

    ' The bytes that are signed: the serial number, followed by the password where there is one.
    Public Function SignedData(ByVal password As String) As Byte()
        Return Serial.Concat(Text.Encoding.UTF8.GetBytes(password)).ToArray()
    End Function
End Class
