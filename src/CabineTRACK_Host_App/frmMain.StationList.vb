' Keeps the station list view in step with station objects, one row per station, with the row's
' first cell holding the station name as its key. Each public-facing step finds a row through
' FindItemByName and then repaints it through ApplyStation, RefreshStation or UpdateStationStatus.
' These rely on the shared column helpers, so every row must carry at least seven sub-items.
' Column 0 is the name, 1 the description and 2 the config text. Column 3 shows the enabled state,
' and 4 to 6 show availability, running state and reader connection. ReloadStationList reorders
' existing rows from a saved setting rather than rebuilding them.
Option Explicit On

Imports RenleTro.NAAP
Imports RenleTro.RFID.EPCglobal
Imports RenleTro.CabineTRACK.Core
Imports RenleTro.CabineTRACK.CALVENEX
Imports RenleTro.CabineTRACK.Lordezo

Namespace CabineTRACK_Host_App
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region " Private Methods "

    ''' <summary>
    ''' Deletes the row whose name matches exactly; a station with no row is ignored.
    ''' </summary>
    Private Sub RemoveStation( _
                        ByVal station As StationInfo)

        Dim lstItem As ListViewItem = FindItemByName(station.Name)
        If lstItem Is Nothing Then Exit Sub
        StationList.Items.Remove(lstItem)
    End Sub

    ''' <summary>
    ''' Repaints only the enabled cell and the status cells, leaving the name, description and
    ''' config text as they are. A disabled station has its status cells blanked rather than showing
    ''' stale status.
    ''' </summary>
    Private Sub RefreshStation(ByVal station As StationInfo)
        Dim lstItem As ListViewItem = FindItemByName(station.Name)
        If lstItem Is Nothing Then Exit Sub

        SetItemActive(lstItem, station.IsEnabled)

        If station.IsEnabled Then
            SetStatusColumns(lstItem, station.StnStatus)
        Else
            ClearStatusColumns(lstItem)
        End If
    End Sub

    ''' <summary>
    ''' Writes the status cells even when the station is disabled. A later RefreshStation blanks
    ''' them again for a disabled station.
    ''' </summary>
    Private Sub UpdateStationStatus(ByVal station As StationInfo)
        Dim lstItem As ListViewItem = FindItemByName(station.Name)
        If lstItem Is Nothing Then Exit Sub

        SetStatusColumns(lstItem, station.StnStatus)
    End Sub


    ''' <summary>
    ''' Fills every column of a row, so it suits a row that has only just been added.
    ''' </summary>
    Private Sub ApplyStation(ByVal item As ListViewItem, ByVal station As StationInfo)
        SetItemDetails(item, station.StnConfig)

        SetItemActive(item, station.IsEnabled)

        If station.IsEnabled Then
            SetStatusColumns(item, station.StnStatus)
        Else
            ClearStatusColumns(item)
        End If

    End Sub

    ''' <summary>
    ''' A null config leaves the whole row untouched. Writing item.Text and SubItems(0) is the same
    ''' cell, and that cell is the key every Find function matches on.
    ''' </summary>
    Private Sub SetItemDetails(ByVal item As ListViewItem, ByVal station As StationConfig)

        If station Is Nothing Then Exit Sub

        Me.SuspendLayout()

        item.Text = station.Name

        item.SubItems(0).Text = station.Name

        ' A station with an alias is drawn black on white and shows the alias as a tooltip. One
        ' without is drawn inverted and has no tooltip.
        If Not String.IsNullOrEmpty(station.StationAlias) Then
            item.SubItems(0).ForeColor = Color.Black
            item.SubItems(0).BackColor = Color.White

            item.ToolTipText = "Alias: " & station.StationAlias
        Else
            item.SubItems(0).ForeColor = Color.White
            item.SubItems(0).BackColor = Color.Black

            item.ToolTipText = Nothing
        End If

        item.SubItems(1).Text = station.Description
        item.SubItems(2).Text = station.ToString()

        Me.ResumeLayout()
    End Sub

    Private Sub SetStatusColumns( _
                    ByVal item As ListViewItem, _
                    ByVal status As StationStatus)

        Me.SuspendLayout()

        ' If the station status is null then it is possible that the app is disabled and has not been run.  We set the status to unknown.
        If status Is Nothing Then
            ' The replacement status is a fresh object, so a station that never reported is drawn
            ' exactly as one that reported every flag off.
            status = GetUnknownAppStatus()
        End If


        If status.IsEnabled Then
            SetSubItemStyle(item.SubItems(4), _
                         "Available", _
                         Color.Black, _
                         Color.LightGreen)
        Else
            SetSubItemStyle(item.SubItems(4), _
                         "Not Available", _
                         Color.White, _
                         Color.Red)

        End If

        If status.IsRunning Then
            SetSubItemStyle(item.SubItems(5), _
                         "Running.", _
                         Color.Black, _
                         Color.LightGreen)
        Else
            SetSubItemStyle(item.SubItems(5), _
                         "Not Running.", _
                         Color.White, _
                         Color.Red)
        End If

        If status.ReaderIsOnLine Then
            SetSubItemStyle(item.SubItems(6), _
                        "Reader Online.", _
                        Color.Black, _
                        Color.LightGreen)
        Else
            SetSubItemStyle(item.SubItems(6), _
                        "Reader Not Online.", _
                        Color.White, _
                        Color.Red)
        End If

        Me.ResumeLayout()
    End Sub

    Private Sub ClearStatusColumns( _
                        ByVal item As ListViewItem)
        Me.SuspendLayout()

        ' Empty text on light gray marks the status as not applicable, which is distinct from the
        ' red "Not" states.
        SetSubItemStyle(item.SubItems(4), _
                        Nothing, _
                        Color.Black, _
                        Color.LightGray)

        SetSubItemStyle(item.SubItems(5), _
                        Nothing, _
                        Color.Black, _
                        Color.LightGray)

        SetSubItemStyle(item.SubItems(6), _
                        Nothing, _
                        Color.Black, _
                        Color.LightGray)

        Me.ResumeLayout()
    End Sub

    Private Sub SetItemActive( _
                    ByVal item As ListViewItem, _
                    ByVal enabled As Boolean)

        Me.SuspendLayout()

        If enabled Then
            SetSubItemStyle(item.SubItems(3), _
                         "Enabled.", _
                         Color.Black, _
                         Color.LightGreen)
        Else
            SetSubItemStyle(item.SubItems(3), _
                          "Not Enabled.", _
                          Color.White, _
                          Color.Red)
        End If

        Me.ResumeLayout()
    End Sub

    Private Sub ReloadStationList()

        Me.SuspendLayout()

        ' If this setting is empty, the split yields no names and the order is left unchanged.
        Dim cData As String = My.Settings.StationViewOrder

        Dim iItem As Integer
        Dim aCriteria As List(Of String)
        Dim iIndex As Integer
        Dim lstItem As ListViewItem
        Dim cAlias As String

        ' StationViewOrder holds the station names tab-separated, as the Edit Stations dialog
        ' writes them, with empty entries dropped. For example, "B", tab, "A" puts B in slot 0
        ' and A in slot 1.
        aCriteria = cData.Split(New Char() {ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries).ToList()
        iItem = 0

        For iIndex = 0 To aCriteria.Count - 1
            cAlias = aCriteria(iIndex)

            ' The match here is case-sensitive, so a saved name differing only in case is skipped.
            lstItem = FindItemByAlias(cAlias)

            ' Unknown names do not advance the slot counter, so matched rows fill slots 0 to n-1
            ' in saved order and unlisted rows keep their relative order below them. For example,
            ' rows A,B,C with saved "C",tab,"X",tab,"A" become C,A,B.
            If lstItem IsNot Nothing Then
                StationList.Items.Remove(lstItem)
                StationList.Items.Insert(iItem, lstItem)

                iItem += 1
            End If
        Next

        Me.ResumeLayout()
    End Sub

    ''' <summary>
    ''' The status shown for a station that has reported none: every flag off.
    ''' </summary>
    Private Function GetUnknownAppStatus() As StationStatus
        Return New StationStatus()
    End Function

    ''' <summary>
    ''' Unlike the two lookups below, this one ignores case by upper-casing both sides. It returns
    ''' -1 when no row matches.
    ''' </summary>
    Private Function FindItemIndex( _
                    ByVal cAlias As String) As Integer
        For iItem As Integer = 0 To StationList.Items.Count - 1
            If StationList.Items(iItem).SubItems(0).Text.ToUpper() = cAlias.ToUpper() Then
                Return iItem
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Compares exactly against the first cell and returns the first match; it is the same test
    ''' FindItemByName uses.
    ''' </summary>
    Private Function FindItemByAlias( _
                            ByVal cAlias As String) As ListViewItem
        For Each lstItem As ListViewItem In StationList.Items
            If lstItem.SubItems(0).Text = cAlias Then
                Return lstItem
            End If
        Next
        Return Nothing
    End Function

    Private Function FindItemByName( _
                    ByVal cStation As String) As ListViewItem
        For Each lstItem As ListViewItem In StationList.Items
            If lstItem.SubItems(0).Text = cStation Then
                Return lstItem
            End If
        Next
        Return Nothing
    End Function

#End Region

End Class
End Namespace
