// Namespaces the part's files use whose types now live in the framework (Evdavik.Documents, simulation settings).
global using Evdavik.Documents;
global using SimSettings = Evdavik.Framework.Simulation.SimSettings;
global using ResultNameFormat = Evdavik.Formatting.FormatGrading;
global using Evdavik.Formatting;
global using Evdavik.Infrastructure.Attributes;
global using PointF = System.Drawing.PointF;

// Namespaces the part's files import but that hold nothing the part uses (declared so the usings resolve).
namespace norlebex.Distribution { }
namespace norlebex.uprofil.data { }
namespace norlebex.uprofil.Data { }
namespace norlebex.Risiken.Portfolio { }
namespace norlebex.Immo.Simulation.ValueProvider { }
namespace norlebex.Immo.Simulation.Risk { }
namespace norlebex.Immo.Cashflow { }
namespace norlebex.Immo.XConfig { }
namespace norlebex.Immo.BaseData { }
namespace norlebex.Immo.Contracts { }
namespace norlebex.Immo.Vermietung { }
namespace Evdavik.Daten { }
namespace Evdavik.Models { }
namespace Evdavik.AST { }
namespace Evdavik.Test { }
namespace Evdavik.Aggr.Config { }
namespace Evdavik.Config { }
namespace Evdavik.Ops { }
namespace Evdavik.Sim.Forms { }
namespace Evdavik.DropZone.PersonalPlanning { }
namespace norlebex.Risiken.Portfolio.Analyze { }
namespace norlebex.Immo.Cashflow.Types { }
namespace Evdavik.Daten.ObjektBasis { }
namespace BaseData { }
