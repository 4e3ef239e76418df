''' <summary>
''' Runs CaisseExport.Generate against the SQL Server stand-in loaded with Data.sql, one day a test.
''' </summary>
Public Class CaisseExportTests

    ''' <summary>
    ''' xUnit builds a new instance for every test, so each test starts on the local server's Detail
    ''' database with FTP off, which undoes what UseFtp or the unreachable-server test changed in
    ''' the shared settings.
    ''' </summary>
    Public Sub New()
        extSuiteLormebex.My.Settings.ServerName = "localhost"
        extSuiteLormebex.My.Settings.DBName = "Detail"
        extSuiteLormebex.My.Settings.FTPTransfer = False
        Directory.CreateDirectory(CaisseExport.GenerationDirectory)
    End Sub

    ''' <summary>Deletes the files of that day, runs the export and returns its result text.</summary>
    Private Function Export(ByVal day As Date, ByVal expected As Boolean) As String
        ' Generate numbers the files of a day, so files left by an earlier run would change the
        ' name the test looks for: for 2 March 2026 the pattern is TV*02032026*.PAQ, which matches
        ' TV001020320260001.PAQ.
        For Each file In Directory.GetFiles(CaisseExport.GenerationDirectory, String.Format("TV*{0:ddMMyyyy}*.PAQ", day))
            IO.File.Delete(file)
        Next
        Dim result As String = ""
        ' Generate's report is the assertion message, so a wrong outcome shows its text.
        Assert.True(CaisseExport.Generate(day, result) = expected, result)
        Return result
    End Function

    <Fact>
    Public Sub GenerateWritesOneFilePerRegister()
        Export(New Date(2026, 3, 2), True)
        Dim lines = IO.File.ReadAllLines(CaisseExport.GenerationDirectory & "TV001020320260001.PAQ")
        ' The header holds the date and time of generation, so those two fields are matched only
        ' by their shape.
        Assert.Matches("^<ENTETE>;EXP;  ;005\.000;\d\d/\d\d/\d{4};\d\d:\d\d:\d\d;001; ;FRTV; ;        $", lines(0))
        Assert.Equal({
            "TV;F001;000000010;FRFR;ET;02/03/2026;001;;EUR;1934;1;0;VE;FR;T001G;;PVFR;;52205;000000010",
            "TV;F001;000000010;FRFR;LT;1;;012345678901;;2;10.00;2.00;;;20.00;;10.00;",
            "TV;F001;000000010;FRFR;LT;2;;12345678;;1;3.50;0;;;20.00;;3.50;",
            "TV;F001;000000010;FRFR;LM;ES;EUR;1;1;0;;;45.00;True",
            "TV;F001;000000011;FRFR;ET;02/03/2026;001;;EUR;1934;1;0;VE;FR;T001G;;PVFR;;32400;000000011",
            "TV;F001;000000011;FRFR;LT;1;;012345678901;;-1;12.00;0.00;;;20.00;;12.00;",
            "TV;F001;000000011;FRFR;LT;2;;12345678;;1;3.50;0;;;20.00;;3.50;",
            "TV;F001;000000011;FRFR;LM;ES;EUR;1;1;0;;;-12.00;True"}, lines.Skip(1).ToArray())
    End Sub

    <Fact>
    Public Sub UnknownRegisterGetsNoFile()
        Dim result = Export(New Date(2026, 3, 3), False)
        Assert.Contains("identifiant de caisse 99 non trouvé", result)
        Assert.Empty(Directory.GetFiles(CaisseExport.GenerationDirectory, "TV*03032026*"))
    End Sub

    <Fact>
    Public Sub SecondExportTakesNextIndex()
        Dim day As New Date(2026, 3, 4)
        Export(day, True)
        Dim result As String = ""
        ' A second export of the same day, with the first file left in place, gets index 0002 and
        ' repeats every line after the header.
        Assert.True(CaisseExport.Generate(day, result))
        Assert.Contains("Génération de TV002040320260002.PAQ", result)
        Assert.Equal(IO.File.ReadAllLines(CaisseExport.GenerationDirectory & "TV002040320260001.PAQ").Skip(1),
                     IO.File.ReadAllLines(CaisseExport.GenerationDirectory & "TV002040320260002.PAQ").Skip(1))
    End Sub

    <Fact>
    Public Sub LineErrorsStopTheExport()
        Dim result = Export(New Date(2026, 3, 5), False)
        Assert.Contains("Erreur de génération", result)
        ' The error names the ticket and the line that failed, and the export of 6 March fails as
        ' well.
        Assert.Contains("Ticket  40", result)
        Assert.Contains("Ligne  400", result)
        Assert.Contains("Erreur de génération", Export(New Date(2026, 3, 6), False))
    End Sub

    ''' <summary>Points the export at the FTP server that .ci/run starts on FTP_ROOT.</summary>
    Private Sub UseFtp(ByVal password As String)
        extSuiteLormebex.My.Settings.FTPTransfer = True
        extSuiteLormebex.My.Settings.FTPServer = "localhost"
        extSuiteLormebex.My.Settings.FTPUser = "export"
        extSuiteLormebex.My.Settings.FTPPass = password
    End Sub

    <Fact>
    Public Sub TransferReplacesRemoteFile()
        UseFtp("secret")
        Dim remote = Path.Combine(Environment.GetEnvironmentVariable("FTP_ROOT"), "Sales", "TV002090320260001.PAQ")
        ' A file already on the server lets the test show that the upload replaces it rather than
        ' failing because the file exists.
        IO.File.WriteAllText(remote, "old")
        Assert.Contains("Transfert de TV002090320260001.PAQ", Export(New Date(2026, 3, 9), True))
        Assert.Equal(IO.File.ReadAllText(CaisseExport.GenerationDirectory & "TV002090320260001.PAQ"), IO.File.ReadAllText(remote))
    End Sub

    <Fact>
    Public Sub TransferWithWrongPasswordFails()
        UseFtp("wrong")
        Assert.Contains("Erreur de transfert", Export(New Date(2026, 3, 10), False))
        ' A failed transfer still leaves the generated file in the local directory.
        Assert.True(IO.File.Exists(CaisseExport.GenerationDirectory & "TV001100320260001.PAQ"))
    End Sub

    <Fact>
    Public Sub GenerateWithoutDatabaseReportsError()
        ' Port 1 after the comma, in SqlClient's server,port form, is a port on which the test
        ' expects no server, so the connection fails.
        extSuiteLormebex.My.Settings.ServerName = "localhost,1"
        Assert.Contains("Erreur de génération", Export(New Date(2026, 1, 1), False))
    End Sub

    <Fact>
    Public Sub DataContextReadsDetailConnectionString()
        Using dc As New dcCaisseDataContext()
            ' A context built with no connection string must reach the same data: the register row
            ' dated 2 March has idMag 1.
            Assert.Equal(1, dc.Caisses.Single(Function(c) c.date = New Date(2026, 3, 2)).idMag)
        End Using
    End Sub

End Class
