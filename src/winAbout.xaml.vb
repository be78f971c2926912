Imports System.IO
Imports System.Windows
Imports System.Windows.Controls

Public Class winAbout

  Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) _
  Handles btnOK.Click
    Me.Close()
  End Sub

  Private Sub hlink_RequestNavigate(sender As Object, e As Navigation.RequestNavigateEventArgs) Handles hlink.RequestNavigate
    Try
      Process.Start(New ProcessStartInfo(e.Uri.AbsoluteUri))
      e.Handled = True
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  Private Sub winAbout_Loaded(sender As Object, e As RoutedEventArgs) _
  Handles MyBase.Loaded
    Try
      Dim BuildDate As DateTime = (New FileInfo(
                  System.Reflection.Assembly.GetExecutingAssembly.Location)).LastWriteTime
      txtProgram.Text = My.Application.Info.ProductName
      With My.Application.Info.Version
        txtVersion.Text = String.Format("Version {0}.{1}.{2} {3}",
                                      .Major, .Minor, .Build, BuildDate.ToShortDateString)
      End With
      txtCopyright.Text = My.Application.Info.Copyright

      Dim NewVer As String = clsUpdate.CheckUpdate()
      ' An empty string means no newer version exists, so the "current" border is shown; any other
      ' value is shown as the available version.
      If NewVer = String.Empty Then
        brdCurrent.Visibility = Visibility.Visible
      Else
        brdNewVersion.Visibility = Visibility.Visible
        txtNewVer.Text = $"Version {NewVer} is available."
      End If
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

End Class
