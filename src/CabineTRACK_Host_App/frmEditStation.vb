' A dialog for adding or editing one station's configuration, opened as Add when given no config
' and as Edit otherwise. On load it builds one validator for name, description and IP address,
' plus a separate validator for the optional alias. Both validators report through UpdateOKEnabled
' to switch the OK button. OK runs the main validator, then checks the name and IP against the
' supplied station list, then builds a new StationConfig. Callers read that config back through
' StnConfig after an OK result.
Imports RenleTro
Imports RenleTro.CabineTRACK.CALVENEX

Namespace CabineTRACK_Host_App
Public Class frmEditStation

    Private _StnConfig As StationConfig
    ''' <summary>
    ''' Stations the entered values are compared against for duplicate names and IP addresses; this
    ''' form only reads it.
    ''' </summary>
    Private ReadOnly _StnList As List(Of StationConfig)

    ''' <summary>
    ''' Created in SetFormVal during OnLoad; OkButton_Click and SaveNewValAndExit rely on it
    ''' existing, so they must not run before the form loads.
    ''' </summary>
    Private _ConfigValidator As Windows.Forms.FormValidator
    ''' <summary>
    ''' Nothing whenever the alias box has been unticked; CheckNewStationConfig reads it only while
    ''' the box is ticked.
    ''' </summary>
    Private validatorAlias As Windows.Forms.FormValidator

    Public Sub New(ByVal StnConfig As StationConfig, ByVal StnList As List(Of StationConfig))
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _StnConfig = StnConfig
        _StnList = StnList
    End Sub

    ''' <summary>
    ''' After OK this holds a newly created config rather than the object passed in; after Cancel it
    ''' still holds what the caller passed.
    ''' </summary>
    Public Property StnConfig() As StationConfig
        Get
            Return _StnConfig
        End Get
        Set(ByVal value As StationConfig)
            _StnConfig = value
        End Set
    End Property

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)

        ' A Nothing config means a new station, so the title reads "Add Station".
        Me.Text = If(_StnConfig Is Nothing, "Add", "Edit") & " Station"

        Call SetFormVal()
    End Sub

    Private Sub OkButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkButton.Click
        ' Each stage can stop the close: an invalid field, a duplicate, or a No on the alias
        ' prompt keeps the dialog open.
        If _ConfigValidator.IsValid() Then
            If CheckNewStationConfig() Then
                Call SaveNewValAndExit()
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
                Me.Close()
            End If
        End If
    End Sub

    Private Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' OK follows whichever validator raised the event last, so one valid control can re-enable OK
    ''' after another control failed.
    ''' </summary>
    Private Sub UpdateOKEnabled(ByVal c As Control, ByVal Valid As Boolean)
        Me.OkButton.Enabled = Valid
    End Sub

    Private Sub SetFormVal()
        _ConfigValidator = Windows.Forms.FormValidator.Create
        AddHandler _ConfigValidator.ControlValidated, AddressOf UpdateOKEnabled
        ' The name is only editable when adding, which also makes CheckNewStationConfig skip its
        ' duplicate-name loop when editing.
        Me.NameTextBox.Enabled = _StnConfig Is Nothing
        ' Supplies the starting text for each control; when adding, these are the defaults of a
        ' fresh StationConfig.
        Dim sc As StationConfig = StationConfig.Create
        If _StnConfig IsNot Nothing Then
            sc = _StnConfig
        End If

        Windows.Forms.FormValidator.AddSimpleExpressionValidationAndControlError(_ConfigValidator,
                                                                                 Me.NameTextBox,
                                                                                 sc.Name,
                                                                                 My.Resources.STATION_NAME,
                                                                                 True)
        Windows.Forms.FormValidator.AddSimpleExpressionValidationAndControlError(_ConfigValidator,
                                                                                 Me.DescriptionTextBox,
                                                                                 sc.Description,
                                                                                 My.Resources.EDIT_STATION_PLATFORM_MESSAGE,
                                                                                 False)
        Windows.Forms.FormValidator.AddIPAddressValidationAndControlError(_ConfigValidator,
                                                                          Me.IPAddressTextBox,
                                                                          sc.IPAddress)

        If Not String.IsNullOrWhiteSpace(sc.StationAlias) Then
            Me.AliasPanel.Enabled = True
            ' The alias goes into its box first: CheckedChanged checks the box's text from then on.
            Me.AliasNameTextBox.Text = sc.StationAlias
            ' Ticking the box raises CheckedChanged, which creates validatorAlias from the alias
            ' text set just above.
            Me.EnableAliasCheckBox.Checked = True
        Else
            Me.EnableAliasCheckBox.Checked = False
            Me.AliasPanel.Enabled = False

            ' Created and linked to OK here so the alias has a validator if the box is ticked later.
            validatorAlias = Windows.Forms.FormValidator.Create
            Windows.Forms.FormValidator.AddSimpleExpressionValidationAndControlError(validatorAlias,
                                                                                     Me.AliasNameTextBox,
                                                                                     sc.StationAlias,
                                                                                     My.Resources.STATION_NAME,
                                                                                     True)
            AddHandler validatorAlias.ControlValidated, AddressOf UpdateOKEnabled
        End If
    End Sub

    Private Function CheckNewStationConfig() As Boolean
        Dim newName As String = Me.NameTextBox.Text.Trim()

        ' Check the station name is not already used when adding a station
        If Me.NameTextBox.Enabled Then
            For Each s As StationConfig In _StnList
                ' Comparing the inequality with False is an equality test, so adding "Press1" when
                ' the list already holds "Press1" shows the warning and fails.
                If (newName <> s.Name) = False Then
                    Dim msg As String = String.Format(My.Resources.EDIT_STATION_EXIST_MESSAGE, newName)

                    MessageBox.Show(msg, My.Resources.WARNING_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return False
                End If
            Next
        End If

        ' Check the ip address and station name combination is not used

        Dim newIPAddress = Me.IPAddressTextBox.Text.Trim()
        ' A blank IP address skips the IP clash check entirely.
        If Not newIPAddress = String.Empty Then
            For Each s As StationConfig In _StnList
                If (newName <> s.Name) = False Then
                ElseIf (newIPAddress <> s.IPAddress) = False Then
                    Dim msg As String = String.Format(My.Resources.EDIT_STATION_EXIST_IP_MESSAGE, newIPAddress, newName)

                    MessageBox.Show(msg, My.Resources.WARNING_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return False
                End If
            Next
        End If

        If Me.EnableAliasCheckBox.Checked Then
            If Not validatorAlias.IsValid() Then
                Dim reply As DialogResult = MessageBox.Show(My.Resources.STATION_ALIAS_EMPTY, My.Resources.WARNING_TITLE, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                ' Yes saves the station without an alias; No goes back to the alias box.
                If reply = DialogResult.Yes Then
                    ' Unticking raises CheckedChanged, which drops validatorAlias, so
                    ' SaveNewValAndExit then writes no alias.
                    Me.EnableAliasCheckBox.Checked = False
                    Return True
                End If
                Me.AliasNameTextBox.Focus()
                Return False
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Builds a new config from the trimmed control text; when the alias box is unticked,
    ''' StationAlias keeps whatever StationConfig.Create gives it.
    ''' </summary>
    Private Sub SaveNewValAndExit()
        If _ConfigValidator.IsValid() Then
            _StnConfig = StationConfig.Create
            _StnConfig.Name = Me.NameTextBox.Text.Trim()
            _StnConfig.Description = Me.DescriptionTextBox.Text.Trim()
            _StnConfig.IPAddress = Me.IPAddressTextBox.Text.Trim()
            If Me.EnableAliasCheckBox.Checked Then
                _StnConfig.StationAlias = Me.AliasNameTextBox.Text.Trim()
            End If
        End If
    End Sub

    Private Sub EnableAliasCheckBox_CheckedChanged(sender As Object, e As EventArgs) Handles EnableAliasCheckBox.CheckedChanged
        Me.AliasPanel.Enabled = Me.EnableAliasCheckBox.Checked
        If EnableAliasCheckBox.Checked Then
            ' Reuses the validator SetFormVal may already have made, so handlers are not attached
            ' twice.
            If validatorAlias Is Nothing Then
                validatorAlias = Windows.Forms.FormValidator.Create
                Windows.Forms.FormValidator.AddSimpleExpressionValidationAndControlError(validatorAlias,
                                                                                     Me.AliasNameTextBox,
                                                                                     Me.AliasNameTextBox.Text,
                                                                                     My.Resources.STATION_NAME,
                                                                                     True)
                AddHandler validatorAlias.ControlValidated, AddressOf UpdateOKEnabled
            End If
        ElseIf validatorAlias IsNot Nothing Then
            ' Detaching stops the alias box's validation from switching OK while the alias is off.
            RemoveHandler validatorAlias.ControlValidated, AddressOf UpdateOKEnabled
            validatorAlias = Nothing
            ' OK follows the other fields again.
            Me.OkButton.Enabled = _ConfigValidator.IsValid()
        End If
    End Sub
End Class
End Namespace
