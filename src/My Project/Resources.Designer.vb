Namespace My.Resources

    ''' <summary>
    ''' The program's resources from My Project/Resources.resx.
    ''' </summary>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("ScriptFileIcons.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        ''' <summary>
        ''' The window's icon.
        ''' </summary>
        Friend ReadOnly Property ico() As System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("ico"), System.Drawing.Icon)
            End Get
        End Property
    End Module
End Namespace
