/*
 * Field-only container with no logic: a toggle flag, unsigned communication and service counters,
 * a queue fill size, a DBDiagnostic and a ComTask array.
 */
namespace SelriVo.Historian
{
    using System.Xml.Serialization;

    public class FBHistorianDiagnostic
    {
        public bool Toggle;
        public ulong TotalComunication;
        public ulong GoodComunications;
        public ulong BadComunications;
        public ulong ServicePops;
        public int QueueFillSize;
        public DBDiagnostic DBdiagnostic;
        public ComTask[] Tasks;
    }
}
