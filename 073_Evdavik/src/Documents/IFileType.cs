/*
 * Describes a file type by its extension, type name and read-only flag.
 */
namespace Evdavik.Documents
{
    public interface IFileType
    {
        string Extension { get; }
        string TypeName { get; }
        bool IsReadOnly { get; }
    }
}
