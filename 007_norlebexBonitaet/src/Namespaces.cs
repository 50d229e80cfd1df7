// Namespaces the part's files import but that hold nothing the part uses (declared so the usings resolve).
namespace teldarel.commands { }
namespace teldarel.risiken.ProbabilityOfDefault { }
namespace norlebex.uprofil.data { }
namespace Evdavik.Elements.Diagram { }
namespace Evdavik.Key { }
