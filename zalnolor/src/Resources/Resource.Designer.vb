Namespace My.Resources

    ''' <summary>
    ''' The add-in's resources (Resource.resx): the 16x16 icon of the BrireRen button.
    ''' </summary>
    Friend Module Resource

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("zalnolor.Resource", GetType(Resource).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property BrireRen16() As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("BrireRen16"), Global.System.Drawing.Icon)
            End Get
        End Property

    End Module

End Namespace
