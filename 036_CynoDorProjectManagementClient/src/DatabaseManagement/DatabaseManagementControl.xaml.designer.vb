Namespace DatabaseManagement
   Partial Class DatabaseManagementControl
      Inherits System.Windows.Controls.UserControl

      '''<summary>
      '''dbManCtrl Control.
      '''</summary>
      '''<remarks>
      '''Automatically generated field.
      '''To modify move field declaration from designer file to code-behind file.
      '''</remarks>
      Friend WithEvents dbManCtrl As Global.CynoDor.Project.Management.Client.DatabaseManagement.DatabaseManagementControl
   End Class
End Namespace
