namespace norlebex.EP
{
}
