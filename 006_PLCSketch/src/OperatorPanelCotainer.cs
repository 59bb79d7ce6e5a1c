/*
 * Reads and writes a list of OperatorPanel objects as one binary file through LorleLor's
 * BinarySerializer, wrapped in an OperatorPanelCotainer whose untyped ArrayList is the serialized
 * field. Save copies the caller's list into a new container and serializes it. Load deserializes
 * the container, finishes each panel with its two CompleteDeserialize calls and returns the panels
 * as a typed list. Both close the stream in finally, so the file is released even when an
 * exception is thrown.
 */
using System;
using System.Collections.Generic;
using LorleLor.Serialization;
using System.Collections;
using System.IO;

namespace PLCSketch
{
    [FileVersion("CFG_V01")]
    public class OperatorPanelCotainer
    {
        /// <summary>
        /// Untyped, so every element must be an OperatorPanel: Load's foreach casts each one and
        /// would throw InvalidCastException on anything else.
        /// </summary>
        [BinSerializable(0)]
        public ArrayList Panels;

        [BinSerializable(1)]
        public string ReservedString1;
        [BinSerializable(2)]
        public string ReservedString2;
        [BinSerializable(3)]
        public string ReservedString3;
        [BinSerializable(4)]
        public int ReservedInt1 = 0;
        [BinSerializable(5)]
        public int ReservedInt2 = 0;
        [BinSerializable(6)]
        public int ReservedInt3 = 0;
        [BinSerializable(10)]
        public bool ReservedBool1 = false;
        [BinSerializable(11)]
        public bool ReservedBool2 = false;
        [BinSerializable(12)]
        public bool ReservedBool3 = false;

        // this is a container for different operator panels
        public OperatorPanelCotainer()
        {
            Panels = new ArrayList();
            ReservedString1 = "";
            ReservedString2 = "";
            ReservedString3 = "";
        }

        /// <summary>
        /// Open requires the file to exist, so a missing file goes through the catch and is rethrown.
        /// </summary>
        internal static List<OperatorPanel> Load(string panelsFile)
        {
            List<OperatorPanel> list = new List<OperatorPanel>();
            FileStream fs = null;
            try
            {
                fs = new FileStream(panelsFile, FileMode.Open, FileAccess.Read);
                // The cast assumes the file's root object is a container; a file holding another
                // type fails here, and the exception is rethrown.
                OperatorPanelCotainer container = (OperatorPanelCotainer)new BinarySerializer().Deserialize(fs);
                foreach (OperatorPanel panel in container.Panels)
                {
                    // Each panel gets its own Root and RootToDownload after deserialization and is
                    // added to the list only after both calls; an empty Panels yields an empty
                    // list.
                    panel.CompleteDeserialize(panel.Root);
                    panel.CompleteDeserialize2(panel.RootToDownload);

                    list.Add(panel);
                }
                fs.Close();
                return list;
            }
            catch (Exception ex)
            {
                throw ex;
            }
            finally
            {
                if (fs != null)
                    fs.Close();
            }
        }

        /// <summary>
        /// Save rethrows any error, so callers can tell a failed write from a successful one.
        /// </summary>
        internal static void Save(string filename, List<OperatorPanel> panels)
        {
            FileStream fs = null;
            OperatorPanelCotainer container = new OperatorPanelCotainer();
            // Runs before the try, so a null panels list throws before any file is created or
            // truncated.
            foreach (OperatorPanel panel in panels)
            {
                container.Panels.Add(panel);
            }

            try
            {
                // Create truncates an existing file, so no stale bytes remain after shorter content.
                fs = new FileStream(filename, FileMode.Create, FileAccess.ReadWrite);

                BinarySerializer serializer = new BinarySerializer();
                serializer.Serialize(fs, container);
                return;
            }
            catch
            {
                throw;
            }
            finally
            {
                if (fs != null)
                    fs.Close();
            }
        }
    }
}
