Namespace App

    ''' <summary>The splash screen: the product's name and version.</summary>
    Friend Class FormSplash
        Inherits Form

        ''' <summary>
        ''' Builds a fixed-size window with no control box and no taskbar button, centred on screen,
        ''' showing the product name large and the version beneath it.
        ''' </summary>
        Public Sub New()
            Me.FormBorderStyle = FormBorderStyle.FixedSingle
            Me.ControlBox = False
            Me.ShowInTaskbar = False
            Me.StartPosition = FormStartPosition.CenterScreen
            Me.ClientSize = New Size(420, 160)
            Me.Text = My.Application.Info.ProductName

            Dim productLabel As New Label With {.Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter,
                                                .Font = New Font(Me.Font.FontFamily, 18.0F, FontStyle.Bold),
                                                .Text = My.Application.Info.ProductName}
            Dim versionLabel As New Label With {.Dock = DockStyle.Bottom, .Height = 40, .TextAlign = ContentAlignment.MiddleCenter,
                                                .Text = "Version " & My.Application.Info.Version.ToString()}
            ' Docking lays out later-added controls first, so the version label takes its 40-pixel
            ' strip and the name label fills the rest.
            Me.Controls.Add(productLabel)
            Me.Controls.Add(versionLabel)
        End Sub

    End Class

End Namespace
