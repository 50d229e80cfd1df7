/*
 * Reads the application environment service of the central provider through its Only key.
 */
using Evdavik.Framework.Environment;

namespace Evdavik.Services
{
    public static class _EnvironmentExtension
    {
        public static IAppEnvironment AppEnvironment(this ICentralServiceProvider services) => services.Get(Only.AppEnvironmentKey);
    }
}
