using System;
using System.Runtime.InteropServices;
using LorleLor.OPC;
using LorleLor.OPC.DA;
using LorleLor.OPC.Exceptions;

namespace SelriVo.OPC.DA
{
	//! Collection of OPCItem.
	public class OPCItems : System.Collections.CollectionBase
	{
		/// <summary>
		/// Every server call below first checks that m_OPCServer is not null and then asks
		/// m_OPCGroup for IOPCItemMgt, so both must be set at construction.
		/// </summary>
		private OPCServer	m_OPCServer = null;
		private OPCGroup	m_OPCGroup = null;
		internal OPCItems(OPCServer server, OPCGroup group)
		{ 
			m_OPCServer = server;
			m_OPCGroup = group;
		}
		
		//! Adds an OPCItem
		public HRESULT Add(OPCItem item)
		{
			HRESULT[] errors = new HRESULT[1];
			OPCItem [] items = new OPCItem[1];
			items[0] = item;
			// Delegates to the array overload with one element. If the server rejects the item,
			// the returned HRESULT says why and the item is not added to the list.
			Add(items,out errors);
			return errors[0];
		}
		//! Adds the items of the array to OPCItems
		public int Add(OPCItem [] items,out HRESULT[] Errors)
		{ 
			OpcRcw.Da.IOPCItemMgt mgt=null;
			int		iCounter =0 ;
			if (m_OPCServer != null)
			{ 
				if ((mgt = (OpcRcw.Da.IOPCItemMgt)m_OPCGroup.QueryInterface(Interfaces.IOPCITEMMGT)) != null)
				{ 
					// Definitions keep the same index as the items array, so results and errors at
					// index j belong to items[j].
					OpcRcw.Da.OPCITEMDEF [] arrItemDef = new OpcRcw.Da.OPCITEMDEF[items.Length];
					for (int j = 0; j < items.Length; j++)
					{ 
						arrItemDef[j].szItemID = items[j].ID;
						arrItemDef[j].szAccessPath ="";
						arrItemDef[j].hClient = items[j].ClientHandle;
						arrItemDef[j].vtRequestedDataType = (short)items[j].RequestedDataType;
						arrItemDef[j].dwBlobSize = 0;
						arrItemDef[j].pBlob = System.IntPtr.Zero;
						// The COM structure takes an int flag, so the bool is mapped to 1 or 0.
						arrItemDef[j].bActive = (items[j].m_Active==true) ? 1 : 0 ;
					}
					IntPtr pResults=default(IntPtr);	//! Results for each of the items.
					IntPtr pErrors=default(IntPtr);		//! Error for each of the items.
					OPCItemAttributes [] attributes;
					try
					{ 
						// Attributes are read only after AddItems so the enumerator already lists
						// the new items. Both calls sit in the try, so a COMException from either
						// becomes an OPCException.
						mgt.AddItems(items.Length,arrItemDef,out pResults,out pErrors);
						//! at this point we can take the other attributes
						attributes = Attributes();
					} 
					catch (System.Runtime.InteropServices.COMException e)
					{ 
						throw new OPCException(e.ErrorCode, m_OPCServer.Translate(e.ErrorCode));			// C'è stato un errore nell'eseguire una procedura
					}
					//! these are the results of the add operation
					OpcRcw.Da.OPCITEMRESULT [] results= new OpcRcw.Da.OPCITEMRESULT[items.Length];
					Errors = new HRESULT[items.Length]; 

					for (int j = 0; j < items.Length; j++)
					{ 
						// pErrors points to 32-bit HRESULTs, so entry j is at byte offset 4*j; for
						// example, j = 3 reads offset 12.
						Errors[j] = (HRESULT)Marshal.ReadInt32(pErrors,4*j);
						// pResults points to consecutive OPCITEMRESULT structures, so entry j
						// starts SizeOf(OPCITEMRESULT)*j bytes in; with size S, entry 2 is at
						// pResults + 2S.
						results[j] = (OpcRcw.Da.OPCITEMRESULT)Marshal.PtrToStructure(new IntPtr(pResults.ToInt64()+(long)Marshal.SizeOf(typeof(OpcRcw.Da.OPCITEMRESULT))*j),typeof(OpcRcw.Da.OPCITEMRESULT));
						if (Errors[j] == HRESULT.S_OK)
						{ 
							items[j].m_hServer = results[j].hServer;
							items[j].m_AccessRights = (AccessRights)results[j].dwAccessRights;
							items[j].m_CanonicalDataType = (System.Runtime.InteropServices.VarEnum)results[j].vtCanonicalDataType;
							//! we need to set a reference to the OPCItem group and server to which it has been added
							items[j].m_OPCGroup = m_OPCGroup;
							items[j].m_OPCServer = m_OPCServer;
							//! refer the added attributes with the item attributes
							for (int k = 0; k < attributes.Length; k++)
							{ 
								// Attributes are matched by server handle, not by index, so
								// enumeration order does not matter. If nothing matches, the EU
								// fields and requested type keep their previous values.
								if (attributes[k].HandleServer == items[j].m_hServer)
								{ 
									items[j].m_EUType = attributes[k].EUType;
									items[j].m_EUInfo = attributes[k].EUInfo;
									items[j].m_RequestedDataType = attributes[k].RequestedDataType;
									break;
								}
							}
							this.List.Add(items[j]);
							iCounter++;
						} 
					} 
					// The server allocates both result arrays, and the caller must free them with
					// CoTaskMem once every entry has been copied out.
					Marshal.FreeCoTaskMem(pResults);
					Marshal.FreeCoTaskMem(pErrors);
					return iCounter;
				}
				else 
					throw new OPCException(HRESULT.E_NOINTERFACE, "Interface IOPCItemMgt not supported.");
			}
			else 
				throw new OPCException(HRESULT.CONNECT_E_NOCONNECTION,"Server not connected.");
		}
		//! Retrieves an OPCItemAttributes array with a maximum of 300 items
		public OPCItemAttributes [] Attributes()
		{ 
			// Reset restarts the enumeration, and at most 300 entries come back; items past that
			// get no attribute match in Add.
			OpcEnumItemAttributes enumerator = CreateAttrEnumerator();
			enumerator.Reset();
			OPCItemAttributes [] attributes;
			enumerator.Next(300, out attributes);
			return attributes;
		}
        //! Creates an enumerator interface for interpreting all the OPCitems attributes
		private OpcEnumItemAttributes CreateAttrEnumerator()
		{
			if (m_OPCServer != null)
			{
				OpcRcw.Da.IOPCItemMgt mgt=null;
				if ((mgt = (OpcRcw.Da.IOPCItemMgt)m_OPCGroup.QueryInterface(Interfaces.IOPCITEMMGT)) != null)
				{
					Guid refid = typeof(OpcRcw.Da.IEnumOPCItemAttributes).GUID;
					object enumerator;
					try
					{
						mgt.CreateEnumerator(ref refid,out enumerator);
					} 
					catch (System.Runtime.InteropServices.COMException e)
					{
						throw new OPCException(e.ErrorCode, m_OPCServer.Translate(e.ErrorCode));
					}
					OpcRcw.Da.IEnumOPCItemAttributes e1 = (OpcRcw.Da.IEnumOPCItemAttributes)enumerator;
					enumerator = null;
					return new OpcEnumItemAttributes(e1);
				}
				else 
					throw new OPCException(HRESULT.E_NOINTERFACE,"Interface IOPCItemMgt not supported.");
	
			}
			else 
				throw new OPCException(HRESULT.CONNECT_E_NOCONNECTION,"Server not connected.");
		}
		//! Ask to the server if the items are valid
		public int Validate(OPCItem [] items,out HRESULT[] Errors)
		{ 
			// Same definitions as Add, but the server only checks them. Items are not added to the
			// list or bound to the group, and no EU information is fetched.
			OpcRcw.Da.IOPCItemMgt mgt=null;
			int		iCounter = 0;
			if (m_OPCServer != null)
			{ 
				if ((mgt = (OpcRcw.Da.IOPCItemMgt)m_OPCGroup.QueryInterface(Interfaces.IOPCITEMMGT)) != null)
				{ 
					OpcRcw.Da.OPCITEMDEF [] arrItemDef = new OpcRcw.Da.OPCITEMDEF[items.Length];
					for (int j = 0; j < items.Length; j++)
					{ 
						arrItemDef[j].szItemID = items[j].ID;
						arrItemDef[j].szAccessPath ="";
						arrItemDef[j].hClient = items[j].ClientHandle;
						arrItemDef[j].vtRequestedDataType = (short)items[j].RequestedDataType;
						arrItemDef[j].dwBlobSize = 0;
						arrItemDef[j].pBlob = System.IntPtr.Zero;
						arrItemDef[j].bActive = (items[j].m_Active==true) ? 1 : 0 ;
					}
					IntPtr pResults=default(IntPtr);	//! Results for each of the items.
					IntPtr pErrors=default(IntPtr);		//! Error for each of the items.
					try
					{ 
						// The 0 argument means no blob is requested back.
						mgt.ValidateItems(items.Length,arrItemDef, 0, out pResults,out pErrors);
					} 
					catch (System.Runtime.InteropServices.COMException e)
					{ 
						throw new OPCException(e.ErrorCode, m_OPCServer.Translate(e.ErrorCode));			// C'è stato un errore nell'eseguire una procedura
					}
					//! these are the results of the validate operation
					OpcRcw.Da.OPCITEMRESULT [] results= new OpcRcw.Da.OPCITEMRESULT[items.Length];
					Errors = new HRESULT[items.Length]; 

					for (int j = 0; j < items.Length; j++)
					{ 
						Errors[j] = (HRESULT)Marshal.ReadInt32(pErrors,4*j);
						results[j] = (OpcRcw.Da.OPCITEMRESULT)Marshal.PtrToStructure(new IntPtr(pResults.ToInt64()+(long)Marshal.SizeOf(typeof(OpcRcw.Da.OPCITEMRESULT))*j),typeof(OpcRcw.Da.OPCITEMRESULT));
						if (Errors[j] == HRESULT.S_OK)
						{ 
							items[j].m_hServer = results[j].hServer;
							items[j].m_AccessRights = (AccessRights)results[j].dwAccessRights;
							items[j].m_CanonicalDataType = (VarEnum)results[j].vtCanonicalDataType;
							iCounter++;
						} 
					} 
					// Both arrays are server-allocated and freed here, after the loop has read
					// every entry.
					Marshal.FreeCoTaskMem(pResults);
					Marshal.FreeCoTaskMem(pErrors);
					return iCounter; 
				}
				else 
					throw new OPCException(HRESULT.E_NOINTERFACE, "Interface IOPCItemMgt not supported.");
			}
			else 
				throw new OPCException(HRESULT.CONNECT_E_NOCONNECTION,"Server not connected.");
		}
		//! Removes an OPCItem from the collection
		public void Remove(OPCItem value)
		{ 
			// Removes only from the local list; the server is not called.
			this.List.Remove(value);
		}

		//! Removes all the items of the group with the same serverhandle
		public void Remove(int serverhandle)
		{
			// Only the first item with this server handle is removed. E_FAIL is thrown when none
			// matches.
			OPCItem item = null;
			foreach(OPCItem it in this.List)
			{
				if (it.ServerHandle == serverhandle)
				{
					item = it;
					break;
				}
			}
			if (item != null)
				this.List.Remove(item);
			else
				throw new OPCException(HRESULT.E_FAIL, "Handle del server non valido");
		}
		protected override void OnClear()
		{ 
			for (int j = 0; j < this.List.Count; j++)
			{ 
				this.RemoveAt(j);
			}
		}
		protected override void OnRemove(int index, object value)
		{
		}
		//! Get an OPCItem with its handle value
		public OPCItem GetByClientHandle(int handle)
		{
			// Linear scan; returns the first match, or null when no item has this client handle.
			OPCItem item = null;
			for (int j = 0; j < this.List.Count; j++)
			{ 
				if (((OPCItem)this.List[j]).ClientHandle == handle)
				{ 
					item = (OPCItem)this.List[j];
					break;
				}
			}
			return item;
		}
		//! Get an OPCItem with its handle value
		public OPCItem GetByServerHandle(int handle)
		{
			// Linear scan; returns the first match, or null. Listed items all passed AddItems, so
			// their server handles come from the server.
			OPCItem item = null;
			for (int j = 0; j < this.List.Count; j++)
			{ 
				if (((OPCItem)this.List[j]).ServerHandle == handle)
				{ 
					item = (OPCItem)this.List[j];
					break;
				}
			}
			return item;
		}
	}
}
