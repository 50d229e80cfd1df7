namespace Evdavik.Validation.BluePrint
{
}
