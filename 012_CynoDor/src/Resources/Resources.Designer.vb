Option Strict On
Option Explicit On


Namespace Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Public Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("CynoDor.Resources", GetType(Resources).Assembly)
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
        Public Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        Public ReadOnly Property DLG_0001() As String
            Get
                Return ResourceManager.GetString("DLG_0001", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DLG_0002() As String
            Get
                Return ResourceManager.GetString("DLG_0002", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DLG_0027() As String
            Get
                Return ResourceManager.GetString("DLG_0027", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DLG_0100() As String
            Get
                Return ResourceManager.GetString("DLG_0100", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DLG_0120() As String
            Get
                Return ResourceManager.GetString("DLG_0120", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DLG_0156() As String
            Get
                Return ResourceManager.GetString("DLG_0156", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DLG_0211() As String
            Get
                Return ResourceManager.GetString("DLG_0211", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DLG_0219() As String
            Get
                Return ResourceManager.GetString("DLG_0219", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DLG_0220() As String
            Get
                Return ResourceManager.GetString("DLG_0220", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DLG_0221() As String
            Get
                Return ResourceManager.GetString("DLG_0221", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DLG_0222() As String
            Get
                Return ResourceManager.GetString("DLG_0222", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DLG_0225() As String
            Get
                Return ResourceManager.GetString("DLG_0225", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DLG_0226() As String
            Get
                Return ResourceManager.GetString("DLG_0226", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DLG_0227() As String
            Get
                Return ResourceManager.GetString("DLG_0227", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DLG_0228() As String
            Get
                Return ResourceManager.GetString("DLG_0228", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DLG_0229() As String
            Get
                Return ResourceManager.GetString("DLG_0229", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DLG_0230() As String
            Get
                Return ResourceManager.GetString("DLG_0230", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DLG_0231() As String
            Get
                Return ResourceManager.GetString("DLG_0231", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DLG_0232() As String
            Get
                Return ResourceManager.GetString("DLG_0232", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DLG_0233() As String
            Get
                Return ResourceManager.GetString("DLG_0233", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DLG_0234() As String
            Get
                Return ResourceManager.GetString("DLG_0234", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DLG_0236() As String
            Get
                Return ResourceManager.GetString("DLG_0236", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DLG_0237() As String
            Get
                Return ResourceManager.GetString("DLG_0237", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DLG_0241() As String
            Get
                Return ResourceManager.GetString("DLG_0241", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DLG_0242a() As String
            Get
                Return ResourceManager.GetString("DLG_0242a", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DLG_0243a() As String
            Get
                Return ResourceManager.GetString("DLG_0243a", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DLG_0245() As String
            Get
                Return ResourceManager.GetString("DLG_0245", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DLG_0246() As String
            Get
                Return ResourceManager.GetString("DLG_0246", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DLG_0247() As String
            Get
                Return ResourceManager.GetString("DLG_0247", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DLG_0248() As String
            Get
                Return ResourceManager.GetString("DLG_0248", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DLG_0249() As String
            Get
                Return ResourceManager.GetString("DLG_0249", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DLG_0250() As String
            Get
                Return ResourceManager.GetString("DLG_0250", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DLG_0251() As String
            Get
                Return ResourceManager.GetString("DLG_0251", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DLG_0252() As String
            Get
                Return ResourceManager.GetString("DLG_0252", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DLG_0253() As String
            Get
                Return ResourceManager.GetString("DLG_0253", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DLG_0254() As String
            Get
                Return ResourceManager.GetString("DLG_0254", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DLG_0255() As String
            Get
                Return ResourceManager.GetString("DLG_0255", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DLG_0256() As String
            Get
                Return ResourceManager.GetString("DLG_0256", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DLG_0257() As String
            Get
                Return ResourceManager.GetString("DLG_0257", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DLG_0258() As String
            Get
                Return ResourceManager.GetString("DLG_0258", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DLG_0259() As String
            Get
                Return ResourceManager.GetString("DLG_0259", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DLG_0278() As String
            Get
                Return ResourceManager.GetString("DLG_0278", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DLG_0279() As String
            Get
                Return ResourceManager.GetString("DLG_0279", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DLG_0309() As String
            Get
                Return ResourceManager.GetString("DLG_0309", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DLG_0311() As String
            Get
                Return ResourceManager.GetString("DLG_0311", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DLG_0318() As String
            Get
                Return ResourceManager.GetString("DLG_0318", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DLG_0319() As String
            Get
                Return ResourceManager.GetString("DLG_0319", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DLG_0327() As String
            Get
                Return ResourceManager.GetString("DLG_0327", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DLG_0328() As String
            Get
                Return ResourceManager.GetString("DLG_0328", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DLG_0329() As String
            Get
                Return ResourceManager.GetString("DLG_0329", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DLG_0330() As String
            Get
                Return ResourceManager.GetString("DLG_0330", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DLG_0332a() As String
            Get
                Return ResourceManager.GetString("DLG_0332a", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DLG_0333a() As String
            Get
                Return ResourceManager.GetString("DLG_0333a", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DLG_0334a() As String
            Get
                Return ResourceManager.GetString("DLG_0334a", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DLG_0335a() As String
            Get
                Return ResourceManager.GetString("DLG_0335a", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DLG_0336() As String
            Get
                Return ResourceManager.GetString("DLG_0336", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DLG_0338() As String
            Get
                Return ResourceManager.GetString("DLG_0338", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DLG_0339() As String
            Get
                Return ResourceManager.GetString("DLG_0339", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DLG_0342() As String
            Get
                Return ResourceManager.GetString("DLG_0342", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DLG_0351() As String
            Get
                Return ResourceManager.GetString("DLG_0351", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DLG_0353() As String
            Get
                Return ResourceManager.GetString("DLG_0353", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DLG_0354() As String
            Get
                Return ResourceManager.GetString("DLG_0354", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DLG_0355() As String
            Get
                Return ResourceManager.GetString("DLG_0355", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DLG_0356() As String
            Get
                Return ResourceManager.GetString("DLG_0356", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DLG_0357() As String
            Get
                Return ResourceManager.GetString("DLG_0357", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DLG_0358() As String
            Get
                Return ResourceManager.GetString("DLG_0358", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DLG_0359() As String
            Get
                Return ResourceManager.GetString("DLG_0359", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DLG_0360() As String
            Get
                Return ResourceManager.GetString("DLG_0360", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DLG_0361() As String
            Get
                Return ResourceManager.GetString("DLG_0361", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DLG_0365() As String
            Get
                Return ResourceManager.GetString("DLG_0365", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DLG_0366() As String
            Get
                Return ResourceManager.GetString("DLG_0366", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DLG_0390() As String
            Get
                Return ResourceManager.GetString("DLG_0390", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DLG_0397() As String
            Get
                Return ResourceManager.GetString("DLG_0397", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DLG_0398() As String
            Get
                Return ResourceManager.GetString("DLG_0398", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DLG_0399() As String
            Get
                Return ResourceManager.GetString("DLG_0399", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DLG_0400() As String
            Get
                Return ResourceManager.GetString("DLG_0400", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DLG_0402() As String
            Get
                Return ResourceManager.GetString("DLG_0402", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DLG_0403() As String
            Get
                Return ResourceManager.GetString("DLG_0403", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DLG_0404() As String
            Get
                Return ResourceManager.GetString("DLG_0404", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DLG_0405() As String
            Get
                Return ResourceManager.GetString("DLG_0405", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DLG_0406() As String
            Get
                Return ResourceManager.GetString("DLG_0406", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DLG_0407() As String
            Get
                Return ResourceManager.GetString("DLG_0407", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DLG_0412() As String
            Get
                Return ResourceManager.GetString("DLG_0412", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DLG_0418() As String
            Get
                Return ResourceManager.GetString("DLG_0418", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DLG_0419() As String
            Get
                Return ResourceManager.GetString("DLG_0419", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DLG_0420() As String
            Get
                Return ResourceManager.GetString("DLG_0420", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ERR_0003() As String
            Get
                Return ResourceManager.GetString("ERR_0003", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ERR_0005() As String
            Get
                Return ResourceManager.GetString("ERR_0005", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ERR_0018() As String
            Get
                Return ResourceManager.GetString("ERR_0018", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ERR_0022() As String
            Get
                Return ResourceManager.GetString("ERR_0022", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ERR_0023() As String
            Get
                Return ResourceManager.GetString("ERR_0023", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ERR_0024() As String
            Get
                Return ResourceManager.GetString("ERR_0024", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ERR_0025() As String
            Get
                Return ResourceManager.GetString("ERR_0025", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ERR_0026() As String
            Get
                Return ResourceManager.GetString("ERR_0026", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ERR_0027() As String
            Get
                Return ResourceManager.GetString("ERR_0027", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ERR_0028() As String
            Get
                Return ResourceManager.GetString("ERR_0028", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ERR_0029() As String
            Get
                Return ResourceManager.GetString("ERR_0029", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ERR_0030() As String
            Get
                Return ResourceManager.GetString("ERR_0030", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ERR_0032() As String
            Get
                Return ResourceManager.GetString("ERR_0032", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ERR_0033() As String
            Get
                Return ResourceManager.GetString("ERR_0033", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ERR_0034() As String
            Get
                Return ResourceManager.GetString("ERR_0034", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ERR_0035() As String
            Get
                Return ResourceManager.GetString("ERR_0035", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ERR_0036() As String
            Get
                Return ResourceManager.GetString("ERR_0036", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ERR_0037() As String
            Get
                Return ResourceManager.GetString("ERR_0037", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ERR_0038() As String
            Get
                Return ResourceManager.GetString("ERR_0038", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ERR_0039() As String
            Get
                Return ResourceManager.GetString("ERR_0039", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ERR_0041() As String
            Get
                Return ResourceManager.GetString("ERR_0041", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ERR_0042() As String
            Get
                Return ResourceManager.GetString("ERR_0042", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ERR_0043() As String
            Get
                Return ResourceManager.GetString("ERR_0043", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ERR_0050() As String
            Get
                Return ResourceManager.GetString("ERR_0050", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ERR_0051() As String
            Get
                Return ResourceManager.GetString("ERR_0051", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ERR_0052() As String
            Get
                Return ResourceManager.GetString("ERR_0052", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ERR_0058() As String
            Get
                Return ResourceManager.GetString("ERR_0058", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ERR_0059() As String
            Get
                Return ResourceManager.GetString("ERR_0059", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ERR_0060() As String
            Get
                Return ResourceManager.GetString("ERR_0060", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ERR_0061() As String
            Get
                Return ResourceManager.GetString("ERR_0061", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ERR_0062() As String
            Get
                Return ResourceManager.GetString("ERR_0062", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ERR_0063() As String
            Get
                Return ResourceManager.GetString("ERR_0063", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ERR_0064() As String
            Get
                Return ResourceManager.GetString("ERR_0064", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ERR_0065() As String
            Get
                Return ResourceManager.GetString("ERR_0065", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ERR_0066() As String
            Get
                Return ResourceManager.GetString("ERR_0066", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ERR_0067() As String
            Get
                Return ResourceManager.GetString("ERR_0067", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ERR_0069() As String
            Get
                Return ResourceManager.GetString("ERR_0069", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ERR_0070() As String
            Get
                Return ResourceManager.GetString("ERR_0070", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ERR_0071() As String
            Get
                Return ResourceManager.GetString("ERR_0071", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ERR_0072() As String
            Get
                Return ResourceManager.GetString("ERR_0072", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ERR_0073() As String
            Get
                Return ResourceManager.GetString("ERR_0073", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ERR_0074() As String
            Get
                Return ResourceManager.GetString("ERR_0074", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ERR_0076() As String
            Get
                Return ResourceManager.GetString("ERR_0076", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ERR_0090() As String
            Get
                Return ResourceManager.GetString("ERR_0090", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ERR_0091() As String
            Get
                Return ResourceManager.GetString("ERR_0091", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ERR_0092() As String
            Get
                Return ResourceManager.GetString("ERR_0092", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ERR_0093() As String
            Get
                Return ResourceManager.GetString("ERR_0093", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ERR_0094() As String
            Get
                Return ResourceManager.GetString("ERR_0094", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ERR_0095() As String
            Get
                Return ResourceManager.GetString("ERR_0095", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ERR_0096() As String
            Get
                Return ResourceManager.GetString("ERR_0096", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ERR_0097() As String
            Get
                Return ResourceManager.GetString("ERR_0097", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property IC_CTL_0081() As String
            Get
                Return ResourceManager.GetString("IC_CTL_0081", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property IC_ERR_0004() As String
            Get
                Return ResourceManager.GetString("IC_ERR_0004", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WRN_0001() As String
            Get
                Return ResourceManager.GetString("WRN_0001", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WRN_0002() As String
            Get
                Return ResourceManager.GetString("WRN_0002", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WRN_0004() As String
            Get
                Return ResourceManager.GetString("WRN_0004", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WRN_0005() As String
            Get
                Return ResourceManager.GetString("WRN_0005", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WRN_0006() As String
            Get
                Return ResourceManager.GetString("WRN_0006", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WRN_0007() As String
            Get
                Return ResourceManager.GetString("WRN_0007", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WRN_0008() As String
            Get
                Return ResourceManager.GetString("WRN_0008", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WRN_0009() As String
            Get
                Return ResourceManager.GetString("WRN_0009", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WRN_0010() As String
            Get
                Return ResourceManager.GetString("WRN_0010", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WRN_0011() As String
            Get
                Return ResourceManager.GetString("WRN_0011", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WRN_0012() As String
            Get
                Return ResourceManager.GetString("WRN_0012", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WRN_0013() As String
            Get
                Return ResourceManager.GetString("WRN_0013", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WRN_0015() As String
            Get
                Return ResourceManager.GetString("WRN_0015", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WRN_0020() As String
            Get
                Return ResourceManager.GetString("WRN_0020", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WRN_0021() As String
            Get
                Return ResourceManager.GetString("WRN_0021", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WRN_0022() As String
            Get
                Return ResourceManager.GetString("WRN_0022", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WRN_0023() As String
            Get
                Return ResourceManager.GetString("WRN_0023", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WRN_0024() As String
            Get
                Return ResourceManager.GetString("WRN_0024", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WRN_0025() As String
            Get
                Return ResourceManager.GetString("WRN_0025", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WRN_0026() As String
            Get
                Return ResourceManager.GetString("WRN_0026", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WRN_0027() As String
            Get
                Return ResourceManager.GetString("WRN_0027", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WRN_0028() As String
            Get
                Return ResourceManager.GetString("WRN_0028", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WRN_0029() As String
            Get
                Return ResourceManager.GetString("WRN_0029", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WRN_0030() As String
            Get
                Return ResourceManager.GetString("WRN_0030", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WRN_0048() As String
            Get
                Return ResourceManager.GetString("WRN_0048", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WRN_0049() As String
            Get
                Return ResourceManager.GetString("WRN_0049", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WRN_0052() As String
            Get
                Return ResourceManager.GetString("WRN_0052", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WRN_0053() As String
            Get
                Return ResourceManager.GetString("WRN_0053", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WRN_0054() As String
            Get
                Return ResourceManager.GetString("WRN_0054", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WRN_0055() As String
            Get
                Return ResourceManager.GetString("WRN_0055", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WRN_0056() As String
            Get
                Return ResourceManager.GetString("WRN_0056", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WRN_0057() As String
            Get
                Return ResourceManager.GetString("WRN_0057", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WRN_0060() As String
            Get
                Return ResourceManager.GetString("WRN_0060", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WRN_0061() As String
            Get
                Return ResourceManager.GetString("WRN_0061", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WRN_0062() As String
            Get
                Return ResourceManager.GetString("WRN_0062", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WRN_0063() As String
            Get
                Return ResourceManager.GetString("WRN_0063", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WRN_0064() As String
            Get
                Return ResourceManager.GetString("WRN_0064", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WRN_0065() As String
            Get
                Return ResourceManager.GetString("WRN_0065", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WRN_0066() As String
            Get
                Return ResourceManager.GetString("WRN_0066", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WRN_0067() As String
            Get
                Return ResourceManager.GetString("WRN_0067", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WRN_0068() As String
            Get
                Return ResourceManager.GetString("WRN_0068", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WRN_0069() As String
            Get
                Return ResourceManager.GetString("WRN_0069", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WRN_0070() As String
            Get
                Return ResourceManager.GetString("WRN_0070", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WRN_0071() As String
            Get
                Return ResourceManager.GetString("WRN_0071", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WRN_0072() As String
            Get
                Return ResourceManager.GetString("WRN_0072", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WRN_0073() As String
            Get
                Return ResourceManager.GetString("WRN_0073", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WRN_0074() As String
            Get
                Return ResourceManager.GetString("WRN_0074", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WRN_0075() As String
            Get
                Return ResourceManager.GetString("WRN_0075", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WRN_0076() As String
            Get
                Return ResourceManager.GetString("WRN_0076", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WRN_0077() As String
            Get
                Return ResourceManager.GetString("WRN_0077", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WRN_0078() As String
            Get
                Return ResourceManager.GetString("WRN_0078", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WRN_0079() As String
            Get
                Return ResourceManager.GetString("WRN_0079", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WRN_0080() As String
            Get
                Return ResourceManager.GetString("WRN_0080", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WRN_0081() As String
            Get
                Return ResourceManager.GetString("WRN_0081", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WRN_0082() As String
            Get
                Return ResourceManager.GetString("WRN_0082", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WRN_0083() As String
            Get
                Return ResourceManager.GetString("WRN_0083", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WRN_0084() As String
            Get
                Return ResourceManager.GetString("WRN_0084", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WRN_0085() As String
            Get
                Return ResourceManager.GetString("WRN_0085", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WRN_0086() As String
            Get
                Return ResourceManager.GetString("WRN_0086", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WRN_0087() As String
            Get
                Return ResourceManager.GetString("WRN_0087", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WRN_0089() As String
            Get
                Return ResourceManager.GetString("WRN_0089", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WRN_0090() As String
            Get
                Return ResourceManager.GetString("WRN_0090", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WRN_0091() As String
            Get
                Return ResourceManager.GetString("WRN_0091", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WRN_0092() As String
            Get
                Return ResourceManager.GetString("WRN_0092", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WRN_0093() As String
            Get
                Return ResourceManager.GetString("WRN_0093", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WRN_0094() As String
            Get
                Return ResourceManager.GetString("WRN_0094", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WRN_0096() As String
            Get
                Return ResourceManager.GetString("WRN_0096", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WRN_0097() As String
            Get
                Return ResourceManager.GetString("WRN_0097", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WRN_0098() As String
            Get
                Return ResourceManager.GetString("WRN_0098", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WRN_0099() As String
            Get
                Return ResourceManager.GetString("WRN_0099", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WRN_0100() As String
            Get
                Return ResourceManager.GetString("WRN_0100", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WRN_0106() As String
            Get
                Return ResourceManager.GetString("WRN_0106", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WRN_0107() As String
            Get
                Return ResourceManager.GetString("WRN_0107", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WRN_0109() As String
            Get
                Return ResourceManager.GetString("WRN_0109", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WRN_0114() As String
            Get
                Return ResourceManager.GetString("WRN_0114", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WRN_0115() As String
            Get
                Return ResourceManager.GetString("WRN_0115", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WRN_0116() As String
            Get
                Return ResourceManager.GetString("WRN_0116", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WRN_0117() As String
            Get
                Return ResourceManager.GetString("WRN_0117", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WRN_0118() As String
            Get
                Return ResourceManager.GetString("WRN_0118", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WRN_0119() As String
            Get
                Return ResourceManager.GetString("WRN_0119", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WRN_0122() As String
            Get
                Return ResourceManager.GetString("WRN_0122", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WRN_0125() As String
            Get
                Return ResourceManager.GetString("WRN_0125", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Add1() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Add1", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property Adress() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Adress", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property CynoDor_History() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CynoDor_History", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property CynoDor_Logo() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CynoDor_Logo", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property CynoDor_OpenDirectory() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CynoDor_OpenDirectory", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property CynoDor_User() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CynoDor_User", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property CynoDor_Usergroup() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CynoDor_Usergroup", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property CynoDor_ico() As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("CynoDor_ico", resourceCulture), Global.System.Drawing.Icon)
            End Get
        End Property

        Public ReadOnly Property Document() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Document", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property DropDown() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("DropDown", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property Kartei() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Kartei", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property Print() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Print", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property Report1() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Report1", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property RunFile() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("RunFile", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property Search() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Search", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property ShowDocument() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ShowDocument", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property ShowInMap() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ShowInMap", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property Video() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Video", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property ZoomIn() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ZoomIn", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property ZoomOut() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ZoomOut", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property copy() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("copy", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property delete() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("delete", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property docx_png16() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("docx_png16", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property down() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("down", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property edit() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("edit", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property help() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("help", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property info() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("info", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property layer() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("layer", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property layergroup() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("layergroup", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property pdf_png16() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("pdf_png16", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property resultset_first() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("resultset_first", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property resultset_last() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("resultset_last", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property resultset_next() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("resultset_next", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property resultset_previous() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("resultset_previous", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property save() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("save", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property table() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("table", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property up() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("up", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property xlsx_png16() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("xlsx_png16", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
