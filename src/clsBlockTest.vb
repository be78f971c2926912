Imports System.Runtime.InteropServices

Public Class clsBlockTest
    Private Const ERROR_FILE_NOT_FOUND As Integer = 2

    <DllImport("kernel32.dll", CharSet:=CharSet.Unicode, SetLastError:=True)>
    Private Shared Function DeleteFile(FileName As String) As Boolean
    End Function

    ''' <summary>
    ''' A file that came from the internet carries a Zone.Identifier stream, and Windows then shows
    ''' none of a help file's pages. The stream is removed, and False means that it is there and
    ''' could not be removed. The .NET Framework File methods refuse stream paths, so kernel32 is
    ''' called, and "file not found" means the file was not blocked.
    ''' </summary>
    Public Shared Function BlockTest(FileName As String) As Boolean
        Try
            If DeleteFile(FileName & ":Zone.Identifier") Then Return True
            Return Marshal.GetLastWin32Error() = ERROR_FILE_NOT_FOUND
        Catch ex As Exception
            clsError.ShowError(ex)
            Return False
        End Try
    End Function
End Class
