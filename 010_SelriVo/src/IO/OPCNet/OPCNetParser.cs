namespace SelriVo.IO.OPCNet
{
    /// <summary>
    /// Evaluates the formulas of the namespace elements and trend columns (variable "Me" is the
    /// raw value), with the expression parser of LorleLor.
    /// </summary>
    public class OPCNetParser : LorleLor.Math.DoubleParser
    {
    }
}
