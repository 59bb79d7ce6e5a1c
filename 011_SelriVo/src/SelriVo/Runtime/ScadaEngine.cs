/*
 * Declares an empty public class in the runtime namespace, with no state or behavior.
 */
namespace SelriVo.Runtime
{
    public class ScadaEngine
    {
    }
}
