''' <summary>
''' Created by frmActivate when an activation record exists; it holds no checks of its own.
''' </summary>
Public Class XMLValidator
End Class
