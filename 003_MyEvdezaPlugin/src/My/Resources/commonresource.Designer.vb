Option Strict On
Option Explicit On


Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Friend Class commonresource

        Private Shared resourceMan As Global.System.Resources.ResourceManager

        Private Shared resourceCulture As Global.System.Globalization.CultureInfo

        Friend Sub New()
            MyBase.New()
        End Sub

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("MyEvdezaPlugin.commonresource", GetType(commonresource).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        Friend Shared ReadOnly Property commonmsg_accounterr() As String
            Get
                Return ResourceManager.GetString("commonmsg_accounterr", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property commonmsg_adddocument() As String
            Get
                Return ResourceManager.GetString("commonmsg_adddocument", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property commonmsg_autherr() As String
            Get
                Return ResourceManager.GetString("commonmsg_autherr", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property commonmsg_docextnerr() As String
            Get
                Return ResourceManager.GetString("commonmsg_docextnerr", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property commonmsg_doclock() As String
            Get
                Return ResourceManager.GetString("commonmsg_doclock", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property commonmsg_docreadonly() As String
            Get
                Return ResourceManager.GetString("commonmsg_docreadonly", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property commonmsg_document() As String
            Get
                Return ResourceManager.GetString("commonmsg_document", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property commonmsg_documentdownloaderr() As String
            Get
                Return ResourceManager.GetString("commonmsg_documentdownloaderr", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property commonmsg_errsavingdocument() As String
            Get
                Return ResourceManager.GetString("commonmsg_errsavingdocument", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property commonmsg_filenameerr() As String
            Get
                Return ResourceManager.GetString("commonmsg_filenameerr", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property commonmsg_fileretrieveerr() As String
            Get
                Return ResourceManager.GetString("commonmsg_fileretrieveerr", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property commonmsg_mandatory() As String
            Get
                Return ResourceManager.GetString("commonmsg_mandatory", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property commonmsg_notavailabledocument() As String
            Get
                Return ResourceManager.GetString("commonmsg_notavailabledocument", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property commonmsg_presentation() As String
            Get
                Return ResourceManager.GetString("commonmsg_presentation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property commonmsg_save() As String
            Get
                Return ResourceManager.GetString("commonmsg_save", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property commonmsg_selectdestination() As String
            Get
                Return ResourceManager.GetString("commonmsg_selectdestination", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property commonmsg_selectfolder() As String
            Get
                Return ResourceManager.GetString("commonmsg_selectfolder", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property commonmsg_shareworderr() As String
            Get
                Return ResourceManager.GetString("commonmsg_shareworderr", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property commonmsg_signinerr() As String
            Get
                Return ResourceManager.GetString("commonmsg_signinerr", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property commonmsg_statusexcel() As String
            Get
                Return ResourceManager.GetString("commonmsg_statusexcel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property commonmsg_workbook() As String
            Get
                Return ResourceManager.GetString("commonmsg_workbook", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property docswin_close() As String
            Get
                Return ResourceManager.GetString("docswin_close", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property docswin_createdon() As String
            Get
                Return ResourceManager.GetString("docswin_createdon", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property docswin_filename() As String
            Get
                Return ResourceManager.GetString("docswin_filename", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property docswin_head() As String
            Get
                Return ResourceManager.GetString("docswin_head", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property docswin_open() As String
            Get
                Return ResourceManager.GetString("docswin_open", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property docswin_title() As String
            Get
                Return ResourceManager.GetString("docswin_title", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property excelcustomapne_workbookinfo() As String
            Get
                Return ResourceManager.GetString("excelcustomapne_workbookinfo", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property frmconflict_merge() As String
            Get
                Return ResourceManager.GetString("frmconflict_merge", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property frmconflict_msg() As String
            Get
                Return ResourceManager.GetString("frmconflict_msg", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property frmcongflict_overwrite() As String
            Get
                Return ResourceManager.GetString("frmcongflict_overwrite", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property frmlocal_msg() As String
            Get
                Return ResourceManager.GetString("frmlocal_msg", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property frmlocal_no() As String
            Get
                Return ResourceManager.GetString("frmlocal_no", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property frmlocal_yes() As String
            Get
                Return ResourceManager.GetString("frmlocal_yes", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property frmproxy_port() As String
            Get
                Return ResourceManager.GetString("frmproxy_port", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property frmproxy_proxy() As String
            Get
                Return ResourceManager.GetString("frmproxy_proxy", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property frmproxy_server() As String
            Get
                Return ResourceManager.GetString("frmproxy_server", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property frmshare_head() As String
            Get
                Return ResourceManager.GetString("frmshare_head", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property frmshare_msg() As String
            Get
                Return ResourceManager.GetString("frmshare_msg", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property frmshare_readonly() As String
            Get
                Return ResourceManager.GetString("frmshare_readonly", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property frmshare_readwrite() As String
            Get
                Return ResourceManager.GetString("frmshare_readwrite", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property frmshare_share() As String
            Get
                Return ResourceManager.GetString("frmshare_share", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property frmshare_title() As String
            Get
                Return ResourceManager.GetString("frmshare_title", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property panellabel_setting() As String
            Get
                Return ResourceManager.GetString("panellabel_setting", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ribbon_credent() As String
            Get
                Return ResourceManager.GetString("ribbon_credent", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ribbon_document() As String
            Get
                Return ResourceManager.GetString("ribbon_document", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ribbon_frmdocs() As String
            Get
                Return ResourceManager.GetString("ribbon_frmdocs", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ribbon_local() As String
            Get
                Return ResourceManager.GetString("ribbon_local", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ribbon_save() As String
            Get
                Return ResourceManager.GetString("ribbon_save", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ribbon_saveas() As String
            Get
                Return ResourceManager.GetString("ribbon_saveas", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ribbon_signin() As String
            Get
                Return ResourceManager.GetString("ribbon_signin", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property wordcustompane_auth() As String
            Get
                Return ResourceManager.GetString("wordcustompane_auth", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property wordcustompane_cancel() As String
            Get
                Return ResourceManager.GetString("wordcustompane_cancel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property wordcustompane_documentinfo() As String
            Get
                Return ResourceManager.GetString("wordcustompane_documentinfo", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property wordcustompane_Help() As String
            Get
                Return ResourceManager.GetString("wordcustompane_Help", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property wordcustompane_inviteuser() As String
            Get
                Return ResourceManager.GetString("wordcustompane_inviteuser", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property wordcustompane_name() As String
            Get
                Return ResourceManager.GetString("wordcustompane_name", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property wordcustompane_newuser() As String
            Get
                Return ResourceManager.GetString("wordcustompane_newuser", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property wordcustompane_ok() As String
            Get
                Return ResourceManager.GetString("wordcustompane_ok", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property wordcustompane_pass() As String
            Get
                Return ResourceManager.GetString("wordcustompane_pass", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property wordcustompane_proxysettings() As String
            Get
                Return ResourceManager.GetString("wordcustompane_proxysettings", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property wordcustompane_recentdoc() As String
            Get
                Return ResourceManager.GetString("wordcustompane_recentdoc", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property wordcustompane_remember() As String
            Get
                Return ResourceManager.GetString("wordcustompane_remember", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property wordcustompane_shareinfo() As String
            Get
                Return ResourceManager.GetString("wordcustompane_shareinfo", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property wordcustompane_signininfo() As String
            Get
                Return ResourceManager.GetString("wordcustompane_signininfo", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Wordcustompane_signout() As String
            Get
                Return ResourceManager.GetString("Wordcustompane_signout", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property wordcustompane_username() As String
            Get
                Return ResourceManager.GetString("wordcustompane_username", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
