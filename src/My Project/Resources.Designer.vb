Namespace My.Resources
    ''' <summary>The project's resources, read from My Project/Resources.resx.</summary>
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module Resources
        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("Transaction_Item_Loc_Qtys_PI.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property Trans_Item_Info_Extra_Info_Loc_Qtys() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Trans_Item_Info_Extra_Info_Loc_Qtys"), Global.System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
