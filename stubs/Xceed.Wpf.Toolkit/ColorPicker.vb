' Stand-in for the colour picker of the Xceed WPF toolkit, which no package registry here serves:
' a combo box of the named colours of System.Windows.Media.Colors.
Imports System.Windows.Controls
Imports System.Windows.Markup
Imports System.Windows.Media

<Assembly: XmlnsDefinition("http://schemas.xceed.com/wpf/xaml/toolkit", "Xceed.Wpf.Toolkit")>

Public Class ColorPicker
    Inherits ComboBox

    Public Sub New()
        For Each Prop In GetType(Colors).GetProperties()
            AddColor(Prop.Name, Prop.GetValue(Nothing))
        Next
    End Sub

    ''' <summary>
    ''' Setting a colour that has no name in the list adds it as its #AARRGGBB text.
    ''' </summary>
    Public Property SelectedColor As Color?
        Get
            If SelectedItem Is Nothing Then Return Nothing
            Return CType(SelectedItem, ComboBoxItem).Tag
        End Get
        Set(value As Color?)
            If Not value.HasValue Then
                SelectedIndex = -1
                Return
            End If
            For Each Item As ComboBoxItem In Items
                If value.Value.Equals(Item.Tag) Then
                    SelectedItem = Item
                    Return
                End If
            Next
            SelectedItem = AddColor(value.Value.ToString, value.Value)
        End Set
    End Property

    Private Function AddColor(Name As String, Clr As Color) As ComboBoxItem
        Dim Item As New ComboBoxItem With {.Content = Name, .Tag = Clr, .Background = New SolidColorBrush(Clr)}
        Items.Add(Item)
        Return Item
    End Function
End Class
