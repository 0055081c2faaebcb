Option Strict On
Option Explicit On

Namespace My.Resources
    
    '''<summary>
    '''  Eine stark typisierte Ressourcenklasse zum Suchen von lokalisierten Zeichenfolgen usw.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources
        
        Private resourceMan As Global.System.Resources.ResourceManager
        
        Private resourceCulture As Global.System.Globalization.CultureInfo
        
        '''<summary>
        '''  Gibt die zwischengespeicherte ResourceManager-Instanz zurück, die von dieser Klasse verwendet wird.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("COM_Server_deregistrieren.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Überschreibt die CurrentUICulture-Eigenschaft des aktuellen Threads für alle
        '''  Ressourcenzuordnungen, die diese stark typisierte Ressourcenklasse verwenden.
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
        
        Friend ReadOnly Property m001() As String
            Get
                Return ResourceManager.GetString("m001", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property m002() As String
            Get
                Return ResourceManager.GetString("m002", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property m003() As String
            Get
                Return ResourceManager.GetString("m003", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property m004() As String
            Get
                Return ResourceManager.GetString("m004", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property m005() As String
            Get
                Return ResourceManager.GetString("m005", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property m006() As String
            Get
                Return ResourceManager.GetString("m006", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property m007() As String
            Get
                Return ResourceManager.GetString("m007", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property m008() As String
            Get
                Return ResourceManager.GetString("m008", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property m009() As String
            Get
                Return ResourceManager.GetString("m009", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property m010() As String
            Get
                Return ResourceManager.GetString("m010", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property m011() As String
            Get
                Return ResourceManager.GetString("m011", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property m012() As String
            Get
                Return ResourceManager.GetString("m012", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property m013() As String
            Get
                Return ResourceManager.GetString("m013", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property m014() As String
            Get
                Return ResourceManager.GetString("m014", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property m015() As String
            Get
                Return ResourceManager.GetString("m015", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property m016() As String
            Get
                Return ResourceManager.GetString("m016", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
