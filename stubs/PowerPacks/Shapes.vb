' Stand-in for Microsoft.VisualBasic.PowerPacks: a container control that draws its line and oval shapes and passes mouse events on to them.
Imports System.Drawing.Drawing2D

Namespace Microsoft.VisualBasic.PowerPacks

    Public Enum FillStyle
        Transparent = 0
        Solid = 1
    End Enum

    Public Class ShapeContainer
        Inherits UserControl

        Public ReadOnly Property Shapes As New ShapeCollection(Me)
        Private hovered As Shape

        Public Sub New()
            SetStyle(ControlStyles.SupportsTransparentBackColor, True)
            BackColor = Color.Transparent
        End Sub

        ' The window covers just its shapes, so what lies around them stays visible and clickable:
        ' origin is where the container stands for its shapes' coordinates, offset where the
        ' shapes begin.
        Private origin As Point
        Private offset As Point

        Protected Overrides Sub SetBoundsCore(x As Integer, y As Integer, width As Integer, height As Integer, specified As BoundsSpecified)
            If (specified And BoundsSpecified.X) <> 0 AndAlso x <> Left Then origin.X = x
            If (specified And BoundsSpecified.Y) <> 0 AndAlso y <> Top Then origin.Y = y
            Dim r As Rectangle = If(Shapes Is Nothing, Rectangle.Empty, Shapes.Bounds)
            offset = r.Location
            MyBase.SetBoundsCore(origin.X + r.X, origin.Y + r.Y, r.Width, r.Height, BoundsSpecified.All)
        End Sub

        Friend Sub Grow()
            SetBounds(Left, Top, Width, Height)
            Invalidate()
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            e.Graphics.TranslateTransform(-offset.X, -offset.Y)
            For Each s As Shape In Shapes
                s.Draw(e.Graphics)
            Next
        End Sub

        Private Function ShapeAt(p As Point) As Shape
            For i As Integer = Shapes.Count - 1 To 0 Step -1
                If Shapes(i).HitTest(p + New Size(offset)) Then Return Shapes(i)
            Next
            Return Nothing
        End Function

        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            Dim s As Shape = ShapeAt(e.Location)
            If s IsNot Nothing Then s.RaiseMouseDown(e)
        End Sub

        Protected Overrides Sub OnMouseClick(e As MouseEventArgs)
            MyBase.OnMouseClick(e)
            Dim s As Shape = ShapeAt(e.Location)
            If s IsNot Nothing Then s.RaiseClick(e)
        End Sub

        Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
            MyBase.OnMouseMove(e)
            Dim s As Shape = ShapeAt(e.Location)
            If s IsNot hovered Then
                If hovered IsNot Nothing Then hovered.RaiseMouseLeave(e)
                hovered = s
                If s IsNot Nothing Then s.RaiseMouseEnter(e)
            End If
        End Sub

        Protected Overrides Sub OnMouseLeave(e As EventArgs)
            MyBase.OnMouseLeave(e)
            If hovered IsNot Nothing Then hovered.RaiseMouseLeave(e)
            hovered = Nothing
        End Sub
    End Class

    Public Class ShapeCollection
        Implements IEnumerable

        Private ReadOnly owner As ShapeContainer
        Private ReadOnly items As New List(Of Shape)

        Friend Sub New(owner As ShapeContainer)
            Me.owner = owner
        End Sub

        Public Sub Add(value As Shape)
            If items.Contains(value) Then Return
            If value.Parent IsNot Nothing AndAlso value.Parent IsNot owner Then value.Parent.Shapes.Remove(value)
            items.Add(value)
            value.SetParent(owner)
            owner.Grow()
        End Sub

        Public Sub AddRange(values() As Shape)
            For Each value As Shape In values
                Add(value)
            Next
        End Sub

        Public Sub Remove(value As Shape)
            items.Remove(value)
            owner.Invalidate()
        End Sub

        Friend Sub MoveToBack(value As Shape)
            items.Remove(value)
            items.Insert(0, value)
            owner.Invalidate()
        End Sub

        Default Public ReadOnly Property Item(index As Integer) As Shape
            Get
                Return items(index)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return items.Count
            End Get
        End Property

        Friend ReadOnly Property Bounds As Rectangle
            Get
                If items.Count = 0 Then Return Rectangle.Empty
                Dim r As Rectangle = items(0).Bounds
                For Each s As Shape In items
                    r = Rectangle.Union(r, s.Bounds)
                Next
                Return r
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return items.ToArray().GetEnumerator()
        End Function
    End Class

    Public MustInherit Class Shape
        Inherits System.ComponentModel.Component

        Private parentValue As ShapeContainer
        Private borderColorValue As Color = Color.Black
        Private borderWidthValue As Integer = 1
        Private borderStyleValue As DashStyle = DashStyle.Solid

        Public Property Name As String
        Public Property Tag As Object
        Public Property SelectionColor As Color = SystemColors.Highlight

        Public Event Click As EventHandler
        Public Event MouseDown As MouseEventHandler
        Public Event MouseEnter As EventHandler
        Public Event MouseLeave As EventHandler

        Public Property Parent As ShapeContainer
            Get
                Return parentValue
            End Get
            Set(value As ShapeContainer)
                If value Is Nothing Then
                    If parentValue IsNot Nothing Then parentValue.Shapes.Remove(Me)
                    parentValue = Nothing
                Else
                    value.Shapes.Add(Me)
                End If
            End Set
        End Property

        Friend Sub SetParent(value As ShapeContainer)
            parentValue = value
        End Sub

        Public Property BorderColor As Color
            Get
                Return borderColorValue
            End Get
            Set(value As Color)
                borderColorValue = value
                Changed()
            End Set
        End Property

        Public Property BorderWidth As Integer
            Get
                Return borderWidthValue
            End Get
            Set(value As Integer)
                borderWidthValue = value
                Changed()
            End Set
        End Property

        Public Property BorderStyle As DashStyle
            Get
                Return borderStyleValue
            End Get
            Set(value As DashStyle)
                borderStyleValue = value
                Changed()
            End Set
        End Property

        Public Sub SendToBack()
            If parentValue IsNot Nothing Then parentValue.Shapes.MoveToBack(Me)
        End Sub

        Protected Sub Changed()
            If parentValue IsNot Nothing Then parentValue.Grow()
        End Sub

        Protected Function NewPen() As Pen
            Dim pen As New Pen(BorderColor, BorderWidth)
            pen.DashStyle = BorderStyle
            Return pen
        End Function

        Friend MustOverride ReadOnly Property Bounds As Rectangle
        Friend MustOverride Sub Draw(g As Graphics)

        Friend Overridable Function HitTest(p As Point) As Boolean
            Dim r As Rectangle = Bounds
            r.Inflate(2, 2)
            Return r.Contains(p)
        End Function

        Friend Sub RaiseClick(e As EventArgs)
            RaiseEvent Click(Me, e)
        End Sub
        Friend Sub RaiseMouseDown(e As MouseEventArgs)
            RaiseEvent MouseDown(Me, e)
        End Sub
        Friend Sub RaiseMouseEnter(e As EventArgs)
            RaiseEvent MouseEnter(Me, e)
        End Sub
        Friend Sub RaiseMouseLeave(e As EventArgs)
            RaiseEvent MouseLeave(Me, e)
        End Sub
    End Class

    Public Class LineShape
        Inherits Shape

        Private startValue As Point
        Private endValue As Point

        Public Property StartPoint As Point
            Get
                Return startValue
            End Get
            Set(value As Point)
                startValue = value
                Changed()
            End Set
        End Property

        Public Property EndPoint As Point
            Get
                Return endValue
            End Get
            Set(value As Point)
                endValue = value
                Changed()
            End Set
        End Property

        Public Property X1 As Integer
            Get
                Return startValue.X
            End Get
            Set(value As Integer)
                StartPoint = New Point(value, startValue.Y)
            End Set
        End Property

        Public Property Y1 As Integer
            Get
                Return startValue.Y
            End Get
            Set(value As Integer)
                StartPoint = New Point(startValue.X, value)
            End Set
        End Property

        Public Property X2 As Integer
            Get
                Return endValue.X
            End Get
            Set(value As Integer)
                EndPoint = New Point(value, endValue.Y)
            End Set
        End Property

        Public Property Y2 As Integer
            Get
                Return endValue.Y
            End Get
            Set(value As Integer)
                EndPoint = New Point(endValue.X, value)
            End Set
        End Property

        Friend Overrides ReadOnly Property Bounds As Rectangle
            Get
                Dim half As Integer = BorderWidth \ 2 + 1
                Return Rectangle.FromLTRB(Math.Min(X1, X2) - half, Math.Min(Y1, Y2) - half, Math.Max(X1, X2) + half, Math.Max(Y1, Y2) + half)
            End Get
        End Property

        Friend Overrides Sub Draw(g As Graphics)
            Using pen As Pen = NewPen()
                g.DrawLine(pen, StartPoint, EndPoint)
            End Using
        End Sub
    End Class

    Public Class OvalShape
        Inherits Shape

        Private locationValue As Point
        Private sizeValue As Size = New Size(75, 23)

        Public Property BackColor As Color = Color.Transparent
        Public Property FillColor As Color = Color.Transparent
        Public Property FillGradientColor As Color = Color.Transparent
        Public Property FillStyle As FillStyle = FillStyle.Transparent

        Public Property Location As Point
            Get
                Return locationValue
            End Get
            Set(value As Point)
                locationValue = value
                Changed()
            End Set
        End Property

        Public Property Size As Size
            Get
                Return sizeValue
            End Get
            Set(value As Size)
                sizeValue = value
                Changed()
            End Set
        End Property

        Friend Overrides ReadOnly Property Bounds As Rectangle
            Get
                Return New Rectangle(Location, Size)
            End Get
        End Property

        Friend Overrides Sub Draw(g As Graphics)
            If FillStyle = FillStyle.Solid Then
                Using brush As New SolidBrush(FillColor)
                    g.FillEllipse(brush, Bounds)
                End Using
            End If
            Using pen As Pen = NewPen()
                g.DrawEllipse(pen, Bounds)
            End Using
        End Sub
    End Class

End Namespace
