''' <summary>
''' Registers known to the export, read from Caisses.txt beside the program: one "idMag;code"
''' line per register.
''' </summary>
Public Module def

    Public ReadOnly CaisseList As Dictionary(Of Integer, String) = ReadCaisseList()

    Private Function ReadCaisseList() As Dictionary(Of Integer, String)
        Dim list As New Dictionary(Of Integer, String)
        For Each line In File.ReadAllLines(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Caisses.txt"))
            Dim fields = line.Split(";"c)
            If fields.Length = 2 Then list(CInt(fields(0))) = fields(1).Trim()
        Next
        Return list
    End Function

End Module
