/*
 * Process entry point that hands a single WelbeNor service instance to ServiceBase.Run, which
 * blocks until the service stops.
 */
using System.ServiceProcess;

namespace WelbeNor
{
    internal static class Program
    {
        // Methods
        private static void Main()
        {
            ServiceBase[] servicesToRun = new ServiceBase[] { new WelbeNor() };
            ServiceBase.Run(servicesToRun);
        }
    }
}
