' Blank placeholder bitmaps: the art of the first commit is missing.
Namespace My.Resources

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("ixleza.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property admin_general() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("admin_general", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property camera_general() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("camera_general", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property event_close() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("event_close", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property message_critical() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("message_critical", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property message_info() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("message_info", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property message_question() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("message_question", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property message_warning() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("message_warning", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property mon_moveup() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("mon_moveup", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property mon_signbase() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("mon_signbase", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property time_general() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("time_general", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property user_general_darker() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("user_general_darker", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property user_login() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("user_login", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

    End Module
End Namespace
