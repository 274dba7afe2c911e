/*
 * Starts an agent host on the port given as the first argument, or 10000 by default, then blocks
 * on console input so the process stays up while agents are served.
 */
using System;

namespace AgentServer
{
    class AgentHostLauncher
    {
        static void Main(string[] args)
        {
            // listening port
            int port = 10000;
            // A non-numeric argument makes int.Parse throw, so the host never starts.
            if (args.Length > 0)
            {
                // The port is passed as first argument
                port = int.Parse(args[0]);
            }

            // Initialize the AgentHost to listen on the specified port with the specified
            // AppDomain name for agent execution
            MobileAgents.AgentHost.Initialize(port, "MyAgentSample");
            
            // Wait until the user presses enter
            Console.WriteLine("Press enter to stop...");
            Console.ReadLine();
        }
    }
}
