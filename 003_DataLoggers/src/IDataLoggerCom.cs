namespace DataLoggers
{
	/// <summary>
	/// The channel a data logger is read through: reads len bytes of the PLC memory area code
	/// from address. Implemented by SimulatorCom, the PLC editor's serial channel and the
	/// client's read missions.
	/// </summary>
	public interface IDataLoggerCom
	{
		bool Read(int code, int address, int len, out byte[] buffer);
	}
}
