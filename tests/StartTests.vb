Imports CabineTRACK_Host_App

Public Class StartTests

    <Fact>
    Public Sub MainFormHasTheStationListStatusLabelAndCheckBoxes()
        Using form As New frmMain()
            Assert.Equal(7, form.StationList.Columns.Count)
            Assert.Equal({"Station", "Description", "IP Address", "Enabled", "Available", "Running", "Reader"},
                         form.StationList.Columns.Cast(Of ColumnHeader)().Select(Function(c) c.Text).ToArray())
            Assert.Contains(form.StatusLabel, form.StatusBar.Items.Cast(Of ToolStripItem)())
            Assert.Same(form.ContentPanel, form.EnableCheckBox.Parent)
            Assert.Same(form.ContentPanel, form.AutoScrollCheckBox.Parent)
            Assert.Equal({"&File", "&Tools", "&Help"}, form.MenuBar.Items.Cast(Of ToolStripItem)().Select(Function(i) i.Text).ToArray())
        End Using
    End Sub

End Class
