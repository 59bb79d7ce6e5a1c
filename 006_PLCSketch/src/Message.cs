/*
 * Carries diagnostic messages made of a description and a context, optionally paired with a
 * MessageFinder that points to their source; Warning and Error are the two derived kinds. When a
 * finder is given, the message stores it and sets the finder's Message field back to itself, so
 * each object can reach the other.
 */
using System.Drawing;

namespace PLCSketch
{
    public class Message
    {
        public MessageFinder MessageFinder;

        public Message(string description, string context)
        {
            Description = description;
            Context = context;
            MessageFinder = null;
        }

        /// <summary>
        /// The finder must not be null, because its Message field is written straight away.
        /// </summary>
        public Message(string description, string context, MessageFinder messagefinder)
        {
            Description = description;
            Context = context;
            MessageFinder = messagefinder;
            MessageFinder.Message = this;
        }

        public string Description;
        public string Context;
    }

    public class Warning : Message
    {
        public Warning(string description, string context) : base(description, context)
        {
            MessageFinder = null;
        }

        /// <summary>
        /// Calls the two-argument base constructor and then links the finder itself, setting up the
        /// same back-reference as Message.
        /// </summary>
        public Warning(string description, string context, MessageFinder messagefinder)
            : base(description, context)
        {
            MessageFinder = messagefinder;
            MessageFinder.Message = this;
        }
    }

    public class Error : Message
    {
        public Error(string description, string context) : base(description, context)
        {
            MessageFinder = null;
        }

        public Error(string description) : base(description, "")
        {
            MessageFinder = null;
        }

        public Error(string description, string context, MessageFinder messagefinder)
            : base(description, context)
        {
            MessageFinder = messagefinder;
            MessageFinder.Message = this;
        }
    }

    public abstract class MessageFinder
    {
        public Message Message;
    }

    public class FBDMessageFinder : MessageFinder
    {
        /// <summary>
        /// Records the given point and the PLC, program and sheet names, which together locate a
        /// message's source.
        /// </summary>
        public FBDMessageFinder(Point location, string plcname, string programname, string sheetname)
        {
            PLCName = plcname;
            ProgramName = programname;
            SheetName = sheetname;
            Location = location;
        }
        public Point Location;
        public string PLCName;
        public string ProgramName;
        public string SheetName;
    }
}
