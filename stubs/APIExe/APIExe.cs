// Stand-in for APIExe.exe, the helper program that ConsignorAPIClass starts and drives over a
// named pipe. The real program and the shipping system behind it can't be had here, so this one
// is written from what the library sends and reads: it keeps its objects in memory, reads its
// locations, actors and products from APIExe.txt beside it, and posts the production view's
// events to the caller's window as Mono's X11 Windows Forms receives posted messages. The view
// itself is the host's and isn't drawn.
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.IO.Pipes;
using System.Runtime.InteropServices;
using System.Text;
using System.Threading;
using System.Threading.Tasks;
using static ConsignorAPIClassLib.ConsignorConst;

namespace APIExe
{
	internal class ApiObject
	{
		public int m_nHandle;
		public int m_nKind;
		public int m_nSubkind;
		public ApiObject m_oParent;
		public List<ApiObject> m_lstChildren = new List<ApiObject>();
		// Values as they were sent: text, numbers, decimals in 1/10000, dates packed.
		public Dictionary<int, string> m_mapProps = new Dictionary<int, string>();
	}

	internal class Product
	{
		public int m_nID;
		public int m_nConceptID;
		public string m_sName;
		public decimal m_dPrice;
		public string m_sCurrency;
	}

	internal class APIExeProgram
	{
		// The parameters of each request: n a number, s a string sent as "length;text".
		private static readonly Dictionary<string, string> m_mapParams = new Dictionary<string, string>
		{
			{ "initAPI", "" }, { "exitAPI", "" }, { "shutdownAPI", "" }, { "connectToServer", "" },
			{ "isBusy", "" }, { "getProcessID", "" }, { "log", "n" },
			{ "openProductionView", "nnn" }, { "loadInProductionView", "n" },
			{ "setProductionViewSizeAndPosition", "nnnn" }, { "closeProductionView", "" },
			{ "setFocusToFirstField", "" }, { "setFocusToLastField", "" }, { "setFocusToField", "nn" },
			{ "getChild", "nn" }, { "getChildById", "nnn" }, { "getChildByIndex", "nnn" },
			{ "getChildBySubkind", "nnn" }, { "addChild", "nnn" }, { "release", "n" },
			{ "getValueString", "nn" }, { "getValueBool", "nn" }, { "getValueInt32", "nn" },
			{ "getValueInt64", "nn" }, { "getValueDec", "nn" }, { "getValueDate", "nn" },
			{ "setValueString", "nns" }, { "setValueBool", "nnn" }, { "setValueInt32", "nnn" },
			{ "setValueInt64", "nnn" }, { "setValueDec", "nnn" }, { "setValueDate", "nnn" },
			{ "save", "n" }, { "submit", "n" }, { "validate", "n" }, { "calcPrice", "n" },
			{ "calcAllPrices", "n" }, { "productConceptIDtoDatabaseID", "nn" },
		};

		// The library sends these without waiting, so a reply would be read by the next call.
		private static readonly List<string> m_lstNoReply = new List<string>
		{
			"openProductionView", "loadInProductionView", "closeProductionView",
			"setFocusToFirstField", "setFocusToLastField", "submit",
		};

		// The property that holds the id of each object kind, for getChildById.
		private static readonly int[] m_anIdProps =
		{
			0, PROP_SHIPMENT_ID, PROP_ADDRESS_ID, PROP_AMOUNT_ID, PROP_LINE_ID, PROP_PACKAGE_ID,
			PROP_BATCH_ID, PROP_DOCUMENT_ID, PROP_PRODUCT_ID, PROP_SUBCARRIER_ID, PROP_CARRIER_ID,
			LINE_REFERENCE_ID, PACKAGE_REFERENCE_ID, PROP_SERVICE_ID, PROP_STACK_ID, PROP_ACTOR_ID,
			PROP_LOCATION_ID, PROP_STATUS_ID,
		};

		// The receiver's fields that validate requires.
		private static readonly Dictionary<int, string> m_mapReceiverFields = new Dictionary<int, string>
		{
			{ PROP_ADDRESS_NAME_1, "name 1" }, { PROP_ADDRESS_POSTCODE, "postcode" }, { PROP_ADDRESS_COUNTRY_ISO_A2, "country code" },
		};

		// One number in the range of registered window messages.
		private const int C_nEventMessageNumber = 0xC0DE;

		private ApiObject m_oApi = new ApiObject();
		private Dictionary<int, ApiObject> m_mapObjects = new Dictionary<int, ApiObject>();
		private List<Product> m_lstProducts = new List<Product>();
		private int m_nNextHandle = 1;
		private int m_nNextShipmentID = 1;
		private bool m_bLog = false;
		private bool m_bViewOpen = false;
		private uint m_nMsgWin = 0;
		private IntPtr m_pDisplay = IntPtr.Zero;
		private Task m_oPosting = Task.FromResult(0);

		[DllImport("libX11.so.6")]
		private static extern IntPtr XOpenDisplay(IntPtr pName);
		[DllImport("libX11.so.6")]
		private static extern IntPtr XInternAtom(IntPtr pDisplay, string sName, bool bOnlyIfExists);
		[DllImport("libX11.so.6")]
		private static extern int XSendEvent(IntPtr pDisplay, IntPtr nWindow, bool bPropagate, IntPtr nEventMask, long[] anEvent);
		[DllImport("libX11.so.6")]
		private static extern int XFlush(IntPtr pDisplay);

		// APIExe.exe [-R] <port>
		public static int Main(string[] args)
		{
			APIExeProgram oProgram = new APIExeProgram();
			// StartProcess puts a '\' before the file name, which Mono keeps in the path.
			oProgram.Load(Path.Combine(Path.GetDirectoryName(typeof(APIExeProgram).Assembly.Location.Replace('\\', '/')), "APIExe.txt"));

			using (NamedPipeServerStream oPipe = new NamedPipeServerStream("APIExe." + args[args.Length - 1], PipeDirection.InOut, 1))
			{
				oPipe.WaitForConnection();
				oProgram.Serve(oPipe);
			}
			oProgram.m_oPosting.Wait();
			return 0;
		}

		private void Load(string sFile)
		{
			m_mapObjects[0] = m_oApi;
			m_oApi.m_mapProps[PROP_API_CONNECTED] = "0";
			m_oApi.m_mapProps[PROP_API_EVENT_MESSAGE_NUMBER] = C_nEventMessageNumber.ToString();

			ApiObject oLocation = null;
			foreach (string sLine in File.ReadAllLines(sFile))
			{
				string[] asField = sLine.Split(';');
				if (asField[0] == "location")
				{
					oLocation = AddChild(m_oApi, OBJ_KIND_LOCATION, -1);
					oLocation.m_mapProps[PROP_LOCATION_ID] = asField[1];
					oLocation.m_mapProps[PROP_LOCATION_NAME] = asField[2];
				}
				else if (asField[0] == "actor")
				{
					ApiObject oActor = AddChild(oLocation, OBJ_KIND_ACTOR, -1);
					oActor.m_mapProps[PROP_ACTOR_ID] = asField[1];
					oActor.m_mapProps[PROP_ACTOR_NAME] = asField[2];
				}
				else if (asField[0] == "product")
				{
					m_lstProducts.Add(new Product
					{
						m_nID = Convert.ToInt32(asField[1]),
						m_nConceptID = Convert.ToInt32(asField[2]),
						m_sName = asField[3],
						m_dPrice = Convert.ToDecimal(asField[4], CultureInfo.InvariantCulture),
						m_sCurrency = asField[5],
					});
				}
			}
		}

		// Requests come without a terminator, and a request sent without waiting is followed at
		// once by the next, so the text read is split by the parameters of each request.
		private void Serve(Stream oPipe)
		{
			StreamReader oReader = new StreamReader(oPipe, Encoding.Default);
			char[] achBuffer = new char[4096];
			string sIn = "";

			while (true)
			{
				int nPos = 0;
				string sName;
				List<string> lstParams;

				while (TakeRequest(sIn, ref nPos, out sName, out lstParams))
				{
					string sRequest = sIn.Substring(0, nPos);
					sIn = sIn.Substring(nPos);
					nPos = 0;

					string sReply = Call(sName, lstParams);
					if (!m_lstNoReply.Contains(sName))
					{
						// In the system code page, as the library writes and reads.
						byte[] abReply = Encoding.Default.GetBytes(sReply);
						oPipe.Write(abReply, 0, abReply.Length);
						oPipe.Flush();
					}
					if (m_bLog)
						Console.WriteLine(sRequest + " -> " + sReply);
					if (sName == "shutdownAPI")
						return;
				}

				int nRead = oReader.Read(achBuffer, 0, achBuffer.Length);
				if (nRead == 0)
					return;
				sIn = sIn + new string(achBuffer, 0, nRead);
			}
		}

		// Takes one request from sIn at nPos, or returns false when a name or string is cut short.
		// A number ends at the first character that isn't a digit or '-'.
		private static bool TakeRequest(string sIn, ref int nPos, out string sName, out List<string> lstParams)
		{
			lstParams = new List<string>();
			sName = null;

			int nIndex = sIn.IndexOf(';', nPos);
			if (nIndex < 0)
				return false;
			sName = sIn.Substring(nPos, nIndex - nPos);
			nIndex++;

			string sParams;
			if (!m_mapParams.TryGetValue(sName, out sParams))
				sParams = "";

			foreach (char chParam in sParams)
			{
				if (lstParams.Count > 0)
					nIndex++;
				if (nIndex >= sIn.Length)
					return false;

				int nStart = nIndex;
				while (nIndex < sIn.Length && (Char.IsDigit(sIn[nIndex]) || sIn[nIndex] == '-'))
					nIndex++;
				string sNumber = sIn.Substring(nStart, nIndex - nStart);

				if (chParam == 's')
				{
					int nLength = Convert.ToInt32(sNumber);
					if (nIndex + 1 + nLength > sIn.Length)
						return false;
					lstParams.Add(sIn.Substring(nIndex + 1, nLength));
					nIndex = nIndex + 1 + nLength;
				}
				else
				{
					lstParams.Add(sNumber);
				}
			}

			nPos = nIndex;
			return true;
		}

		// Carries out one request; the reply is the status code, then the values.
		private string Call(string sName, List<string> lstParams)
		{
			switch (sName)
			{
				case "initAPI":
				case "exitAPI":
				case "shutdownAPI":
				case "setFocusToFirstField":
				case "setFocusToLastField":
					return "0";
				case "connectToServer":
					m_oApi.m_mapProps[PROP_API_CONNECTED] = "1";
					return "0";
				case "isBusy":
					// Every call is finished before its reply.
					return "0;0";
				case "getProcessID":
					return Process.GetCurrentProcess().Id.ToString();
				case "log":
					m_bLog = lstParams[0] == "1";
					return "0";
				case "closeProductionView":
					m_bViewOpen = false;
					return "0";
				case "openProductionView":
					m_nMsgWin = Convert.ToUInt32(lstParams[1]);
					m_bViewOpen = true;
					Post(EVENT_PRODUCTION_VIEW_OPENED);
					return "0";
				case "setProductionViewSizeAndPosition":
				case "setFocusToField":
					return m_bViewOpen ? "0" : ERR_PRODUCTIONVIEW_NOT_CREATED.ToString();
				case "productConceptIDtoDatabaseID":
					Product oProduct = m_lstProducts.Find(p => p.m_nConceptID.ToString() == lstParams[1]);
					return oProduct == null ? ERR_NO_PRODUCT.ToString() : "0;" + oProduct.m_nID;
			}

			ApiObject oObject;
			if (!m_mapParams.ContainsKey(sName))
				return ERR_NOT_IMPLEMENTED.ToString();
			if (!m_mapObjects.TryGetValue(Convert.ToInt32(lstParams[0]), out oObject))
				return ERR_NO_OBJECT.ToString();

			switch (sName)
			{
				case "loadInProductionView":
					if (oObject.m_nKind == OBJ_KIND_SHIPMENT)
						Post(EVENT_PRODUCTION_VIEW_SHIPMENT_LOADED);
					return "0";
				case "getChild":
				case "getChildById":
				case "getChildByIndex":
				case "getChildBySubkind":
				case "addChild":
					return Child(sName, oObject, Convert.ToInt32(lstParams[1]), lstParams.Count > 2 ? Convert.ToInt32(lstParams[2]) : 0);
				case "release":
					if (oObject.m_oParent != null)
					{
						oObject.m_oParent.m_lstChildren.Remove(oObject);
						Forget(oObject);
					}
					return "0";
				case "save":
					if (oObject.m_nKind == OBJ_KIND_SHIPMENT && !oObject.m_mapProps.ContainsKey(PROP_SHIPMENT_ID))
						oObject.m_mapProps[PROP_SHIPMENT_ID] = (m_nNextShipmentID++).ToString();
					return "0";
				case "submit":
					oObject.m_mapProps[PROP_SHIPMENT_IS_SUBMITTED] = "1";
					oObject.m_mapProps[PROP_SHIPMENT_SUBMIT_DATE] = DateTime.Now.ToString("yyyyMMddHHmmssfff");
					Post(EVENT_ASYNC_OPERATION_COMPLETED);
					return "0";
				case "validate":
					return "0;" + Validate(oObject).m_nHandle;
				case "calcPrice":
					return CalcPrice(oObject);
				case "calcAllPrices":
					return "0;" + CalcAllPrices(oObject).m_nHandle;
			}

			int nProp = Convert.ToInt32(lstParams[1]);
			if (sName.StartsWith("set"))
			{
				oObject.m_mapProps[nProp] = lstParams[2];
				return "0";
			}

			string sValue = GetValue(oObject, nProp);
			if (sValue == null)
				return ERR_NO_PROPERTY.ToString();
			if (sName == "getValueString")
				sValue = sValue.Length + ";" + sValue;
			return "0;" + sValue;
		}

		private string GetValue(ApiObject oObject, int nProp)
		{
			string sValue;
			if (nProp == PROP_API_LOCATIONS_COUNT)
				return oObject.m_lstChildren.FindAll(c => c.m_nKind == OBJ_KIND_LOCATION).Count.ToString();
			if (nProp == PROP_LOCATION_ACTORS_COUNT)
				return oObject.m_lstChildren.FindAll(c => c.m_nKind == OBJ_KIND_ACTOR).Count.ToString();
			return oObject.m_mapProps.TryGetValue(nProp, out sValue) ? sValue : null;
		}

		private string Child(string sName, ApiObject oParent, int nKind, int nValue)
		{
			if (nKind < OBJ_KIND_APP_API || nKind > OBJ_KIND_SHIPMENT_REFERENCE)
				return ERR_BAD_OBJECT_KIND.ToString();
			if (sName == "addChild")
				return "0;" + AddChild(oParent, nKind, nValue).m_nHandle;

			List<ApiObject> lstChildren = oParent.m_lstChildren.FindAll(c => c.m_nKind == nKind);
			ApiObject oChild = null;
			if (sName == "getChild" && lstChildren.Count > 0)
				oChild = lstChildren[0];
			else if (sName == "getChildBySubkind")
				oChild = lstChildren.Find(c => c.m_nSubkind == nValue);
			else if (sName == "getChildById" && nKind < m_anIdProps.Length)
				oChild = lstChildren.Find(c => GetValue(c, m_anIdProps[nKind]) == nValue.ToString());
			else if (sName == "getChildByIndex")
			{
				if (nValue < 0 || nValue >= lstChildren.Count)
					return ERR_BAD_OBJECT_INDEX.ToString();
				oChild = lstChildren[nValue];
			}

			return oChild == null ? ERR_NO_OBJECT.ToString() : "0;" + oChild.m_nHandle;
		}

		// A new shipment comes with its receiver and sender addresses.
		private ApiObject AddChild(ApiObject oParent, int nKind, int nSubkind)
		{
			ApiObject oChild = new ApiObject { m_nHandle = m_nNextHandle++, m_nKind = nKind, m_nSubkind = nSubkind, m_oParent = oParent };
			oParent.m_lstChildren.Add(oChild);
			m_mapObjects[oChild.m_nHandle] = oChild;

			if (nKind == OBJ_KIND_SHIPMENT)
			{
				AddChild(oChild, OBJ_KIND_ADDRESS, SUB_ADR_RECEIVER);
				AddChild(oChild, OBJ_KIND_ADDRESS, SUB_ADR_SENDER);
			}
			return oChild;
		}

		private void Forget(ApiObject oObject)
		{
			m_mapObjects.Remove(oObject.m_nHandle);
			oObject.m_lstChildren.ForEach(Forget);
		}

		private ApiObject Validate(ApiObject oShipment)
		{
			ApiObject oResult = AddChild(oShipment, OBJ_KIND_VALIDATION_RESULT, -1);
			ApiObject oReceiver = oShipment.m_lstChildren.Find(c => c.m_nKind == OBJ_KIND_ADDRESS && c.m_nSubkind == SUB_ADR_RECEIVER);

			Dictionary<int, string> mapMissing = new Dictionary<int, string>();
			foreach (KeyValuePair<int, string> oField in m_mapReceiverFields)
			{
				if (oReceiver == null || String.IsNullOrEmpty(GetValue(oReceiver, oField.Key)))
					mapMissing[oField.Key] = "The receiver's " + oField.Value + " is missing.";
			}
			if (!oShipment.m_lstChildren.Exists(c => c.m_nKind == OBJ_KIND_LINE))
				mapMissing[PROP_SHIPMENT_LINES_COUNT] = "The shipment has no lines.";

			foreach (KeyValuePair<int, string> oMissing in mapMissing)
			{
				ApiObject oError = AddChild(oResult, OBJ_KIND_VALIDATION_ERROR, -1);
				oError.m_mapProps[VALIDATION_ITEM_TEXT] = oMissing.Value;
				oError.m_mapProps[VALIDATION_ITEM_FIELD] = oMissing.Key.ToString();
			}
			oResult.m_mapProps[VALIDATION_RESULT_ERRORS_COUNT] = mapMissing.Count.ToString();
			oResult.m_mapProps[VALIDATION_RESULT_WARNINGS_COUNT] = "0";
			return oResult;
		}

		// The price of a product for a shipment is its price per package times the packages of
		// the shipment's lines, in units of 1/10000 as decimals travel.
		private string Price(Product oProduct, ApiObject oShipment)
		{
			int nPackages = 0;
			foreach (ApiObject oLine in oShipment.m_lstChildren.FindAll(c => c.m_nKind == OBJ_KIND_LINE))
				nPackages += Convert.ToInt32(GetValue(oLine, PROP_LINE_PACKAGES_COUNT) ?? "0");
			return Convert.ToInt64(oProduct.m_dPrice * nPackages * 10000).ToString();
		}

		private string CalcPrice(ApiObject oShipment)
		{
			string sID;
			Product oProduct = null;
			if (oShipment.m_mapProps.TryGetValue(PROP_SHIPMENT_PRODUCT_ID, out sID))
				oProduct = m_lstProducts.Find(p => p.m_nID.ToString() == sID);
			else if (oShipment.m_mapProps.TryGetValue(PROP_PRODUCT_CONCEPT_ID, out sID))
				oProduct = m_lstProducts.Find(p => p.m_nConceptID.ToString() == sID);
			if (oProduct == null)
				return ERR_NO_PRODUCT.ToString();

			ApiObject oAmount = oShipment.m_lstChildren.Find(c => c.m_nKind == OBJ_KIND_AMOUNT && c.m_nSubkind == SUB_AMT_CARRPRICE)
				?? AddChild(oShipment, OBJ_KIND_AMOUNT, SUB_AMT_CARRPRICE);
			oAmount.m_mapProps[PROP_AMOUNT_AMOUNT] = Price(oProduct, oShipment);
			oAmount.m_mapProps[PROP_AMOUNT_CURRENCY_CODE] = oProduct.m_sCurrency;
			return "0";
		}

		private ApiObject CalcAllPrices(ApiObject oShipment)
		{
			ApiObject oResult = AddChild(oShipment, OBJ_KIND_PRICECALC_RESULT, -1);
			foreach (Product oProduct in m_lstProducts)
			{
				ApiObject oItem = AddChild(oResult, OBJ_KIND_PRICECALC_ITEM, -1);
				oItem.m_mapProps[PRICECALC_ITEM_PRODUCT_ID] = oProduct.m_nID.ToString();
				oItem.m_mapProps[PRICECALC_ITEM_PRODUCT_NAME] = oProduct.m_sName;
				oItem.m_mapProps[PRICECALC_ITEM_CURRENCY_CODE] = oProduct.m_sCurrency;
				oItem.m_mapProps[PRICECALC_ITEM_PRICE_1] = Price(oProduct, oShipment);
			}
			oResult.m_mapProps[PRICECALC_RESULT_ITEMS_COUNT] = m_lstProducts.Count.ToString();
			return oResult;
		}

		// Posts an event to the window given to openProductionView a moment later, off the
		// request loop, as a real view takes its time: an X11 ClientMessage of the atom
		// "_SWF_PostMessageAtom" with the window, the message number, wParam and lParam, which
		// Mono's Windows Forms hands to that window's WndProc.
		private void Post(int nEvent)
		{
			uint nWindow = m_nMsgWin;
			if (nWindow == 0)
				return;

			m_oPosting = m_oPosting.ContinueWith(t =>
			{
				Thread.Sleep(100);
				if (m_pDisplay == IntPtr.Zero)
					m_pDisplay = XOpenDisplay(IntPtr.Zero);
				if (m_pDisplay == IntPtr.Zero)
					return;

				// XClientMessageEvent in an XEvent of 24 longs: type 33, window, message_type,
				// format 32, then data.l[0..3].
				long[] anEvent = new long[24];
				anEvent[0] = 33;
				anEvent[4] = nWindow;
				anEvent[5] = XInternAtom(m_pDisplay, "_SWF_PostMessageAtom", false).ToInt64();
				anEvent[6] = 32;
				anEvent[7] = nWindow;
				anEvent[8] = C_nEventMessageNumber;
				anEvent[9] = nEvent;
				XSendEvent(m_pDisplay, new IntPtr(nWindow), false, IntPtr.Zero, anEvent);
				XFlush(m_pDisplay);
			});
		}
	}
}
