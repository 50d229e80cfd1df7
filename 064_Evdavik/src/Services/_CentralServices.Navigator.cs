using Evdavik.Commands.FavHistNav;

namespace Evdavik.Services
{
    // The accessor of _CentralServices.cs that framework code (010 FavoriteInventar) uses; that file
    // reads NavBase.Program's keys and stays out of the framework now that NavBase.Program is built
    // from the VB copy in 005_EvdavikBasicApp. "Navigator" is the name of NavBase.Program.NavigatorKey.
    public static partial class _CentralServices
    {
        public static NavigationGovernor Navigator(this ICentralServiceProvider services) => services.Get(new CentralKey<NavigationGovernor>("Navigator"));
    }
}
