namespace CynoDor.Gis.MapInfo64.TextResources {
    /// <summary>
    ///   Eine stark typisierte Ressourcenklasse zum Suchen von lokalisierten Zeichenfolgen usw.
    /// </summary>
    // Diese Klasse wurde von der StronglyTypedResourceBuilder-Klasse
    // über ein Tool wie ResGen oder Visual Studio automatisch generiert.
    // Um einen Member hinzuzufügen oder zu entfernen, bearbeiten Sie die ".ResX"-Datei
    // und führen dann ResGen mit der /str-Option erneut aus oder erstellen Sie Ihr VS-Projekt neu.
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "16.0.0.0")]
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    internal class ResourcesSDK {
        
        private static global::System.Resources.ResourceManager resourceMan;
        
        private static global::System.Globalization.CultureInfo resourceCulture;
        
        [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
        internal ResourcesSDK() {
        }
        
        /// <summary>
        ///   Gibt die zwischengespeicherte ResourceManager-Instanz zurück, die von dieser Klasse verwendet wird.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Resources.ResourceManager ResourceManager {
            get {
                if ((resourceMan == null)) {
                    global::System.Resources.ResourceManager temp = new global::System.Resources.ResourceManager("CynoDor.Gis.MapInfo64.TextResources.ResourcesSDK", typeof(ResourcesSDK).Assembly);
                    resourceMan = temp;
                }
                return resourceMan;
            }
        }
        
        /// <summary>
        ///   Überschreibt die CurrentUICulture-Eigenschaft des aktuellen Threads für alle
        ///   Ressourcenzuordnungssuchen, die diese stark typisierte Ressourcenklasse verwenden.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Globalization.CultureInfo Culture {
            get {
                return resourceCulture;
            }
            set {
                resourceCulture = value;
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die DISABLE ähnelt.
        /// </summary>
        internal static string DisableText {
            get {
                return ResourceManager.GetString("DisableText", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die DISABLE a button He must have it... ähnelt.
        /// </summary>
        internal static string DisableTextActivateBotton {
            get {
                return ResourceManager.GetString("DisableTextActivateBotton", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die  and ähnelt.
        /// </summary>
        internal static string DisableTextAnd {
            get {
                return ResourceManager.GetString("DisableTextAnd", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die  and something selected. ähnelt.
        /// </summary>
        internal static string DisableTextAndSelect {
            get {
                return ResourceManager.GetString("DisableTextAndSelect", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die  an editable one... ähnelt.
        /// </summary>
        internal static string DisableTextEditableLayer {
            get {
                return ResourceManager.GetString("DisableTextEditableLayer", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die from any table ähnelt.
        /// </summary>
        internal static string DisableTextFromAnyTable {
            get {
                return ResourceManager.GetString("DisableTextFromAnyTable", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die from the table ähnelt.
        /// </summary>
        internal static string DisableTextFromTheTable {
            get {
                return ResourceManager.GetString("DisableTextFromTheTable", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die DISABLE HELP VIDEO ähnelt.
        /// </summary>
        internal static string DisableTextHeader {
            get {
                return ResourceManager.GetString("DisableTextHeader", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die The window... ähnelt.
        /// </summary>
        internal static string DisableTextMappable1 {
            get {
                return ResourceManager.GetString("DisableTextMappable1", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die  and a mappable one... ähnelt.
        /// </summary>
        internal static string DisableTextMappable2 {
            get {
                return ResourceManager.GetString("DisableTextMappable2", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die NOT  ähnelt.
        /// </summary>
        internal static string DisableTextNon {
            get {
                return ResourceManager.GetString("DisableTextNon", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die a non-editable layer ähnelt.
        /// </summary>
        internal static string DisableTextNonEditableLayer {
            get {
                return ResourceManager.GetString("DisableTextNonEditableLayer", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die  open any table. ähnelt.
        /// </summary>
        internal static string DisableTextOpenAnyTable {
            get {
                return ResourceManager.GetString("DisableTextOpenAnyTable", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die open table... ähnelt.
        /// </summary>
        internal static string DisableTextOpenTable {
            get {
                return ResourceManager.GetString("DisableTextOpenTable", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die is readonly ähnelt.
        /// </summary>
        internal static string DisableTextReadonly1 {
            get {
                return ResourceManager.GetString("DisableTextReadonly1", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die and it is readonly ähnelt.
        /// </summary>
        internal static string DisableTextReadonly2 {
            get {
                return ResourceManager.GetString("DisableTextReadonly2", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die  select ähnelt.
        /// </summary>
        internal static string DisableTextSelect {
            get {
                return ResourceManager.GetString("DisableTextSelect", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die and no window is open ähnelt.
        /// </summary>
        internal static string DisableTextWindow {
            get {
                return ResourceManager.GetString("DisableTextWindow", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die with any table ähnelt.
        /// </summary>
        internal static string DisableTextWithAnyTable {
            get {
                return ResourceManager.GetString("DisableTextWithAnyTable", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die with the table ähnelt.
        /// </summary>
        internal static string DisableTextWithTheTable {
            get {
                return ResourceManager.GetString("DisableTextWithTheTable", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Fehler bei der Überprüfung der Lizenz. Ihre Lizenz ist abgelaufen. Bitte wenden Sie sich an den Support ähnelt.
        /// </summary>
        internal static string LicenseExpiredError {
            get {
                return ResourceManager.GetString("LicenseExpiredError", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Fehler bei der Überprüfung der Lizenz. Ihre Lizenz ist ungültig. Bitte wenden Sie sich an den Support ähnelt.
        /// </summary>
        internal static string LicenseInvalidError {
            get {
                return ResourceManager.GetString("LicenseInvalidError", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die You don&apos;t have all requirements to start the AddIn. ähnelt.
        /// </summary>
        internal static string RequirementsNotAllowedError {
            get {
                return ResourceManager.GetString("RequirementsNotAllowedError", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Browser ähnelt.
        /// </summary>
        internal static string WindowTypeBrowser {
            get {
                return ResourceManager.GetString("WindowTypeBrowser", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Layout ähnelt.
        /// </summary>
        internal static string WindowTypeLayout {
            get {
                return ResourceManager.GetString("WindowTypeLayout", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Map ähnelt.
        /// </summary>
        internal static string WindowTypeMap {
            get {
                return ResourceManager.GetString("WindowTypeMap", resourceCulture);
            }
        }
    }
}
