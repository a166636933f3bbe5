' Appends timestamped entries to log files under Documents\ALP. log writes to crash.log, and when
' that file does not yet exist it first writes a block from clsComputerInfo.ToString. gfx appends
' plain messages to gfxDebug.log.
Imports System.IO

Public Class Logger
    Public Shared Sub log(ByVal exception As Object, ByVal level As String)
        Dim path As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) + "\ALP\crash.log"
        ' Checked before the StreamWriter opens, because opening in append mode creates the file.
        Dim isNewFile As Boolean = Not File.Exists(path)
        Dim stream As New StreamWriter(path, True)

        If isNewFile Then
            Dim compinfo As New clsComputerInfo()
            stream.Write(vbNewLine + " ----------COMPINFO----------" + vbNewLine)
            stream.Write(compinfo.ToString())
        End If
        stream.Write(vbNewLine + Date.Now.ToString("yyyy/MM/dd HH:mm:ss") + " - " + level.ToUpper() + " - " + exception.ToString())
        stream.Close()
    End Sub
    Public Shared Sub gfx(ByVal msg As String, ByVal level As String)
        Dim path As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) + "\ALP\gfxDebug.log"
        Dim stream As New StreamWriter(path, True)
        If Not File.Exists(path) Then
            File.Create(path)
        End If
        stream.Write(vbNewLine + Date.Now.ToString("yyyy/MM/dd HH:mm:ss") + " - " + level.ToUpper() + " - " + msg)
        stream.Close()
    End Sub

End Class
