' Stand-in for WMI (winmgmts), which Mono lacks: compiled off Windows only, taken before Interaction.GetObject.
' Answers Login's three queries from this machine's own drives (System.IO.DriveInfo): each drive stands as
' its own disk drive, partition and logical disk, so an ASSOCIATORS OF query answers the drive it names.
Module WMI
    Function GetObject(PathName As String) As Object
        Return New ServizioWMI
    End Function
End Module

Public Class ServizioWMI
    Public Function ExecQuery(Query As String) As Object
        Dim Risposta As New Collection
        For Each Disco As System.IO.DriveInfo In System.IO.DriveInfo.GetDrives()
            If InStr(Query, "'") = 0 Or InStr(Query, "'" & Disco.Name & "'") > 0 Then
                Risposta.Add(New OggettoWMI With {.DeviceID = Disco.Name, .PNPDeviceID = Disco.DriveType & "\" & Disco.DriveFormat & "\" & Disco.Name})
            End If
        Next
        Return Risposta
    End Function
End Class

Public Class OggettoWMI
    Public Property DeviceID As String
    Public Property PNPDeviceID As String
End Class
