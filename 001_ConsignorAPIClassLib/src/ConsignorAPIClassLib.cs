using System;
using System.IO;

using System.IO.Pipes;
using System.Text;


using System.Threading;
using System.Threading.Tasks;
using System.Diagnostics;


namespace ConsignorAPIClassLib
{
	/// <summary>
	/// Public façade whose one field, the helper, holds the pipe connection; it is null before
	/// initAPI and after exitAPI.
	/// </summary>
	public class ConsignorAPIClass
	{
		public ConsignorAPIClass()
		{
		}

		// Members --------------------------------------------------------------

			private ConsignorApiHelper m_ApiHelper;
	

		// Methods --------------------------------------------------------------

		public int initAPI(int nPort)
		{
			// Same as initAPI(nPort, true): the executable is started unless nPort is 0.
			return initAPI(nPort, true);
		}

		public int initAPI(int nPort, bool bStartAPIexe)
		{
			// An empty path makes StartProcess launch the bare name APIExe.exe, and false passes
			// no restart flag.
			return initAPI(nPort, bStartAPIexe, "", false);
		}

		/// <summary>
		/// Returns the server's initAPI result code, or ERR_API_OBJECT_ALREADY_EXIST when a helper
		/// is already set. For example, initAPI(0, true) uses port 3333 and starts nothing, because
		/// the start branch runs only for a nonzero port.
		/// </summary>
		public int initAPI(int nPort, bool bStartAPIexe, String sPath, bool bRestart)
		{
			String sParamIn		= "";
			String sParamOut	= "";

			if (m_ApiHelper == null)
			{
				m_ApiHelper = new ConsignorApiHelper();

				if (nPort == 0)
					nPort  = 3333;
				else
				{
					if (bStartAPIexe == true)
						m_ApiHelper.StartProcess(nPort, sPath, bRestart);
				}

				// The pipe name is built from the port alone, e.g. APIExe.3333.
				m_ApiHelper.Connect("127.0.0.1", nPort);
				// Sent synchronously so the server's result code for initAPI comes back as the
				// return value.
				return m_ApiHelper.CallApi("initAPI",	sParamIn, ref sParamOut, true);
			}
			else
			{
				// A second initAPI before exitAPI leaves the existing connection as it is and only
				// returns this code.
				return ConsignorConst.ERR_API_OBJECT_ALREADY_EXIST;
			}
		}

		/// <summary>
		/// Needs a prior initAPI; an exception from CallApi still propagates after the cleanup in
		/// the finally block.
		/// </summary>
		public int exitAPI()
		{
			String sParamOut = "";

			int nRet;
			try
			{
				nRet = m_ApiHelper.CallApi("exitAPI",	"", ref sParamOut, true);
			}
			finally
			{
				// The helper is dropped and the connection closed even when exitAPI fails or closing
				// a broken pipe throws, so initAPI can be called again afterwards.
				ConsignorApiHelper oApiHelper = m_ApiHelper;
				m_ApiHelper = null;
				oApiHelper.Disconnect();
			}

			return nRet;
		}

		public void shutdownAPI()
		{
			String sParamOut = "";
			// The result code is discarded, and the helper and connection are kept, unlike
			// exitAPI.
			m_ApiHelper.CallApi("shutdownAPI",	"", ref sParamOut, true);
		}

		public int connectToServer()
		{
			String sParamOut = "";

			int nRet = m_ApiHelper.CallApi("connectToServer",	"", ref sParamOut, true);
			return nRet;
		}

		/// <summary>
		/// bValue is written only when the result code is 0.
		/// </summary>
		public int isBusy(ref bool bValue)
		{
			String sParamIn		= "";
			String sParamOut	= "";

			int nRet = m_ApiHelper.CallApi("isBusy",	sParamIn, ref sParamOut, true);

			if (nRet==0)
			{
				// For a reply "0;1" the remainder is "1" and bValue becomes true; for a bare "0"
				// nothing follows the code, so bValue is false.
				if (sParamOut=="")
					bValue = false;
				else
					bValue = ConsignorApiHelper.GetParamBool(ref sParamOut);
			}

			return nRet;
		}

		public int getProcessID(ref int nProcID)
		{
			String sParamOut = "";
			// The first reply field, which CallApi returns as its result, is taken as the process
			// ID and the method returns 0 in every case, so a failed read shows up as
			// ERR_COMMUNICATION in nProcID.
			nProcID = m_ApiHelper.CallApi("getProcessID",	"", ref sParamOut, true);
			return 0;
		}

		// Settings

		public int setLogging(bool bEnable)
		{
			String sParamOut = "";

			String sParamIn = "";
			// Produces the request "log;1" or "log;0".
			ConsignorApiHelper.AddParamBool(ref sParamIn, bEnable);

			int nRet = m_ApiHelper.CallApi("log",	sParamIn, ref sParamOut, true);
			return nRet;
		}

		// Production view

		public int openProductionView(UInt32 hParent, UInt32 hMsgWin, int hObject)
		{
			String sParamOut = "";

			String sParamIn = "";
			// The handles go out as decimal text, e.g. "openProductionView;100;200;5".
			ConsignorApiHelper.AddParamUint(ref sParamIn, hParent);
			ConsignorApiHelper.AddParamUint(ref sParamIn, hMsgWin);
			ConsignorApiHelper.AddParamInt32(ref sParamIn, hObject);

			// bSync is false, so CallApi returns 0 as soon as the request is written and reads no
			// reply; errors from the server are not reported here.
			int nRet = m_ApiHelper.CallApi("openProductionView",	sParamIn, ref sParamOut, false);
			return nRet;
		}

		public int loadInProductionView(int hObject)
		{
			String sParamOut = "";

			String sParamIn = "";
			ConsignorApiHelper.AddParamInt32(ref sParamIn, hObject);

			// Asynchronous like openProductionView: the return value is 0 once the request is
			// written.
			int nRet = m_ApiHelper.CallApi("loadInProductionView",	sParamIn, ref sParamOut, false);
			return nRet;
		}

		public int setProductionViewSizeAndPosition(int nLeft, int nTop, int nWidth, int nHeight)
		{
			String sParamOut = "";

			String sParamIn = "";
			ConsignorApiHelper.AddParamInt32(ref sParamIn, nLeft);
			ConsignorApiHelper.AddParamInt32(ref sParamIn, nTop);
			ConsignorApiHelper.AddParamInt32(ref sParamIn, nWidth);
			ConsignorApiHelper.AddParamInt32(ref sParamIn, nHeight);

			// Unlike opening and loading, resizing waits for the server's result code.
			int nRet = m_ApiHelper.CallApi("setProductionViewSizeAndPosition",	sParamIn, ref sParamOut, true);
			return nRet;
		}

		public int closeProductionView()
		{
			String sParamOut = "";

			String sParamIn = "";
			// Asynchronous; returns 0 once written.
			int nRet = m_ApiHelper.CallApi("closeProductionView",	sParamIn, ref sParamOut, false);
			return nRet;
		}

		public int setFocusToFirstField()
		{
			String sParamOut = "";

			String sParamIn = "";
			int nRet = m_ApiHelper.CallApi("setFocusToFirstField",	sParamIn, ref sParamOut, false);
			return nRet;
		}

		public int setFocusToLastField()
		{
			String sParamOut = "";

			String sParamIn = "";
			int nRet = m_ApiHelper.CallApi("setFocusToLastField",	sParamIn, ref sParamOut, false);
			return nRet;
		}

		public int setFocusToField(int nGroupID, int nFieldID)
		{
			String sParamOut = "";

			String sParamIn = "";
			ConsignorApiHelper.AddParamInt32(ref sParamIn, nGroupID);
			ConsignorApiHelper.AddParamInt32(ref sParamIn, nFieldID);


			// Synchronous, unlike the other two focus calls.
			int nRet = m_ApiHelper.CallApi("setFocusToField",	sParamIn, ref sParamOut, true);
			return nRet;
		}


		// Hierarchie

		public int getChild(ref int pObject, int hParent, int nChildKind)
		{
			String sParamOut = "";

			String sParamIn = "";
			ConsignorApiHelper.AddParamInt32(ref sParamIn, hParent);
			ConsignorApiHelper.AddParamInt32(ref sParamIn, nChildKind);

			// Sends "getChild;hParent;nChildKind"; a reply such as "0;17" gives result 0 and
			// handle 17.
			int nRet = m_ApiHelper.CallApi("getChild",	sParamIn, ref sParamOut, true);

			// pObject is written only on code 0, otherwise it keeps the caller's value; the same
			// holds for the other child lookups below.
			if (nRet == 0)
			{
				pObject = ConsignorApiHelper.GetParamInt32(ref sParamOut);
			}

			return nRet;
		}

		public int getChildById(ref int pObject, int hParent, int nChildKind, int nID)
		{
			String sParamOut = "";

			String sParamIn = "";
			ConsignorApiHelper.AddParamInt32(ref sParamIn, hParent);
			ConsignorApiHelper.AddParamInt32(ref sParamIn, nChildKind);
			ConsignorApiHelper.AddParamInt32(ref sParamIn, nID);

			// Same reply handling as getChild, with the ID as a third request field.
			int nRet = m_ApiHelper.CallApi("getChildById",	sParamIn, ref sParamOut, true);

			if (nRet == 0)
			{
				pObject = ConsignorApiHelper.GetParamInt32(ref sParamOut);
			}

			return nRet;
		}

		public int getChildByIndex(ref int pObject, int hParent, int nChildKind, int nIndex)
		{
			String sParamOut = "";

			String sParamIn = "";
			ConsignorApiHelper.AddParamInt32(ref sParamIn, hParent);
			ConsignorApiHelper.AddParamInt32(ref sParamIn, nChildKind);
			ConsignorApiHelper.AddParamInt32(ref sParamIn, nIndex);

			// Same reply handling as getChild, with the index as a third request field.
			int nRet = m_ApiHelper.CallApi("getChildByIndex",	sParamIn, ref sParamOut, true);

			if (nRet == 0)
			{
				pObject = ConsignorApiHelper.GetParamInt32(ref sParamOut);
			}

			return nRet;
		}

		public int getChildBySubkind(ref int pObject, int hParent, int nChildKind, int nSubkind)
		{
			String sParamOut = "";

			String sParamIn = "";
			ConsignorApiHelper.AddParamInt32(ref sParamIn, hParent);
			ConsignorApiHelper.AddParamInt32(ref sParamIn, nChildKind);
			ConsignorApiHelper.AddParamInt32(ref sParamIn, nSubkind);

			int nRet = m_ApiHelper.CallApi("getChildBySubkind",	sParamIn, ref sParamOut, true);

			if (nRet == 0)
			{
				pObject = ConsignorApiHelper.GetParamInt32(ref sParamOut);
			}

			return nRet;
		}

		public int addChild(ref int pObject, int hParent, int nChildKind, int nSubkind)
		{
			String sParamOut = "";

			String sParamIn = "";
			ConsignorApiHelper.AddParamInt32(ref sParamIn, hParent);
			ConsignorApiHelper.AddParamInt32(ref sParamIn, nChildKind);
			ConsignorApiHelper.AddParamInt32(ref sParamIn, nSubkind);

			// The new child's handle comes back after the code.
			int nRet = m_ApiHelper.CallApi("addChild",	sParamIn, ref sParamOut, true);

			if (nRet == 0)
			{
				pObject = ConsignorApiHelper.GetParamInt32(ref sParamOut);
			}

			return nRet;
		}

		public int release(int hObject)
		{
			String sParamOut = "";

			String sParamIn = "";
			ConsignorApiHelper.AddParamInt32(ref sParamIn, hObject);
			// Only the result code is used from the reply.
			int nRet = m_ApiHelper.CallApi("release",	sParamIn, ref sParamOut, true);
			return nRet;
		}

		// Generic value handling

		public int getValueString(int hObject, int eProp, ref String sValue)
		{
			String sParamOut = "";

			String sParamIn = "";
			ConsignorApiHelper.AddParamInt32(ref sParamIn, hObject);
			ConsignorApiHelper.AddParamInt32(ref sParamIn, eProp);

			int nRet = m_ApiHelper.CallApi("getValueString",	sParamIn, ref sParamOut, true);

			if (nRet == 0)
			{
				// GetParamString reads a length field, then that many characters: a remainder
				// "5;Hello" yields "Hello".
				sValue = ConsignorApiHelper.GetParamString(ref sParamOut);
			}

			return nRet;
		}

		public int getValueBool(int hObject, int eProp, ref bool bValue)
		{
			String sParamOut = "";

			String sParamIn = "";
			ConsignorApiHelper.AddParamInt32(ref sParamIn, hObject);
			ConsignorApiHelper.AddParamInt32(ref sParamIn, eProp);

			int nRet = m_ApiHelper.CallApi("getValueBool",	sParamIn, ref sParamOut, true);

			if (nRet == 0)
			{
				// Only a field of exactly 1 reads as true.
				bValue = ConsignorApiHelper.GetParamBool(ref sParamOut);
			}

			return nRet;
		}

		public int getValueInt32(int hObject, int eProp, ref int nValue)
		{
			String sParamOut = "";

			String sParamIn = "";
			ConsignorApiHelper.AddParamInt32(ref sParamIn, hObject);
			ConsignorApiHelper.AddParamInt32(ref sParamIn, eProp);

			int nRet = m_ApiHelper.CallApi("getValueInt32",	sParamIn, ref sParamOut, true);

			if (nRet == 0)
			{
				nValue = ConsignorApiHelper.GetParamInt32(ref sParamOut);
			}

			return nRet;
		}

		public int getValueInt64(int hObject, int eProp, ref Int64 nValue)
		{
			String sParamOut = "";

			String sParamIn = "";
			ConsignorApiHelper.AddParamInt32(ref sParamIn, hObject);
			ConsignorApiHelper.AddParamInt32(ref sParamIn, eProp);

			int nRet = m_ApiHelper.CallApi("getValueInt64",	sParamIn, ref sParamOut, true);

			if (nRet == 0)
			{
				// The value is parsed as a long, so it may exceed the Int32 range.
				nValue = ConsignorApiHelper.GetParamInt64(ref sParamOut);
			}

			return nRet;
		}

		public int getValueDec(int hObject, int eProp, ref decimal dValue)
		{
			String sParamOut = "";

			String sParamIn = "";
			ConsignorApiHelper.AddParamInt32(ref sParamIn, hObject);
			ConsignorApiHelper.AddParamInt32(ref sParamIn, eProp);

			int nRet = m_ApiHelper.CallApi("getValueDec",	sParamIn, ref sParamOut, true);

			if (nRet == 0)
			{
				// The wire value is the decimal times 10000, so "12345" becomes 1.2345.
				dValue = ConsignorApiHelper.GetParamDecimal(ref sParamOut);
			}

			return nRet;
		}


		public int setValueDate(int hObject, int eProp, DateTime dtValue)
		{
			String sParamOut = "";
			String sParamIn = "";
			Int64 nTmp = 0;

			ConsignorApiHelper.AddParamInt32(ref sParamIn, hObject);
			ConsignorApiHelper.AddParamInt32(ref sParamIn, eProp);

			// The date is packed into one long by the ConsignorConst multipliers and sent as a
			// plain integer field.
			ConsignorApiHelper.SetParamDateTime(dtValue, ref nTmp);
			ConsignorApiHelper.AddParamInt64(ref sParamIn, nTmp);

			int nRet = m_ApiHelper.CallApi("setValueDate",	sParamIn, ref sParamOut, true);

			return nRet;
		}


		public int getValueDate(int hObject, int eProp, ref DateTime dtValue)
		{
			String sParamOut = "";
			
			String sParamIn = "";
			ConsignorApiHelper.AddParamInt32(ref sParamIn, hObject);
			ConsignorApiHelper.AddParamInt32(ref sParamIn, eProp);

			int nRet = m_ApiHelper.CallApi("getValueDate",	sParamIn, ref sParamOut, true);

			if (nRet == 0)
			{
				// Unpacks the same long layout; an invalid date in the reply throws from the
				// DateTime constructor.
				dtValue = ConsignorApiHelper.GetParamDateTime(ref sParamOut);
			}

			return nRet;
		}

		public int setValueString(int hObject, int eProp, String sValue)
		{
			int nRet = -1002;
			String sParamOut = "";
			String sParamIn = "";
			
			ConsignorApiHelper.AddParamInt32(ref sParamIn, hObject);
			ConsignorApiHelper.AddParamInt32(ref sParamIn, eProp);
			// The length goes before the text, so setValueString(5, 3, "abc") writes
			// "setValueString;5;3;3;abc", and the text may itself contain ';'. A null sValue
			// throws here, before the try.
			ConsignorApiHelper.AddParamString(ref sParamIn, sValue);

			// Unlike the other calls, any exception from the pipe call is turned into
			// ERR_COMMUNICATION instead of propagating.
			try
			{
				nRet = m_ApiHelper.CallApi("setValueString",	sParamIn, ref sParamOut, true);
			}
			catch
			{
				nRet = ConsignorConst.ERR_COMMUNICATION;
			}

			return nRet;
		}

		public int setValueBool(int hObject, int eProp, bool bValue)
		{
			String sParamOut = "";
			String sParamIn = "";
			
			ConsignorApiHelper.AddParamInt32(ref sParamIn, hObject);
			ConsignorApiHelper.AddParamInt32(ref sParamIn, eProp);

			// Sent as 1 or 0.
			ConsignorApiHelper.AddParamBool(ref sParamIn, bValue);

			int nRet = m_ApiHelper.CallApi("setValueBool",	sParamIn, ref sParamOut, true);

			return nRet;
		}

		public int setValueInt32(int hObject, int eProp, int nValue)
		{
			String sParamOut = "";

			String sParamIn = "";
			ConsignorApiHelper.AddParamInt32(ref sParamIn, hObject);
			ConsignorApiHelper.AddParamInt32(ref sParamIn, eProp);

			ConsignorApiHelper.AddParamInt32(ref sParamIn, nValue);

			int nRet = m_ApiHelper.CallApi("setValueInt32",	sParamIn, ref sParamOut, true);

			return nRet;
		}

		public int setValueInt64(int hObject, int eProp, Int64 nValue)
		{
			String sParamOut = "";
			String sParamIn = "";
			
			ConsignorApiHelper.AddParamInt32(ref sParamIn, hObject);
			ConsignorApiHelper.AddParamInt32(ref sParamIn, eProp);

			// Written as plain decimal text, full 64-bit range.
			ConsignorApiHelper.AddParamInt64(ref sParamIn, nValue);

			int nRet = m_ApiHelper.CallApi("setValueInt64",	sParamIn, ref sParamOut, true);

			return nRet;
		}

		public int setValueDec(int hObject, int eProp, decimal dValue)
		{
			String sParamOut = "";

			String sParamIn = "";
			ConsignorApiHelper.AddParamInt32(ref sParamIn, hObject);
			ConsignorApiHelper.AddParamInt32(ref sParamIn, eProp);

			// Scaled by 10000 and converted to a long, so 1.2345 goes out as 12345 and extra
			// digits are rounded, e.g. 1.23456 to 12346.
			ConsignorApiHelper.AddParamDecimal(ref sParamIn, dValue);

			int nRet = m_ApiHelper.CallApi("setValueDec",	sParamIn, ref sParamOut, true);

			return nRet;
		}

		public int save(int hObject)
		{
			String sParamOut = "";

			String sParamIn = "";
			ConsignorApiHelper.AddParamInt32(ref sParamIn, hObject);
			
			// Only the result code is used from the reply.
			int nRet = m_ApiHelper.CallApi("save",	sParamIn, ref sParamOut, true);
			return nRet;
		}

		public int submit(int hObject)
		{
			String sParamOut = "";

			String sParamIn = "";
			ConsignorApiHelper.AddParamInt32(ref sParamIn, hObject);
			
			// Asynchronous: returns 0 once the request is written.
			int nRet = m_ApiHelper.CallApi("submit",	sParamIn, ref sParamOut, false);
			return nRet;
		}

		public int validate(ref int pObject, int hObject)
		{
			String sParamOut = "";

			String sParamIn = "";
			ConsignorApiHelper.AddParamInt32(ref sParamIn, hObject);

			// On code 0 the handle after the code is returned through pObject.
			int nRet = m_ApiHelper.CallApi("validate",	sParamIn, ref sParamOut, true);

			if (nRet == 0)
			{
				pObject = ConsignorApiHelper.GetParamInt32(ref sParamOut);
			}

			return nRet;
		}

		public int calcPrice(int hObject)
		{
			String sParamOut = "";

			String sParamIn = "";
			ConsignorApiHelper.AddParamInt32(ref sParamIn, hObject);
			
			// Only the result code is used from the reply.
			int nRet = m_ApiHelper.CallApi("calcPrice",	sParamIn, ref sParamOut, true);
			return nRet;
		}

		public int calcAllPrices(ref int pObject, int hObject)
		{
			String sParamOut = "";

			String sParamIn = "";
			ConsignorApiHelper.AddParamInt32(ref sParamIn, hObject);
			
			// On code 0 the handle after the code is returned through pObject.
			int nRet = m_ApiHelper.CallApi("calcAllPrices",	sParamIn, ref sParamOut, true);

			if (nRet == 0)
			{
				pObject = ConsignorApiHelper.GetParamInt32(ref sParamOut);
			}

			return nRet;
		}


		public int productConceptIDtoDatabaseID(int nActorID, int nProductConceptID, ref int nValue)
		{
			String sParamOut = "";

			String sParamIn = "";
			ConsignorApiHelper.AddParamInt32(ref sParamIn, nActorID);
			ConsignorApiHelper.AddParamInt32(ref sParamIn, nProductConceptID);
			
			// Sends the actor ID and the concept ID; on code 0 the mapped ID is returned in
			// nValue.
			int nRet = m_ApiHelper.CallApi("productConceptIDtoDatabaseID",	sParamIn, ref sParamOut, true);

			if (nRet == 0)
			{
				nValue = ConsignorApiHelper.GetParamInt32(ref sParamOut);
			}

			return nRet;
		}


	}

	// ------------------------------------------------
	// Klasse: ApiHelper
	// ------------------------------------------------
	//
	// Public interface:
	//		Connect()
	//		CallApi()
	//      StartProcess()
	//
	// ------------------------------------------------


	internal class ConsignorApiHelper
	{
		public ConsignorApiHelper()
		{
		}

		// Members -----------------------------------------

		private Process m_process	= null;

		/// <summary>
		/// The pipe name is this prefix plus the port, the same port that StartProcess passes on
		/// the executable's command line.
		/// </summary>
		private const string C_sPipeNamePrefix = "APIExe.";
		private NamedPipeClientStream m_oPipe = null;
        /// <summary>
        /// Writes requests as text onto the pipe.
        /// </summary>
        private StreamWriter m_oPipeWriter = null;
		// A read still waiting when a reply ended at the end of a read. It takes the start of the
		// next reply.
		private Task<int> m_oPendingRead = null;
		/// <summary>
		/// Owned by the pending read; its bytes are valid only after that task completes, which
		/// CallApi waits for before copying.
		/// </summary>
		private byte[] m_achPendingRead = new byte[4096];

		// Methods -----------------------------------------

		public bool Connect(string p_sServer, int p_nPort)
		{
			// Any exception while creating or connecting the pipe makes this return false instead
			// of throwing.
			try
			{
                string pipeName = C_sPipeNamePrefix + p_nPort.ToString();

				// Connects on the local machine; Asynchronous is needed for the ReadAsync calls in
				// CallApi.
				m_oPipe = new NamedPipeClientStream(".", pipeName, PipeDirection.InOut, PipeOptions.Asynchronous );
				// The same encoding that CallApi uses to decode replies.
				m_oPipeWriter = new StreamWriter(m_oPipe, Encoding.Default);

				// Without a timeout this waits until the server pipe exists.
				m_oPipe.Connect();
				// Each Write is flushed at once; otherwise the request could stay in the writer's
				// buffer while CallApi blocks reading the reply.
				m_oPipeWriter.AutoFlush = true;
			}
			catch (Exception)
			{
				return false;
			}

		return true;
		}

		public void Disconnect()
		{
			// Closing the StreamWriter also closes the pipe under it, so the second Close finds it
			// already closed.
			m_oPipeWriter.Close();
			m_oPipe.Close();
		}


		/// <summary>
		/// Static, so calls through every helper instance are serialized, and each request is
		/// paired with reading its own reply.
		/// </summary>
		private static object oSyncRoot = new object(); 

		// Aufruf der EXE-funktion
		public int CallApi(string funcname, string paramIn, ref string paramOut, bool bSync)
		{
			lock (oSyncRoot)
			{
			// The request is the name, ';', then the parameters; with none it ends in ';', e.g.
			// "exitAPI;".
			String s = funcname + ";" + paramIn;
			m_oPipeWriter.Write(s);

			if (bSync == true)
			{

				// 4096 bytes are allocated but each read asks for at most 4095.
				byte[] achBuffer = new byte[4096];
				int nReadCount;

				// One read takes at most 4095 bytes. A longer reply is read on below.
				if (m_oPendingRead != null)
				{
					// Result blocks until the read left over from the previous call finishes; its
					// bytes become the start of this reply.
					nReadCount = m_oPendingRead.Result;
					Array.Copy(m_achPendingRead, achBuffer, nReadCount);
					m_oPendingRead = null;
				}
				else
					nReadCount = m_oPipe.Read(achBuffer, 0, 4095);

				// A zero count is read again every 10 ms for up to 5 seconds before the call gives
				// up.
				if (nReadCount == 0)
				{
					DateTime dtStop = System.DateTime.Now.AddSeconds(5);

					do 
					{
						Thread.Sleep(10);
						nReadCount = m_oPipe.Read(achBuffer, 0, 4095);
					}
					while (nReadCount == 0 && System.DateTime.Now < dtStop);
				}

				// A read that fills its 4095 bytes may leave the rest of the reply in the pipe, so
				// reads go on while the rest comes within 100 ms. The reply has no end mark.
				for (int nLast = nReadCount; nLast == 4095; nReadCount += nLast)
				{
					// If the read does not finish within 100 ms it stays in m_oPendingRead, and
					// the next synchronous call collects it.
					m_oPendingRead = m_oPipe.ReadAsync(m_achPendingRead, 0, 4095);
					if (!m_oPendingRead.Wait(100))
						break;
					nLast = m_oPendingRead.Result;
					m_oPendingRead = null;
					// Example: reads of 4095 and then 1000 bytes grow the buffer to 5095, and the
					// loop step makes nReadCount 5095; the loop stops because 1000 is not 4095.
					Array.Resize(ref achBuffer, nReadCount + nLast);
					Array.Copy(m_achPendingRead, 0, achBuffer, nReadCount, nLast);
				}

				if (nReadCount > 0)
				{
					string sRet;

					// The reply is decoded with Encoding.Default, the way the writer encodes requests.
					sRet = Encoding.Default.GetString(achBuffer, 0, nReadCount);

					// These three characters are removed wherever they occur in the reply, inside
					// string values too.
					sRet = sRet.Replace("\x10","");
					sRet = sRet.Replace("\x13","");
					sRet = sRet.Replace("\0","");

					paramOut = sRet;

					int nRet;

					try 
					{
						// Removes the result code from paramOut so callers parse only the rest:
						// reply "0;17" returns 0 and leaves "17". A non-numeric first field gives
						// ERR_COMMUNICATION.
						nRet = GetParamInt32(ref paramOut);
					}
					catch
					{
						nRet = ConsignorConst.ERR_COMMUNICATION;
					}

					return nRet;
				}
				else
				{
					// No bytes arrived even after the 5-second retry.
					return ConsignorConst.ERR_COMMUNICATION;
				}
			}
			else
			{
				return 0;
			}
			}
		}

		// ApiExe starten
		public bool StartProcess(int nPort, string sPath, bool bRestart)
		{
			String sExeName = "APIExe.exe";

			if (sPath != "")
			{
				// A path "C:\Tools" or "C:\Tools\" both yield "C:\Tools\APIExe.exe".
				if (sPath.EndsWith(@"\"))
				{
					sExeName = sPath + sExeName;
				}
				else
				{
					sExeName = sPath + '\\' + sExeName;
				}
			}

			// The port is the only argument; with restart it becomes "-R 3333".
			String sCmdPara = nPort.ToString();

			if (bRestart == true)
			{
				sCmdPara = "-R " + sCmdPara;
			}

            try
            {
                // The handle is kept in m_process; any start failure returns false.
                m_process = Process.Start(sExeName, sCmdPara);
            }
            catch (System.Exception)
            {
                return false;
            }
            
			return true;
		}
		

		// -------------------------------
		// Parameter packen
		// -------------------------------

		protected static void AddDelim(ref string sparamString) 
		{
			// The separator goes only between fields, so the first field has no leading ';'.
			if (sparamString.Length > 0) 
			{
				sparamString = sparamString + ';';
			}
		}

		public static void AddParamUint(ref string sparamString, uint nValue) 
		{
			AddDelim(ref sparamString);
			// Written as unsigned decimal text.
			sparamString = sparamString + nValue.ToString();
		}


		public static void AddParamInt32(ref string sparamString, int nValue) 
		{
			AddDelim(ref sparamString);
			sparamString = sparamString + nValue.ToString();
		}

		public static void AddParamInt64(ref string sparamString, long nValue) 
		{
			AddDelim(ref sparamString);
			sparamString = sparamString + nValue.ToString();
		}

		public static void AddParamBool(ref string sparamString, bool bValue) 
		{
			AddDelim(ref sparamString);

			// Booleans go out as a single 1 or 0.
			if (bValue == true)
				sparamString = sparamString + '1';
			else
				sparamString = sparamString + '0';
		}

		public static void AddParamDecimal(ref string sparamString, decimal dValue) 
		{
			AddDelim(ref sparamString);

			// Four decimal places are kept by scaling, and Convert.ToInt64 rounds to nearest with
			// ties to even; GetParamDecimal divides by the same factor.
			long nValue = Convert.ToInt64(dValue * 10000);
			sparamString = sparamString + nValue.ToString();
		}

		public static void AddParamString(ref string sparamString, String sValue) 
		{
			// The length is the string's character count, written as its own field ahead of the
			// text.
			AddParamInt32(ref sparamString, sValue.Length);
			
			AddDelim(ref sparamString);
			sparamString = sparamString + sValue;
		}

		// -------------------------------
		// Parameter entpacken
		// -------------------------------

		public static string GetNextParam(ref string sparamString) 
		{
			String sRetValue = "";
			
		// Takes the text up to the first ';' and leaves the rest: "0;17" returns "0" and leaves
		// "17", while "17" without ';' returns all of it and leaves "".
		int nPos = sparamString.IndexOf(';');

			if (nPos > -1)
			{
				sRetValue = sparamString.Substring(0, nPos);

				if (nPos == sparamString.Length)
				{
					sparamString = "";
				}
				else
				{
                    // A trailing ';' as in "5;" leaves an empty remainder.
                    sparamString = sparamString.Substring(nPos + 1, sparamString.Length - nPos - 1);
				}
			}
			else
			{
				sRetValue = sparamString;
				sparamString = "";
			}

			return sRetValue;
		}

		public static int GetParamInt32(ref string sparamString) 
		{
			String tmpString = GetNextParam(ref sparamString);
			// An empty or non-numeric field throws FormatException; CallApi catches this only for
			// the result code.
			return Convert.ToInt32(tmpString);
		}


		public static long GetParamInt64(ref string sparamString) 
		{
			String tmpString = GetNextParam(ref sparamString);
			return Convert.ToInt64(tmpString);
		}

		public static bool GetParamBool(ref string sparamString) 
		{
			int nValue = GetParamInt32(ref sparamString);

			// Any value other than 1, such as 0 or 2, is false.
			if (nValue == 1)
				return true;
			else
				return false;
		}

		public static String GetParamString(ref string sparamString) 
		{
			String sRetValue = "";

			String tmpString = GetNextParam(ref sparamString);
			int nPos = Convert.ToInt32(tmpString);

		    // Takes exactly the announced number of characters, so ';' inside the text is kept; a
		    // length longer than the remainder throws.
		    sRetValue = sparamString.Substring(0, nPos);

            if (nPos == sparamString.Length) 
			{
				sparamString = "";
			} 
			else 
			{
                // Skips the one character after the text, the separator before the next field.
                sparamString = sparamString.Substring(nPos + 1, sparamString.Length - nPos - 1);
			}

			return sRetValue;
		}


		public static decimal GetParamDecimal(ref string sparamString) 
		{
			String tmpString = GetNextParam(ref sparamString);

			decimal dRetValue = Convert.ToDecimal(tmpString);

			// Undoes the 10000 scaling of AddParamDecimal: "12345" gives 1.2345.
			return dRetValue / 10000;
		}


	public static void SetParamDateTime(DateTime dtValue, ref Int64 nValue) 
	{
			long nHelp;

			// Each component is multiplied by its ConsignorConst multiplier and the products are
			// summed; milliseconds are added unscaled, and GetParamDateTime relies on the same
			// multipliers.
			nHelp = dtValue.Year * ConsignorConst.CnYearMultiplier;
			nHelp = nHelp + dtValue.Month * ConsignorConst.CnMonthMultiplier;
			nHelp = nHelp + dtValue.Day * ConsignorConst.CnDayMultiplier;
			nHelp = nHelp + dtValue.Hour * ConsignorConst.CnHourMultiplier;
			nHelp = nHelp + dtValue.Minute * ConsignorConst.CnMinuteMultiplier;
			nHelp = nHelp + dtValue.Second * ConsignorConst.CnSecondMultiplier;
			nHelp = nHelp + dtValue.Millisecond;

			nValue = nHelp;
	}


	public static DateTime GetParamDateTime(ref string sparamString)
	{
			String tmpString = GetNextParam(ref sparamString);

			long lHelp;

			lHelp = Convert.ToInt64(tmpString);

			long lYear, lMonth, lDay, lHours, lMin, lSec, lMilli;

			// Each later component is recovered by subtracting the higher ones, dividing by its
			// multiplier and taking the remainder modulo that multiplier.
			lYear = (lHelp / ConsignorConst.CnYearMultiplier) % ConsignorConst.CnYearMultiplier;
			lMonth = ((lHelp - lYear * ConsignorConst.CnYearMultiplier) / ConsignorConst.CnMonthMultiplier) % ConsignorConst.CnMonthMultiplier;
			lDay = ((lHelp - lYear * ConsignorConst.CnYearMultiplier - lMonth * ConsignorConst.CnMonthMultiplier) / ConsignorConst.CnDayMultiplier) % ConsignorConst.CnDayMultiplier;
			lHours = ((lHelp - lYear * ConsignorConst.CnYearMultiplier - lMonth * ConsignorConst.CnMonthMultiplier - lDay * ConsignorConst.CnDayMultiplier) / ConsignorConst.CnHourMultiplier) % ConsignorConst.CnHourMultiplier;
			lMin  = ((lHelp - lYear * ConsignorConst.CnYearMultiplier - lMonth * ConsignorConst.CnMonthMultiplier - lDay * ConsignorConst.CnDayMultiplier - lHours * ConsignorConst.CnHourMultiplier) / ConsignorConst.CnMinuteMultiplier) % ConsignorConst.CnMinuteMultiplier;
			lSec = ((lHelp - lYear * ConsignorConst.CnYearMultiplier - lMonth * ConsignorConst.CnMonthMultiplier - lDay * ConsignorConst.CnDayMultiplier - lHours * ConsignorConst.CnHourMultiplier - lMin * ConsignorConst.CnMinuteMultiplier) / ConsignorConst.CnSecondMultiplier) % ConsignorConst.CnSecondMultiplier;
			lMilli = (lHelp - lYear * ConsignorConst.CnYearMultiplier - lMonth * ConsignorConst.CnMonthMultiplier - lDay * ConsignorConst.CnDayMultiplier - lHours * ConsignorConst.CnHourMultiplier - lMin * ConsignorConst.CnMinuteMultiplier - lSec * ConsignorConst.CnSecondMultiplier) % ConsignorConst.CnSecondMultiplier;

			// The DateTime constructor throws for components out of range, e.g. month 0, and the
			// result has kind Unspecified.
			DateTime dtRetValue = new DateTime(Convert.ToInt32(lYear), Convert.ToInt32(lMonth), Convert.ToInt32(lDay), Convert.ToInt32(lHours), Convert.ToInt32(lMin), Convert.ToInt32(lSec), Convert.ToInt32(lMilli));

			return dtRetValue;
	}

}


}
