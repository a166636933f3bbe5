' Reports whether Word, Access or Excel is registered on this machine by checking that its ProgID
' key exists under HKEY_CLASSES_ROOT.
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Public Class CheckOffice

    Function isInstalled(ByVal App As MSApplications)
        ' A value outside the enum keeps this Access default. The result is a boxed Boolean
        ' because no return type is declared.
        Dim progID As String = "Access.Application"
        Select Case App
            Case MSApplications.ACCESS
                progID = "Access.Application"
            Case MSApplications.EXCEL
                progID = "Excel.Application"
            Case MSApplications.WORD
                progID = "Word.Application"
        End Select
        Dim rRoot As RegistryKey = Registry.ClassesRoot
        Dim Key As RegistryKey = rRoot.OpenSubKey(progID)
        If Key Is Nothing Then
            Return False
        Else
            Key.Close()
            Return True
        End If

    End Function
    Enum MSApplications
        WORD
        ACCESS
        EXCEL

    End Enum
End Class
