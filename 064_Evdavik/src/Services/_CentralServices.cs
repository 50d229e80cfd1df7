using NavBase;
using Evdavik.BasicApp;
using Evdavik.Commands;
using Evdavik.Commands.FavHistNav;
using Evdavik.Nodes;

namespace Evdavik.Services
{
    /// <summary>
    /// Each accessor fetches an application-wide service from the provider by its key on
    /// NavBase.Program.
    /// </summary>
    public static partial class _CentralServices
    {
        /// <summary>
        /// The global NavBase singleton
        /// </summary>
        public static Program Program(this ICentralServiceProvider services) => services.Get(NavBase.Program.ProgramKey);

        public static OptionsPageManager OptionsPageManager(this ICentralServiceProvider services) => services.Get(NavBase.Program.OptionsPageManagerKey);

        /// <summary>
        /// The Application DocumentHandler handles opening/opened events and passes
        /// command line arguments to the file activate AppDomain.
        /// </summary>
        public static DocumentHandler DocumentHandler(this ICentralServiceProvider services) => services.Get(NavBase.Program.DocumentHandlerKey);
        
        /// <summary>
        /// Lets you communicate with external applications via the file system
        /// by writing files to a SocketPort directory.
        /// </summary>
        public static DocumentStreamer DocumentStreamer(this ICentralServiceProvider services) => services.Get(NavBase.Program.DocumentStreamerKey);

        /// <summary>
        /// Application scope command action.
        /// </summary>
        public static CommandAgent CommandAgent(this ICentralServiceProvider services) => services.Get(NavBase.Program.CommandsKey);

        /// <summary>
        /// Application scope printing manager.
        /// </summary>
        public static PrintManager PrintManager(this ICentralServiceProvider services) => services.Get(NavBase.Program.PrintManagerKey);

        public static NavigationGovernor Navigator(this ICentralServiceProvider services) => services.Get(NavBase.Program.NavigatorKey);

        /// <summary>
        /// Maintains the current node property
        /// </summary>
        public static FormNode CurrentNode(this ICentralServiceProvider services) => services.Get(NavBase.Program.CurrentNodeKey);
    }
}//NS:end
