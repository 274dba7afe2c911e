/*
 * Hosts mobile agents: Initialize creates the AppDomain that agents run in and, inside it, listens
 * on a TCP port through .NET Remoting, publishing the host as a well-known singleton at
 * tcp://HOST:PORT/AgentHost. A client sends an agent by calling Execute on that object; the agent
 * is serialized to the host and runs there, in the host's AppDomain.
 */
using System;
using System.Runtime.Remoting;
using System.Runtime.Remoting.Channels;
using System.Runtime.Remoting.Channels.Tcp;

namespace MobileAgents
{
    /// <summary>
    /// An agent: a serializable object that is copied to the host and run there.
    /// </summary>
    public interface IAgent
    {
        object Run();
    }

    public class AgentHost : MarshalByRefObject
    {
        public const string ObjectUri = "AgentHost";

        public static void Initialize(int port, string appDomainName)
        {
            AppDomain agentDomain = AppDomain.CreateDomain(appDomainName);
            agentDomain.SetData("port", port);
            agentDomain.DoCallBack(Listen);
        }

        // Runs inside the agents' AppDomain, so the channel and the calls it serves stay there.
        private static void Listen()
        {
            int port = (int)AppDomain.CurrentDomain.GetData("port");
            ChannelServices.RegisterChannel(new TcpChannel(port), false);
            RemotingConfiguration.RegisterWellKnownServiceType(typeof(AgentHost), ObjectUri, WellKnownObjectMode.Singleton);
        }

        /// <summary>
        /// Runs the agent it is handed and returns what the agent returns.
        /// </summary>
        public object Execute(IAgent agent)
        {
            return agent.Run();
        }

        // The singleton lives as long as the host, not only for the default lease.
        public override object InitializeLifetimeService()
        {
            return null;
        }
    }
}
