/*
 * Starts AgentServer.exe (copied beside this assembly, so its agents' AppDomain finds the agent
 * type here) on a free port under Mono, sends it agents through .NET Remoting over TCP, then stops
 * it with Enter.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Runtime.Remoting.Channels;
using System.Runtime.Remoting.Channels.Tcp;
using Microsoft.VisualStudio.TestTools.UnitTesting;
using MobileAgents;

namespace AgentServer.Tests
{
    /// <summary>
    /// Serializable makes the agent travel by value, so Run executes on the server and reports the
    /// name of the AppDomain it runs in there.
    /// </summary>
    [Serializable]
    public class WhereAgent : IAgent
    {
        public object Run()
        {
            return AppDomain.CurrentDomain.FriendlyName;
        }
    }

    [TestClass]
    public class AgentHostTest
    {
        [TestMethod]
        public void SentAgentRunsInTheHostsAppDomain()
        {
            // Port 0 lets the OS pick a free port, which is released again for the server to bind.
            var free = new TcpListener(IPAddress.Loopback, 0);
            free.Start();
            int port = ((IPEndPoint)free.LocalEndpoint).Port;
            free.Stop();

            // Redirecting standard input and output requires UseShellExecute to be false.
            var start = new ProcessStartInfo("mono", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "AgentServer.exe") + " " + port)
            {
                UseShellExecute = false, RedirectStandardInput = true, RedirectStandardOutput = true
            };
            using (Process server = Process.Start(start))
            {
                // Waits for the server's prompt before connecting.
                Assert.AreEqual("Press enter to stop...", server.StandardOutput.ReadLine());
                ChannelServices.RegisterChannel(new TcpClientChannel(), false);
                var host = (AgentHost)Activator.GetObject(typeof(AgentHost), "tcp://localhost:" + port + "/" + AgentHost.ObjectUri);
                // The expected name is the server's agent domain, not this test's domain. The
                // second call checks that the singleton serves repeated calls.
                Assert.AreEqual("MyAgentSample", host.Execute(new WhereAgent()));
                Assert.AreEqual("MyAgentSample", host.Execute(new WhereAgent()));
                server.StandardInput.WriteLine();
                // Returns false if the server has not exited within 10 seconds.
                Assert.IsTrue(server.WaitForExit(10000), "AgentServer did not stop on Enter.");
            }
        }
    }
}
