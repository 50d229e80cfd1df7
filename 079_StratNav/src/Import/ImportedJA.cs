namespace StratNav.Import
{
}
