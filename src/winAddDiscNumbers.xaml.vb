''' <summary>
''' Dialog that collects disc-numbering settings: the caller shows it modally, checks DialogResult
''' (True from OK, False from Cancel) and then reads the four properties. NumFirstDisc uses the
''' per-disc count unless the different-first-disc box is checked, so with 4 per disc and the box
''' unchecked it returns 4. The Checked and Unchecked handlers grey out and disable the first-disc
''' input to match.
''' </summary>
Public Class winAddDiscNumbers

  Friend ReadOnly Property StartAtFirst As Boolean
    Get
      Return rboStart.IsChecked
    End Get
  End Property

  Friend ReadOnly Property NumFirstDisc As Int32
    Get
      If chkDiffFirst.IsChecked Then
        Return iuEpsFirstDisc.Value
      Else
        Return iuEpsPerDisc.Value
      End If
    End Get
  End Property

  Friend ReadOnly Property NumPerDisc As Int32
    Get
      Return iuEpsPerDisc.Value
    End Get
  End Property

  Friend ReadOnly Property DiscsToNumber As Int32
    Get
      Return iuNumDiscs.Value
    End Get
  End Property

  Private Sub chkDiffFirst_Checked(sender As Object, e As Windows.RoutedEventArgs) _
  Handles chkDiffFirst.Checked
    txtNumFirst.Foreground = Windows.Media.Brushes.Black
    iuEpsFirstDisc.IsEnabled = True
  End Sub

  Private Sub chkDiffFirst_Unchecked(sender As Object, e As Windows.RoutedEventArgs) _
  Handles chkDiffFirst.Unchecked
    txtNumFirst.Foreground = Windows.Media.Brushes.Gray
    iuEpsFirstDisc.IsEnabled = False
  End Sub

  Private Sub btnCancel_Click(sender As Object, e As Windows.RoutedEventArgs) _
  Handles btnCancel.Click
    Me.DialogResult = False
  End Sub

  Private Sub btnOK_Click(sender As Object, e As Windows.RoutedEventArgs) _
  Handles btnOK.Click
    Me.DialogResult = True
  End Sub

End Class
