using System.ComponentModel;
using System.Windows.Forms;

namespace CynoDor.Exporter.Views
{
    public partial class LoginForm
    {
        private void InitializeComponent()
        {
            var resources = new ComponentResourceManager(typeof(LoginForm));
            cntOk = new Button();
            cntCancel = new Button();
            cntPassword = new TextBox();
            cntLabelPassword = new Label();
            cntUser = new TextBox();
            cntLabelUser = new Label();
            cntDb = new Label();
            SuspendLayout();
            // 
            // cntOk
            // 
            cntOk.DialogResult = DialogResult.OK;
            resources.ApplyResources(cntOk, "cntOk");
            cntOk.Name = "cntOk";
            cntOk.UseVisualStyleBackColor = true;
            // 
            // cntCancel
            // 
            cntCancel.DialogResult = DialogResult.Cancel;
            resources.ApplyResources(cntCancel, "cntCancel");
            cntCancel.Name = "cntCancel";
            cntCancel.UseVisualStyleBackColor = true;
            // 
            // cntPassword
            // 
            resources.ApplyResources(cntPassword, "cntPassword");
            cntPassword.Name = "cntPassword";
            // 
            // cntLabelPassword
            // 
            resources.ApplyResources(cntLabelPassword, "cntLabelPassword");
            cntLabelPassword.Name = "cntLabelPassword";
            // 
            // cntUser
            // 
            resources.ApplyResources(cntUser, "cntUser");
            cntUser.Name = "cntUser";
            // 
            // cntLabelUser
            // 
            resources.ApplyResources(cntLabelUser, "cntLabelUser");
            cntLabelUser.Name = "cntLabelUser";
            // 
            // cntDb
            // 
            resources.ApplyResources(cntDb, "cntDb");
            cntDb.Name = "cntDb";
            // 
            // LoginForm
            // 
            resources.ApplyResources(this, "$this");
            AutoScaleMode = AutoScaleMode.Font;
            BackColor = System.Drawing.SystemColors.Window;
            Controls.Add(cntOk);
            Controls.Add(cntCancel);
            Controls.Add(cntPassword);
            Controls.Add(cntLabelPassword);
            Controls.Add(cntUser);
            Controls.Add(cntLabelUser);
            Controls.Add(cntDb);
            MaximizeBox = false;
            MinimizeBox = false;
            Name = nameof(LoginForm);
            ResumeLayout(false);
            PerformLayout();
        }
    }
}
