Namespace My.Resources

    ''' <summary>
    ''' The project's strings in My/Resources.resx, by name.
    ''' </summary>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("SettingsSync.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property FOLDER_ERROR() As String
            Get
                Return ResourceManager.GetString("FOLDER_ERROR", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PLZ_SET_FOLDER() As String
            Get
                Return ResourceManager.GetString("PLZ_SET_FOLDER", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PLZ_SET_MAILADRESS() As String
            Get
                Return ResourceManager.GetString("PLZ_SET_MAILADRESS", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PLZ_SET_MAILHEADER() As String
            Get
                Return ResourceManager.GetString("PLZ_SET_MAILHEADER", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MAIL_ADDRESS_ERROR() As String
            Get
                Return ResourceManager.GetString("MAIL_ADDRESS_ERROR", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MAIL_HEADER_ERROR() As String
            Get
                Return ResourceManager.GetString("MAIL_HEADER_ERROR", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PLZ_SET_USERID() As String
            Get
                Return ResourceManager.GetString("PLZ_SET_USERID", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PLZ_SET_INTERVAL() As String
            Get
                Return ResourceManager.GetString("PLZ_SET_INTERVAL", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NOTINPUT() As String
            Get
                Return ResourceManager.GetString("NOTINPUT", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CANCEL() As String
            Get
                Return ResourceManager.GetString("CANCEL", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PASSWORD_MISS() As String
            Get
                Return ResourceManager.GetString("PASSWORD_MISS", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PLZ_INPUT_PASSWORD() As String
            Get
                Return ResourceManager.GetString("PLZ_INPUT_PASSWORD", resourceCulture)
            End Get
        End Property

    End Module

End Namespace
