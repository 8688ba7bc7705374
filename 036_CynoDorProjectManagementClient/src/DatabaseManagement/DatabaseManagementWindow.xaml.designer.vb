Namespace DatabaseManagement
   Partial Class DatabaseManagementWindow
      Inherits System.Windows.Window

      '''<summary>
      '''LbxConfigurations Control.
      '''</summary>
      '''<remarks>
      '''Automatically generated field.
      '''To modify move field declaration from designer file to code-behind file.
      '''</remarks>
      Private WithEvents LbxConfigurations As Global.System.Windows.Controls.ListBox

      '''<summary>
      '''dbManCtrl Control.
      '''</summary>
      '''<remarks>
      '''Automatically generated field.
      '''To modify move field declaration from designer file to code-behind file.
      '''</remarks>
      Friend WithEvents dbManCtrl As Global.CynoDor.Project.Management.Client.DatabaseManagement.DatabaseManagementControl

      '''<summary>
      '''btnHelp Control.
      '''</summary>
      '''<remarks>
      '''Automatically generated field.
      '''To modify move field declaration from designer file to code-behind file.
      '''</remarks>
      Private WithEvents btnHelp As Global.CynoDor.Project.Management.Client.Controls.HelpButton
   End Class
End Namespace
