using System.Collections.Generic;
using SelriVo.IO.Drivers.Protocols;

namespace SelriVo.IO.OPCNet
{


    /// <summary>
    /// Cache item, all items with the same address, len, node, protocol and channelid will share the same
    /// cache element, this number of common elements is called references,
    /// Beside with each cache element is linked the list of OPCNetItems
    /// </summary>
    public class OPCNetCacheItem {

        //******************************************************************************
        //Internal members
        //******************************************************************************
        internal byte[] Primitivebuffer;                    //Buffer storing the UDT buffers
        /// <summary>
        /// Marks that new data arrived from the driver.
        /// </summary>
        internal bool Modified;                             //Set to True when the data is refreshed from the driver
        internal bool Created;                              //Set to True when the cache item is created
        internal bool Updated;                              //RequestToSend...
        internal int RequestID;                             //Request ID in cache (Task)
        /// <summary>
        /// Starts false for a new cache item.
        /// </summary>
        internal bool InvalidDataWaitingForNewInitialData;  
        
        internal List<OPCNetItem> OptimizedItems;           //List of opcnetitems that are using this cache

        public Quality Quality { get; internal set; }

        public bool ErrorMode { get; internal set; }        //Cache data error situation

        //******************************************************************************
        //Cache item value
        //******************************************************************************
        internal int References { get; set; }   //Counts the number of OPCNetItem clients using this component
        /// <summary>
        /// Starts at 0 together with References in the constructor.
        /// </summary>
        internal int ActiveReferences { get; set; }

        internal string ChannelID { get; set; } //Indice en la tabla de configuracion del Device
        internal int Len { get; set; }          //Longitud en UDTs en el buffer
        internal int Node { get; set; }         //Enter the node to include it within the key cache
        internal int Address { get; set; }      //Direccion dentro del DISPOSITIVO

        /// <summary>
        /// Last address covered by the cache item
        /// </summary>
        internal int EndAddress {
            // Inclusive end; for example Address 100 with Len 10 gives 109.
            get { return Address + Len - 1; }
            // Setting an end before Address still leaves Len at 1; for example Address 100 with
            // end 90 gives Len 1.
            set { Len = System.Math.Max(1, value - Address + 1); }
        }

        internal int UpdateRate { get; set; }

        internal System.DateTime TimeStamp { get; set; }

        internal Protocols Protocol { get; set; }
        
        public OPCNetCacheItem(OPCNetItem itm) {
            this.OptimizedItems = new List<OPCNetItem>();
            // The item that creates the cache element is its first user, but References starts at
            // 0 and is not counted up here.
            this.OptimizedItems.Add(itm);
            this.Node = itm.Node;
            this.Address = itm.Address;
            this.Len = itm.Len;
            this.UpdateRate = itm.CurrentUpdateRate;
            this.References = 0;
            this.Protocol = itm.Protocol;
            this.ChannelID = itm.ChannelID;
            this.InvalidDataWaitingForNewInitialData = false;
            this.ActiveReferences = 0;
            this.Quality = OPCNet.Quality.WaitingForInitialData;
            // The buffer size is Len units times the byte size of one unit for this protocol and
            // address, so Len and Protocol must be set first.
            this.Primitivebuffer = new byte[this.Len * SelriVo.IO.Drivers.Protocols.Protocol.ProtocolDataLen(this.Protocol, this.Address)];
        }

        /// <summary>
        /// Leaves every field unset, including OptimizedItems and Primitivebuffer.
        /// </summary>
        internal OPCNetCacheItem() {
        }

        public override string ToString() {
            // The address is printed as six hex digits, followed by length, channel,
            // references/active references and quality.
            return string.Format("{0:X6} {1} Ch:{2} {3}/{4} {5}", Address, Len, ChannelID, References, ActiveReferences, Quality);
        }

    }
}
