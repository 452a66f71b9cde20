' Stand-in for the maker's RenleTro library (form input validation and a value label): not the real library.
Imports System.Text.RegularExpressions

Namespace RenleTro.Windows.Forms

    ''' <summary>
    ''' Checks the input of the controls added to it. A control is checked when it raises
    ''' Validating, and on every TextChanged when added with ValidateImmediately; each check
    ''' raises ControlValidated with its result. A non-Nothing initial value is put into the
    ''' control when it is added.
    ''' </summary>
    Public Class FormValidator

        Public Delegate Function ValidationFunction(Ctrl As System.Windows.Forms.Control) As Boolean
        Public Delegate Sub ControlValidatedDelegate(Ctrl As System.Windows.Forms.Control, IsValid As Boolean)
        Public Delegate Sub MovingFocusToControlDelegate(Ctrl As System.Windows.Forms.Control)

        Public Event ControlValidated As ControlValidatedDelegate
        Public Event MovingFocusToControl As MovingFocusToControlDelegate

        Private Class Entry
            Public ReadOnly Ctrl As System.Windows.Forms.Control
            Public ReadOnly Check As ValidationFunction

            Public Sub New(Ctrl As System.Windows.Forms.Control, Check As ValidationFunction)
                Me.Ctrl = Ctrl
                Me.Check = Check
            End Sub
        End Class

        ' In the order added: IsValid() moves the focus to the first invalid one.
        Private ReadOnly mEntries As New List(Of Entry)

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Check decides whether the control is valid.
        ''' </summary>
        Public Sub AddControl(Ctrl As System.Windows.Forms.Control, InitialValue As Object, Check As ValidationFunction, ValidateImmediately As Boolean)
            If InitialValue IsNot Nothing Then SetValue(Ctrl, InitialValue)

            Dim item As New Entry(Ctrl, Check)
            mEntries.Add(item)
            AddHandler Ctrl.Validating, Sub(sender, e) Validate(item)
            If ValidateImmediately Then AddHandler Ctrl.TextChanged, Sub(sender, e) Validate(item)
        End Sub

        ''' <summary>
        ''' The control is valid when its Text matches the regular expression Pattern
        ''' (Regex.IsMatch, so anchor the pattern to test the whole text).
        ''' </summary>
        Public Sub AddControl(Ctrl As System.Windows.Forms.Control, InitialValue As Object, Pattern As String, ValidateImmediately As Boolean)
            AddControl(Ctrl, InitialValue, Function(c) Regex.IsMatch(If(c.Text, String.Empty), Pattern), ValidateImmediately)
        End Sub

        ''' <summary>
        ''' The control (a NumericUpDown, or any control with a Text) must hold a whole number from
        ''' Min to Max; DefaultValue is put into it. An empty text is valid only when not Required.
        ''' </summary>
        Public Sub AddControl(Ctrl As System.Windows.Forms.Control, Min As Integer, Max As Integer, DefaultValue As Integer, Required As Boolean, ValidateImmediately As Boolean)
            AddRange(Ctrl, DefaultValue, Min, Max, 0, Required, ValidateImmediately)
        End Sub

        ''' <summary>
        ''' The control must hold a whole number from Min to Max. An empty text is valid only when
        ''' Required is False.
        ''' </summary>
        Public Sub AddNumericValidation(Ctrl As System.Windows.Forms.Control, Value As Object, Min As UInteger, Max As UInteger, Required As Boolean, ValidateImmediately As Boolean)
            AddRange(Ctrl, Value, Min, Max, 0, Required, ValidateImmediately)
        End Sub

        ''' <summary>
        ''' The control must hold a number from Min to Max with at most Decimals decimal places.
        ''' An empty text is valid only when Required is False.
        ''' </summary>
        Public Sub AddNumericValidation(Ctrl As System.Windows.Forms.Control, Value As Object, Min As Double, Max As Double, Decimals As Integer, Required As Boolean, ValidateImmediately As Boolean)
            AddRange(Ctrl, Value, CDec(Min), CDec(Max), Decimals, Required, ValidateImmediately)
        End Sub

        ''' <summary>
        ''' The control's text must not be empty or blank.
        ''' </summary>
        Public Sub AddRequiredValidation(Ctrl As System.Windows.Forms.Control, Value As Object)
            AddControl(Ctrl, Value, Function(c) Not String.IsNullOrWhiteSpace(c.Text), False)
        End Sub

        ''' <summary>
        ''' Checks every control; on the first invalid one raises MovingFocusToControl and focuses it.
        ''' </summary>
        Public Function IsValid() As Boolean
            Dim firstInvalid As System.Windows.Forms.Control = Nothing
            For Each item As Entry In mEntries.ToArray()
                If Not Validate(item) AndAlso firstInvalid Is Nothing Then firstInvalid = item.Ctrl
            Next
            If firstInvalid Is Nothing Then Return True

            RaiseEvent MovingFocusToControl(firstInvalid)
            firstInvalid.Focus()
            Return False
        End Function

        ''' <summary>
        ''' Checks Ctrl alone; a control never added is valid.
        ''' </summary>
        Public Function IsValid(Ctrl As System.Windows.Forms.Control) As Boolean
            Dim result As Boolean = True
            For Each item As Entry In mEntries.ToArray()
                If item.Ctrl Is Ctrl AndAlso Not Validate(item) Then result = False
            Next
            Return result
        End Function

        Private Function Validate(Item As Entry) As Boolean
            Dim result As Boolean = Item.Check(Item.Ctrl)
            RaiseEvent ControlValidated(Item.Ctrl, result)
            Return result
        End Function

        Private Sub AddRange(Ctrl As System.Windows.Forms.Control, Value As Object, Min As Decimal, Max As Decimal, Decimals As Integer, Required As Boolean, ValidateImmediately As Boolean)
            AddControl(Ctrl, Value,
                       Function(c)
                           Dim text As String = If(c.Text, String.Empty).Trim()
                           If text.Length = 0 Then Return Not Required
                           Dim number As Decimal
                           If Not Decimal.TryParse(text, Globalization.NumberStyles.Number, Globalization.CultureInfo.CurrentCulture, number) Then Return False
                           Return number >= Min AndAlso number <= Max AndAlso Decimal.Round(number, Decimals) = number
                       End Function,
                       ValidateImmediately)
        End Sub

        ''' <summary>
        ''' A NumericUpDown takes the value (kept within its Minimum and Maximum); any other
        ''' control takes it as Text.
        ''' </summary>
        Private Shared Sub SetValue(Ctrl As System.Windows.Forms.Control, Value As Object)
            Dim upDown As System.Windows.Forms.NumericUpDown = TryCast(Ctrl, System.Windows.Forms.NumericUpDown)
            If upDown IsNot Nothing Then
                upDown.Value = Math.Min(upDown.Maximum, Math.Max(upDown.Minimum, Convert.ToDecimal(Value)))
            Else
                Ctrl.Text = Convert.ToString(Value)
            End If
        End Sub

    End Class

    ''' <summary>
    ''' A label that shows DataValue as its text.
    ''' </summary>
    Public Class RecordDisplay
        Inherits System.Windows.Forms.Label

        Private mDataValue As Object

        Public Property DataValue As Object
            Get
                Return mDataValue
            End Get
            Set(value As Object)
                mDataValue = value
                Text = If(value Is Nothing, String.Empty, value.ToString())
            End Set
        End Property

    End Class

End Namespace
