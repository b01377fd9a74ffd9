Namespace My.Resources

    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"),  _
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
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("TwArcImgDown.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''  厳密に型指定されたこのリソース クラスを使用して、すべての検索の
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

        Friend ReadOnly Property AnalyzeError() As String
            Get
                Return ResourceManager.GetString("AnalyzeError", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Analyzeing() As String
            Get
                Return ResourceManager.GetString("Analyzeing", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Canceled() As String
            Get
                Return ResourceManager.GetString("Canceled", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DataLoadError() As String
            Get
                Return ResourceManager.GetString("DataLoadError", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DataLoading() As String
            Get
                Return ResourceManager.GetString("DataLoading", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DirNotDownloadDatas() As String
            Get
                Return ResourceManager.GetString("DirNotDownloadDatas", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DirNotDownloadDatasMsg() As String
            Get
                Return ResourceManager.GetString("DirNotDownloadDatasMsg", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DirNotFound() As String
            Get
                Return ResourceManager.GetString("DirNotFound", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DirNotFoundMsg() As String
            Get
                Return ResourceManager.GetString("DirNotFoundMsg", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DirNotTweets() As String
            Get
                Return ResourceManager.GetString("DirNotTweets", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DirNotTweetsMsg() As String
            Get
                Return ResourceManager.GetString("DirNotTweetsMsg", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Done() As String
            Get
                Return ResourceManager.GetString("Done", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DownloadError() As String
            Get
                Return ResourceManager.GetString("DownloadError", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Downloading() As String
            Get
                Return ResourceManager.GetString("Downloading", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Downloading2() As String
            Get
                Return ResourceManager.GetString("Downloading2", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FinnalyError() As String
            Get
                Return ResourceManager.GetString("FinnalyError", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Finnalying() As String
            Get
                Return ResourceManager.GetString("Finnalying", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FullWithMigrade() As String
            Get
                Return ResourceManager.GetString("FullWithMigrade", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FullWithMigrade_body() As String
            Get
                Return ResourceManager.GetString("FullWithMigrade_body", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MeteredInternetConnections() As String
            Get
                Return ResourceManager.GetString("MeteredInternetConnections", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MeteredInternetConnectionsMsg() As String
            Get
                Return ResourceManager.GetString("MeteredInternetConnectionsMsg", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Migradeing() As String
            Get
                Return ResourceManager.GetString("Migradeing", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NotInternet() As String
            Get
                Return ResourceManager.GetString("NotInternet", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NotInternetMsg() As String
            Get
                Return ResourceManager.GetString("NotInternetMsg", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NotSupportdOS() As String
            Get
                Return ResourceManager.GetString("NotSupportdOS", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NotSupportdOSMsg() As String
            Get
                Return ResourceManager.GetString("NotSupportdOSMsg", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Stopping() As String
            Get
                Return ResourceManager.GetString("Stopping", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Tweets_Deleted_JSON() As String
            Get
                Return ResourceManager.GetString("Tweets_Deleted_JSON", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
