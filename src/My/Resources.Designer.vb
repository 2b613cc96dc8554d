Namespace My.Resources

    ''' <summary>
    ''' The project's own resources (My/Resources.resx): the icons that frmRScript shows.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("VRPScript.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property VRP() As System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("VRP"), System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property RScript() As System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("RScript"), System.Drawing.Icon)
            End Get
        End Property
    End Module
End Namespace
