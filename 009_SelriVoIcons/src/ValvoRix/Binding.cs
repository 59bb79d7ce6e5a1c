/*
 * Binding class with only an empty constructor.
 */
namespace ValvoRix
{
    public class Binding
    {
        public Binding()
        {
        }
    }
}
