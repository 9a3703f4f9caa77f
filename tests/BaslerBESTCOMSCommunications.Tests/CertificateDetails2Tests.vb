''' <summary>
''' The store of accepted device certificates, kept in a private configuration folder.
''' </summary>
Public Class CertificateDetails2Tests
    Implements IDisposable

    ''' <summary>
    ''' Each test instance gets its own new folder under the temp path, so no saved certificate
    ''' carries over from another test.
    ''' </summary>
    Private ReadOnly _home As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())
    ''' <summary>
    ''' Captured when the instance is built so that Dispose can put the variable back as it was.
    ''' </summary>
    Private ReadOnly _oldHome As String = Environment.GetEnvironmentVariable("XDG_CONFIG_HOME")

    Public Sub New()
        ' Mono keeps a user's application data under XDG_CONFIG_HOME.
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", _home)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", _oldHome)
        ' The folder appears only once something has been saved, so it is checked before being
        ' deleted with everything in it.
        If Directory.Exists(_home) Then Directory.Delete(_home, True)
    End Sub

    ''' <summary>
    ''' Each call builds a new store and loads it with Initialize, so a test sees only what Save
    ''' wrote to disk and not what an earlier object held in memory.
    ''' </summary>
    Private Shared Function Restored() As CertificateDetails2
        Dim certs As New CertificateDetails2("CertificateDetails2Tests")
        certs.Initialize()
        Return certs
    End Function

    <Fact>
    Public Sub SavesFindsAndDeletesAnAcceptedCertificate()
        Const entry As String = "127.0.0.1;0A1B2C;01-02-03"
        Dim certs As CertificateDetails2 = Restored()
        ' A new folder holds no saved list, so the collection starts as Nothing rather than empty.
        Assert.Null(certs.CertFingerPrints)
        certs.CertFingerPrints = New StringCollection From {entry}
        Assert.True(certs.Save())
        Assert.True(Directory.Exists(_home))

        Dim found As CertificateDetails2 = Restored()
        Assert.Equal({entry}, found.CertFingerPrints.Cast(Of String)())
        found.CertFingerPrints.Remove(entry)
        Assert.True(found.Save())

        ' Removing the only entry and saving leaves an empty collection, not Nothing, when the
        ' store is read back.
        Assert.Empty(Restored().CertFingerPrints)
    End Sub
End Class
