' Typed access to the images of My Project\Resources.resx that the forms read by name.
Namespace My.Resources

    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then resourceMan = New Global.System.Resources.ResourceManager("AntiHacker.Resources", GetType(Resources).Assembly)
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property close() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("close"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property BubbleSecurity() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("BubbleSecurity"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Search24x() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Search24x"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property AntiHacker64() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("AntiHacker64"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Help16() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Help16"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Save16() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Save16"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Copy16() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Copy16"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Search16() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Search16"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Close16() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Close16"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Info16() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Info16"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Virus_Progress() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Virus_Progress"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Network() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Network"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Network_Monitor_32() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Network_Monitor_32"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Keyboard() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Keyboard"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Ani1() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Ani1"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Ani2() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Ani2"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Ani3() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Ani3"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Ani4() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Ani4"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Ani5() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Ani5"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Ani6() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Ani6"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Ani7() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Ani7"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Ani8() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Ani8"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Ani9() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Ani9"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Ani10() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Ani10"), Global.System.Drawing.Bitmap)
            End Get
        End Property

    End Module

End Namespace
