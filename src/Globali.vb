''' <summary>
''' Holds the program's shared state as module-level fields that callers set before calling a
''' routine and read afterwards. Main takes the program folder from the startup path, runs
''' TempoScadutoOld, sets NomeGuida, then shows a window whose menu runs ScaricaGuida,
''' MostraVersione and TornaAGeomappa. DownLoadDiretto copies FileRemoto to FileLocale, and Criptare
''' turns DaCriptare into Criptato.
''' </summary>
Module Globali
    Public CartellaOK_Geo As String
    Public FileRemoto As String
    Public FileLocale As String
    Public ModuloDaAttivare As String
    Public DaCriptare As String
    Public Criptato As String
    Public Connessione As Integer

    Sub Main()
        CartellaOK_Geo = Application.StartupPath
        TempoScadutoOld()
        NomeGuida = "OKSalvaIstantanea.pdf"
        Dim Finestra As New Form With {.Text = My.Application.Info.Title, .Width = 400}
        Dim Menu As New MenuStrip
        Menu.Items.Add("Guida", Nothing, Sub() ScaricaGuida())
        Menu.Items.Add("Versione", Nothing, Sub() MostraVersione())
        Menu.Items.Add("Torna a OK_GeoMappa", Nothing, Sub() TornaAGeomappa())
        Finestra.Controls.Add(Menu)
        Application.Run(Finestra)
    End Sub

    Sub DownLoadDiretto()
        ' A failing step is skipped and the next one runs, so callers get no error and must check
        ' FileLocale themselves.
        On Error Resume Next
        Dim Remoto As String = FileRemoto
        ' Swaps the fixed host prefix for the OK_GEO_SERVER value; the tests point this at a local
        ' listener.
        If Environ("OK_GEO_SERVER") <> "" Then Remoto = Replace(Remoto, "https://updates.example", Environ("OK_GEO_SERVER"))
        ' Everything up to the last backslash is the target folder.
        System.IO.Directory.CreateDirectory(Left(FileLocale, InStrRev(FileLocale, "\")))
        My.Computer.Network.DownloadFile(Remoto, FileLocale)
    End Sub

    Sub VerificaConnessione()
        If My.Computer.Network.IsAvailable Then Connessione = 1 Else Connessione = -1
    End Sub

    Sub Criptare()
        Dim Impronta() As Byte = System.Security.Cryptography.SHA256.Create().ComputeHash(System.Text.Encoding.UTF8.GetBytes(DaCriptare))
        ' The 32-byte digest becomes 64 uppercase hex characters once the dashes are removed, so
        ' the same input always gives the same name.
        Criptato = Replace(BitConverter.ToString(Impronta), "-", "")
    End Sub
End Module
