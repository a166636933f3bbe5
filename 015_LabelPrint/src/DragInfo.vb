''' <summary>
''' Stores where a drag began so that later mouse positions can be turned into an object location.
''' </summary>
Public Class DragInfo
    Public Property InitialMouseCoords As Point
    Public Property InitialLocation As Point

    Public Sub New(ByVal MouseCoords As Point, ByVal Location As Point)
        'Save starting mouse coordinates and starting object location
        InitialMouseCoords = MouseCoords
        InitialLocation = Location
    End Sub

    ''' <summary>
    ''' Moves the object by the mouse offset. With a start location of (10,20), a start mouse of
    ''' (100,50) and a mouse now at (130,45), the result is (40,15).
    ''' </summary>
    Public Function NewLocation(ByVal MouseCoords As Point) As Point
        'Return a point in the same object as the new location
        Return New Point(InitialLocation.X + (MouseCoords.X - InitialMouseCoords.X), _
                         InitialLocation.Y + (MouseCoords.Y - InitialMouseCoords.Y))
    End Function
End Class
