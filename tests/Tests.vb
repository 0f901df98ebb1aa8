' Each test runs the program's routines with a CartellaOK_Geo of its own and a local server named by OK_GEO_SERVER.
Public Class Tests
    ''' <summary>
    ''' The process id keeps this folder separate from other test runs; the listener serves files
    ''' from under it.
    ''' </summary>
    Private Shared ReadOnly Server As String = Path.Combine(Path.GetTempPath(), "server" & Process.GetCurrentProcess().Id)

    ''' <summary>
    ''' Runs once for the class: it starts the listener on port 8765 and sets OK_GEO_SERVER, so URLs
    ''' rewritten in DownLoadDiretto reach it.
    ''' </summary>
    Shared Sub New()
        Directory.CreateDirectory(Path.Combine(Server, "moduli"))
        Dim Ascolto As New Net.HttpListener
        Ascolto.Prefixes.Add("http://127.0.0.1:8765/")
        Ascolto.Start()
        Environment.SetEnvironmentVariable("OK_GEO_SERVER", "http://127.0.0.1:8765")
        Threading.Tasks.Task.Run(Sub()
                                     Do
                                         Dim Richiesta = Ascolto.GetContext()
                                         ' The URL path is appended to Server, so
                                         ' /moduli/Guida.pdf is read from Server/moduli/Guida.pdf.
                                         Dim File = Server & Richiesta.Request.Url.AbsolutePath
                                         If IO.File.Exists(File) Then
                                             Dim Dati = IO.File.ReadAllBytes(File)
                                             Richiesta.Response.OutputStream.Write(Dati, 0, Dati.Length)
                                         Else
                                             Richiesta.Response.StatusCode = 404
                                         End If
                                         ' Closing the response sends it; the loop then waits for
                                         ' the next request on the background task.
                                         Richiesta.Response.Close()
                                     Loop
                                 End Sub)
    End Sub

    Public Sub New()
        ' Each test gets a new random folder, so files from one test never appear in another.
        CartellaOK_Geo = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    End Sub

    ' Runs Azione, closing each message box it opens; gives back their texts.
    Private Shared Function Messaggi(Azione As Action) As String
        Dim Testi As String = ""
        ' The Windows Forms timer ticks only while Azione pumps messages, for example inside a
        ' modal message box, so it can collect and close the box.
        Dim Orologio As New Timer With {.Interval = 300}
        AddHandler Orologio.Tick, Sub()
                                      For Each Box As Form In Application.OpenForms.Cast(Of Form).ToArray()
                                          Testi &= Box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(Box)
                                          Box.Close()
                                      Next
                                  End Sub
        Orologio.Start()
        Azione()
        Orologio.Stop()
        Return Testi
    End Function

    <Fact>
    Sub LicenzaSenzaLoginDalServer()
        Dim Login = Path.Combine(CartellaOK_Geo, "risorse", "login")
        Directory.CreateDirectory(Login)
        File.WriteAllText(Path.Combine(Login, "vecchio.txt"), "")
        ' An outdated file in the login folder is removed and Logato ends as "-1".
        Messaggi(AddressOf TempoScadutoOld)
        Assert.Equal("-1", Logato)
        Assert.Empty(Directory.GetFiles(Login))

        ' The date string depends on the current culture's format, so the file name is built the
        ' same way the program builds it.
        DaCriptare = Replace(Today, "/", "_")
        Criptare()
        Dim DiOggi = Path.Combine(Login, Criptato & ".txt")
        File.WriteAllText(DiOggi, "nessun disco")
        Logato = ""
        Messaggi(AddressOf TempoScadutoOld)
        ' Today's file is kept, yet Logato is still "-1".
        Assert.Equal("-1", Logato)
        Assert.True(File.Exists(DiOggi))
    End Sub

    <Fact>
    Sub VersioneMostrata()
        Dim Testo = Messaggi(AddressOf MostraVersione)
        Assert.Contains("Versione File : " & vbTab & FileVersionInfo.GetVersionInfo(GetType(Tests).Assembly.Location).FileVersion, Testo)
    End Sub

    <Fact>
    Sub GuidaScaricata()
        Dim Guide = Path.Combine(CartellaOK_Geo, "RISORSE", "GUIDE")
        Directory.CreateDirectory(Guide)
        File.WriteAllText(Path.Combine(Guide, "Guida.pdf"), "vecchia")
        ' The server copy differs from the local "vecchia", so the assertion proves it was
        ' overwritten.
        File.WriteAllText(Path.Combine(Server, "moduli", "Guida.pdf"), "nuova")
        NomeGuida = "Guida.pdf"
        Messaggi(AddressOf ScaricaGuida)
        Assert.Equal("nuova", File.ReadAllText(Path.Combine(Guide, "Guida.pdf")))

        NomeGuida = "Assente.pdf"
        ' A missing file gets a 404 from the listener and a message containing "NON presente".
        Assert.Contains("NON presente", Messaggi(AddressOf ScaricaGuida))
    End Sub

    <Fact>
    Sub TornaAGeomappaChiudeEAvvia()
        Dim Finto = Path.Combine(CartellaOK_Geo, "OK_GeoMappa")
        Directory.CreateDirectory(CartellaOK_Geo)
        File.Copy("/bin/sleep", Finto)
        Dim Vecchio = Process.Start(Finto, "60")
        Dim Traccia = Path.Combine(Application.StartupPath, "OK_GEOMAPPA.log")
        File.Delete(Traccia)
        TornaAGeomappa()
        Assert.True(Vecchio.WaitForExit(5000))
        For Attesa = 1 To 50
            If File.Exists(Traccia) Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Assert.True(File.Exists(Traccia))
    End Sub

    <Fact>
    Sub CriptareRegola()
        DaCriptare = "C:\IDE\DISCO1"
        Criptare()
        Dim Primo = Criptato
        Criptare()
        Assert.Equal(Primo, Criptato)
        ' Hex digits with dashes removed leave letters and digits only.
        Assert.Matches("^[A-Za-z0-9]+$", Primo)
        DaCriptare = "C:\IDE\DISCO2"
        Criptare()
        Assert.NotEqual(Primo, Criptato)
    End Sub
End Class
