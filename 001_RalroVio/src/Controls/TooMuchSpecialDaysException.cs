/*
 * Signals too many special days; Message is overridden to return a fixed Italian text.
 */
using System;

namespace RalroVio.Controls
{
	public class TooMuchSpecialDaysException : System.ApplicationException
	{
		public override string Message
		{
			get
			{
				return "Troppi giorni speciali.";
			}
		}

		public TooMuchSpecialDaysException()
		{
		}
	}
}
