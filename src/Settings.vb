Namespace My

    Partial Friend NotInheritable Class MySettings

        ''' <summary>
        ''' Mono saves a setting that still holds its default as an empty value, which the next
        ''' start reads back; giving each such setting its value before saving writes it as it is.
        ''' </summary>
        Private Sub MySettings_SettingsSaving(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.SettingsSaving
            For Each value As System.Configuration.SettingsPropertyValue In Me.PropertyValues
                If value.UsingDefaultValue Then value.PropertyValue = value.PropertyValue
            Next
        End Sub

    End Class

End Namespace
