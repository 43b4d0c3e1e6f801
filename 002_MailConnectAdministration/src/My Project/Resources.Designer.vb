Namespace My.Resources

    ''' <summary>
    ''' The images of fMain, from My Project/Resources.resx.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("MailConnectAdministration.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Private Function Image(ByVal name As String) As Global.System.Drawing.Bitmap
            Return CType(ResourceManager.GetObject(name), Global.System.Drawing.Bitmap)
        End Function

        Friend ReadOnly Property AlignTableCellMiddleLeftJustHS() As Global.System.Drawing.Bitmap
            Get
                Return Image("AlignTableCellMiddleLeftJustHS")
            End Get
        End Property

        Friend ReadOnly Property ProtectFormHS() As Global.System.Drawing.Bitmap
            Get
                Return Image("ProtectFormHS")
            End Get
        End Property

        Friend ReadOnly Property flag_icon_german() As Global.System.Drawing.Bitmap
            Get
                Return Image("flag_icon_german")
            End Get
        End Property

        Friend ReadOnly Property flag_icon_english() As Global.System.Drawing.Bitmap
            Get
                Return Image("flag_icon_english")
            End Get
        End Property

        Friend ReadOnly Property openHS() As Global.System.Drawing.Bitmap
            Get
                Return Image("openHS")
            End Get
        End Property

        Friend ReadOnly Property EditInformationHS() As Global.System.Drawing.Bitmap
            Get
                Return Image("EditInformationHS")
            End Get
        End Property

        Friend ReadOnly Property DoubleLeftArrowHS() As Global.System.Drawing.Bitmap
            Get
                Return Image("DoubleLeftArrowHS")
            End Get
        End Property

        Friend ReadOnly Property DownArrowHS() As Global.System.Drawing.Bitmap
            Get
                Return Image("DownArrowHS")
            End Get
        End Property

        Friend ReadOnly Property UpArrowHS() As Global.System.Drawing.Bitmap
            Get
                Return Image("UpArrowHS")
            End Get
        End Property

        Friend ReadOnly Property DoubleRightArrowHS() As Global.System.Drawing.Bitmap
            Get
                Return Image("DoubleRightArrowHS")
            End Get
        End Property
    End Module
End Namespace
