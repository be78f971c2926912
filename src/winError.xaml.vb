' Error window built around the exception it is given. On load it shows the product name, version,
' local time, OS name and a shortened exception text. The email button packs these fields into a
' URL-escaped mailto link opened by the default mail handler, and the window closes whether or not
' that launch succeeds.
Imports System.Windows
Imports System.Windows.Controls

Public Class winError
  Private m_Ex As Exception

  Public Sub New(ex As Exception)
    MyBase.New()
    InitializeComponent()
    'Add any initialization after the InitializeComponent() call.
    m_Ex = ex
  End Sub

  Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click
    Me.Close()
  End Sub

  Private Sub winError_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
    With My.Application.Info
      txtProgram.Text = .ProductName
      txtVersion.Text = $"{.Version.Major}.{.Version.Minor}.{.Version.Build}"
    End With
    txtTime.Text = Now.ToShortDateString & " " & Now.ToLongTimeString
    txtOS.Text = My.Computer.Info.OSFullName
    txtError.Text = FilterErrorText(m_Ex.ToString)
  End Sub

  ''' <summary>
  ''' Keeps the exception's first line (its type and message) plus only those lines that contain a
  ''' .vb source position, dropping all others. Splitting on CR alone leaves each later line
  ''' starting with its LF.
  ''' </summary>
  Private Function FilterErrorText(ErrorText As String) As String
    Dim oLines As String() = ErrorText.Split(vbCr)
    Dim sb As New System.Text.StringBuilder
    sb.Append(oLines(0))
    For Each oStr In oLines
      If oStr.Contains(".vb:") Then
        sb.Append(oStr)
      End If
    Next
    Return sb.ToString
  End Function

  Private Sub btnEmail_Click(sender As Object, e As RoutedEventArgs) Handles btnEmail.Click
    Try
      Dim sTo As String = "errors@maker-site.example"
      Dim sSubject As String = Uri.EscapeDataString($"Error in {txtProgram.Text}")
      ' %0D%0A is the URL-encoded CR LF that keeps line breaks in the mailto body. The error text's
      ' lines are separated by LF alone (FilterErrorText), encoded as %0A.
      Dim sBody As String = $"{Uri.EscapeDataString(txtProgram.Text)} ver. {txtVersion.Text}%0D%0A" &
        $"Time: {Uri.EscapeDataString(txtTime.Text)}%0D%0A" &
        $"OS: {Uri.EscapeDataString(txtOS.Text)}%0D%0A%0D%0A" &
        $"{Uri.EscapeDataString(txtError.Text).Replace("%0A", "%0D%0A")}"

      Process.Start($"mailto:{sTo}?subject={sSubject}&body={sBody}")

    Catch ex As Exception
      MessageBox.Show("Unable to create email")
    Finally
      ' Runs after either branch, so a failed mail launch still closes the window once its message
      ' is dismissed.
      Me.Close()
    End Try
  End Sub

End Class
