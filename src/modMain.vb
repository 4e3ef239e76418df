Module modMain

    ''' <summary>
    ''' Shows the settings; after Valider, exports once a day when the hour equals ExportTime.
    ''' </summary>
    Sub Main()
        Application.EnableVisualStyles()
        If New frmSettings().ShowDialog() <> DialogResult.OK Then Return

        Directory.CreateDirectory(CaisseExport.GenerationDirectory)
        Dim lastExport As Date = Date.MinValue
        Do
            If Now.Hour = CInt(My.Settings.ExportTime) AndAlso lastExport <> Today Then
                lastExport = Today
                Dim result As String = ""
                CaisseExport.Generate(If(My.Settings.TransferPreviousDay, Today.AddDays(-1), Today), result)
                Console.WriteLine(result)
            End If
            Threading.Thread.Sleep(60000)
        Loop
    End Sub

End Module
