/*
 * Declares an empty Constants class in the NE107Communication namespace.
 */
namespace NE107Communication
{
    public class Constants
    {
    }
}
