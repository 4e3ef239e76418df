<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class SettingsDialogTests

    ''' <summary>
    ''' Caption of the last other form that the timer closed; it stays Nothing when no message box
    ''' appeared.
    ''' </summary>
    Private _messageCaption As String

    ''' <summary>
    ''' Shows frmSettings as Sub Main does, types the hour, clicks Valider and closes any message
    ''' box; returns the dialog result that Valider left.
    ''' </summary>
    Private Function ClickValider(ByVal hour As String) As DialogResult
        Dim frm As New frmSettings()
        Dim result As DialogResult
        ' A Windows Forms timer ticks on the UI thread, and the message box's modal loop keeps
        ' processing its ticks, so the box is closed while PerformClick is still waiting on it.
        Dim timer As New Timer With {.Interval = 300}
        _messageCaption = Nothing
        AddHandler timer.Tick, Sub()
                                   For Each f In Application.OpenForms.Cast(Of Form)().Where(Function(o) o IsNot frm).ToList()
                                       _messageCaption = f.Text
                                       f.Close()
                                   Next
                               End Sub
        AddHandler frm.Shown, Sub()
                                  frm.txtHeure.Text = hour
                                  timer.Start()
                                  frm.btOK.PerformClick()
                                  timer.Stop()
                                  result = frm.DialogResult
                                  ' Valider left the dialog open, so it is closed here to let
                                  ' ShowDialog return.
                                  If result = DialogResult.None Then frm.Close()
                              End Sub
        frm.ShowDialog()
        Return result
    End Function

    <Fact>
    Public Sub ValiderWithInvalidHourKeepsDialogOpen()
        For Each value In {"24", "0", "abc"}
            Assert.Equal(DialogResult.None, ClickValider(value))
            Assert.Equal("Erreur de saisie", _messageCaption)
        Next
    End Sub

    <Fact>
    Public Sub ValiderWithValidHourClosesAndSaves()
        ' Starts from no saved settings, as a first start does.
        Dim store = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)
        ' Deleting the saved user settings of the test assembly and then reloading makes every
        ' setting start from its default.
        For Each folder In Directory.GetDirectories(store, "extSuiteLormebex.Tests_*", SearchOption.AllDirectories)
            Directory.Delete(folder, True)
        Next
        extSuiteLormebex.My.Settings.Reload()
        Assert.Equal(DialogResult.OK, ClickValider("6"))
        Assert.Null(_messageCaption)
        ' Reloading reads the values back from the saved file, so both checks cover what Valider
        ' wrote and not what was held in memory.
        extSuiteLormebex.My.Settings.Reload()
        Assert.Equal("6", extSuiteLormebex.My.Settings.ExportTime)
        Assert.Equal("localhost", extSuiteLormebex.My.Settings.ServerName)
    End Sub

End Class
