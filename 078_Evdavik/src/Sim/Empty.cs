using Evdavik.Compiler;
using Evdavik.Properties;

namespace Evdavik.Sim
{
}
