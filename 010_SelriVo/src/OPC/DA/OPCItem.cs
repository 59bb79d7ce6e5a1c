using System;
using System.Runtime.InteropServices;
using LorleLor.OPC;
using LorleLor.OPC.DA;
using LorleLor.OPC.Exceptions;

namespace SelriVo.OPC.DA
{
    //! Class OPC Item. Responsible for communicating to the group and sync/async read/write
    public class OPCItem
    {
    	/// <summary>
    	/// Shared by every OPCItem in the process. The first item gets 0x00080000, the next
    	/// 0x00080001, and so on.
    	/// </summary>
    	static private int g_handlescounter=0x00080000;	//! static member needed for items's handle unique number

    	//! it contains the name of the item
		private string			m_ID =		"";			// ItemID		(4) Esempio: Channel1.Device1.Tag1
		internal OpcRcw.Da.OPCEUTYPE		m_EUType;			// (2)
		internal object			m_EUInfo;			// (3)
		internal float			m_PercentDeadband;	// (5)
		internal OPCGroup		m_OPCGroup;			// Puntatore al gruppo di appartenenza
		internal OPCServer		m_OPCServer;		// Puntatore al server di appartenenza
		
		/// <summary>
		/// Set true in the constructor, so AddItems registers new items as active unless this is
		/// changed first.
		/// </summary>
		internal bool m_Active;						//! Active status of the item
		internal VarEnum m_CanonicalDataType;			//! Data type of the value in the device
		internal VarEnum m_RequestedDataType;			//! Client defined data type of the item.If is VT_EMPTY then the item is maintained in CanonicalDataType
		/// <summary>
		/// Stays 0 until Add or Validate succeeds for this item.
		/// </summary>
		internal int m_hServer;						//! Server item's handle
		internal int m_SamplingRate;				//! How often the server should read the item
		internal int m_hClient;						//! Client's item handle
		internal AccessRights m_AccessRights;		//! Item's access mode

		// Proprietà dell'item
		private object			m_DataValue;		//! DataValue of the item
		private short			m_Quality;			//! Quality of the value
		private System.DateTime m_Timestamp;		//! Time of the last read of the item

		//! initializes the id and the handle of the item
		public OPCItem(string ItemID)	//! Riceve il nome del tag come argomento (es: Channel1.Device1.Tag1)
		{
			m_ID = ItemID;
			// The handle is taken before the increment, so the counter always holds the handle for
			// the next item.
			m_hClient = g_handlescounter;
			m_AccessRights = AccessRights.OPC_READABLE;
			m_RequestedDataType = VarEnum.VT_EMPTY;
			m_CanonicalDataType = VarEnum.VT_EMPTY;
			m_Quality = 0x20;
			m_DataValue = 0;
			m_hServer = 0;
			m_Active=true;
			g_handlescounter++;
		}

		//! Reads in an asynchronous way
		public HRESULT ReadAsync(int transactionID,out int CancelID)
		{
			// m_OPCGroup is set only when OPCItems.Add accepts the item. Until then every read,
			// write and setter throws E_FAIL.
			if (m_OPCGroup != null)
			{
				OPCItem [] items = new OPCItem[1];
				HRESULT [] errors = new HRESULT[1];
				items[0] = this;
				// The item is wrapped in a one-element array for the group call, and only that
				// element's error is returned.
				m_OPCGroup.ReadAsync(items, transactionID,out CancelID, ref errors);//! Task delegated to the group
				return errors[0];
			}
			else
				throw new OPCException(HRESULT.E_FAIL, "Item is not connected to a group.");
		}
		//! Writes in an asynchronous way
		public HRESULT WriteAsync(object value,int transactionID,out int CancelID)
		{
			if (m_OPCGroup != null)
			{
				OPCItem [] items = new OPCItem[1];
				HRESULT [] errors = new HRESULT[1];
				object [] values = new object[1];
				items[0] = this;
				values[0] = value;
				m_OPCGroup.WriteAsync(items, values,transactionID,out CancelID, ref errors);//! Task delegated to the group
				return errors[0];
			}
			else
				throw new OPCException(HRESULT.E_FAIL, "Item is not connected to a group.");
		}

		//! Reads the item from the device, calls the group method 
		public HRESULT ReadSync()
		{
			if (m_OPCGroup != null)
			{
				OPCItem [] items = new OPCItem[1];
				HRESULT [] errors = new HRESULT[1];
				items[0] = this;
				// OPC_DS_DEVICE asks the server to read the device rather than its cache.
				m_OPCGroup.ReadSync(OpcRcw.Da.OPCDATASOURCE.OPC_DS_DEVICE,items,ref errors);//! Task delegated to the group
				return errors[0];
			}
			else
				throw new OPCException(HRESULT.E_FAIL, "Item is not connected to a group.");
		}
		//! Writes the value to the item, calls the group method 
		public HRESULT WriteSync(object value)
		{
			if (m_OPCGroup != null)
			{
				OPCItem [] items = new OPCItem[1];
				HRESULT [] errors = new HRESULT[1];
				object [] values = new object[1];
				values[0] = value;
				items[0] = this;
				m_OPCGroup.WriteSync(items,values,ref errors);//! Task delegated to the group
				return errors[0];
			}
			else
				throw new OPCException(HRESULT.E_FAIL, "Item is not connected to a group.");
		}
		//! Stores the value returned from the internal read 
		internal void internalFill(object datavalue,short quality,System.DateTime timestamp)
		{
			// Value, quality and timestamp are replaced together so they always describe the same
			// sample.
			m_DataValue = datavalue;
			m_Quality = quality;
			m_Timestamp = timestamp;
		}
		
		public System.Runtime.InteropServices.VarEnum DataType
		{
			get
			{
				// Zero is VT_EMPTY, meaning the server keeps the canonical type, so that type is
				// reported.
				if (m_RequestedDataType == VarEnum.VT_EMPTY)
					return m_CanonicalDataType;
				return m_RequestedDataType;
			}
		}
		//! Property used to set the datatype for the current item
		public VarEnum RequestedDataType
		{
			get
			{
				return m_RequestedDataType;
			}
			set
			{
				// Sends the new type to the group for this item's server handle.
				if (m_OPCGroup != null)
				{
					int [] serverhandles = new int[1];
					HRESULT [] pErrors = new HRESULT[1];
					VarEnum [] requesteddatatypes = new VarEnum[1];
					requesteddatatypes[0] = value;
					serverhandles[0] = m_hServer;
					m_OPCGroup.SetDataType(serverhandles,requesteddatatypes,ref pErrors);
				}
				else 
					throw new OPCException(HRESULT.E_FAIL, "Item is not connected to a group.");
			}
		}
		//! Returns the value read by the server
		public object DataValue
		{
			get
			{
				return m_DataValue;
			}
		}
		//! Gives the properties of the item
		public Property[] Properties
		{
			get
			{
				// m_OPCServer is set alongside m_OPCGroup in Add. The available property list is
				// fetched first, then filled with values by item ID.
				if (m_OPCGroup != null)
				{
					Property [] properties;
					m_OPCServer.GetAvailableProperties(m_ID, out properties);
					m_OPCServer.GetItemProperties(m_ID, ref properties);
					return properties;
				}
				else
					throw new OPCException(HRESULT.E_FAIL, "Item is not connected to a group.");
			}
		}
		/*! 
		 \brief It returns the property with the indicated id
		*/
		public bool GetProperty(int propertyID, ref Property property)
		{
			// Each call queries the server twice through Properties. property is left unchanged
			// when no ID matches and false is returned.
			Property [] props=Properties;
			for (int j = 0; j < props.Length; j++)
			{
				if (props[j].ID == propertyID)
				{
					property = props[j];
					return true;
				}
			}
			return false;
		}
		//! Gives the quality of the imem
		public short Quality
		{
			get
			{
				return m_Quality;
			}
		}
		//! Gives the timestamp when the item has been read
		public System.DateTime Timestamp
		{
			get
			{
				return m_Timestamp;
			}
		}
		//! Active status of the item
		public bool Active
		{
			get
			{
				return m_Active;
			}
			set
			{
				// Only the group call happens here, keyed by this item's server handle.
				if (m_OPCGroup != null)
				{
					int [] serverhandles = new int[1];
					HRESULT [] pErrors = new HRESULT[1];
					serverhandles[0] = m_hServer;
					m_OPCGroup.SetActive(serverhandles,value, ref pErrors);
				}
				else 
					throw new OPCException(HRESULT.E_FAIL, "Item is not connected to a group.");
			}
		}
		//! id property
		public string ID
		{
			get
			{
				return m_ID;
			}
		}
		//! Percent deadband. To keep the item less frequently updated from device.
		public float PercentDeadBand
		{
			get
			{
				if (m_OPCGroup != null)
				{
					int [] serverhandles = new int[1];
					float [] percentdeadbands = new float[1];
					HRESULT [] pErrors = new HRESULT[1];
					serverhandles[0] = m_hServer;
					m_OPCGroup.GetItemPercentDeadband(serverhandles,ref percentdeadbands,ref pErrors);
					return percentdeadbands[0];
				}
				else 
					throw new OPCException(HRESULT.E_FAIL, "Item is not connected to a group.");
			}
			set
			{
				if (m_OPCGroup != null)
				{
					int [] serverhandles = new int[1];
					float [] percentdeadbands = new float[1];
					HRESULT [] pErrors = new HRESULT[1];
					serverhandles[0] = m_hServer;
					percentdeadbands[0] = value;
					m_OPCGroup.SetItemPercentDeadband(serverhandles,percentdeadbands,ref pErrors);
				}
				else 
					throw new OPCException(HRESULT.E_FAIL, "Item is not connected to a group.");
			}
		}
		//! Client hanlde property 
		public int ClientHandle
		{
			get
			{
				return m_hClient;
			}
			set
			{
				// Sends the new client handle to the group for this item's server handle.
				if (m_OPCGroup != null)
				{
					int [] serverhandles = new int[1];
					HRESULT [] pErrors = new HRESULT[1];
					int [] clienthandles = new int[1];
					clienthandles[0]=value;
					serverhandles[0]=m_hServer;
					m_OPCGroup.SetClientHandles(serverhandles,clienthandles,ref pErrors);
				}
				else 
					throw new OPCException(HRESULT.E_FAIL, "Item is not connected to a group.");

			}
		}
		//! Server handle property 
		public int ServerHandle
		{
			get
			{
				return m_hServer;
			}
		}
		//! Item access modes
		public AccessRights AccessRights
		{
			get
			{
				return m_AccessRights;
			}
		}
		//! Canonical data type property
		public VarEnum CanonicalDataType
		{
			get
			{
				return m_CanonicalDataType;
			}
		}
		/*
		  ! Depending on the value of forced EUType is used to interpret the EUINFO array
		  
		  If OPC_NOENUM, EUInfo is empty
		  If OPC_ANALOG, EUInfo returns a variant array with values from low and high range
		  If OPC_ENUMERATED, EUInfo returns a variant array strings that represents item value in text 
		   format from lower to upper enumeration
		*/
		public object EUInfo
		{
			get
			{
				return m_EUInfo;
			}
		}
		//! Engineering units type property
		public OpcRcw.Da.OPCEUTYPE EUType
		{
			get
			{
				return m_EUType;
			}
		}
    }
}
