Namespace My.Resources

    '''<summary>
    '''  The assembly's own resources: the nine placeholder clips of NetAnimation.
    '''</summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("Brarevia.NetAnimation.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property EmpryRecycleBin() As Byte()
            Get
                Return CType(ResourceManager.GetObject("EmpryRecycleBin"), Byte())
            End Get
        End Property

        Friend ReadOnly Property FileCopy() As Byte()
            Get
                Return CType(ResourceManager.GetObject("FileCopy"), Byte())
            End Get
        End Property

        Friend ReadOnly Property FileDelete() As Byte()
            Get
                Return CType(ResourceManager.GetObject("FileDelete"), Byte())
            End Get
        End Property

        Friend ReadOnly Property FileDeleteToRecycle() As Byte()
            Get
                Return CType(ResourceManager.GetObject("FileDeleteToRecycle"), Byte())
            End Get
        End Property

        Friend ReadOnly Property FileMove() As Byte()
            Get
                Return CType(ResourceManager.GetObject("FileMove"), Byte())
            End Get
        End Property

        Friend ReadOnly Property FindComputer() As Byte()
            Get
                Return CType(ResourceManager.GetObject("FindComputer"), Byte())
            End Get
        End Property

        Friend ReadOnly Property FindFile() As Byte()
            Get
                Return CType(ResourceManager.GetObject("FindFile"), Byte())
            End Get
        End Property

        Friend ReadOnly Property FindFolder() As Byte()
            Get
                Return CType(ResourceManager.GetObject("FindFolder"), Byte())
            End Get
        End Property

        Friend ReadOnly Property FindInternet() As Byte()
            Get
                Return CType(ResourceManager.GetObject("FindInternet"), Byte())
            End Get
        End Property

    End Module

End Namespace
