/*
 * Hands out a set of document members as an array.
 */
namespace Evdavik.Documents
{
    public interface IDocumentMemberProvider
    {
        IDocumentMember[] GetMember();
    }
}
