/*
 * Starts the itinerary service. In an interactive session it calls TestStartupAndStop with the
 * arguments; otherwise it hands the service to the Windows service controller.
 */
using System.ServiceProcess;

namespace ItinToXRoboticService
{
    static class Program
    {
        /// <summary>
        /// The main entry point for the application.
        /// </summary>
        static void Main(string[] args)
        {
            // True when run from a console or debugger rather than by the service controller.
            if (System.Environment.UserInteractive)
            {
                ItineraryService itinService = new ItineraryService();
                itinService.TestStartupAndStop(args);
            }
            else
            {
                ServiceBase.Run(new ServiceBase[]
                {
                    new ItineraryService()
                });
            }
        }
    }
}
