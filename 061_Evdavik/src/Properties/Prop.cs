/*
 * Declares an empty class that the shown code uses only as a type argument.
 */
namespace Evdavik.Properties
{
    public class Prop
    {
    }
}
