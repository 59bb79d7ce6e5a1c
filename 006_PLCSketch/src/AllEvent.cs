 /*
  * Holds two timestamps, two boolean states, a result flag and a debug flag; the constructor sets
  * them all to their zero values.
  */
 using System;


namespace PLCSketch
{
    public class AllEvent 
    {	
		public DateTime TimeStamp1;
		public DateTime TimeStamp2; 
		public bool State1; 
		public bool State2; 
		public bool Result; 
		public bool ToDebug;

        public AllEvent() 
        {
            // These assignments repeat the fields' default values, because DateTime.MinValue
            // equals default(DateTime) and bool fields start false.
            TimeStamp1 = DateTime.MinValue;
			TimeStamp2 = DateTime.MinValue;
			ToDebug = false;
			State1 = false;
			State2 = false;
			Result = false;
        }
    }
}
