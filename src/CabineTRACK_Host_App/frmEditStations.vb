Imports CabineTRACK_Host_App
Imports RenleTro.CabineTRACK
Imports RENTAVIK

Namespace CabineTRACK_Host_App
Public Class frmEditStations

    Dim db As DBManager
    Dim _blnStnConfigChanged As Boolean
    Dim _blnStnViewOrderChanged As Boolean

    ''' <summary>
    ''' Get the indication whether or not Station Configuration has been changed
    ''' </summary>
    Public ReadOnly Property StnConfigChanged As Boolean
        Get
            Return _blnStnConfigChanged
        End Get
    End Property

    ''' <summary>
    ''' Get the indication whether or not Station ordering in the grid has been changed
    ''' </summary>
    Public ReadOnly Property StnViewOrderChanged As Boolean
        Get
            Return _blnStnViewOrderChanged
        End Get
    End Property

    ''' <summary>
    ''' Get the indication whether or not any changes are made by the form
    ''' </summary>
    Public ReadOnly Property AnyChange As Boolean
        Get
            ' True if either a station was added, edited or deleted, or the display order was
            ' saved.
            Return _blnStnConfigChanged Or _blnStnViewOrderChanged
        End Get
    End Property

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)
        ' init the station database object reference
        db = DBManager.GetInstance()
        ' The flags are reset on each load, so they describe only this showing of the dialog.
        _blnStnConfigChanged = False ' init it to false
        _blnStnViewOrderChanged = False
        BuildStationList()

    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As System.Windows.Forms.FormClosedEventArgs)
        MyBase.OnFormClosed(e)
        ' The order is saved on every close path, including the Close button and Escape.
        ' StnViewOrderChanged and AnyChange are therefore only meaningful after the dialog has
        ' closed.
        ' Detect any change in the station order so that the new order gets saved
        DetectStationOrderChange()
    End Sub

    Private Sub lvwStations_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LvwStations.Click
        UpdateButtonState()
    End Sub

    ' X Y coord at the point where mouse button was clicked
    Dim _intClickedX, _intClickedY As Integer

    Private Sub lvwStations_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles LvwStations.MouseDown
        _intClickedX = e.X
        _intClickedY = e.Y
    End Sub

    Private Sub lvwStations_ItemActivate(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LvwStations.ItemActivate
        Dim lvitmHit As ListViewHitTestInfo
        ' These coordinates come from the last MouseDown, so the hit test reflects the last mouse
        ' click even when activation comes from the keyboard.
        lvitmHit = LvwStations.HitTest(_intClickedX, _intClickedY)
        If Not lvitmHit Is Nothing Then
            EditStation()
        End If
    End Sub

    Private Sub lvwStations_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles LvwStations.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                EditStation()
                ' The key press is consumed here so the Enter that opened the editor is not
                ' processed further by the list.
                e.SuppressKeyPress = True ' this tells the base control not to send this key to its base
            Case Keys.Insert
                AddStation()
            Case Keys.Delete
                DeleteStation()
            Case Keys.Up
                ' move the station up only if the ctrl key is pressed
                If (e.Modifiers And Keys.Control) <> Keys.None Then
                    MoveStationUp()
                    e.SuppressKeyPress = True ' this tells the base control not to send this key to its base
                End If
            Case Keys.Down
                ' move the station down only if the ctrl key is pressed
                If (e.Modifiers And Keys.Control) <> Keys.None Then
                    MoveStationDown()
                    e.SuppressKeyPress = True ' this tells the base control not to send this key to its base
                End If
        End Select
    End Sub

    Private Sub btnEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnEdit.Click
        EditStation()
    End Sub

    Private Sub btnNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnNew.Click
        AddStation()
    End Sub

    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnDelete.Click
        DeleteStation()
    End Sub

    Private Sub btnMoveUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnMoveUp.Click
        MoveStationUp()
    End Sub

    Private Sub btnMoveDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnMoveDown.Click
        MoveStationDown()
    End Sub

    Private Sub mnuStationGrid_Opening(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MnuStationGrid.Opening
        Dim blnStationSelected As Boolean
        Dim intSelIndex As Integer

        ' Return the flag indicating whether one or more stations are selected from the grid
        blnStationSelected = (LvwStations.SelectedItems.Count > 0)

        ' enable/disable the menu items according to whether or not any Station is selected
        CmiEdit.Enabled = blnStationSelected
        CmiNew.Enabled = True
        CmiDelete.Enabled = blnStationSelected
        CmiEnabled.Enabled = blnStationSelected
        CmiEnabled.Visible = False

        ' if a station has been selected. Enable/disable menu items that move the selected station up or down
        If blnStationSelected Then
            intSelIndex = LvwStations.SelectedItems(0).Index
            CmiMoveUp.Enabled = (intSelIndex > 0)
            ' The last item cannot move down. With 5 items, index 4 disables this entry.
            CmiMoveDown.Enabled = (intSelIndex < (LvwStations.Items.Count - 1))
        Else
            CmiMoveUp.Enabled = False
            CmiMoveDown.Enabled = False
        End If
    End Sub

    Private Sub cmiEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmiEdit.Click
        EditStation()
    End Sub

    Private Sub cmiDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmiDelete.Click
        DeleteStation()
    End Sub

    Private Sub cmiNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmiNew.Click
        AddStation()
    End Sub

    Private Sub cmiMoveUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmiMoveUp.Click
        MoveStationUp()
    End Sub

    Private Sub cmiMoveDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmiMoveDown.Click
        MoveStationDown()
    End Sub


    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnClose.Click
        Me.Close()
    End Sub

    ' fills the grid with the stations, those of the saved order first
    Private Sub BuildStationList()
        Dim alstStations As List(Of StationConfig)
        Dim astrNamesSelected As List(Of String)
        Dim strSelList As String
        Dim strName As String
        Dim objStation, objCurStation As StationConfig

        ' Get the full list of Stations from the database
        alstStations = db.GetStationList()

        ' add the stations of the saved order to the grid first
        strSelList = My.Settings.StationViewOrder
        ' The saved order is a tab-separated list of station names, the same form
        ' DetectStationOrderChange writes. RemoveEmptyEntries drops empty names, so "A" & vbTab &
        ' vbTab & "B" gives A, B. Names with no matching station are skipped.
        astrNamesSelected = New List(Of String)(strSelList.Split(New Char() {ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries))
        For Each strName In astrNamesSelected
            ' get the Station by name
            For Each objStation In alstStations
                If objStation.Name = strName Then
                    ' take it out of the remaining list
                    alstStations.Remove(objStation)

                    ' add the Station to the listview control
                    LvwStations.Items.Add(AddStationListItem(objStation))
                    ' Removing from alstStations inside its own For Each is only allowed because
                    ' the loop exits right away; going on to the next element after Remove would
                    ' throw. This also means a name repeated in the saved order is placed once,
                    ' since the second lookup no longer finds it.
                    Exit For
                End If
            Next
        Next

        ' now add the remaining Stations that are not part of the saved order
        For Each objCurStation In alstStations
            LvwStations.Items.Add(AddStationListItem(objCurStation))
        Next

        UpdateButtonState()
    End Sub

    ''' <summary>
    ''' The cells follow the column order Name, Description, IP Address. Tag carries the
    ''' StationConfig that deletion and order saving read back.
    ''' </summary>
    Private Function AddStationListItem(ByVal objStatCfg As StationConfig) As ListViewItem
        Dim lviStation As ListViewItem
        Dim arrItems(2) As String

        ' Create a temp list for adding row to the list view
        arrItems(0) = objStatCfg.Name
        arrItems(1) = objStatCfg.Description
        arrItems(2) = objStatCfg.IPAddress

        lviStation = New ListViewItem(arrItems)

        ' show stations with an alias in inverted colors, with the alias as tooltip
        If Not String.IsNullOrEmpty(objStatCfg.StationAlias) Then
            ' Swapping the Window and WindowText colors marks stations that have an alias.
            lviStation.ForeColor = SystemColors.Window
            lviStation.BackColor = SystemColors.WindowText
            lviStation.ToolTipText = "Alias: " & objStatCfg.StationAlias
        End If

        ' add the associated station db object to the item
        lviStation.Tag = objStatCfg

        Return lviStation
    End Function

    Private Sub UpdateButtonState()
        Dim blnStationSelected As Boolean
        Dim intSelIndex As Integer

        ' Return the flag indicating whether one or more stations are selected from the grid
        blnStationSelected = (LvwStations.SelectedItems.Count > 0)

        ' enable/disable the edit and delete controls according to whether or not any Station is selected
        BtnEdit.Enabled = blnStationSelected
        BtnNew.Enabled = True
        BtnDelete.Enabled = blnStationSelected

        ' if a station has been selected. Enable/disable controls that move the selected station up or down
        If blnStationSelected Then
            intSelIndex = LvwStations.SelectedItems(0).Index
            BtnMoveUp.Enabled = (intSelIndex > 0)
            ' This applies the same bounds as the menu: index 0 cannot move up, and index Count-1
            ' cannot move down.
            BtnMoveDown.Enabled = (intSelIndex < (LvwStations.Items.Count - 1))
        Else
            BtnMoveUp.Enabled = False
            BtnMoveDown.Enabled = False
        End If
    End Sub

    Private Function EditStation() As Boolean
        Dim blnReturn As Boolean
        Dim objLvwSelectedItem As ListViewItem
        Dim strStatName As String
        Dim objStationCfg As StationConfig
        Dim frmEditor As frmEditStation

        If LvwStations.SelectedItems.Count = 0 Then
            Return False
        End If

        'Retrieve the selected listview item
        objLvwSelectedItem = LvwStations.SelectedItems(0)
        ' extract the station name from the 1st column (column 0) of the item
        strStatName = objLvwSelectedItem.SubItems(0).Text

        ' retrieve that station configuration from the database
        objStationCfg = GetStationByName(strStatName)
        If objStationCfg Is Nothing Then
            ' Returning False leaves the grid and the change flags untouched.
            Return False ' this really should not happen
        End If

        blnReturn = False
        ' get the station config editor UI created
        frmEditor = New frmEditStation(objStationCfg, db.GetStationList())
        Try
            If frmEditor.ShowDialog = DialogResult.OK Then
                objStationCfg = frmEditor.StnConfig

                ' save it into the database
                If db.UpdateStation(objStationCfg) Then
                    ' since it was successfully saved, let's update the grid to show the same data
                    objLvwSelectedItem.SubItems(0).Text = objStationCfg.Name
                    ' if it has an alias
                    If Not String.IsNullOrEmpty(objStationCfg.StationAlias) Then
                        objLvwSelectedItem.ForeColor = SystemColors.Window
                        objLvwSelectedItem.BackColor = SystemColors.WindowText
                        objLvwSelectedItem.ToolTipText = "Alias: " & objStationCfg.StationAlias
                    Else
                        'the station has no alias
                        objLvwSelectedItem.ForeColor = SystemColors.WindowText
                        objLvwSelectedItem.BackColor = SystemColors.Window
                        ' Clearing the tooltip and restoring normal colors undoes the inverted
                        ' look when an alias is removed.
                        objLvwSelectedItem.ToolTipText = Nothing
                    End If
                    objLvwSelectedItem.SubItems(1).Text = objStationCfg.Description
                    objLvwSelectedItem.SubItems(2).Text = objStationCfg.IPAddress

                    ' This flag is set only after the database accepted the update; a cancelled or
                    ' failed edit leaves it unchanged.
                    _blnStnConfigChanged = True
                    UpdateButtonState()

                    blnReturn = True
                End If
            End If
        Finally
            If frmEditor IsNot Nothing Then
                ' A form shown with ShowDialog is not disposed when it closes, so it is disposed
                ' here even if the edit or save throws.
                frmEditor.Dispose()
            End If
        End Try
        Return blnReturn
    End Function

    Private Function AddStation() As Boolean
        Dim blnReturn As Boolean
        Dim objStationCfg As StationConfig
        Dim frmEditor As frmEditStation
        Dim intStationCount As Integer
        Dim intNewItemIdx As Integer

        blnReturn = False

        ' get the station config editor UI created
        frmEditor = New frmEditStation(Nothing, db.GetStationList())
        Try
            frmEditor.Owner = Nothing
            If frmEditor.ShowDialog = DialogResult.OK Then
                objStationCfg = frmEditor.StnConfig
                intStationCount = LvwStations.Items.Count

                ' save it into the database
                If db.AddStation(objStationCfg, intStationCount) Then
                    ' since it was successfully saved, let's update the grid to show the same data
                    Dim lvi As ListViewItem
                    lvi = AddStationListItem(objStationCfg)
                    intNewItemIdx = LvwStations.Items.Count
                    ' Inserting at Items.Count is the same as appending, so the grid order matches
                    ' the position given to the database.
                    lvi = LvwStations.Items.Insert(intNewItemIdx, lvi)
                    SelectStationItem(intNewItemIdx)

                    _blnStnConfigChanged = True
                    UpdateButtonState()

                    blnReturn = True
                End If
            End If
        Finally
            If frmEditor IsNot Nothing Then
                frmEditor.Dispose()
            End If
        End Try
        Return blnReturn
    End Function

    Private Function DeleteStation() As Boolean
        Dim strMessage As String
        Dim intSelIndex As Integer
        Dim blnReturn As Boolean
        Dim objStation As StationConfig

        If LvwStations.SelectedItems.Count = 0 Then
            Return False
        End If

        ' get the currently selected station
        intSelIndex = LvwStations.SelectedItems(0).Index
        ' Deletion goes through the StationConfig kept in Tag, which AddStationListItem sets on
        ' every row.
        objStation = TryCast(LvwStations.Items(intSelIndex).Tag, StationConfig)
        If objStation Is Nothing Then
            Return False
        End If

        blnReturn = False
        strMessage = String.Format("Are you sure you want to delete the station {0}?", objStation.Name)
        ' Only a Yes answer reaches the database; No leaves the list and the flags unchanged.
        If MessageBox.Show(strMessage, "Delete Station", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
            ' now delete it
            If db.DeleteStation(objStation.Name) Then
                ' remove the station from the list view
                LvwStations.Items(intSelIndex).Remove()
                ' This selects the item that slid into the deleted one's place. For example,
                ' deleting index 2 of 3 leaves 2 items, and the index is clamped to 1. Deleting
                ' the only item leaves no items, and nothing is selected.
                SelectStationItem(intSelIndex)

                ' if the delete succeeds, this change in config will force download
                _blnStnConfigChanged = True
                UpdateButtonState()

                blnReturn = True
            End If
        End If
        Return blnReturn
    End Function

    ' selects the item at the given index, or the last item if the index is beyond the list
    Private Sub SelectStationItem(ByVal intIndex As Integer)
        ' Indexes past the end are clamped to the last item. An empty list gives -1, which is
        ' rejected below.
        If intIndex >= LvwStations.Items.Count - 1 Then
            intIndex = LvwStations.Items.Count - 1
        End If
        If intIndex < 0 Then
            Return
        End If

        LvwStations.Items(intIndex).EnsureVisible()
        LvwStations.Items(intIndex).Selected = True
        LvwStations.Items(intIndex).Focused = True
    End Sub

    Private Function MoveStationUp() As Boolean
        Dim intSelIndex As Integer

        If LvwStations.SelectedItems.Count = 0 Then
            Return False
        End If

        ' if the selected item is not the top item
        intSelIndex = LvwStations.SelectedItems(0).Index
        ' The top item has nowhere to go, so the list is left unchanged.
        If intSelIndex <= 0 Then
            Return False
        End If

        SwapStations(intSelIndex, intSelIndex - 1)
        UpdateButtonState()
        Return True
    End Function

    Private Function MoveStationDown() As Boolean
        Dim intSelIndex As Integer

        If LvwStations.SelectedItems.Count = 0 Then
            Return False
        End If

        ' if the selected item is not the bottom item
        intSelIndex = LvwStations.SelectedItems(0).Index
        ' The bottom item has nowhere to go, so the list is left unchanged.
        If intSelIndex >= LvwStations.Items.Count - 1 Then
            Return False
        End If

        SwapStations(intSelIndex, intSelIndex + 1)
        UpdateButtonState()
        Return True
    End Function

    Private Function SwapStations(ByVal c1stIndex As Integer, ByVal c2ndIndex As Integer) As Boolean
        ' make sure they are both valid indexes
        If c1stIndex >= LvwStations.Items.Count Then
            Return False
        End If
        If c2ndIndex >= LvwStations.Items.Count Then
            Return False
        End If

        ' This is captured before the indexes are put in order, so EnsureVisible scrolls to where
        ' the moved item ends up. For a move down from 2, the target is 3.
        Dim intTargetIndex As Integer = c2ndIndex
        Dim lviStation1, lviStation2 As ListViewItem
        Dim blnReturn As Boolean

        ' ensure that the 1st index is the lower one
        If c2ndIndex < c1stIndex Then
            Dim i As Integer = c1stIndex
            c1stIndex = c2ndIndex
            c2ndIndex = i
        End If

        lviStation1 = LvwStations.Items(c1stIndex)
        lviStation2 = LvwStations.Items(c2ndIndex)

        Me.SuspendLayout()
        ' remove both items, the higher one first, and insert them in swapped order
        LvwStations.Items.RemoveAt(c2ndIndex)
        LvwStations.Items.RemoveAt(c1stIndex)
        LvwStations.Items.Insert(c1stIndex, lviStation2)
        LvwStations.Items.Insert(c2ndIndex, lviStation1)
        LvwStations.Items(intTargetIndex).EnsureVisible()
        Me.ResumeLayout()
        Return blnReturn
    End Function

    Private Function DetectStationOrderChange() As Boolean
        Dim strOrder As String
        Dim blnReturn As Boolean
        Dim lstNames As New List(Of String)
        Dim lvi As ListViewItem
        Dim objStation As StationConfig

        ' collect the station names in the order shown in the grid
        For Each lvi In LvwStations.Items
            objStation = TryCast(lvi.Tag, StationConfig)
            If objStation IsNot Nothing Then
                lstNames.Add(objStation.Name)
            End If
        Next

        ' For the grid order A, B, this gives "A" & vbTab & "B", the form BuildStationList splits
        ' on load.
        strOrder = String.Join(vbTab, lstNames.ToArray())
        ' The setting is written only when the joined string differs from what was loaded. A saved
        ' list with empty entries or names of deleted stations counts as a change and is
        ' rewritten.
        If strOrder <> My.Settings.StationViewOrder Then
            My.Settings.StationViewOrder = strOrder
            My.Settings.Save()
            _blnStnViewOrderChanged = True
        End If
        Return blnReturn
    End Function

    Private Function GetStationByName(ByVal astrName As String) As StationConfig
        Dim lstStatCfg As List(Of StationConfig)
        Dim objStatCfg As StationConfig
        lstStatCfg = db.GetStationList()
        For Each objStatCfg In lstStatCfg
            If objStatCfg.Name = astrName Then
                Return objStatCfg
            End If
        Next
        ' Nothing is returned when no station has this exact name.
        Return Nothing
    End Function
End Class
End Namespace
