''' <summary>
''' Clicks through Mainform with the APIExe stand-in built beside the tests, which InitAPI starts
''' on the app's port 1900. The tests share that port, so they run one after the other.
''' </summary>
Public Class MainformTests

    ''' <summary>
    ''' Path of the socket file behind the helper's pipe for port 1900. The tests use its presence
    ''' as their only sign that the helper process is still running.
    ''' </summary>
    Private Shared ReadOnly s_sSocket As String = Path.Combine(Path.GetTempPath(), "CoreFxPipe_APIExe.1900")

    Private Function OpenMainform() As Mainform
        Dim oForm As New Mainform()
        oForm.Show()
        ' The window paints before the first click, as it does for its user.
        Application.DoEvents()
        ' Pointing the shared path at the test output folder is what lets InitAPI find and start
        ' the helper that is built beside the tests.
        Find(Of CheckBox)(oForm, "chkSharedPath").Checked = True
        Find(Of TextBox)(oForm, "txtPath").Text = AppDomain.CurrentDomain.BaseDirectory
        Return oForm
    End Function

    ''' <summary>
    ''' Closing the window ends the session; the stand-in removes its pipe's socket when it ends.
    ''' </summary>
    Private Function CloseMainform(oForm As Mainform) As Boolean
        ' A form that has already been disposed is not closed again, because Close on a disposed
        ' form would throw.
        If Not oForm.IsDisposed Then oForm.Close()
        ' Only the last test asserts this result; the other tests ignore it and use it only to
        ' wait for the helper to end.
        Return StandInEnded()
    End Function

    Private Function StandInEnded() As Boolean
        ' Returns True as soon as the socket file is gone. Otherwise it gives up after 500 checks
        ' 10 ms apart, about five seconds, and returns False.
        For i = 1 To 500
            If Not File.Exists(s_sSocket) Then Return True
            System.Threading.Thread.Sleep(10)
        Next
        Return False
    End Function

    Private Function Find(Of T As Control)(oForm As Mainform, sName As String) As T
        ' With searchAllChildren set to True, nested containers are searched too. Index 0 throws
        ' if no control has the name, and DirectCast throws if the control is of another type.
        Return DirectCast(oForm.Controls.Find(sName, True)(0), T)
    End Function

    Private Sub Click(oForm As Mainform, sName As String)
        Find(Of Button)(oForm, sName).PerformClick()
    End Sub

    Private Function Lines(oForm As Mainform) As List(Of String)
        ' Every status item is cast to String, so an item of any other type would make Cast throw.
        Return Find(Of ListBox)(oForm, "lvStatus").Items.Cast(Of String)().ToList()
    End Function

    Private Function Count(oForm As Mainform, sStart As String) As Integer
        ' Matching is by prefix, so lines that differ only in a trailing elapsed time are counted
        ' together.
        Return Lines(oForm).Where(Function(s) s.StartsWith(sStart)).Count()
    End Function

    ''' <summary>
    ''' Pumps messages until lvStatus holds nLines lines that start with sStart, so the events that
    ''' the stand-in posts reach WndProc.
    ''' </summary>
    Private Function WaitFor(oForm As Mainform, sStart As String, Optional nLines As Integer = 1) As Boolean
        ' Uses the same five-second budget as StandInEnded. The test is >= rather than =, so extra
        ' matching lines still pass; with nLines 2 it returns once a second matching line appears.
        For i = 1 To 500
            Application.DoEvents()
            If Count(oForm, sStart) >= nLines Then Return True
            System.Threading.Thread.Sleep(10)
        Next
        Return False
    End Function

    Private Function Field(oForm As Mainform, sName As String) As Object
        ' A renamed or missing field makes GetField return Nothing, so GetValue then throws a
        ' NullReferenceException.
        Return GetType(Mainform).GetField(sName, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(oForm)
    End Function

    Private Function Api(oForm As Mainform) As ConsignorAPIClass
        ' Returns the form's own API object, so calls made through it work in the same session and
        ' on the same handles the form created.
        Return DirectCast(Field(oForm, "m_ConsignorAPI"), ConsignorAPIClass)
    End Function

    <Fact>
    Public Sub PriceCheckBoxesEnableTheirBoxes()
        Dim oForm As Mainform = OpenMainform()
        Try
            Assert.True(oForm.Visible)
            ' Each row is checked and then cleared, so both the enabling and the disabling of the
            ' amount and currency boxes are tested.
            For Each sRow In {"Price1", "Price2", "FixedPrice", "Cod"}
                Dim oCheck As CheckBox = Find(Of CheckBox)(oForm, "chk" & sRow)
                oCheck.Checked = True
                Assert.True(Find(Of TextBox)(oForm, "tb" & sRow).Enabled)
                Assert.True(Find(Of TextBox)(oForm, "tb" & sRow & "Currency").Enabled)
                oCheck.Checked = False
                Assert.False(Find(Of TextBox)(oForm, "tb" & sRow).Enabled)
                Assert.False(Find(Of TextBox)(oForm, "tb" & sRow & "Currency").Enabled)
            Next
        Finally
            CloseMainform(oForm)
        End Try
    End Sub

    <Fact>
    Public Sub InitAPIStartsTheHelperAndConnects()
        Dim oForm As Mainform = OpenMainform()
        Dim bConnected As Boolean
        Try
            Click(oForm, "btnInitAPI")
            ' PerformClick runs the handler synchronously. Indices 0 and 1 hold because the status
            ' list starts empty in a new form.
            Assert.StartsWith("API Init.Time elapsed ", Lines(oForm)(0))
            Assert.StartsWith("API Connect to server.Time elapsed ", Lines(oForm)(1))
            ' Handle 0 addresses properties of the API itself, and a return value of 0 means the
            ' call succeeded.
            Assert.Equal(0, Api(oForm).getValueBool(0, ConsignorConst.PROP_API_CONNECTED, bConnected))
            Assert.True(bConnected)
        Finally
            CloseMainform(oForm)
        End Try
    End Sub

    <Fact>
    Public Sub ShutdownEndsTheSessionAndInitAPIWorksAgain()
        Dim oForm As Mainform = OpenMainform()
        Dim bConnected As Boolean
        Try
            Click(oForm, "btnInitAPI")
            Click(oForm, "btnExitAPI")
            ' The last line is read rather than a fixed index, because the exit line follows the
            ' two init lines.
            Assert.EndsWith(" --> Exit API done.", Lines(oForm).Last())
            ' The helper must have ended before the second init so that port 1900 is free again.
            Assert.True(StandInEnded())

            Click(oForm, "btnInitAPI")
            ' The status list keeps its lines across sessions. Two init lines show that the second
            ' click logged a fresh init.
            Assert.Equal(2, Count(oForm, "API Init."))
            Assert.Equal(0, Api(oForm).getValueBool(0, ConsignorConst.PROP_API_CONNECTED, bConnected))
            Assert.True(bConnected)
        Finally
            CloseMainform(oForm)
        End Try
    End Sub

    <Fact>
    Public Sub CreateShipmentBuildsItFromTheFormAndLoadsIt()
        Dim oForm As Mainform = OpenMainform()
        Dim hShipment, hReceiver, hLine, hPrice, nPackages, nLength As Integer
        Dim sCity As String = "", sCurrency As String = ""
        Dim dAmount As Decimal
        Dim bAttach As Boolean
        Try
            ' These settings ask for 2 lines of 3 packages each, a length of 120 and a Price1 of
            ' 150. Button1 builds the shipment from them.
            Find(Of TextBox)(oForm, "txtNoOfLines").Text = "2"
            Find(Of TextBox)(oForm, "txtPackagesPerLine").Text = "3"
            Find(Of TextBox)(oForm, "txtLength").Text = "120"
            Find(Of CheckBox)(oForm, "chkAttachReturnShipment").Checked = True
            Find(Of CheckBox)(oForm, "chkPrice1").Checked = True
            Find(Of TextBox)(oForm, "tbPrice1").Text = "150"
            Click(oForm, "btnInitAPI")
            Click(oForm, "Button1")
            ' The "Shipment loaded." line arrives through an event posted to WndProc, so the test
            ' has to pump messages instead of reading the list at once.
            Assert.True(WaitFor(oForm, "Shipment loaded."))
            ' There is one handle line per shipment line, so 2 here. Cod stays unchecked, so no
            ' Cod line is expected.
            Assert.Equal(2, Count(oForm, "Line handle is "))
            Assert.Equal(1, Count(oForm, "Price1 handle is "))
            Assert.Equal(0, Count(oForm, "Cod amount handle is "))
            ' The waiting view inside pnlPV must be hidden once the shipment has loaded.
            Assert.False(Find(Of Panel)(oForm, "pnlPV").Controls.OfType(Of frmWaitingMCData)().Single().Visible)

            Dim oApi As ConsignorAPIClass = Api(oForm)
            hShipment = CInt(Field(oForm, "m_nShipmentHandle"))
            Assert.Equal(0, oApi.getValueBool(0, ConsignorConst.PROP_API_ATTACH_RETURN_SHIPMENT, bAttach))
            Assert.True(bAttach)
            ' The city and currency checked here are never typed by the test, so they come from
            ' the form's own defaults.
            Assert.Equal(0, oApi.getChildBySubkind(hReceiver, hShipment, ConsignorConst.OBJ_KIND_ADDRESS, ConsignorConst.SUB_ADR_RECEIVER))
            Assert.Equal(0, oApi.getValueString(hReceiver, ConsignorConst.PROP_ADDRESS_CITY, sCity))
            Assert.Equal("ÅLESUND", sCity)
            Assert.Equal(0, oApi.getChildByIndex(hLine, hShipment, ConsignorConst.OBJ_KIND_LINE, 1))
            Assert.Equal(0, oApi.getValueInt32(hLine, ConsignorConst.PROP_LINE_PACKAGES_COUNT, nPackages))
            Assert.Equal(3, nPackages)
            ' Entering 120 yields 120 in the millimetre property, which shows the box value is
            ' passed on unscaled.
            Assert.Equal(0, oApi.getValueInt32(hLine, ConsignorConst.PROP_LINE_LENGTH_MM, nLength))
            Assert.Equal(120, nLength)
            Assert.Equal(0, oApi.getChildBySubkind(hPrice, hShipment, ConsignorConst.OBJ_KIND_AMOUNT, ConsignorConst.SUB_AMT_PRICE1))
            Assert.Equal(0, oApi.getValueDec(hPrice, ConsignorConst.PROP_AMOUNT_AMOUNT, dAmount))
            Assert.Equal(150D, dAmount)
            Assert.Equal(0, oApi.getValueString(hPrice, ConsignorConst.PROP_AMOUNT_CURRENCY_CODE, sCurrency))
            Assert.Equal("NOK", sCurrency)
        Finally
            CloseMainform(oForm)
        End Try
    End Sub

    <Fact>
    Public Sub ShowPVAndClosePVAndShowItAgainWithTheDummyShipment()
        Dim oForm As Mainform = OpenMainform()
        Dim nActorID, nProductID As Integer
        Try
            Dim oPanel As Panel = Find(Of Panel)(oForm, "pnlPV")
            Click(oForm, "btnInitAPI")
            Click(oForm, "btnShowPV")
            Assert.True(WaitFor(oForm, "PV loaded."))
            Click(oForm, "btnClosePV")
            ' ClosePV hides the panel synchronously, so no waiting is needed here.
            Assert.False(oPanel.Visible)

            Click(oForm, "btnShowPV")
            Assert.True(oPanel.Visible)
            ' A second ShowPV loads the dummy shipment, so it reports "Shipment loaded." rather
            ' than "PV loaded.".
            Assert.True(WaitFor(oForm, "Shipment loaded."))
            Assert.Equal(0, Api(oForm).getValueInt32(0, ConsignorConst.PROP_API_CURRENT_ACTOR_ID, nActorID))
            ' The expected actor and product IDs are the values the helper reports for the dummy
            ' shipment.
            Assert.Equal(73, nActorID)
            Assert.Equal(0, Api(oForm).getValueInt32(CInt(Field(oForm, "m_nDummyShipmentHandle")), ConsignorConst.PROP_SHIPMENT_PRODUCT_ID, nProductID))
            Assert.Equal(63, nProductID)
        Finally
            CloseMainform(oForm)
        End Try
    End Sub

    <Fact>
    Public Sub LoadInPVLoadsASavedShipmentOnceTheViewIsOpen()
        Dim oForm As Mainform = OpenMainform()
        Dim hShipment As Integer
        Try
            Click(oForm, "btnInitAPI")
            ' Parent 0 makes the shipment top-level. Saving it gives it the ID that is typed into
            ' txtShipmentID below.
            Api(oForm).addChild(hShipment, 0, ConsignorConst.OBJ_KIND_SHIPMENT, -1)
            Api(oForm).save(hShipment)

            Click(oForm, "btnLoadInPV")
            ' With txtShipmentID empty, LoadInPV logs nothing, so only the init and connect lines
            ' remain.
            Assert.Equal(2, Lines(oForm).Count)

            Find(Of TextBox)(oForm, "txtShipmentID").Text = "1"
            Click(oForm, "btnLoadInPV")
            Click(oForm, "btnShowPV")
            Assert.True(WaitFor(oForm, "Shipment loaded."))
            ' The LoadInPV click before the view opened, together with the opening of the view,
            ' yields exactly one load line, and the loaded handle is the saved shipment's.
            Assert.Equal(1, Count(oForm, "Loading shipment in PV"))
            Assert.Equal(hShipment, CInt(Field(oForm, "m_nShipmentHandle")))

            Click(oForm, "btnLoadInPV")
            ' Once the view is open, a further click loads the shipment again, which makes a
            ' second "Shipment loaded." line.
            Assert.True(WaitFor(oForm, "Shipment loaded.", 2))
        Finally
            CloseMainform(oForm)
        End Try
    End Sub

    <Fact>
    Public Sub GetLocationsListsEachLocationWithItsActors()
        Dim oForm As Mainform = OpenMainform()
        Try
            Click(oForm, "btnInitAPI")
            Click(oForm, "Button2")
            ' Skip(2) drops the init and connect lines. Actors are indented under their location,
            ' and their numbering restarts at 0 for each location.
            Assert.Equal({"Location 0 = Oslo", "  Actor 0 = VelroVik Norge AS", "  Actor 1 = VelroVik Retur",
                          "Location 1 = Bergen", "  Actor 0 = VelroVik Vest"}, Lines(oForm).Skip(2))
        Finally
            CloseMainform(oForm)
        End Try
    End Sub

    <Fact>
    Public Sub SavePrintAndCalcPricesWorkOnTheShipment()
        Dim oForm As Mainform = OpenMainform()
        Dim hShipment, hAmount, nShipmentID As Integer
        Dim dtSubmitted As Date
        Dim dAmount As Decimal
        Try
            Click(oForm, "btnInitAPI")
            Click(oForm, "Button1")
            Assert.True(WaitFor(oForm, "Shipment loaded."))
            hShipment = CInt(Field(oForm, "m_nShipmentHandle"))

            Click(oForm, "btnSaveShipment")
            Assert.Equal(1, Count(oForm, "Shipment saved. Elapsed time = "))
            Assert.Equal(0, Api(oForm).getValueInt32(hShipment, ConsignorConst.PROP_SHIPMENT_ID, nShipmentID))
            ' The test expects the first shipment saved in a new helper session to get ID 1.
            Assert.Equal(1, nShipmentID)

            Click(oForm, "btnPrintShipment")
            Assert.Equal(1, Count(oForm, "Shipment printed. Elapsed time = "))
            ' Only the return code is checked here; the submit date itself is not compared.
            Assert.Equal(0, Api(oForm).getValueDate(hShipment, ConsignorConst.PROP_SHIPMENT_SUBMIT_DATE, dtSubmitted))

            Click(oForm, "btnCalculatePrices")
            Assert.Equal(0, Api(oForm).getChildBySubkind(hAmount, hShipment, ConsignorConst.OBJ_KIND_AMOUNT, ConsignorConst.SUB_AMT_CARRPRICE))
            Assert.Equal(0, Api(oForm).getValueDec(hAmount, ConsignorConst.PROP_AMOUNT_AMOUNT, dAmount))
            ' The expected carrier price is the value the helper returns for this shipment.
            Assert.Equal(125.5D, dAmount)
        Finally
            CloseMainform(oForm)
        End Try
    End Sub

    <Fact>
    Public Sub ClosingTheWindowHidesTheViewAndShutsTheAPIDown()
        Dim oForm As Mainform = OpenMainform()
        Dim oPanel As Panel = Find(Of Panel)(oForm, "pnlPV")
        Dim oStatus As ListBox = Find(Of ListBox)(oForm, "lvStatus")
        ' The flag starts as True, so the assert below fails unless the handler runs at least
        ' once. On its last run, the panel must already be hidden.
        Dim bPanelVisible As Boolean = True
        Try
            Click(oForm, "btnInitAPI")
            Click(oForm, "btnShowPV")
            Assert.True(WaitFor(oForm, "PV loaded."))
            ' The handler records whether the panel is visible each time the status selection
            ' changes during the close sequence.
            AddHandler oStatus.SelectedIndexChanged, Sub() bPanelVisible = oPanel.Visible
        Finally
            ' The assert sits inside Finally, so a helper that outlives the window fails the test.
            Assert.True(CloseMainform(oForm))
        End Try
        ' The captured ListBox reference is read after the form has closed, to check that the exit
        ' line was the last one logged.
        Assert.EndsWith(" --> Exit API done.", oStatus.Items(oStatus.Items.Count - 1).ToString())
        Assert.False(bPanelVisible)
    End Sub

End Class
