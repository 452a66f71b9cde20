' Stand-in for the DevExpress controls (XtraTab, XtraEditors, XtraWaitForm): not the real
' library. Thin subclasses of the matching Windows Forms controls with only the members called.
Namespace DevExpress.XtraTab

    Public Class TabPageChangedEventArgs
        Inherits EventArgs
        Public ReadOnly Property PrevPage As XtraTabPage
        Public ReadOnly Property Page As XtraTabPage

        Public Sub New(PrevPage As XtraTabPage, Page As XtraTabPage)
            Me.PrevPage = PrevPage
            Me.Page = Page
        End Sub
    End Class

    Public Delegate Sub TabPageChangedEventHandler(sender As Object, e As TabPageChangedEventArgs)

    Public Class XtraTabControl
        Inherits TabControl

        Private _lastPage As XtraTabPage

        Public Event TabPageChanged As TabPageChangedEventHandler

        Public Property SelectedTabPageIndex As Integer
            Get
                Return SelectedIndex
            End Get
            Set(value As Integer)
                SelectedIndex = value
            End Set
        End Property

        Protected Overrides Sub OnSelectedIndexChanged(e As EventArgs)
            MyBase.OnSelectedIndexChanged(e)
            Dim page As XtraTabPage = TryCast(SelectedTab, XtraTabPage)
            RaiseEvent TabPageChanged(Me, New TabPageChangedEventArgs(_lastPage, page))
            _lastPage = page
        End Sub
    End Class

    Public Class HeaderAppearance
        Private ReadOnly _page As TabPage
        ''' <summary>
        ''' Only stored here; in DevExpress it is the second color of a gradient.
        ''' </summary>
        Public Property BackColor2 As Color

        Public Sub New(Page As TabPage)
            _page = Page
        End Sub

        Public Property BackColor As Color
            Get
                Return _page.BackColor
            End Get
            Set(value As Color)
                ' Colors the whole page here, and an empty color becomes SystemColors.Control; in
                ' DevExpress this colors only the tab header.
                _page.BackColor = If(value.IsEmpty, SystemColors.Control, value)
            End Set
        End Property
    End Class

    Public Class PageAppearance
        Public ReadOnly Property Header As HeaderAppearance

        Public Sub New(Page As TabPage)
            Header = New HeaderAppearance(Page)
        End Sub
    End Class

    Public Class XtraTabPage
        Inherits TabPage

        Public ReadOnly Property Appearance As PageAppearance

        Public Sub New()
            Appearance = New PageAppearance(Me)
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraEditors

    Public Class SimpleButton
        Inherits Button
    End Class

    Public Class TextEdit
        Inherits TextBox

        ''' <summary>
        ''' Returns the text as a String here, whatever was set; a DevExpress TextEdit returns the
        ''' value object itself.
        ''' </summary>
        Public Property EditValue As Object
            Get
                Return Text
            End Get
            Set(value As Object)
                Text = If(value Is Nothing, String.Empty, value.ToString())
            End Set
        End Property
    End Class

    Public Class ProgressBarProperties
        Private ReadOnly _bar As ProgressBar

        Public Sub New(Bar As ProgressBar)
            _bar = Bar
        End Sub

        Public Property Maximum As Integer
            Get
                Return _bar.Maximum
            End Get
            Set(value As Integer)
                _bar.Maximum = value
            End Set
        End Property
    End Class

    Public Class ProgressBarControl
        Inherits ProgressBar

        Public ReadOnly Property Properties As ProgressBarProperties

        Public Sub New()
            Properties = New ProgressBarProperties(Me)
        End Sub

        Public Property Position As Integer
            Get
                Return Value
            End Get
            Set(value As Integer)
                Me.Value = Math.Max(Minimum, Math.Min(Maximum, value))
            End Set
        End Property
    End Class

    Public Class SpinEditProperties
        Private ReadOnly _spin As NumericUpDown

        Public Sub New(Spin As NumericUpDown)
            _spin = Spin
        End Sub

        ''' <summary>
        ''' Passed straight to NumericUpDown here, so MinValue and MaxValue both 0 fix the value at
        ''' 0; in DevExpress both 0 means no limit.
        ''' </summary>
        Public Property MinValue As Decimal
            Get
                Return _spin.Minimum
            End Get
            Set(value As Decimal)
                _spin.Minimum = value
            End Set
        End Property

        Public Property MaxValue As Decimal
            Get
                Return _spin.Maximum
            End Get
            Set(value As Decimal)
                _spin.Maximum = value
            End Set
        End Property
    End Class

    Public Class SpinEdit
        Inherits NumericUpDown

        Public ReadOnly Property Properties As SpinEditProperties

        Public Sub New()
            Properties = New SpinEditProperties(Me)
        End Sub
    End Class

    Public Class GroupControl
        Inherits GroupBox
    End Class

    ''' <summary>
    ''' A group of radio buttons, one per item, with the index of the checked one.
    ''' </summary>
    Public Class RadioGroup
        Inherits FlowLayoutPanel

        Public Sub SetItems(ParamArray Items() As String)
            Controls.Clear()
            For Each item As String In Items
                Controls.Add(New RadioButton() With {.Text = item, .AutoSize = True})
            Next
        End Sub

        Public Property SelectedIndex As Integer
            Get
                For i As Integer = 0 To Controls.Count - 1
                    If DirectCast(Controls(i), RadioButton).Checked Then Return i
                Next
                Return -1
            End Get
            Set(value As Integer)
                For i As Integer = 0 To Controls.Count - 1
                    DirectCast(Controls(i), RadioButton).Checked = (i = value)
                Next
            End Set
        End Property
    End Class

End Namespace

Namespace DevExpress.XtraWaitForm

    Public Class ProgressPanel
        Inherits Label
    End Class

End Namespace
