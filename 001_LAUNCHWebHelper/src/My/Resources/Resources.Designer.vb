Option Strict On
Option Explicit On

Imports System

Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "2.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources
        
        Private resourceMan As Global.System.Resources.ResourceManager
        
        Private resourceCulture As Global.System.Globalization.CultureInfo
        
        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("LAUNCH_Web_Helper.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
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
        
        Friend ReadOnly Property CMD_CheckVersion() As String
            Get
                Return ResourceManager.GetString("CMD_CheckVersion", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CMD_FirewallConf() As String
            Get
                Return ResourceManager.GetString("CMD_FirewallConf", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CMD_OpenURL() As String
            Get
                Return ResourceManager.GetString("CMD_OpenURL", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CMD_RegisterURL() As String
            Get
                Return ResourceManager.GetString("CMD_RegisterURL", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CMD_ReSend() As String
            Get
                Return ResourceManager.GetString("CMD_ReSend", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CMD_Send() As String
            Get
                Return ResourceManager.GetString("CMD_Send", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CMD_SetFTP() As String
            Get
                Return ResourceManager.GetString("CMD_SetFTP", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CMD_SetHTTP() As String
            Get
                Return ResourceManager.GetString("CMD_SetHTTP", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CMD_Test() As String
            Get
                Return ResourceManager.GetString("CMD_Test", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDB_Cancel() As String
            Get
                Return ResourceManager.GetString("IDB_Cancel", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDB_OK() As String
            Get
                Return ResourceManager.GetString("IDB_OK", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDM_ABOUT() As String
            Get
                Return ResourceManager.GetString("IDM_ABOUT", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDM_ADD() As String
            Get
                Return ResourceManager.GetString("IDM_ADD", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDM_CLEAR() As String
            Get
                Return ResourceManager.GetString("IDM_CLEAR", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDM_DELETE() As String
            Get
                Return ResourceManager.GetString("IDM_DELETE", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDM_EXIT() As String
            Get
                Return ResourceManager.GetString("IDM_EXIT", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDM_FILE() As String
            Get
                Return ResourceManager.GetString("IDM_FILE", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDM_FIREWALL() As String
            Get
                Return ResourceManager.GetString("IDM_FIREWALL", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDM_HELP() As String
            Get
                Return ResourceManager.GetString("IDM_HELP", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDM_LAUNCH() As String
            Get
                Return ResourceManager.GetString("IDM_LAUNCH", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDM_LOGFILE() As String
            Get
                Return ResourceManager.GetString("IDM_LOGFILE", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDM_LOGFILE_CLEAR() As String
            Get
                Return ResourceManager.GetString("IDM_LOGFILE_CLEAR", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDM_LOGFILE_VIEW() As String
            Get
                Return ResourceManager.GetString("IDM_LOGFILE_VIEW", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDM_RESTART() As String
            Get
                Return ResourceManager.GetString("IDM_RESTART", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDM_SEND() As String
            Get
                Return ResourceManager.GetString("IDM_SEND", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDM_TEST() As String
            Get
                Return ResourceManager.GetString("IDM_TEST", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDM_TOOLS() As String
            Get
                Return ResourceManager.GetString("IDM_TOOLS", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_ADDFILES() As String
            Get
                Return ResourceManager.GetString("IDS_ADDFILES", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_BADLICENSE() As String
            Get
                Return ResourceManager.GetString("IDS_BADLICENSE", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_BROWSERFOUND() As String
            Get
                Return ResourceManager.GetString("IDS_BROWSERFOUND", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_BTN_ADD() As String
            Get
                Return ResourceManager.GetString("IDS_BTN_ADD", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_BTN_DELETE() As String
            Get
                Return ResourceManager.GetString("IDS_BTN_DELETE", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_BTN_SEND() As String
            Get
                Return ResourceManager.GetString("IDS_BTN_SEND", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_CANTRUNSENDER() As String
            Get
                Return ResourceManager.GetString("IDS_CANTRUNSENDER", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_CLEARLOGWARN() As String
            Get
                Return ResourceManager.GetString("IDS_CLEARLOGWARN", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_CLEARQ() As String
            Get
                Return ResourceManager.GetString("IDS_CLEARQ", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_CLEARQMT() As String
            Get
                Return ResourceManager.GetString("IDS_CLEARQMT", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_CONFIGMODE() As String
            Get
                Return ResourceManager.GetString("IDS_CONFIGMODE", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_CONFIGMSG() As String
            Get
                Return ResourceManager.GetString("IDS_CONFIGMSG", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_DISCLAIMER() As String
            Get
                Return ResourceManager.GetString("IDS_DISCLAIMER", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_FIREWALLCONFIG() As String
            Get
                Return ResourceManager.GetString("IDS_FIREWALLCONFIG", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_FIREWALLHOST() As String
            Get
                Return ResourceManager.GetString("IDS_FIREWALLHOST", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_FIREWALLPASS() As String
            Get
                Return ResourceManager.GetString("IDS_FIREWALLPASS", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_FIREWALLPORT() As String
            Get
                Return ResourceManager.GetString("IDS_FIREWALLPORT", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_FIREWALLTYPE() As String
            Get
                Return ResourceManager.GetString("IDS_FIREWALLTYPE", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_FIREWALLTYPE0() As String
            Get
                Return ResourceManager.GetString("IDS_FIREWALLTYPE0", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_FIREWALLTYPE1() As String
            Get
                Return ResourceManager.GetString("IDS_FIREWALLTYPE1", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_FIREWALLTYPE2() As String
            Get
                Return ResourceManager.GetString("IDS_FIREWALLTYPE2", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_FIREWALLTYPE3() As String
            Get
                Return ResourceManager.GetString("IDS_FIREWALLTYPE3", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_FIREWALLTYPE4() As String
            Get
                Return ResourceManager.GetString("IDS_FIREWALLTYPE4", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_FIREWALLTYPE5() As String
            Get
                Return ResourceManager.GetString("IDS_FIREWALLTYPE5", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_FIREWALLTYPE6() As String
            Get
                Return ResourceManager.GetString("IDS_FIREWALLTYPE6", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_FIREWALLTYPE7() As String
            Get
                Return ResourceManager.GetString("IDS_FIREWALLTYPE7", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_FIREWALLTYPE8() As String
            Get
                Return ResourceManager.GetString("IDS_FIREWALLTYPE8", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_FIREWALLUSER() As String
            Get
                Return ResourceManager.GetString("IDS_FIREWALLUSER", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_HELP_URL() As String
            Get
                Return ResourceManager.GetString("IDS_HELP_URL", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_HELP1() As String
            Get
                Return ResourceManager.GetString("IDS_HELP1", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_HTTPTRANSFER() As String
            Get
                Return ResourceManager.GetString("IDS_HTTPTRANSFER", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_INIFILE() As String
            Get
                Return ResourceManager.GetString("IDS_INIFILE", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_JOBEMPTY() As String
            Get
                Return ResourceManager.GetString("IDS_JOBEMPTY", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_JOBSIZE() As String
            Get
                Return ResourceManager.GetString("IDS_JOBSIZE", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_LICENSEEXPIRED() As String
            Get
                Return ResourceManager.GetString("IDS_LICENSEEXPIRED", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_LOGFILE() As String
            Get
                Return ResourceManager.GetString("IDS_LOGFILE", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_MISSINGFILE() As String
            Get
                Return ResourceManager.GetString("IDS_MISSINGFILE", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_NO_DEFAULT_BROWSER() As String
            Get
                Return ResourceManager.GetString("IDS_NO_DEFAULT_BROWSER", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_NOCMDFILE() As String
            Get
                Return ResourceManager.GetString("IDS_NOCMDFILE", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_NODATAFOLDER() As String
            Get
                Return ResourceManager.GetString("IDS_NODATAFOLDER", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_PASSIVEFTP() As String
            Get
                Return ResourceManager.GetString("IDS_PASSIVEFTP", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_REGISTER_ALL_PROMPT() As String
            Get
                Return ResourceManager.GetString("IDS_REGISTER_ALL_PROMPT", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_REGISTER_URL() As String
            Get
                Return ResourceManager.GetString("IDS_REGISTER_URL", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_SENDERRUNNING() As String
            Get
                Return ResourceManager.GetString("IDS_SENDERRUNNING", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_UNSENTJOBWARN() As String
            Get
                Return ResourceManager.GetString("IDS_UNSENTJOBWARN", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_USEFIREWALL() As String
            Get
                Return ResourceManager.GetString("IDS_USEFIREWALL", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Icon similar to (Icon).
        '''</summary>
        Friend ReadOnly Property IPC() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("IPC", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Icon similar to (Icon).
        '''</summary>
        Friend ReadOnly Property Lweb() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("Lweb", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Icon similar to (Icon).
        '''</summary>
        Friend ReadOnly Property Planner() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("Planner", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
    End Module
End Namespace
