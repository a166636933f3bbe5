''' <summary>
''' Stores a DataSet. When a non-null one is set, it binds the first table to grdData with blue cell
''' text and repaints.
''' </summary>
Public Class MovablePanel

    Private _dataSet As DataSet

    Public Property dataSet As DataSet

        Get
            Return _dataSet
        End Get
        Set(value As DataSet)

            _dataSet = value

            If Not (value Is Nothing) Then

                grdData.DataSource = value.Tables(0)
                grdData.DefaultCellStyle.ForeColor = Color.Blue
                Me.Invalidate()

            End If

        End Set

    End Property
End Class
