Imports System.IO
Imports Xunit

Public Class clsLogTests
    Inherits DataFolderTest

    <Fact>
    Public Sub WriteLog_AppendsKeptLinesOnce()
        clsLog.AddToLog("Added: Lost.")
        clsLog.AddToLog("*** NOT ADDED: Wire already exists.")
        ' The first WriteLog clears the kept lines, so the second adds only a date line, and each
        ' text line appears exactly once.
        clsLog.WriteLog()
        clsLog.WriteLog()

        Dim Lines As String() = File.ReadAllLines(DataPath & "Log.txt")
        Assert.Single(Lines, "Added: Lost.")
        Assert.Single(Lines, "*** NOT ADDED: Wire already exists.")
    End Sub
End Class
