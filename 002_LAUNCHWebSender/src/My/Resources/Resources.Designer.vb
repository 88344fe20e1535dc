Option Strict On
Option Explicit On


Namespace My.Resources
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "2.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources
        
        Private resourceMan As Global.System.Resources.ResourceManager
        
        Private resourceCulture As Global.System.Globalization.CultureInfo
        
        '<summary>
        '  Returns the cached ResourceManager instance used by this class.
        '</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("LAUNCH_Web_Sender.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '<summary>
        '  Overrides the current thread's CurrentUICulture property for all
        '  resource lookups using this strongly typed resource class.
        '</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property
        
        Friend ReadOnly Property IDB_CANCEL() As String
            Get
                Return ResourceManager.GetString("IDB_CANCEL", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_BADLICENSE() As String
            Get
                Return ResourceManager.GetString("IDS_BADLICENSE", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_BADUSER() As String
            Get
                Return ResourceManager.GetString("IDS_BADUSER", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_CHECKPREPQ() As String
            Get
                Return ResourceManager.GetString("IDS_CHECKPREPQ", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_CHECKTRANSQ() As String
            Get
                Return ResourceManager.GetString("IDS_CHECKTRANSQ", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_COMPRESSDONE() As String
            Get
                Return ResourceManager.GetString("IDS_COMPRESSDONE", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_COMPRESSFAIL() As String
            Get
                Return ResourceManager.GetString("IDS_COMPRESSFAIL", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_CONNECTING() As String
            Get
                Return ResourceManager.GetString("IDS_CONNECTING", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_DELETEJOB() As String
            Get
                Return ResourceManager.GetString("IDS_DELETEJOB", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_GENCONNERROR() As String
            Get
                Return ResourceManager.GetString("IDS_GENCONNERROR", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_INITIALIZING() As String
            Get
                Return ResourceManager.GetString("IDS_INITIALIZING", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_LICENSEEXPIRED() As String
            Get
                Return ResourceManager.GetString("IDS_LICENSEEXPIRED", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_LOGINFAILED() As String
            Get
                Return ResourceManager.GetString("IDS_LOGINFAILED", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_MISSINGFILE() As String
            Get
                Return ResourceManager.GetString("IDS_MISSINGFILE", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_NOFILESSPACE() As String
            Get
                Return ResourceManager.GetString("IDS_NOFILESSPACE", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_NOHOST() As String
            Get
                Return ResourceManager.GetString("IDS_NOHOST", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_SENDING() As String
            Get
                Return ResourceManager.GetString("IDS_SENDING", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_SENDSUCCESS() As String
            Get
                Return ResourceManager.GetString("IDS_SENDSUCCESS", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_SHUFFLETQ() As String
            Get
                Return ResourceManager.GetString("IDS_SHUFFLETQ", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_STOREDONE() As String
            Get
                Return ResourceManager.GetString("IDS_STOREDONE", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_STORING() As String
            Get
                Return ResourceManager.GetString("IDS_STORING", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_TRANSFERFAILED() As String
            Get
                Return ResourceManager.GetString("IDS_TRANSFERFAILED", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_TRANSFERSTATS() As String
            Get
                Return ResourceManager.GetString("IDS_TRANSFERSTATS", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_UPDATEHELPER() As String
            Get
                Return ResourceManager.GetString("IDS_UPDATEHELPER", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_USERCANCEL() As String
            Get
                Return ResourceManager.GetString("IDS_USERCANCEL", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IPC() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("IPC", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        Friend ReadOnly Property Lweb() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("Lweb", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        Friend ReadOnly Property Planner() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("Planner", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
    End Module
End Namespace
