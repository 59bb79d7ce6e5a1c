/*
 * Holds a month and day without a year. Every calculation maps the value onto noon of the leap
 * year 2000, so 29 February is accepted, and an impossible month or day makes the DateTime
 * constructor throw.
 */
using System;

namespace RalroVio.Controls
{
	public struct Date
	{
		public int Day;
		public int Month;
		
		public Date(int month, int day)
		{
			Month = month;
			Day = day;
		}
		
		/// <summary>
		/// Wraps past year end: 31 December plus 1 day gives 1 January.
		/// </summary>
		public Date AddDays(int days)
		{
			DateTime aux = new DateTime(2000,Month,Day,12,0,0,0);
			aux = aux.AddDays( days);
			return new Date(aux.Month, aux.Day);
		}
	
		public static int Compare(Date a, Date b)
		{
			DateTime a1 = new DateTime(2000, a.Month, a.Day, 12, 0, 0, 0);
			DateTime b1 = new DateTime(2000, b.Month, b.Day, 12, 0, 0, 0);

			return DateTime.Compare(a1, b1);
		}

		public TimeSpan Subtract(Date a)
		{
			DateTime d = new DateTime(2000,Month,Day,12,0,0,0);
			DateTime other = new DateTime(2000,a.Month,a.Day,12,0,0,0);
			return d.Subtract(other);
		}

		public bool IsZero()
		{
			if (Day==0 && Month==0) return true;
			return false;
		}
	}
}
