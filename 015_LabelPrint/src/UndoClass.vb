Imports Microsoft.VisualBasic.PowerPacks

''' <summary>
''' The editor's undo list: each entry is an action with the values its object had before it,
''' in the nine slots that frmLabelEditor.undo reads.
''' </summary>
Public Class UndoClass
    Private ReadOnly actions As New List(Of String)
    Private ReadOnly values As New List(Of Object())
    Private ReadOnly util As New Utilities

    ''' <summary>
    ''' Remembers obj as it is now, before action changes it.
    ''' </summary>
    Public Sub AddItem(ByVal obj As Object, ByVal action As String)
        Dim slots(8) As Object
        slots(0) = obj.GetType().Name
        slots(1) = obj.Name
        If TypeOf obj Is ShapeContainer Then
            Dim line As LineShape = CType(obj.Shapes(0), LineShape)
            slots(2) = line.StartPoint.X & ":" & line.StartPoint.Y
            slots(3) = line.EndPoint.X & ":" & line.EndPoint.Y
            slots(4) = line.BorderWidth
            slots(5) = line.BorderColor.ToArgb()
        Else
            slots(2) = CStr(obj.Tag)
            slots(3) = obj.Width & ":" & obj.Height
            slots(4) = obj.Location.X & ":" & obj.Location.Y
            slots(5) = obj.Text
            slots(6) = obj.AccessibleDescription
            slots(7) = util.SerializeFontObject(obj.Font)
            slots(8) = obj.ForeColor.ToArgb()
        End If
        actions.Add(action)
        values.Add(slots)
    End Sub

    Public Function hasItems() As Boolean
        Return actions.Count > 0
    End Function

    Public Function getCurrentAction() As String
        Return actions(actions.Count - 1)
    End Function

    Public Function getCurrentValues() As Object()
        Return values(values.Count - 1)
    End Function

    ''' <summary>
    ''' Drops the entry that has just been undone.
    ''' </summary>
    Public Sub removeCurrent()
        actions.RemoveAt(actions.Count - 1)
        values.RemoveAt(values.Count - 1)
    End Sub
End Class
