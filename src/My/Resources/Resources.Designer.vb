Namespace My.Resources
    
    '''<summary>
    '''  ローカライズされた文字列などを検索するための、厳密に型指定されたリソース クラスです。
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "15.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources
        
        Private resourceMan As Global.System.Resources.ResourceManager
        
        Private resourceCulture As Global.System.Globalization.CultureInfo
        
        '''<summary>
        '''  このクラスで使用されているキャッシュされた ResourceManager インスタンスを返します。
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("SelvoNor.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  すべてについて、現在のスレッドの CurrentUICulture プロパティをオーバーライドします
        '''  現在のスレッドの CurrentUICulture プロパティをオーバーライドします。
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        Friend ReadOnly Property R001_Yes() As String
            Get
                Return ResourceManager.GetString("R001_Yes", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property R002_No() As String
            Get
                Return ResourceManager.GetString("R002_No", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property R003_OK() As String
            Get
                Return ResourceManager.GetString("R003_OK", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property R004_Abort() As String
            Get
                Return ResourceManager.GetString("R004_Abort", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property R020_DeviceNotFound() As String
            Get
                Return ResourceManager.GetString("R020_DeviceNotFound", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property R021_UnexpectedError() As String
            Get
                Return ResourceManager.GetString("R021_UnexpectedError", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property R022_FolderNotFound() As String
            Get
                Return ResourceManager.GetString("R022_FolderNotFound", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property R077_ExistFolder() As String
            Get
                Return ResourceManager.GetString("R077_ExistFolder", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property R078_ExistFileInThisFolder() As String
            Get
                Return ResourceManager.GetString("R078_ExistFileInThisFolder", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property R079_ExistSameFileName() As String
            Get
                Return ResourceManager.GetString("R079_ExistSameFileName", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property R1001() As String
            Get
                Return ResourceManager.GetString("R1001", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property R1002() As String
            Get
                Return ResourceManager.GetString("R1002", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property R1003() As String
            Get
                Return ResourceManager.GetString("R1003", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property R107_TargetNotExist() As String
            Get
                Return ResourceManager.GetString("R107_TargetNotExist", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property R111_AbortFunction() As String
            Get
                Return ResourceManager.GetString("R111_AbortFunction", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property R115_Completed() As String
            Get
                Return ResourceManager.GetString("R115_Completed", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property R116_Aborted() As String
            Get
                Return ResourceManager.GetString("R116_Aborted", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property R117_Error() As String
            Get
                Return ResourceManager.GetString("R117_Error", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property R201_DownloadMessage() As String
            Get
                Return ResourceManager.GetString("R201_DownloadMessage", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property R202_GetListMessage() As String
            Get
                Return ResourceManager.GetString("R202_GetListMessage", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property R203_UploadMessage() As String
            Get
                Return ResourceManager.GetString("R203_UploadMessage", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property R204_RenameMessage() As String
            Get
                Return ResourceManager.GetString("R204_RenameMessage", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property R205_RemoveMessage() As String
            Get
                Return ResourceManager.GetString("R205_RemoveMessage", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property R206_CreateFolderMessage() As String
            Get
                Return ResourceManager.GetString("R206_CreateFolderMessage", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
