Public Class ucIntegerUpdown

    ' Create a delegate and custom event so that
    ' CodeBehind can subscribe to the ValueChanged event.
    Public Delegate Sub ValueChangedEventHandler(ByVal Sender As Object, ByVal NewValue As Integer)
    Public Event ValueChanged As ValueChangedEventHandler

    Private m_Value As Integer

    Public Property Minimum As Integer = 1
    Public Property Maximum As Integer = Integer.MaxValue
    ''' <summary>
    ''' Value takes this while the typed text is no whole number from Minimum to Maximum.
    ''' </summary>
    Public Property [Default] As Integer

    Public Property D_WidthNumbers As Double
        Get
            Return txtValue.Width
        End Get
        Set(value As Double)
            txtValue.Width = value
        End Set
    End Property

    ''' <summary>
    ''' Setting Value or typing a number only updates it and does not raise ValueChanged. Only the
    ''' plus and minus clicks raise it.
    ''' </summary>
    Public Property Value() As Integer
        Get
            Return m_Value
        End Get

        Set(value As Integer)
            ' The text goes first: txtValue_TextChanged checks it against Minimum and Maximum,
            ' which XAML may set after Value.
            txtValue.Text = value.ToString
            m_Value = value
        End Set
    End Property

    Private Sub imgMinus_MouseUp(sender As Object, e As Input.MouseButtonEventArgs) Handles imgMinus.MouseUp
        ' The minus button stops at Minimum and the plus button at Maximum.
        If m_Value > Minimum Then
            m_Value -= 1
            txtValue.Text = m_Value.ToString
            RaiseEvent ValueChanged(Me, m_Value)
        End If
    End Sub

    Private Sub imgPlus_MouseUp(sender As Object, e As Input.MouseButtonEventArgs) Handles imgPlus.MouseUp
        If m_Value < Maximum Then
            m_Value += 1
            txtValue.Text = m_Value.ToString
            RaiseEvent ValueChanged(Me, m_Value)
        End If
    End Sub

    Private Sub txtValue_TextChanged(sender As Object, e As Controls.TextChangedEventArgs) Handles txtValue.TextChanged
        Dim Typed As Integer
        If Integer.TryParse(txtValue.Text, Typed) AndAlso Typed >= Minimum AndAlso Typed <= Maximum Then
            m_Value = Typed
        Else
            m_Value = [Default]
        End If
    End Sub

End Class
