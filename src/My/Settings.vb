Namespace My

    Partial Friend NotInheritable Class MySettings

        ' Mono's settings provider saves a setting that still holds its default and was never
        ' assigned as an empty value. Each setting is assigned its own value before the save.
        Private Sub MySettings_SettingsSaving(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.SettingsSaving
            For Each setting As System.Configuration.SettingsProperty In Properties
                Me(setting.Name) = Me(setting.Name)
            Next
        End Sub

    End Class
End Namespace
