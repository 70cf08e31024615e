/*
 * Runs the ConsignorAPIClass library against the APIExe helper program under xUnit. Each test
 * class derives from a base that starts a fresh helper on the class's own port in its constructor.
 * On disposal the base ends the session and waits for the helper's pipe socket to vanish, so the
 * next test on that port meets a new process holding only what it loaded from APIExe.txt. The
 * tests check return codes, handles and values that the helper keeps in memory, and several expect
 * numbers taken from that data file.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Threading;
using ConsignorAPIClassLib;
using Xunit;
using static ConsignorAPIClassLib.ConsignorConst;

namespace ConsignorAPIClassLib.Tests
{
	// Each test starts the APIExe stand-in built beside the tests through initAPI, on its class's port.
	public abstract class StandInTest : IDisposable
	{
		/// <summary>
		/// The helper executable and its APIExe.txt are taken from the test output folder.
		/// </summary>
		protected static readonly string m_sFolder = AppDomain.CurrentDomain.BaseDirectory;
		/// <summary>
		/// xUnit makes a new instance for each test, so each test gets its own library object and
		/// its own helper.
		/// </summary>
		protected ConsignorAPIClass m_oApi = new ConsignorAPIClass();
		private int m_nPort;

		protected StandInTest(int nPort)
		{
			m_nPort = nPort;
			// Given the port and folder, initAPI starts APIExe.exe from that folder; a nonzero
			// code fails the test before its body runs.
			Assert.Equal(0, m_oApi.initAPI(nPort, true, m_sFolder, false));
		}

		public void Dispose()
		{
			// exitAPI is tried even when the test has already ended the session; the IOException
			// branch covers a helper that has already closed its pipe.
			try
			{
				m_oApi.exitAPI();
			}
			catch (IOException)
			{
				// The stand-in has already gone after shutdownAPI.
			}
			// Without this wait, the next test's constructor could reach a helper on the same port
			// that is still shutting down.
			Assert.True(WaitForExit(m_nPort));
		}

		// The stand-in removes its pipe's socket when it ends.
		protected static bool WaitForExit(int nPort)
		{
			// On Unix, .NET keeps the pipe named "APIExe.<port>" as the socket
			// CoreFxPipe_APIExe.<port> in the temp folder.
			string sSocket = Path.Combine(Path.GetTempPath(), "CoreFxPipe_APIExe." + nPort);
			// Polls at most 500 times at 10 ms, about five seconds, and reports false if the
			// socket is still there after that.
			for (int i = 0; i < 500 && File.Exists(sSocket); i++)
				Thread.Sleep(10);
			return !File.Exists(sSocket);
		}
	}

	public class SessionTests : StandInTest
	{
		public SessionTests() : base(4101) { }

		[Fact]
		public void InitAPIOncePerSessionAndAgainAfterExitAPI()
		{
			// A second initAPI on a live session is refused with ERR_API_OBJECT_ALREADY_EXIST
			// instead of starting another helper.
			Assert.Equal(ERR_API_OBJECT_ALREADY_EXIST, m_oApi.initAPI(4101, true, m_sFolder, false));
			Assert.Equal(0, m_oApi.exitAPI());
			Assert.True(WaitForExit(4101));
			// Once exitAPI has run and the socket is gone, the same object can start a session
			// again; Dispose then ends this second one.
			Assert.Equal(0, m_oApi.initAPI(4101, true, m_sFolder, false));
			Assert.Equal(0, m_oApi.connectToServer());
		}

		[Fact]
		public void PortZeroConnectsToTheHelperRunningOn3333()
		{
			// The helper takes its port from its last argument, so this one listens on pipe
			// APIExe.3333 before initAPI(0) connects.
			Process.Start(Path.Combine(m_sFolder, "APIExe.exe"), "3333");
			ConsignorAPIClass oApi = new ConsignorAPIClass();
			// Dispose does not end this library object, so the test ends it itself and waits for
			// port 3333 to close.
			Assert.Equal(0, oApi.initAPI(0));
			Assert.Equal(0, oApi.exitAPI());
			Assert.True(WaitForExit(3333));
		}
	}

	public class CallTests : StandInTest
	{
		public CallTests() : base(4102) { }

		[Fact]
		public void ConnectLogBusyProcessIDAndShutdown()
		{
			bool bValue = false;
			Assert.Equal(0, m_oApi.connectToServer());
			// Handle 0 is the root API object; connectToServer set its connected flag to "1",
			// which reads back as true.
			Assert.Equal(0, m_oApi.getValueBool(0, PROP_API_CONNECTED, ref bValue));
			Assert.True(bValue);
			Assert.Equal(0, m_oApi.setLogging(true));
			// The helper answers isBusy with status 0 and value 0, because every request is
			// finished before its reply.
			Assert.Equal(0, m_oApi.isBusy(ref bValue));
			Assert.False(bValue);

			int nProcID = 0;
			Assert.Equal(0, m_oApi.getProcessID(ref nProcID));
			// /proc/<pid>/cmdline holds a process's command line, so this checks that the reported
			// ID belongs to the helper.
			Assert.Contains("APIExe.exe", File.ReadAllText("/proc/" + nProcID + "/cmdline"));

			// The helper stops serving after replying to shutdownAPI, which removes its socket;
			// Dispose's exitAPI then meets the closed pipe.
			m_oApi.shutdownAPI();
			Assert.True(WaitForExit(4102));
		}
	}

	public class ObjectTreeTests : StandInTest
	{
		public ObjectTreeTests() : base(4103) { }

		[Fact]
		public void ChildrenAreAddedFoundAndReleased()
		{
			int hShipment = 0, hReceiver = 0, hSender = 0, hLine = 0, hFound = 0;
			// Adding a shipment also adds its receiver address and then its sender address, which
			// the next two lookups find by subkind.
			Assert.Equal(0, m_oApi.addChild(ref hShipment, 0, OBJ_KIND_SHIPMENT, -1));
			Assert.Equal(0, m_oApi.getChildBySubkind(ref hReceiver, hShipment, OBJ_KIND_ADDRESS, SUB_ADR_RECEIVER));
			Assert.Equal(0, m_oApi.getChildBySubkind(ref hSender, hShipment, OBJ_KIND_ADDRESS, SUB_ADR_SENDER));
			Assert.NotEqual(hReceiver, hSender);
			// getChild returns the first child of the kind, which is the receiver because it was
			// added first.
			Assert.Equal(0, m_oApi.getChild(ref hFound, hShipment, OBJ_KIND_ADDRESS));
			Assert.Equal(hReceiver, hFound);

			Assert.Equal(0, m_oApi.addChild(ref hLine, hShipment, OBJ_KIND_LINE, -1));
			Assert.Equal(0, m_oApi.getChildByIndex(ref hFound, hShipment, OBJ_KIND_LINE, 0));
			Assert.Equal(hLine, hFound);
			// release detaches the line and drops its handle, so index 0 fails against a count of
			// 0 and the handle is no longer known.
			Assert.Equal(0, m_oApi.release(hLine));
			Assert.Equal(ERR_BAD_OBJECT_INDEX, m_oApi.getChildByIndex(ref hFound, hShipment, OBJ_KIND_LINE, 0));
			Assert.Equal(ERR_NO_OBJECT, m_oApi.setValueInt32(hLine, PROP_LINE_PACKAGES_COUNT, 1));
		}

		[Fact]
		public void LocationsAndActorsAreFoundById()
		{
			int hLocation = 0, hActor = 0, nCount = 0;
			string sName = "";
			// The count is worked out from the root's location children, so it reflects the two
			// locations in APIExe.txt.
			Assert.Equal(0, m_oApi.getValueInt32(0, PROP_API_LOCATIONS_COUNT, ref nCount));
			Assert.Equal(2, nCount);
			// getChildById compares each location's id property with 2; this name and actor 73
			// below come from the same file.
			Assert.Equal(0, m_oApi.getChildById(ref hLocation, 0, OBJ_KIND_LOCATION, 2));
			Assert.Equal(0, m_oApi.getValueString(hLocation, PROP_LOCATION_NAME, ref sName));
			Assert.Equal("Bergen", sName);
			Assert.Equal(0, m_oApi.getChildById(ref hActor, hLocation, OBJ_KIND_ACTOR, 73));
			Assert.Equal(0, m_oApi.getValueString(hActor, PROP_ACTOR_NAME, ref sName));
			Assert.Equal("VelroVik Vest", sName);
		}

		[Fact]
		public void FailedLookupsLeaveTheHandleAsItWas()
		{
			// 42 is a marker: every failing call below must leave the ref handle unchanged.
			int hFound = 42;
			Assert.Equal(ERR_NO_OBJECT, m_oApi.getChild(ref hFound, 9999, OBJ_KIND_LINE));
			// The test expects 4005 to lie outside the helper's range of object kinds, so addChild
			// fails before it creates anything.
			Assert.Equal(ERR_BAD_OBJECT_KIND, m_oApi.addChild(ref hFound, 0, 4005, 12));
			// With two locations the valid indexes are 0 and 1, so 2 is out of range.
			Assert.Equal(ERR_BAD_OBJECT_INDEX, m_oApi.getChildByIndex(ref hFound, 0, OBJ_KIND_LOCATION, 2));
			Assert.Equal(ERR_NO_OBJECT, m_oApi.getChildById(ref hFound, 0, OBJ_KIND_SHIPMENT, 77));
			Assert.Equal(ERR_NO_OBJECT, m_oApi.getChildBySubkind(ref hFound, 0, OBJ_KIND_SHIPMENT_REFERENCE, SUB_SHIPMENT_REFERENCE_PICKUP_START_DATETIME));
			Assert.Equal(42, hFound);
		}
	}

	public class ValueTests : StandInTest
	{
		public ValueTests() : base(4104) { }

		[Fact]
		public void EachKindOfValueRoundTrips()
		{
			int h = 0, nValue = 0;
			long nValue64 = 0;
			bool bValue = false;
			decimal dValue = 0;
			string sValue = "";
			DateTime dtSet = new DateTime(2026, 12, 16, 9, 5, 3, 7), dtValue = DateTime.MinValue;
			Assert.Equal(0, m_oApi.addChild(ref h, 0, OBJ_KIND_SHIPMENT, -1));

			// An unset property gives ERR_NO_PROPERTY and leaves the string as it was.
			Assert.Equal(ERR_NO_PROPERTY, m_oApi.getValueString(h, PROP_SHIPMENT_MESSAGE_TO_DRIVER, ref sValue));
			Assert.Equal("", sValue);
			// A reply longer than one read of the pipe comes back whole, and the next call reads its own.
			Assert.Equal(0, m_oApi.setValueString(h, PROP_SHIPMENT_MESSAGE_TO_DRIVER, new string('x', 5000)));
			Assert.Equal(0, m_oApi.getValueString(h, PROP_SHIPMENT_MESSAGE_TO_DRIVER, ref sValue));
			Assert.Equal(new string('x', 5000), sValue);

			// The ';' travels inside the length-prefixed string, so the helper does not treat it
			// as a separator.
			Assert.Equal(0, m_oApi.setValueString(h, PROP_SHIPMENT_MESSAGE_TO_DRIVER, "ÅLESUND; ring twice"));
			Assert.Equal(0, m_oApi.setValueBool(h, PROP_SHIPMENT_DANGEROUS, true));
			// The helper's number parsing accepts '-', so the negative value is kept.
			Assert.Equal(0, m_oApi.setValueInt32(h, PROP_SHIPMENT_WEIGHT_G, -1250));
			Assert.Equal(0, m_oApi.setValueInt64(h, PROP_SHIPMENT_VOLUME_MM3, 12345678901234));
			// Decimals travel in units of 1/10000, so this goes out as 12345678 and must come back
			// as exactly 1234.5678.
			Assert.Equal(0, m_oApi.setValueDec(h, PROP_AMOUNT_AMOUNT, 1234.5678m));
			// The helper stores the packed date as sent, so the round trip tests the library's
			// packing and unpacking, down to the 7 milliseconds.
			Assert.Equal(0, m_oApi.setValueDate(h, PROP_SHIPMENT_PICKUP_DATE, dtSet));

			Assert.Equal(0, m_oApi.getValueString(h, PROP_SHIPMENT_MESSAGE_TO_DRIVER, ref sValue));
			Assert.Equal("ÅLESUND; ring twice", sValue);
			Assert.Equal(0, m_oApi.getValueBool(h, PROP_SHIPMENT_DANGEROUS, ref bValue));
			Assert.True(bValue);
			Assert.Equal(0, m_oApi.getValueInt32(h, PROP_SHIPMENT_WEIGHT_G, ref nValue));
			Assert.Equal(-1250, nValue);
			Assert.Equal(0, m_oApi.getValueInt64(h, PROP_SHIPMENT_VOLUME_MM3, ref nValue64));
			Assert.Equal(12345678901234, nValue64);
			Assert.Equal(0, m_oApi.getValueDec(h, PROP_AMOUNT_AMOUNT, ref dValue));
			Assert.Equal(1234.5678m, dValue);
			Assert.Equal(0, m_oApi.getValueDate(h, PROP_SHIPMENT_PICKUP_DATE, ref dtValue));
			Assert.Equal(dtSet, dtValue);
		}
	}

	public class ShipmentTests : StandInTest
	{
		public ShipmentTests() : base(4105) { }

		/// <summary>
		/// Return codes are not checked here; every line gets the same package count, which the
		/// price tests multiply.
		/// </summary>
		private int AddShipment(int nLines, int nPackagesPerLine)
		{
			int hShipment = 0, hLine = 0;
			m_oApi.addChild(ref hShipment, 0, OBJ_KIND_SHIPMENT, -1);
			for (int i = 0; i < nLines; i++)
			{
				m_oApi.addChild(ref hLine, hShipment, OBJ_KIND_LINE, -1);
				m_oApi.setValueInt32(hLine, PROP_LINE_PACKAGES_COUNT, nPackagesPerLine);
			}
			return hShipment;
		}

		[Fact]
		public void SaveGivesIdsInOrderAndSubmitMarksTheShipment()
		{
			int hFirst = AddShipment(1, 1), hSecond = AddShipment(1, 1), hFound = 0, nID = 0;
			DateTime dtSubmitted = DateTime.MinValue;
			Assert.Equal(0, m_oApi.save(hFirst));
			Assert.Equal(0, m_oApi.save(hSecond));
			// save gives a shipment the next id only when it has none, so saving the first
			// shipment again keeps 1 and the second keeps 2.
			Assert.Equal(0, m_oApi.save(hFirst));
			Assert.Equal(0, m_oApi.getValueInt32(hFirst, PROP_SHIPMENT_ID, ref nID));
			Assert.Equal(1, nID);
			// On shipments, getChildById matches the id property that save set.
			Assert.Equal(0, m_oApi.getChildById(ref hFound, 0, OBJ_KIND_SHIPMENT, 2));
			Assert.Equal(hSecond, hFound);

			// The helper writes no reply to submit, so the following getValueDate reads its own
			// reply: the submit date stamped from the clock.
			Assert.Equal(0, m_oApi.submit(hSecond));
			Assert.Equal(0, m_oApi.getValueDate(hSecond, PROP_SHIPMENT_SUBMIT_DATE, ref dtSubmitted));
			Assert.Equal(DateTime.Today, dtSubmitted.Date);
		}

		[Fact]
		public void ValidateListsWhatIsMissing()
		{
			int hBare = AddShipment(0, 0), hFilled = AddShipment(1, 1), hReceiver = 0, hResult = 0, hError = 0, nCount = 0, nField = 0;
			string sText = "";
			// A bare shipment lacks all three required receiver fields and has no line, which
			// gives 4 errors.
			Assert.Equal(0, m_oApi.validate(ref hResult, hBare));
			Assert.Equal(0, m_oApi.getValueInt32(hResult, VALIDATION_RESULT_ERRORS_COUNT, ref nCount));
			Assert.Equal(4, nCount);
			// The three receiver checks are entered first, so the error at index 3 is the one for
			// missing lines, reported on PROP_SHIPMENT_LINES_COUNT.
			Assert.Equal(0, m_oApi.getChildByIndex(ref hError, hResult, OBJ_KIND_VALIDATION_ERROR, 3));
			Assert.Equal(0, m_oApi.getValueInt32(hError, VALIDATION_ITEM_FIELD, ref nField));
			Assert.Equal(PROP_SHIPMENT_LINES_COUNT, nField);
			Assert.Equal(0, m_oApi.getValueString(hError, VALIDATION_ITEM_TEXT, ref sText));
			Assert.Contains("no lines", sText);

			m_oApi.getChildBySubkind(ref hReceiver, hFilled, OBJ_KIND_ADDRESS, SUB_ADR_RECEIVER);
			m_oApi.setValueString(hReceiver, PROP_ADDRESS_NAME_1, "Kari Testperson");
			m_oApi.setValueString(hReceiver, PROP_ADDRESS_POSTCODE, "6005");
			m_oApi.setValueString(hReceiver, PROP_ADDRESS_COUNTRY_ISO_A2, "NO");
			// With name 1, postcode and country code set and one line present, nothing is missing.
			Assert.Equal(0, m_oApi.validate(ref hResult, hFilled));
			Assert.Equal(0, m_oApi.getValueInt32(hResult, VALIDATION_RESULT_ERRORS_COUNT, ref nCount));
			Assert.Equal(0, nCount);
		}

		[Fact]
		public void PricesComeFromTheProductAndThePackages()
		{
			int hByConcept = AddShipment(2, 3), hByID = AddShipment(1, 2), hUnknown = AddShipment(1, 1), hAmount = 0, hResult = 0, hItem = 0, nCount = 0;
			decimal dAmount = 0;
			string sCurrency = "";
			m_oApi.setValueInt32(hByConcept, PROP_PRODUCT_CONCEPT_ID, 1041);
			m_oApi.setValueInt32(hByID, PROP_SHIPMENT_PRODUCT_ID, 63);
			// The product id property is looked up before the concept id, and 1041 is no product's
			// database id, so this shipment has no product.
			m_oApi.setValueInt32(hUnknown, PROP_SHIPMENT_PRODUCT_ID, 1041);

			Assert.Equal(0, m_oApi.calcPrice(hByConcept));
			Assert.Equal(0, m_oApi.getChildBySubkind(ref hAmount, hByConcept, OBJ_KIND_AMOUNT, SUB_AMT_CARRPRICE));
			Assert.Equal(0, m_oApi.getValueDec(hAmount, PROP_AMOUNT_AMOUNT, ref dAmount));
			// Two lines of three packages make 6 packages, and 753 is 6 times 125.5 per package;
			// it travels as 7530000.
			Assert.Equal(753m, dAmount);
			Assert.Equal(0, m_oApi.getValueString(hAmount, PROP_AMOUNT_CURRENCY_CODE, ref sCurrency));
			Assert.Equal("NOK", sCurrency);
			Assert.Equal(0, m_oApi.calcPrice(hByID));
			Assert.Equal(0, m_oApi.getChildBySubkind(ref hAmount, hByID, OBJ_KIND_AMOUNT, SUB_AMT_CARRPRICE));
			Assert.Equal(0, m_oApi.getValueDec(hAmount, PROP_AMOUNT_AMOUNT, ref dAmount));
			// One line of two packages: 178 is 2 times 89.
			Assert.Equal(178m, dAmount);
			Assert.Equal(ERR_NO_PRODUCT, m_oApi.calcPrice(hUnknown));

			Assert.Equal(0, m_oApi.calcAllPrices(ref hResult, hByConcept));
			Assert.Equal(0, m_oApi.getValueInt32(hResult, PRICECALC_RESULT_ITEMS_COUNT, ref nCount));
			// calcAllPrices lists every product in APIExe.txt; the item at index 2, priced for the
			// same 6 packages, comes to 5100, which is 850 per package.
			Assert.Equal(3, nCount);
			Assert.Equal(0, m_oApi.getChildByIndex(ref hItem, hResult, OBJ_KIND_PRICECALC_ITEM, 2));
			Assert.Equal(0, m_oApi.getValueDec(hItem, PRICECALC_ITEM_PRICE_1, ref dAmount));
			Assert.Equal(5100m, dAmount);
		}

		[Fact]
		public void ProductConceptIDsMapToDatabaseIDs()
		{
			int nID = 7;
			// Concept 1041 maps to database id 2041; the helper matches on the concept id argument
			// alone.
			Assert.Equal(0, m_oApi.productConceptIDtoDatabaseID(64, 1041, ref nID));
			Assert.Equal(2041, nID);
			// 2041 is a database id, not a concept id, so the lookup fails and nID keeps its
			// earlier value.
			Assert.Equal(ERR_NO_PRODUCT, m_oApi.productConceptIDtoDatabaseID(64, 2041, ref nID));
			Assert.Equal(2041, nID);
		}
	}

	public class ProductionViewTests : StandInTest
	{
		public ProductionViewTests() : base(4106) { }

		[Fact]
		public void ViewCallsNeedAnOpenView()
		{
			// No view is open yet, so the helper refuses the calls that need one.
			Assert.Equal(ERR_PRODUCTIONVIEW_NOT_CREATED, m_oApi.setProductionViewSizeAndPosition(0, 0, 800, 600));
			Assert.Equal(ERR_PRODUCTIONVIEW_NOT_CREATED, m_oApi.setFocusToField(1, 2));

			// The helper writes no reply to open, close or the first and last field focus calls,
			// so their 0 comes from the library alone.
			Assert.Equal(0, m_oApi.openProductionView(0, 0, 0));
			Assert.Equal(0, m_oApi.setFocusToFirstField());
			Assert.Equal(0, m_oApi.setFocusToLastField());
			Assert.Equal(0, m_oApi.setProductionViewSizeAndPosition(0, 0, 800, 600));
			Assert.Equal(0, m_oApi.setFocusToField(1, 2));

			// Closing clears the helper's open-view flag, so view calls fail again.
			Assert.Equal(0, m_oApi.closeProductionView());
			Assert.Equal(ERR_PRODUCTIONVIEW_NOT_CREATED, m_oApi.setFocusToField(1, 2));
		}
	}
}
