/*
 * Declares an empty class whose only member is a parameterless constructor.
 */
namespace PLCSketch
{
    public class IDE
    {
        public IDE()
        {
        }
    }
}
