' The one short caller: shows the Scan dialog as a calling program does, then prints what it left.
Module Program

    <STAThread>
    Sub Main()
        Dim frmScan As New Scanner.Scan
        With frmScan
            .ConfigurazioniSoftware = New Configurazioni.ConfigurazioniSoftware
            .TextForm = "Scansione documento"
            .TextScan = "Scansiona"
            .TextSource = "Seleziona sorgente"
            .FileNameLabel = "Nome file"
            .FileName = "documento"
            .TextOK = "OK"
            .TextAnnulla = "Annulla"
            .ShowDialog()
        End With

        Console.WriteLine("bSeleziona " & frmScan.bSeleziona)
        Console.WriteLine("FileName " & frmScan.FileName)
        If frmScan.ScannedImage Is Nothing Then
            Console.WriteLine("ScannedImage none")
        Else
            Console.WriteLine("ScannedImage " & frmScan.ScannedImage.Width & " x " & frmScan.ScannedImage.Height)
        End If
    End Sub

End Module
