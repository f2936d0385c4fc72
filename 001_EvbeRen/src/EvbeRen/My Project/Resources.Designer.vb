Namespace My.Resources

    ''' <summary>The client's resources: the images and tray icons its forms and the tray code read (blank placeholders).</summary>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property bg_blue() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("bg_blue"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property bg_login() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("bg_login"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property btn_blue() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("btn_blue"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property btn_blue_2() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("btn_blue_2"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property btn_blue_3() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("btn_blue_3"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property btn_blue2() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("btn_blue2"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property btn_blue2_2() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("btn_blue2_2"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property btn_blue2_3() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("btn_blue2_3"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property btn_gray() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("btn_gray"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property btn_gray_2() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("btn_gray_2"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property btn_gray_3() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("btn_gray_3"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property btn_green() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("btn_green"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property btn_green_2() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("btn_green_2"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property btn_green_3() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("btn_green_3"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property btn_orange() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("btn_orange"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property btn_orange_2() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("btn_orange_2"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property btn_orange_3() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("btn_orange_3"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property btn_help() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("btn_help"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property bubble_bg() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("bubble_bg"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property bubble_close() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("bubble_close"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property bubble_logo() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("bubble_logo"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property client_login() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("client_login"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property complete3() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("complete3"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property delete() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("delete"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property detail() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("detail"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property fb_3x() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("fb_3x"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property google_3x() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("google_3x"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ico_err() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ico_err"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ing3() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ing3"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property omnistorlogin_login() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("omnistorlogin_login"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property oobe_omnistor_sync() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("oobe_omnistor_sync"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property pic_01() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("pic_01"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property pic_02() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("pic_02"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property pic_03() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("pic_03"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property pic_04() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("pic_04"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property pic_07() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("pic_07"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property pic_08() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("pic_08"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ransomware_detection_oobe_v2() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ransomware_detection_oobe_v2"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property SelectiveSync() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("SelectiveSync"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Icon_done() As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("Icon_done"), Global.System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property Icon_nologin() As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("Icon_nologin"), Global.System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property Icon_nowifi() As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("Icon_nowifi"), Global.System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property Icon_uploading() As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("Icon_uploading"), Global.System.Drawing.Icon)
            End Get
        End Property
    End Module
End Namespace
