''' <summary>
''' Starts Sub Main on a background thread with the export hour set to the current hour and the
''' current day chosen, then drives it from the test thread. Row id 100 of dbo.Caisse is first
''' replaced by one dated today that carries register 98, so the export's not-found report for 98
''' proves that the export ran. Console output goes to a StringWriter. Every 100 ms, up to 100
''' times, the open settings form is clicked through Invoke, because that form belongs to Main's
''' thread, until the report appears.
''' </summary>
Public Class StartTests

    ''' <summary>
    ''' Sub Main after Valider with the current hour: creates Data\, exports the day (here a register missing from
    ''' Caisses.txt, added for today) and writes the result to the console.
    ''' </summary>
    <Fact>
    Public Sub ValiderExportsAtTheSetHour()
        ' The settings dialog refuses 0, so during hour 0 Valider cannot succeed.
        If Now.Hour = 0 Then Return ' no hour 0 can be set
        Using cn As New SqlClient.SqlConnection(extSuiteLormebex.My.Settings.DetailConnectionString)
            cn.Open()
            Dim cmd = cn.CreateCommand()
            cmd.CommandText = "DELETE FROM dbo.Caisse WHERE id = @id; INSERT INTO dbo.Caisse VALUES (@id, 98, @date, 0, 0, NULL, NULL)"
            cmd.Parameters.AddWithValue("@id", 100)
            cmd.Parameters.AddWithValue("@date", Today)
            cmd.ExecuteNonQuery()
        End Using
        extSuiteLormebex.My.Settings.ServerName = "localhost"
        extSuiteLormebex.My.Settings.ExportTime = CStr(Now.Hour)
        extSuiteLormebex.My.Settings.TransferPreviousDay = False
        If Directory.Exists(CaisseExport.GenerationDirectory) Then Directory.Delete(CaisseExport.GenerationDirectory, True)
        Dim console As New StringWriter()
        Dim standardOutput = System.Console.Out
        System.Console.SetOut(console)
        Try
            Dim start As New Threading.Thread(AddressOf modMain.Main) With {.IsBackground = True}
            start.Start()
            Dim output As String = ""
            For i = 1 To 100
                Threading.Thread.Sleep(100)
                Dim frm = Application.OpenForms.OfType(Of frmSettings)().FirstOrDefault()
                If frm IsNot Nothing Then frm.Invoke(Sub() frm.btOK.PerformClick())
                output = console.ToString()
                If output.Contains("non trouvé") Then Exit For
            Next
            Assert.Contains("identifiant de caisse 98 non trouvé", output)
            Assert.True(Directory.Exists(CaisseExport.GenerationDirectory))
        Finally
            System.Console.SetOut(standardOutput)
        End Try
    End Sub

End Class
