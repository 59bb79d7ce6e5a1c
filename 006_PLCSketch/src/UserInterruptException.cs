using System;

namespace PLCSketch
{
	/// <summary>
	/// Eccezione dovuta all'interruzione dell'esecuzione da parte dell'utente
	/// </summary>
    class UserInterruptException : ApplicationException
	{
		/// <summary>
		/// Carries no message; the type alone marks an interruption by the user.
		/// </summary>
		public UserInterruptException()
		{
		}
	}
}
