' Stand-in for the maker's class library (form validation part), which can't be had: called members only.

Imports System.Text.RegularExpressions
Imports System.Windows.Forms

Namespace RenleTro.Windows.Forms

    ''' <summary>
    ''' Checks the text of the controls added to it as they change, shows each failed check next to
    ''' its control, and reports each result through ControlValidated.
    ''' </summary>
    Public Class FormValidator

        Public Delegate Sub ControlValidatedHandler(ByVal c As Control, ByVal Valid As Boolean)
        Public Event ControlValidated As ControlValidatedHandler

        Private ReadOnly mRules As New Dictionary(Of Control, Func(Of String, Boolean))
        Private ReadOnly mMessages As New Dictionary(Of Control, String)
        Private ReadOnly mErrors As New ErrorProvider()

        Private Shared ReadOnly IPv4 As New Regex("^(\d{1,3})\.(\d{1,3})\.(\d{1,3})\.(\d{1,3})$")

        Public Shared Function Create() As FormValidator
            Return New FormValidator()
        End Function

        ''' <summary>
        ''' Puts the initial value into the control and checks it from then on: with Required, an
        ''' empty (or blank) text fails with ErrorMessage.
        ''' </summary>
        Public Shared Sub AddSimpleExpressionValidationAndControlError(ByVal Validator As FormValidator, ByVal c As Control, ByVal InitialValue As String, ByVal ErrorMessage As String, ByVal Required As Boolean)
            Validator.Add(c, InitialValue, ErrorMessage, Function(text) Not Required OrElse Not String.IsNullOrWhiteSpace(text))
        End Sub

        ''' <summary>Like the simple check, for a required IPv4 address in dotted decimal form.</summary>
        Public Shared Sub AddIPAddressValidationAndControlError(ByVal Validator As FormValidator, ByVal c As Control, ByVal InitialValue As String)
            Validator.Add(c, InitialValue, "Enter an IPv4 address such as 192.168.0.10.", AddressOf IsIPv4Address)
        End Sub

        Public Shared Function IsIPv4Address(ByVal Text As String) As Boolean
            Dim m As Match = IPv4.Match(If(Text, "").Trim())
            If Not m.Success Then Return False
            For i As Integer = 1 To 4
                If Integer.Parse(m.Groups(i).Value) > 255 Then Return False
            Next
            Return True
        End Function

        Private Sub Add(ByVal c As Control, ByVal InitialValue As String, ByVal ErrorMessage As String, ByVal Rule As Func(Of String, Boolean))
            mRules(c) = Rule
            mMessages(c) = ErrorMessage
            c.Text = If(InitialValue, "")
            AddHandler c.TextChanged, Sub(sender, e) ValidateControl(c)
            ValidateControl(c)
        End Sub

        Public Function ValidateControl(ByVal c As Control) As Boolean
            Dim valid As Boolean = mRules(c)(c.Text)
            mErrors.SetError(c, If(valid, "", mMessages(c)))
            RaiseEvent ControlValidated(c, valid)
            Return valid
        End Function

        ''' <summary>True when every control passes its check now.</summary>
        Public Function IsValid() As Boolean
            Return mRules.All(Function(rule) rule.Value(rule.Key.Text))
        End Function

    End Class

End Namespace
