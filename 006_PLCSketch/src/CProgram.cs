/*
 * Holds a C-language program's source text in one serialized field, seeded with a starter template
 * by the constructor. Save writes the whole object through BinarySerializer, and Load reads one
 * back and casts it to CProgram. IsChanged reloads the file named by FileName, serializes both
 * that copy and the current object into memory, and reports a change on any difference in length
 * or bytes.
 */
using System;
using System.Text;
using System.IO;
using LorleLor.Serialization;

namespace PLCSketch
{
	[FileVersion("CFG_V01")]
	public class CProgram : Program
	{
        /// <summary>
        /// Program code
        /// </summary>
        [BinSerializable(100)]
        public string Code;

        /// <summary>
        /// Type of the program
        /// </summary>
        public override string Type { get { return CProgramType; } }

	    /// <summary>
	    /// Explicit initialization of variables
	    /// </summary>
	    public CProgram () 
	    {
            // Each template line ends with "\n", so a new program's Code always ends with a
            // newline after the closing brace.
            StringBuilder sb = new StringBuilder();
            sb.Append("/////////////////////////////////////////////////////////////"); sb.Append("\n");
            sb.Append(@"// C Language Program");sb.Append("\n");
            sb.Append(@"//");sb.Append("\n");
            sb.Append(@"//");sb.Append("\n");
            sb.Append("/////////////////////////////////////////////////////////////"); sb.Append("\n");
            sb.Append(@"main()");sb.Append("\n");
            sb.Append(@"{");sb.Append("\n");
            sb.Append(@"// Scriver il codice qui"); sb.Append("\n");
            sb.Append(@"}"); sb.Append("\n");
	        Code = sb.ToString();
	    }			
		
        /// <summary>
        /// Saves a program on it's default name
        /// </summary>
        public override void Save()
        {
            Save(FileName);
        }
        
        /// <summary>
        /// Saves the program on a filename
        /// </summary>
        public override void Save(string filename)
        {
            // FileMode.Create overwrites an existing file of the same name.
            FileStream fs = new FileStream(filename,FileMode.Create,FileAccess.Write);
            BinarySerializer ser = new BinarySerializer();
            ser.Serialize(fs,this);
            fs.Close();
        }

        /// <summary>
        /// Loads a program from a file
        /// </summary>
        public static CProgram Load(string filename)
        {
            CProgram p;
            using (FileStream fs = new FileStream(filename,FileMode.Open,FileAccess.Read))
            {
                BinarySerializer ser = new BinarySerializer();
                // The cast throws InvalidCastException if the file holds a different serialized
                // type.
                p = (CProgram)ser.Deserialize(fs);
            }
            return p;
        }  

        /// <summary>
        /// Determines if a program has been changed
        /// </summary>
        public override bool IsChanged()
        {
            CProgram p;
            // Errors from opening or deserializing are not caught here and reach the caller.
            using (FileStream fs = new FileStream(FileName,FileMode.OpenOrCreate,FileAccess.ReadWrite))
            {
                BinarySerializer ser = new BinarySerializer();
                p = (CProgram)ser.Deserialize(fs);
            }
            
            MemoryStream mspOld = new MemoryStream();
            MemoryStream mspNew = new MemoryStream();
            BinarySerializer ser2 = new BinarySerializer();
            
            // Both sides are serialized by the same serializer, so the comparison looks at what
            // the loaded copy and the current object each serialize to.
            ser2.Serialize(mspOld,p);
            ser2.Serialize(mspNew,this);                                                    

            mspOld.Position = 0;
            mspNew.Position = 0;
            
            // GetBuffer returns the stream's internal array, and the arrays stay usable after the
            // streams are closed below.
            byte[] BuffOld = mspOld.GetBuffer();
            byte[] BuffNew = mspNew.GetBuffer();
            
            mspOld.Close();
            mspNew.Close();
            
            // The length check comes first so that the index loop cannot run past the end of
            // BuffNew.
            if (BuffOld.Length != BuffNew.Length)
               return true;
                               
            for (int i=0;i < BuffOld.Length;i++)
                     if (BuffOld[i] != BuffNew[i])
                        return true;
            
                return false;            
        }
	}
}
