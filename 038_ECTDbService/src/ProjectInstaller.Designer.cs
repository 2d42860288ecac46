using System.ServiceProcess;

namespace ECTDbService
{
    partial class ProjectInstaller
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.ECTDbDerviceProcessInstaller = new System.ServiceProcess.ServiceProcessInstaller();
            this.ECTDbServiceInstaller = new System.ServiceProcess.ServiceInstaller();
            // 
            // ECTDbDerviceProcessInstaller
            // 
            this.ECTDbDerviceProcessInstaller.Account = System.ServiceProcess.ServiceAccount.LocalSystem;
            this.ECTDbDerviceProcessInstaller.Password = null;
            this.ECTDbDerviceProcessInstaller.Username = null;
            this.ECTDbDerviceProcessInstaller.AfterInstall += new System.Configuration.Install.InstallEventHandler(this.ECTDbDerviceProcessInstaller_AfterInstall);

            // 
            // ECTDbServiceInstaller
            // 
            this.ECTDbServiceInstaller.ServiceName = "ECT Database Service";
            this.ECTDbServiceInstaller.StartType = System.ServiceProcess.ServiceStartMode.Automatic;
            this.ECTDbServiceInstaller.AfterInstall += new System.Configuration.Install.InstallEventHandler(this.ECTDbServiceInstaller_AfterInstall);
            // 
            // ProjectInstaller
            // 
            this.Installers.AddRange(new System.Configuration.Install.Installer[] {
            this.ECTDbDerviceProcessInstaller,
            this.ECTDbServiceInstaller});
            this.AfterInstall += (sender, e) => { };

        }

        #endregion

        private ServiceProcessInstaller ECTDbDerviceProcessInstaller;
        private ServiceInstaller ECTDbServiceInstaller;
    }
}
