/*
 * Loads key=value settings from a text file into the Symbols hashtable, keeping values as strings.
 * ReadFile clears earlier content and removes every space from each line. It then skips blank
 * lines and lines starting with ';', and splits the rest at the first '='.
 */
namespace LorleLor.Serialization
{
    using System.IO;
    using System.Collections;

    public class INIFile : System.IDisposable
    {
        // Variabili "interne"
        public Hashtable Symbols;	// Memorizzo simboli e valori

        public INIFile()
        {
            // Costruttore
            Symbols = new Hashtable();
        }

        public void Dispose()
        {
            Symbols.Clear();
        }

        public void ReadFile(string filename)
        {
            Symbols.Clear();

            FileStream fs = null;
            StreamReader sr = null;

            try
            {
                fs = new FileStream(filename, FileMode.Open);
                sr = new StreamReader(fs);

                string str = sr.ReadLine();
                while (str != null)
                {
                    // Corpo della funzione
                    string tmp = "";
                    string name, valore;
                    int pos;

                    // Spaces are removed anywhere in the line, so "max speed = 10 0" is stored as
                    // key maxspeed with value 100.
                    for (int i = 0; i < str.Length; i++)
                    {
                        if (str[i] != ' ')
                            tmp += str[i];
                    }

                    // Reading the next line before the skip test keeps continue from looping on
                    // the same line.
                    str = sr.ReadLine();

                    if (tmp == "" || tmp[0] == ';') continue;

                    pos = tmp.IndexOf('=');
                    if (pos >= 0)
                    {
                        name = tmp.Substring(0, pos).Trim(new char[] { '\t' });
                        valore = tmp.Substring(pos + 1, tmp.Length - pos - 1);
                        // For a repeated key only the first value is kept. Lines without '=', such
                        // as section headers, are ignored, so keys from every section share one
                        // table.
                        if (!Symbols.Contains(name))
                        {
                            Symbols.Add(name, valore);
                        }
                    }
                }
            }
            catch (System.Exception ex)
            {
                throw (ex);
            }
            finally
            {
                if (sr != null) sr.Close();
                if (fs != null) fs.Close();
            }
        }
    }
}
