/*
 * Registers the itinerary service with the Windows installer through the designer-built
 * installers. Both after-install handlers are empty, so installation adds no extra steps.
 */
using System.ComponentModel;
using System.Configuration.Install;
using System.ServiceProcess;

namespace ItinToXRoboticService
{
    [RunInstaller(true)]
    public partial class ProjectInstaller : Installer
    {
        public ProjectInstaller()
        {
            InitializeComponent();
        }

        private void serviceInstaller1_AfterInstall(object sender, InstallEventArgs e)
        {
        }

        private void serviceProcessInstaller1_AfterInstall(object sender, InstallEventArgs e)
        {
        }
    }
}
