Namespace My

    Partial Friend NotInheritable Class MySettings

        ''' <summary>
        ''' Takes each setting that a previous version of the program saved. Mono keeps no
        ''' previous version's store: its GetPreviousVersion is not implemented and empties the
        ''' values it was asked for, and its own Upgrade overwrites every setting with an empty
        ''' value. There the current values are kept.
        ''' </summary>
        Public Shadows Sub Upgrade()
            Dim values As New Dictionary(Of String, Object)
            For Each setting As Global.System.Configuration.SettingsProperty In Me.Properties
                values(setting.Name) = Me(setting.Name)
            Next
            For Each name As String In values.Keys.ToList()
                Try
                    Dim previous As Object = Me.GetPreviousVersion(name)
                    If previous IsNot Nothing Then values(name) = previous
                Catch ex As NotImplementedException
                    Exit For
                End Try
            Next
            For Each pair As KeyValuePair(Of String, Object) In values
                Me(pair.Key) = pair.Value
            Next
        End Sub

    End Class

End Namespace
