Public Class ucIntegerUpdown

    ' Create a delegate and custom event so that
    ' CodeBehind can subscribe to the ValueChanged event.
    Public Delegate Sub ValueChangedEventHandler(ByVal Sender As Object, ByVal NewValue As Integer)
    Public Event ValueChanged As ValueChangedEventHandler

    Private m_Value As Integer

    ''' <summary>
    ''' Setting Value only updates the text box and does not raise ValueChanged. Only the plus and
    ''' minus clicks raise it.
    ''' </summary>
    Public Property Value() As Integer
        Get
            Return m_Value
        End Get

        Set(value As Integer)
            m_Value = value
            txtValue.Text = m_Value.ToString
        End Set
    End Property

    Private Sub imgMinus_MouseUp(sender As Object, e As Input.MouseButtonEventArgs) Handles imgMinus.MouseUp
        ' The minus button stops at 1. The plus button has no upper limit.
        If m_Value > 1 Then
            m_Value -= 1
            txtValue.Text = m_Value.ToString
            RaiseEvent ValueChanged(Me, m_Value)
        End If
    End Sub

    Private Sub imgPlus_MouseUp(sender As Object, e As Input.MouseButtonEventArgs) Handles imgPlus.MouseUp
        m_Value += 1
        txtValue.Text = m_Value.ToString
        RaiseEvent ValueChanged(Me, m_Value)
    End Sub

End Class
