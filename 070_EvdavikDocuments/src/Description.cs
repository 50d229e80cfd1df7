namespace Evdavik.Documents
{
}
