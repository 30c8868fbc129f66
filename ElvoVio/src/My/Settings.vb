Namespace My

    Partial Friend NotInheritable Class MySettings

        ''' <summary>
        ''' Each setting is assigned its own value before the save: Mono's save writes a setting that
        ''' was only read in this session as an empty value.
        ''' </summary>
        Private Sub MySettings_SettingsSaving(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.SettingsSaving
            For Each setting As System.Configuration.SettingsProperty In Properties
                Me(setting.Name) = Me(setting.Name)
            Next
        End Sub

    End Class

End Namespace
