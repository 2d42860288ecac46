/*
 * Installer found by installation tools through RunInstaller(true); InitializeComponent sets the
 * service to start automatically under LocalSystem, and both AfterInstall handlers do nothing.
 */
using System.Configuration.Install;
using System.ServiceProcess;


namespace ECTDbService
{
    [System.ComponentModel.RunInstaller(true)]
    public partial class ProjectInstaller : System.Configuration.Install.Installer
    {
        public ProjectInstaller()
        {



            InitializeComponent();
        }

        private void ECTDbDerviceProcessInstaller_AfterInstall(object sender, InstallEventArgs e)
        {



        }



        private void ECTDbServiceInstaller_AfterInstall(object sender, InstallEventArgs e)
        {
            
        }
    }
}
