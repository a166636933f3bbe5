Namespace My.Resources

    '''<summary>The program's images, read from Resources.resx.</summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("LabelPrint.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property AddFolder() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("AddFolder"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Down() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Down"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Up() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Up"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property close_icon_white() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("close_icon_white"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property datagrid() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("datagrid"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property delete() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("delete"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property edit() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("edit"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property filter() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("filter"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property logo2() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("logo2"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property logo_big() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("logo_big"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property maximize() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("maximize"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property minimize() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("minimize"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property new_file() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("new_file"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property print() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("print"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property redo() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("redo"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property refresh() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("refresh"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property resize() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("resize"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property undo1() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("undo1"), System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
