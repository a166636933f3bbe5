''' <summary>
''' The machine, system and runtime that crash.log starts with.
''' </summary>
Public Class clsComputerInfo
    Public Overrides Function ToString() As String
        Return "Computer: " & Environment.MachineName & vbNewLine & "OS: " & Environment.OSVersion.ToString() & vbNewLine &
            "64 bit: " & Environment.Is64BitOperatingSystem & vbNewLine & "Processors: " & Environment.ProcessorCount & vbNewLine &
            "CLR: " & Environment.Version.ToString() & vbNewLine & "User: " & Environment.UserName & vbNewLine
    End Function
End Class
