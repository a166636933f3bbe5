''' <summary>
''' Defines the Connections enum of source kinds; values start at 1, so an unset 0 matches no
''' member.
''' </summary>
Friend Module Constants
    Public Enum Connections
        None = 1
        Excell = 2
        MySQL = 3
        Oracle = 4
    End Enum

End Module
