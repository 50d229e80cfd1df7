/*
 * Gives static access to the rule catalogue that the central catalog service holds under
 * "NORLEBEX.Faustregeln"; each read of the property asks the service again.
 */
namespace norlebex.FRegeln {
    using Evdavik.Documents;
    using Evdavik.Services;
    
    public class katalog {
        
        public static norlebex.FRegeln.Faustregeln Faustregeln {
            get {
                return _CentralServices.Catalog(Evdavik.Central.Instance).Get<Faustregeln>("NORLEBEX.Faustregeln");
            }
        }
    }
}
