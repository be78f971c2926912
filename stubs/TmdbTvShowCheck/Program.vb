' Stand-in for TmdbTvShowCheck, the outside program that looks a TV show up on TMDb and places
' its episodes on the clipboard as cast information. Here the titles are typed on the console.
Imports System.Windows.Forms
Imports System.Xml

Module Program
    ''' <summary>
    ''' Places &lt;CastInformation&gt;&lt;Title/&gt;&lt;Actors&gt;&lt;Divider Type="Episode" Caption=""/&gt;...
    ''' on the clipboard, the text clsClipboardData reads. The clipboard needs an STA thread.
    ''' </summary>
    <STAThread>
    Sub Main()
        Dim Doc As New XmlDocument
        Dim Root As XmlElement = Doc.AppendChild(Doc.CreateElement("CastInformation"))
        Console.Write("Season title: ")
        Root.AppendChild(Doc.CreateElement("Title")).InnerText = Console.ReadLine()
        Dim Actors As XmlElement = Root.AppendChild(Doc.CreateElement("Actors"))
        Console.WriteLine("Episode titles, one a line; an empty line ends the list:")
        Dim Caption As String = Console.ReadLine()
        While Not String.IsNullOrEmpty(Caption)
            Dim Divider As XmlElement = Doc.CreateElement("Divider")
            Divider.SetAttribute("Type", "Episode")
            Divider.SetAttribute("Caption", Caption)
            Actors.AppendChild(Divider)
            Caption = Console.ReadLine()
        End While
        Clipboard.SetText(Doc.OuterXml)
        Console.WriteLine($"{Actors.ChildNodes.Count} episodes placed on the clipboard.")
    End Sub
End Module
