using System.CodeDom.Compiler;
using System.Configuration;
using System.Diagnostics;

namespace CynoDor.MapAndReport.Properties
{
#pragma warning disable 1591
  [GeneratedCode("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "14.0.0.0")]
  internal sealed class Settings : ApplicationSettingsBase
  {
    private static Settings defaultInstance = (Settings) Synchronized(new Settings());
    public static Settings Default => defaultInstance;

    [DebuggerNonUserCode, UserScopedSetting, DefaultSettingValue("")]
    public string OutputPath
    {
      get { return (string) this["OutputPath"]; }
      set { this["OutputPath"] = value; }
    }

    [DebuggerNonUserCode, UserScopedSetting, DefaultSettingValue("")]
    public string TemplatePath
    {
      get { return (string) this["TemplatePath"]; }
      set { this["TemplatePath"] = value; }
    }

    [DebuggerNonUserCode, UserScopedSetting, DefaultSettingValue("False")]
    public bool ExportImageFiles
    {
      get { return (bool) this["ExportImageFiles"]; }
      set { this["ExportImageFiles"] = value; }
    }

    [DebuggerNonUserCode, UserScopedSetting, DefaultSettingValue("False")]
    public bool ExportTemplateFiles
    {
      get { return (bool) this["ExportTemplateFiles"]; }
      set { this["ExportTemplateFiles"] = value; }
    }

    [DebuggerNonUserCode, UserScopedSetting, DefaultSettingValue("True")]
    public bool CenterReport
    {
      get { return (bool) this["CenterReport"]; }
      set { this["CenterReport"] = value; }
    }

    [DebuggerNonUserCode, UserScopedSetting, DefaultSettingValue("True")]
    public bool MultiReport
    {
      get { return (bool) this["MultiReport"]; }
      set { this["MultiReport"] = value; }
    }

    [DebuggerNonUserCode, UserScopedSetting, DefaultSettingValue("True")]
    public bool OpenAfterExport
    {
      get { return (bool) this["OpenAfterExport"]; }
      set { this["OpenAfterExport"] = value; }
    }

    [DebuggerNonUserCode, UserScopedSetting, DefaultSettingValue("300")]
    public int DPI
    {
      get { return (int) this["DPI"]; }
      set { this["DPI"] = value; }
    }

    [DebuggerNonUserCode, UserScopedSetting, DefaultSettingValue("Nummeriert|#Name#-#Number#")]
    public string FilePattern
    {
      get { return (string) this["FilePattern"]; }
      set { this["FilePattern"] = value; }
    }

    [DebuggerNonUserCode, UserScopedSetting, DefaultSettingValue("")]
    public string DataFile
    {
      get { return (string) this["DataFile"]; }
      set { this["DataFile"] = value; }
    }
  }
#pragma warning restore 1591
}
