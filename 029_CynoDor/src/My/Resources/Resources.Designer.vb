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
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("My.Resources.Resources", GetType(Resources).Assembly)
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
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die &lt;?xml version=&quot;1.0&quot; encoding=&quot;utf-8&quot; ?&gt;
        '''&lt;grid version=&quot;5.8&quot; hintergrundfarbe=&quot;FFFFFF&quot; aktives_raster=&quot;1&quot; rastergroessex=&quot;15&quot; rastergroessey=&quot;15&quot; rasterfarbe=&quot;C0C0C0&quot; rastersichtbar=&quot;0&quot; rasterfang=&quot;0&quot; masseinheit=&quot;0&quot; zeigemasstab=&quot;0&quot; versatzx=&quot;3&quot; versatzy=&quot;3&quot; basierendauf=&quot;&quot; drehwinkel=&quot;0&quot; neigungx=&quot;0&quot; neigungy=&quot;0&quot; zoomfaktor=&quot;3&quot; zoomzentrumx=&quot;392.237&quot; zoomzentrumy=&quot;122.255&quot; tin_remove_edge=&quot;1&quot; tin_min_angle_nv=&quot;6&quot; tin_max_angle=&quot;160&quot; tin_angle_mode=&quot;1&quot; tin_split_mode=&quot;1&quot; tin_idw_anz=&quot;12&quot; tin_idw_p=&quot;2&quot; tin_vr_z=&quot;0&quot; [weiterer Text folgt]&quot;; ähnelt.
        '''</summary>
        Friend ReadOnly Property CynoDor_ProjectTemplate() As String
            Get
                Return ResourceManager.GetString("CynoDor_ProjectTemplate", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die &lt;cynoDor-table name=&quot;Bohrkrone&quot; infoText=&quot;Bohrkrone&quot; width=&quot;36&quot; height=&quot;36&quot; disabled-mask=&quot;11111111111111111111111111111111&quot; hidden-mask=&quot;11111111111111111111111111111111&quot; unique-mask=&quot;11000000000000000000000000000000&quot; multiple-mask=&quot;00111111111111111111111111111111&quot; default-format=&quot;0&quot; dataLinkEnabled=&quot;true&quot; altBeschriftung=&quot;Bohrkrone&quot;&gt;
        '''  &lt;columns&gt;
        '''    &lt;column index=&quot;0&quot; dbname=&quot;OBJNR&quot; name=&quot;OBJNR&quot; type-logic=&quot;3&quot; type-phys=&quot;int&quot; width=&quot;10&quot; val- [weiterer Text folgt]&quot;; ähnelt.
        '''</summary>
        Friend ReadOnly Property Tabelle() As String
            Get
                Return ResourceManager.GetString("Tabelle", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property XLSX() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("XLSX", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
