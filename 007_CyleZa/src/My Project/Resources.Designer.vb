Option Strict On
Option Explicit On

Namespace My.Resources

    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("CyleZa.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property guide_step1_bg() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("guide_step1_bg", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property guide_step2_bg() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("guide_step2_bg", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property arrow_l() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("arrow_l", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property arrow_l_disable() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("arrow_l_disable", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property arrow_l_over() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("arrow_l_over", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property arrow_l_down() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("arrow_l_down", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property arrow_r() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("arrow_r", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property arrow_r_disable() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("arrow_r_disable", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property arrow_r_over() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("arrow_r_over", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property arrow_r_down() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("arrow_r_down", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property close() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("close", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property close_down() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("close_down", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property mobileapp_photo() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("mobileapp_photo", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property qrcode() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("qrcode", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property android() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("android", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property iPhone() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("iPhone", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
