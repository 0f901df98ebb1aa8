Module RoutineComuni
    Public Modulo As String
    Public NomeGuida As String
    Public Logato As String
    Sub ScaricaModulo()
        Dim TempUseDieChieMeloPiu As String = ""
        If Logato > 0 Then
            If Dir(CartellaOK_Geo & "\RISORSE\CFG\NONCHIEDERMELO_PIU.TXT") <> "" Then
                TempUseDieChieMeloPiu = My.Computer.FileSystem.ReadAllText(CartellaOK_Geo + "\RISORSE\CFG\NONCHIEDERMELO_PIU.TXT")
            End If
            Dim Tempone = Shell("RunDll32.exe InetCpl.cpl,ClearMyTracksByProcess 8", AppWinStyle.Hide)
            FileRemoto = "https://updates.example/moduli/" & Modulo
            FileLocale = CartellaOK_Geo & "\temp\" & Modulo
            If TempUseDieChieMeloPiu = "1" Then
                If Dir(FileLocale) <> "" Then Kill(FileLocale)
                DownLoadDiretto()
                If Dir(FileLocale) = "" Then
                    MsgBox("Il file " & FileLocale & vbCrLf & vbCrLf & " NON è stato trovato!")
                    FileLocale = FileLocale = Application.StartupPath & "\" & Modulo
                Else
                    FileCopy(FileLocale, Application.StartupPath & "\" & Modulo)
                End If
            End If
        End If
        System.Diagnostics.Process.Start(Application.StartupPath & "\" & Modulo)
    End Sub
    Sub ScaricaGuida()
        FileRemoto = "https://updates.example/moduli/" & NomeGuida
        FileLocale = CartellaOK_Geo + "\RISORSE\GUIDE\" & NomeGuida
        If Dir(FileLocale) <> "" Then
            On Error Resume Next
            Kill(FileLocale)
        End If
        DownLoadDiretto()
        If Dir(FileLocale) <> "" Then
            System.Diagnostics.Process.Start(FileLocale)
        Else
            MsgBox("Guida " & vbCrLf & vbCrLf & NomeGuida & vbCrLf & vbCrLf & "NON presente!")
        End If
    End Sub
    Sub AttivaModulo()
        If Dir(Application.StartupPath & "\DP2000.EXE") <> "" Then
            'bocco pregeo
            End
        End If
        ModuloDaAttivare = Replace(UCase(ModuloDaAttivare), ".EXE", "") 'pulisco la variabile da eventuali .exe 
        ChiudiPregeo(ModuloDaAttivare) ' verifico se gia attivi  anche in parti nascoste 
        Dim Accendi() As Process = System.Diagnostics.Process.GetProcessesByName(ModuloDaAttivare)
        Dim TEMPONE As Process

        For Each TEMPONE In Accendi
            Threading.Thread.Sleep(1000)
            If TEMPONE.MainWindowTitle = ModuloDaAttivare Then TEMPONE.CloseMainWindow()
        Next
        Modulo = ModuloDaAttivare & ".EXE"
        ScaricaModulo()
    End Sub
    Public Sub ChiudiPregeo(ByVal TempA As String)
        On Error Resume Next
        Dim Vecchio() As Process = System.Diagnostics.Process.GetProcessesByName(TempA)
        Dim TEMPONE As Process
        For Each TEMPONE In Vecchio
            TEMPONE.Kill()
        Next
    End Sub

    Sub MostraVersione()
        Dim output As String
        Dim startPath As String = Application.StartupPath & "\" & Application.ProductName
        Dim myFileVersionInfo As FileVersionInfo
        Dim fileDateTime As DateTime = System.IO.File.GetCreationTime(startPath)
        myFileVersionInfo = FileVersionInfo.GetVersionInfo(System.IO.Path.Combine(startPath))

        Dim Version As FileVersionInfo

        Version = FileVersionInfo.GetVersionInfo(startPath)

        output = _
               "Titolo : " & vbTab & vbTab & My.Application.Info.Title & vbCrLf & _
               "Descrizione : " & vbTab & My.Application.Info.Description & vbCrLf & _
               "Società : " & vbTab & vbTab & My.Application.Info.CompanyName & vbCrLf & _
               "Prodotto : " & vbTab & My.Application.Info.ProductName & vbCrLf & _
               "Copright : " & vbTab & My.Application.Info.Copyright & vbCrLf & _
               "Marchio : " & vbTab & My.Application.Info.Trademark & vbCrLf & _
               "Versione : " & vbTab & My.Application.Info.Version.ToString & vbCrLf & _
               "Creato il : " & vbTab & CStr(fileDateTime) & vbCrLf & _
               "Versione File : " & vbTab & Version.FileVersion() & vbCrLf & _
               "Ultima Modifica : " & vbTab & System.IO.File.GetLastWriteTime(startPath)

        MsgBox(output)
    End Sub


    Sub TornaAGeomappa()
        ModuloDaAttivare = "OK_GeoMappa.EXE"
        AttivaModulo()
    End Sub

End Module

Module TEMPOSCADUTO
    Public Versione As String
    Public Sub TempoScadutoOld()
        Versione = "4.00"
        Login()
    End Sub
    Sub Login()
        Dim TUTTO As String = ""
        Dim APARAT As String = ""
        Dim SERIALE As Long
        Dim SERIALENC As String = ""
        Dim strComputer As String = "."
        Dim objWMIService As Object = GetObject("winmgmts:{impersonationLevel=Impersonate}!//" & strComputer)
        Dim colDiskDrives As Object = objWMIService.ExecQuery("SELECT Caption, DeviceID, PNPDeviceID FROM Win32_DiskDrive")

        Dim objDiskDrive
        Dim strDrive As String
        Dim colDiskPartitions
        For Each objDiskDrive In colDiskDrives
            strDrive = "ASSOCIATORS OF {Win32_DiskDrive.DeviceID='" & objDiskDrive.DeviceID & "'} WHERE AssocClass = Win32_DiskDriveToDiskPartition"
            colDiskPartitions = objWMIService.ExecQuery(strDrive)
            Dim objDiskPartition
            For Each objDiskPartition In colDiskPartitions
                Dim objLogicalDiskList
                objLogicalDiskList = objWMIService.ExecQuery("ASSOCIATORS OF {Win32_DiskPartition.DeviceID='" & objDiskPartition.DeviceID & "'} WHERE AssocClass = Win32_LogicalDiskToPartition")
                Dim objLogicalDisk
                For Each objLogicalDisk In objLogicalDiskList
                    TUTTO = TUTTO & objLogicalDisk.DeviceID & "\" & objDiskDrive.PNPDeviceID & vbNewLine
                Next
            Next
        Next


        VerificaConnessione()
        If Connessione = -1 Then
            MsgBox("NON sei connesso alla rete!" & vbCrLf & "Alcune parti di OK_GeoMappa potrebbero non essere accessibili!")
        End If
        Dim CARTELLA As String
        CARTELLA = Today

        CARTELLA = Replace(CARTELLA, "/", "_")

        DaCriptare = CARTELLA
        Criptare()
        CARTELLA = Criptato

        System.IO.Directory.CreateDirectory(CartellaOK_Geo & "\risorse\login")
        FileRemoto = "https://updates.example/ok_geomappa/login.txt"
        FileLocale = CartellaOK_Geo & "\risorse\login\" & CARTELLA & ".txt"
        If Dir(FileLocale) = "" Then
            If Dir(CartellaOK_Geo & "\risorse\login\*.*") <> "" Then
                Kill(CartellaOK_Geo & "\risorse\login\*.*")
            End If
            DownLoadDiretto()
        End If
        If Dir(FileLocale) <> "" Then                                       '' APERTURA FILE SE ESISTENTE 
            APARAT = My.Computer.FileSystem.ReadAllText(FileLocale)
            Dim APARATO As Object = Split(TUTTO, vbNewLine)
            Logato = -1
            For SERIALE = 0 To UBound(APARATO) - 1
                DaCriptare = Mid(APARATO(SERIALE), 4)
                Criptare()
                If InStr(APARAT, Criptato) > 0 Then
                    Logato = 1
                    Exit Sub
                End If
            Next SERIALE
        Else
            Logato = -1
        End If
    End Sub
End Module
