using System.Reflection.Emit;
using System.Runtime.Remoting.Channels.Ipc;
using Evdavik;

namespace RemoteControl
{
    /// <summary>
    /// Interprozesskommunikation zwischen Remote-Steurungsprogramm (der Server) und dem eigentlichen Evdavik (Client).
    /// </summary>
    public class RemoteServer
    {
        /// <summary>
        /// Der eigentliche Verteiler für Anfragen ist hier als Singletion modelliert.
        /// </summary>
        private IpcServerChannel m_serverChannel;

        /// <summary>
        /// Da es sich um einen Interprozesskommunikationsserver handelt ist die eigentliche Arbeit für dem verteilten Objekt
        /// <see cref="RemoteListener"/>.
        /// Es bleibt ein Restbestand an Funktionen, die im kontext dieses Manager-Objekts "RemoteServer" laufen.
        /// </summary>
        /// <param name="channelname">IpcChannel Name that is globally valid in this machine.</param>
        public RemoteServer(string channelname)
        {
            // Under Mono the IPC channel is a Unix socket in the temp folder that outlives its program.
            var socket = System.IO.Path.Combine(System.IO.Path.GetTempPath(), channelname);
            if (System.IO.File.Exists(socket)) System.IO.File.Delete(socket);
            m_serverChannel = new IpcServerChannel(channelname);

            System.Runtime.Remoting.Channels.ChannelServices.RegisterChannel(m_serverChannel, false);

            System.Runtime.Remoting.RemotingConfiguration.RegisterWellKnownServiceType(typeof(RemoteListener), channelname + "RemoteListener.rem", System.Runtime.Remoting.WellKnownObjectMode.Singleton);
        }

        /// <summary>
        /// Einmaliger Aufruf der Initialisierung des eigentlich Ressource.
        /// </summary>
        /// <param name="channelname"></param>
        public static void Initialize(string channelname)
        {
            m_instance = new RemoteServer(channelname);
        }

        /// <summary>
        /// Beendet die Anfrageentgegennahme.
        /// </summary>
        public static void Close()
        {               
            System.Runtime.Remoting.Channels.ChannelServices.UnregisterChannel(m_instance.m_serverChannel);
        }

        private static RemoteServer m_instance;
    }
}
