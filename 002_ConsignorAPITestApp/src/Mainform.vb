' A Windows Forms test harness drives one shipment API object through its lifecycle: initialise
' and connect, open a production view embedded in a panel, build a shipment with addresses, lines
' and amounts, load it into the view, then save, submit or price it, and shut down. Every handler
' shares the single API instance and the handles kept in the form's fields, so the Init button
' must run before any other button. The API reports progress through a window message whose number
' is read from the API object; WndProc matches that number and reacts to the view-opened and
' shipment-loaded events. Each step is timed with GetTickCount and reported through Say, which
' writes to the status list and to the waiting overlay.
Imports ConsignorAPIClassLib

Public Class Mainform

    Dim SW_SHOWNORMAL As Integer = 1
    Private Declare Function ShowWindow Lib "user32" (ByVal hwnd As IntPtr, ByVal nCmdShow As Integer) As Integer
    ''' <summary>
    ''' Created on the first Init click and then used by every other handler, so those handlers all
    ''' depend on Init having run first.
    ''' </summary>
    Private m_ConsignorAPI As ConsignorAPIClassLib.ConsignorAPIClass
    Private m_Connected As Boolean = False
    ''' <summary>
    ''' Stays -1 until addChild or getChildById is given it as the first argument and fills it in;
    ''' save, submit, calcPrice and the load calls all act on whatever handle it holds at that
    ''' moment.
    ''' </summary>
    Private m_nShipmentHandle As Integer = -1
    ''' <summary>
    ''' Cleared when the panel is hidden. m_PVIsLoaded (next line) stays set until exit, so ShowPV
    ''' can tell a first open from a re-show.
    ''' </summary>
    Private m_PVIsVisible As Boolean = False
    Private m_PVIsLoaded As Boolean = False
    ''' <summary>
    ''' -1 means no existing shipment is chosen. Only btnLoadInPV_Click stores a positive value, and
    ''' only a positive value makes LoadShipmentinPV reload on the view-opened event.
    ''' </summary>
    Private m_nShipmentID As Integer = -1
    ''' <summary>
    ''' Window message number taken from the API. It stays 0 until read, so until then WndProc only
    ''' reacts to messages numbered 0.
    ''' </summary>
    Private m_nMessageFromAPI As Integer
    Private m_PVHandle As Integer = -1
    ''' <summary>
    ''' Start and stop ticks are shared by all handlers. A stop recorded in WndProc measures from
    ''' whichever handler set the start most recently.
    ''' </summary>
    Private m_nStartTick As Integer
    Private m_nStopTick As Integer
    ''' <summary>
    ''' Placeholder shipment. GetDummyShipment creates it once, and later re-shows of the view reuse
    ''' it.
    ''' </summary>
    Private m_nDummyShipmentHandle As Integer = -1
    ''' <summary>
    ''' Created together with the form, because Say writes into its labels even while it is hidden.
    ''' </summary>
    Private frmWait As New frmWaitingMCData()

    ''' <summary>
    ''' Milliseconds since system start. Only differences between two readings are used.
    ''' </summary>
    Public Declare Auto Function GetTickCount Lib "kernel32.dll" () As Integer

    Private Function GetTime() As String
        Dim Timesent As String
        ' Fields are not zero-padded, so 9:05:03.007 prints as "9:5:3:7".
        Timesent = Now.Hour.ToString + ":" + Now.Minute.ToString + ":" + Now.Second.ToString + ":" + Now.Millisecond.ToString
        Return Timesent
    End Function

    Private Function GetTimeMs() As String
        ' With start 1000 and stop 1250 this gives "Time elapsed 250 ms." There is no leading
        ' space, so callers produce text such as "API Init.Time elapsed 250 ms.".
        Return "Time elapsed " & (m_nStopTick - m_nStartTick).ToString & " ms."
    End Function


    ''' <summary>
    ''' On the first click this creates and initialises the API. It then connects and turns on
    ''' logging in the same click, and later clicks only reconnect.
    ''' </summary>
    Private Sub btninitAPI_Click(sender As System.Object, e As System.EventArgs) Handles btnInitAPI.Click
        If Not m_Connected Then
            m_ConsignorAPI = New ConsignorAPIClass

            m_nStartTick = GetTickCount()
            ' When checked, the four-argument overload passes the path text box; otherwise only
            ' the first argument is given.
            If chkSharedPath.Checked Then
                m_ConsignorAPI.initAPI(1900, True, txtPath.Text, False)
            Else
                m_ConsignorAPI.initAPI(1900)
            End If

            ' Setting the flag here makes the following block run in this same click, so one click
            ' both initialises and connects.
            m_Connected = True
            m_nStopTick = GetTickCount()
            Say("API Init." & GetTimeMs())
        End If

        If m_Connected Then
            m_nStartTick = GetTickCount()
            m_ConsignorAPI.connectToServer()
            m_nStopTick = GetTickCount()
            Say("API Connect to server." & GetTimeMs())

            ' Logging is switched on after each connect.
            m_ConsignorAPI.setLogging(True)
        End If
    End Sub

    ''' <summary>
    ''' Either opens the view for the first time or re-shows the hidden panel; ShowPV decides which.
    ''' </summary>
    Private Sub btnShowPV_Click(sender As System.Object, e As System.EventArgs) Handles btnShowPV.Click
        ShowPV()
    End Sub

    ''' <summary>
    ''' Embeds the waiting form inside the view panel. WinForms only accepts a Form into a Controls
    ''' collection once TopLevel is False, so the order of the next two lines matters.
    ''' </summary>
    Private Sub ShowMCMessage()
        If IsNothing(frmWait) Then
            frmWait = New frmWaitingMCData()
        End If

        frmWait.TopLevel = False
        pnlPV.Controls.Add(frmWait)

        'Put the form right in the middle. Note the use of the parents size...
        frmWait.Left = Convert.ToInt32(Math.Round(pnlPV.Width / 2) - Math.Round(frmWait.Width / 2))
        ' With an 800x600 panel and a 300x100 form, Left = 400 - 150 = 250 and Top = 300 - 50 =
        ' 250. Math.Round uses banker's rounding, so 150.5 becomes 150.
        frmWait.Top = Convert.ToInt32(Math.Round(pnlPV.Height / 2) - Math.Round(frmWait.Height / 2))

        frmWait.lblMainMessage.Text = "Waiting for data from Multicase..."

        frmWait.Show()
    End Sub

    ''' <summary>
    ''' Only hides the panel; the view itself stays open and m_PVIsLoaded stays True, so the next
    ''' ShowPV takes its re-show branch. Resetting the ID stops a later view-opened event from
    ''' reloading that shipment.
    ''' </summary>
    Private Sub btnClosePV_Click(sender As System.Object, e As System.EventArgs) Handles btnClosePV.Click
        pnlPV.Visible = False
        m_PVIsVisible = False
        m_nShipmentID = -1
        frmWait.Hide()
    End Sub

    ''' <summary>
    ''' Appends to the status list and selects the new item so it scrolls into view. Update and
    ''' Refresh repaint at once, because long handlers do not return to the message loop between
    ''' steps.
    ''' </summary>
    Private Sub Say(sMessage As String)
        Dim nIndex As Integer

        nIndex = lvStatus.Items.Add(sMessage)
        lvStatus.SelectedIndex = nIndex
        lvStatus.Update()

        frmWait.lblMessage.Text = sMessage
        frmWait.lblMessage.Refresh()
    End Sub

    ''' <summary>
    ''' Convert.ToInt32 throws on non-numeric text, and zero or negative IDs are ignored. The start
    ''' tick set here is closed by the shipment-loaded event in WndProc, not in this method.
    ''' </summary>
    Private Sub btnLoadInPV_Click(sender As System.Object, e As System.EventArgs) Handles btnLoadInPV.Click
        If txtShipmentID.Text.Length > 0 Then
            m_nShipmentID = Convert.ToInt32(txtShipmentID.Text)
            If m_nShipmentID > 0 Then
                Dim nResult As Integer
                m_nStartTick = GetTickCount()
                ' Looks up the stored shipment under the API object by ID and writes its handle
                ' into m_nShipmentHandle; the load is attempted only when this returns 0.
                nResult = m_ConsignorAPI.getChildById(m_nShipmentHandle, ConsignorConst.OBJ_HANDLE_APP_API, ConsignorConst.OBJ_KIND_SHIPMENT, m_nShipmentID)
                If nResult = 0 Then
                    nResult = m_ConsignorAPI.loadInProductionView(m_nShipmentHandle)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shuts down the API and clears the connection and view flags, so a later Init click creates a
    ''' new API object.
    ''' </summary>
    Private Sub btnShutdownAPI_Click(sender As System.Object, e As System.EventArgs) Handles btnExitAPI.Click
        Say(GetTime() & " --> Exit API Init.")

        m_ConsignorAPI.exitAPI()
        m_Connected = False
        m_PVIsVisible = False
        m_PVIsLoaded = False
        m_PVHandle = 0

        Say(GetTime() & " --> Exit API done.")
    End Sub

    ''' <summary>
    ''' Builds a complete shipment. It shows the view, covers it with the overlay and disables it,
    ''' sets actor and options, adds the shipment, fills both addresses, adds lines, reads a date,
    ''' adds the checked amounts, and then loads the result. A return of 0 means success; a failed
    ''' step skips only its own block and the rest continue.
    ''' </summary>
    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click
        Dim nResult As Integer
        Dim nShipmentLineHandle As Integer
        Dim nReceiverAddressHandle As Integer
        Dim nSenderAddressHandle As Integer
        Dim nValueDateHandle As Integer
        Dim nPrice1Handle As Integer
        Dim nPrice2Handle As Integer
        Dim nFixedPriceHandle As Integer
        Dim nCodHandle As Integer
        Dim nShipmentReferenceHandle As Integer
        Dim nNoOfLines As Integer
        Dim nSelectedProductID As Integer
        Dim nSelectedActorID As Integer
        Dim dPrice1 As Decimal
        Dim dPrice2 As Decimal
        Dim dFixedPrice As Decimal
        Dim dCod As Decimal

        m_nShipmentID = -1 'Make a new shipment

        ' Refreshes the message number WndProc compares against; ShowPV reads it again after a
        ' first open.
        nResult = m_ConsignorAPI.getValueInt32(ConsignorConst.OBJ_HANDLE_APP_API, ConsignorConst.PROP_API_EVENT_MESSAGE_NUMBER, m_nMessageFromAPI)

        'Load PV
        Say("Loading PV")
        ShowPV()

        ' The three sleeps of 20, 40 and 60 ms (120 ms in all), each followed by DoEvents, let the
        ' panel paint and pending messages, including API events, be handled before the overlay
        ' goes on top.
        pnlPV.Refresh()
        For i = 1 To 3

            System.Threading.Thread.Sleep(i * 20)
            Application.DoEvents()

        Next

        ShowMCMessage()
        ' When the panel was hidden it is shown but disabled, so the user cannot work in it while
        ' the shipment is built.
        If m_PVIsVisible = False Then
            pnlPV.Visible = True
            pnlPV.Enabled = False 'Disable PV
        End If

        'Set the current actor
        m_nStartTick = GetTickCount()
        Say("Setting the current actor")
        ' A non-numeric actor or product ID throws here, after the view is shown but before any
        ' shipment exists.
        nSelectedActorID = Convert.ToInt32(txtActorID.Text)
        nSelectedProductID = Convert.ToInt32(txtProductID.Text)
        ' The actor is set on the API object before addChild, the same order ShowPV and
        ' GetDummyShipment use.
        m_ConsignorAPI.setValueInt32(ConsignorConst.OBJ_HANDLE_APP_API, ConsignorConst.PROP_API_CURRENT_ACTOR_ID, nSelectedActorID)
        ' The three option check boxes are passed straight to the API object as Boolean
        ' properties.
        m_ConsignorAPI.setValueBool(ConsignorConst.OBJ_HANDLE_APP_API, ConsignorConst.PROP_API_ATTACH_RETURN_SHIPMENT, chkAttachReturnShipment.Checked)
        m_ConsignorAPI.setValueBool(ConsignorConst.OBJ_HANDLE_APP_API, ConsignorConst.PROP_API_DISABLE_PRODUCT_SELECTION, chkDisableProductSelection.Checked)
        m_ConsignorAPI.setValueBool(ConsignorConst.OBJ_HANDLE_APP_API, ConsignorConst.PROP_API_DISABLE_COD_AMOUNT_CHANGE, chkDisableCodAmountChange.Checked)

        'Add Shipment
        Say("Adding shipment child")
        ' -1 fills the last argument here and for lines, whereas amounts pass a subkind constant
        ' in that position.
        nResult = m_ConsignorAPI.addChild(m_nShipmentHandle, ConsignorConst.OBJ_HANDLE_APP_API, ConsignorConst.OBJ_KIND_SHIPMENT, -1)
        If nResult = 0 Then
            Say("Shipment created. Handle = " & m_nShipmentHandle.ToString)
            Say("Setting product")
            m_ConsignorAPI.setValueInt32(m_nShipmentHandle, ConsignorConst.PROP_PRODUCT_CONCEPT_ID, nSelectedProductID)

            'Delivery address
            Say("Getting receiver address")
            ' The receiver address is fetched with getChildBySubkind rather than added, and its
            ' fields are written only when that lookup returns 0.
            nResult = m_ConsignorAPI.getChildBySubkind(nReceiverAddressHandle, m_nShipmentHandle, ConsignorConst.OBJ_KIND_ADDRESS, ConsignorConst.SUB_ADR_RECEIVER)
            If nResult = 0 Then
                Say("Receiver addresss handle is " & nReceiverAddressHandle.ToString)

                Say("Setting receiver address properties")
                ' Fixed sample values; if the lookup fails, these writes are skipped.
                m_ConsignorAPI.setValueString(nReceiverAddressHandle, ConsignorConst.PROP_ADDRESS_NAME_1, "Kari Testperson")
                m_ConsignorAPI.setValueString(nReceiverAddressHandle, ConsignorConst.PROP_ADDRESS_CITY, "ÅLESUND")
                m_ConsignorAPI.setValueString(nReceiverAddressHandle, ConsignorConst.PROP_ADDRESS_STREET_ADDRESS_1, "Eksempelgata 1")
                m_ConsignorAPI.setValueString(nReceiverAddressHandle, ConsignorConst.PROP_ADDRESS_POSTCODE, "6005")
                m_ConsignorAPI.setValueString(nReceiverAddressHandle, ConsignorConst.PROP_ADDRESS_COUNTRY_ISO_A2, "NO")
            End If

            'Consignor address
            Say("Getting sender address")
            nResult = m_ConsignorAPI.getChildBySubkind(nSenderAddressHandle, m_nShipmentHandle, ConsignorConst.OBJ_KIND_ADDRESS, ConsignorConst.SUB_ADR_SENDER)
            If nResult = 0 Then
                Say("Sender address handle is " & nSenderAddressHandle.ToString)

                Say("Setting sender address properties")
                ' The sender block runs only after a successful lookup, and every listed field is
                ' written in one pass.
                m_ConsignorAPI.setValueString(nSenderAddressHandle, ConsignorConst.PROP_ADDRESS_ERP_REFERENCE, "")
                m_ConsignorAPI.setValueString(nSenderAddressHandle, ConsignorConst.PROP_ADDRESS_NAME_1, "VelroVik Norge AS")
                m_ConsignorAPI.setValueString(nSenderAddressHandle, ConsignorConst.PROP_ADDRESS_NAME_2, "")
                m_ConsignorAPI.setValueString(nSenderAddressHandle, ConsignorConst.PROP_ADDRESS_CITY, "Oslo")
                m_ConsignorAPI.setValueString(nSenderAddressHandle, ConsignorConst.PROP_ADDRESS_ATTENTION, "")
                m_ConsignorAPI.setValueString(nSenderAddressHandle, ConsignorConst.PROP_ADDRESS_STREET_ADDRESS_1, "Eksempelgata 1")
                m_ConsignorAPI.setValueString(nSenderAddressHandle, ConsignorConst.PROP_ADDRESS_STREET_ADDRESS_2, "")
                m_ConsignorAPI.setValueString(nSenderAddressHandle, ConsignorConst.PROP_ADDRESS_POSTCODE, "0580")
                m_ConsignorAPI.setValueString(nSenderAddressHandle, ConsignorConst.PROP_ADDRESS_POST_OFFICE_BOX, "")
                m_ConsignorAPI.setValueString(nSenderAddressHandle, ConsignorConst.PROP_ADDRESS_POST_OFFICE_BOX_POSTCODE, "")
                m_ConsignorAPI.setValueString(nSenderAddressHandle, ConsignorConst.PROP_ADDRESS_POST_OFFICE_BOX_CITY, "")
                m_ConsignorAPI.setValueString(nSenderAddressHandle, ConsignorConst.PROP_ADDRESS_MOBILE, "")
                m_ConsignorAPI.setValueString(nSenderAddressHandle, ConsignorConst.PROP_ADDRESS_EMAIL, "")
                m_ConsignorAPI.setValueString(nSenderAddressHandle, ConsignorConst.PROP_ADDRESS_PHONE, "")
                m_ConsignorAPI.setValueString(nSenderAddressHandle, ConsignorConst.PROP_ADDRESS_FAX, "")
                ' Two-letter ISO country code, as the property name requires.
                m_ConsignorAPI.setValueString(nSenderAddressHandle, ConsignorConst.PROP_ADDRESS_COUNTRY_ISO_A2, "NO")
            End If

            'Add shipment lines
            nNoOfLines = Convert.ToInt32(txtNoOfLines.Text)
            ' Runs nNoOfLines times, and a count of 0 or less adds no lines. Each call overwrites
            ' nShipmentLineHandle and nResult, so a failed line does not stop the loop and only
            ' the last handle is kept.
            For i = 0 To nNoOfLines - 1

                nResult = AddLineToShipment(m_nShipmentHandle, nShipmentLineHandle)

            Next

            ' Preset so the variable holds a value even if the read below fails.
            Dim dtValueDate As Date = Now

            'Get the value date
            nResult = m_ConsignorAPI.getChildBySubkind(nShipmentReferenceHandle, m_nShipmentHandle, ConsignorConst.OBJ_KIND_SHIPMENT_REFERENCE, ConsignorConst.SUB_SHIPMENT_REFERENCE_PICKUP_START_DATETIME)

            ' dtValueDate is preset to Now and is logged only when the read succeeds.
            nResult = m_ConsignorAPI.getValueDate(nShipmentReferenceHandle, 28000, dtValueDate)
            ' The date is logged only when the read succeeds.
            If nResult = 0 Then
                Say("Get value date: " & dtValueDate.ToString)
            End If

            'Set prices
            'Price1
            If chkPrice1.Checked Then
                ' Convert.ToDecimal follows the current culture's decimal separator. Bad text
                ' throws here, after the shipment has already been added.
                dPrice1 = Convert.ToDecimal(tbPrice1.Text)
                ' Each amount is a separate child of kind OBJ_KIND_AMOUNT, told apart by its
                ' subkind. Price2, the fixed price and COD below follow the same pattern.
                nResult = m_ConsignorAPI.addChild(nPrice1Handle, m_nShipmentHandle, ConsignorConst.OBJ_KIND_AMOUNT, ConsignorConst.SUB_AMT_PRICE1)
                If nResult = 0 Then
                    Say("Price1 handle is " & nPrice1Handle.ToString)
                    Say("Setting Price1 properties")
                    m_ConsignorAPI.setValueDec(nPrice1Handle, ConsignorConst.PROP_AMOUNT_AMOUNT, dPrice1)
                    ' A currency code is written only when the box is not empty; otherwise the
                    ' amount child keeps whatever currency it already has.
                    If tbPrice1Currency.Text.Length <> 0 Then
                        m_ConsignorAPI.setValueString(nPrice1Handle, ConsignorConst.PROP_AMOUNT_CURRENCY_CODE, tbPrice1Currency.Text)
                    End If
                End If
            End If

            'Price2
            If chkPrice2.Checked Then
                ' Same steps as Price1, using the Price2 subkind and boxes.
                dPrice2 = Convert.ToDecimal(tbPrice2.Text)
                nResult = m_ConsignorAPI.addChild(nPrice2Handle, m_nShipmentHandle, ConsignorConst.OBJ_KIND_AMOUNT, ConsignorConst.SUB_AMT_PRICE2)
                If nResult = 0 Then
                    Say("Price2 handle is " & nPrice2Handle.ToString)
                    Say("Setting Price2 properties")
                    m_ConsignorAPI.setValueDec(nPrice2Handle, ConsignorConst.PROP_AMOUNT_AMOUNT, dPrice2)
                    If tbPrice2Currency.Text.Length <> 0 Then
                        m_ConsignorAPI.setValueString(nPrice2Handle, ConsignorConst.PROP_AMOUNT_CURRENCY_CODE, tbPrice2Currency.Text)
                    End If
                End If
            End If

            'Fixed price
            If chkFixedPrice.Checked Then
                ' Same steps, using the fixed-amount subkind.
                dFixedPrice = Convert.ToDecimal(tbFixedPrice.Text)
                nResult = m_ConsignorAPI.addChild(nFixedPriceHandle, m_nShipmentHandle, ConsignorConst.OBJ_KIND_AMOUNT, ConsignorConst.SUB_AMT_FIXED)
                If nResult = 0 Then
                    Say("Fixed price handle is " & nFixedPriceHandle.ToString)
                    Say("Setting fixed price properties")
                    m_ConsignorAPI.setValueDec(nFixedPriceHandle, ConsignorConst.PROP_AMOUNT_AMOUNT, dFixedPrice)
                    If tbFixedPriceCurrency.Text.Length <> 0 Then
                        m_ConsignorAPI.setValueString(nFixedPriceHandle, ConsignorConst.PROP_AMOUNT_CURRENCY_CODE, tbFixedPriceCurrency.Text)
                    End If
                End If
            End If

            'Cod
            If chkCod.Checked Then
                ' Same steps, using the COD subkind.
                dCod = Convert.ToDecimal(tbCod.Text)
                nResult = m_ConsignorAPI.addChild(nCodHandle, m_nShipmentHandle, ConsignorConst.OBJ_KIND_AMOUNT, ConsignorConst.SUB_AMT_COD)
                If nResult = 0 Then
                    Say("Cod amount handle is " & nCodHandle.ToString)
                    Say("Setting cod amount properties")
                    m_ConsignorAPI.setValueDec(nCodHandle, ConsignorConst.PROP_AMOUNT_AMOUNT, dCod)
                    If tbCodCurrency.Text.Length <> 0 Then
                        m_ConsignorAPI.setValueString(nCodHandle, ConsignorConst.PROP_AMOUNT_CURRENCY_CODE, tbCodCurrency.Text)
                    End If
                End If
            End If

            ' Adds one more child with literal kind and subkind values and writes 234 as its
            ' amount. nValueDateHandle is used only here.
            nResult = m_ConsignorAPI.addChild(nValueDateHandle, m_nShipmentHandle, 4005, 12)
            m_ConsignorAPI.setValueDec(nValueDateHandle, ConsignorConst.PROP_AMOUNT_AMOUNT, 234)

            ' Stopped before loading, so the logged time covers building the shipment only.
            m_nStopTick = GetTickCount()
            Say("Creating shipment took " & (m_nStopTick - m_nStartTick).ToString & " ms.")

            Say("Loading shipment in PV")
            ' Restarted here; the matching stop comes from the shipment-loaded event in WndProc.
            m_nStartTick = GetTickCount()
            m_ConsignorAPI.loadInProductionView(m_nShipmentHandle)

        End If

        ' Re-enabled whether or not the shipment was created. The overlay is hidden here as well
        ' as by the shipment-loaded event.
        pnlPV.Enabled = True 'Enable PV
        frmWait.Hide()

    End Sub

    ''' <summary>
    ''' Packs the date into decimal digit fields YYYYMMDDhhmmssfff, so the values sort in time
    ''' order. The time part 14:07:09.123 gives 140000000 + 700000 + 9000 + 123 = 140709123. Each
    ''' part is multiplied by a Long constant, so a four-digit year times 10^13 stays in range.
    ''' </summary>
    Private Function DateToInt64(ByVal dtDateTime As DateTime) As Long

        Dim nYears As Long = dtDateTime.Year * ConsignorConst.CnYearMultiplier
        Dim nMonths As Long = dtDateTime.Month * ConsignorConst.CnMonthMultiplier
        Dim nDays As Long = dtDateTime.Day * ConsignorConst.CnDayMultiplier
        Dim nHours As Long = dtDateTime.Hour * ConsignorConst.CnHourMultiplier
        Dim nMinutes As Long = dtDateTime.Minute * ConsignorConst.CnMinuteMultiplier
        Dim nSeconds As Long = dtDateTime.Second * ConsignorConst.CnSecondMultiplier
        Dim nMillis As Long = dtDateTime.Millisecond * ConsignorConst.CnMiliSecondMultiplier

        ' Each field fills its own digits only because it stays below its multiplier step. For
        ' example, minutes of at most 59 fit in 100 and milliseconds of at most 999 fit in 1000.
        Return nYears + nMonths + nDays + nHours + nMinutes + nSeconds + nMillis

    End Function

    ''' <summary>
    ''' All text boxes are parsed before the line is added, so bad input throws without creating a
    ''' child.
    ''' </summary>
    Private Function AddLineToShipment(ByRef nShipmentHandle As Integer, ByRef lineHandle As Integer) As Integer
        'Set package dimensions
        Dim nHeight As Integer = Convert.ToInt32(txtHeight.Text)
        Dim nWidth As Integer = Convert.ToInt32(txtWidth.Text)
        Dim nLength As Integer = Convert.ToInt32(txtLength.Text)
        Dim nPackagesPerLine As Integer = Convert.ToInt32(txtPackagesPerLine.Text)
        Dim nResult As Integer

        'Add a line
        Say("Adding a shipment line")
        ' The new line's handle comes back through the ByRef lineHandle into the caller's
        ' variable.
        nResult = m_ConsignorAPI.addChild(lineHandle, nShipmentHandle, ConsignorConst.OBJ_KIND_LINE, -1)
        If nResult = 0 Then
            Say("Line handle is " & lineHandle.ToString)

            'Set number of packages
            m_ConsignorAPI.setValueInt32(lineHandle, ConsignorConst.PROP_LINE_PACKAGES_COUNT, nPackagesPerLine)

            'Set line type to "collie"
            m_ConsignorAPI.setValueInt32(lineHandle, 5013, 1000)
            ' A dimension is sent only when it is positive, so 0 leaves that dimension unset on
            ' the line.
            If nLength > 0 Then m_ConsignorAPI.setValueInt32(lineHandle, ConsignorConst.PROP_LINE_LENGTH_MM, nLength)
            If nWidth > 0 Then m_ConsignorAPI.setValueInt32(lineHandle, ConsignorConst.PROP_LINE_WIDTH_MM, nWidth)
            If nHeight > 0 Then m_ConsignorAPI.setValueInt32(lineHandle, ConsignorConst.PROP_LINE_HEIGHT_MM, nHeight)
        End If

        ' Returns only the addChild result; the results of the property writes are ignored.
        Return nResult

    End Function

    ''' <summary>
    ''' Called from WndProc when the view reports it has opened. It reloads only a shipment chosen
    ''' by ID and then re-enables the panel.
    ''' </summary>
    Private Sub LoadShipmentinPV()

        If m_nShipmentID > 0 Then
            Say("Loading shipment in PV")
            m_ConsignorAPI.loadInProductionView(m_nShipmentHandle)
            pnlPV.Enabled = True 'Enable PV
        End If

    End Sub

    ''' <summary>
    ''' Creates the placeholder shipment once, using its own actor and product boxes. The actor is
    ''' set on the API object before the child is added.
    ''' </summary>
    Private Sub GetDummyShipment()
        Dim nCurrentActorID As Integer
        Dim nSelectedProductID As Integer
        Dim nResult As Integer

        nCurrentActorID = Convert.ToInt32(txtDummyActorID.Text)
        nSelectedProductID = Convert.ToInt32(txtDummyProductID.Text)

        ' A handle of 0 or more means the placeholder already exists, so repeated re-shows do not
        ' add more shipments.
        If m_nDummyShipmentHandle < 0 Then
            m_ConsignorAPI.setValueInt32(ConsignorConst.OBJ_HANDLE_APP_API, ConsignorConst.PROP_API_CURRENT_ACTOR_ID, nCurrentActorID)
            nResult = m_ConsignorAPI.addChild(m_nDummyShipmentHandle, ConsignorConst.OBJ_HANDLE_APP_API, ConsignorConst.OBJ_KIND_SHIPMENT, -1)
            If nResult = 0 Then
                Say("Shipment created. Handle = " & m_nDummyShipmentHandle.ToString)
                m_ConsignorAPI.setValueInt32(m_nDummyShipmentHandle, ConsignorConst.PROP_SHIPMENT_PRODUCT_ID, nSelectedProductID)
            End If
        End If

    End Sub

    ''' <summary>
    ''' The API signals through a window message whose number was read into m_nMessageFromAPI;
    ''' WParam carries the event code.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        If m.Msg = m_nMessageFromAPI Then
            Select Case m.WParam
                ' Closes the timing of the open, marks the view as loaded, and reloads a shipment
                ' chosen by ID, if any.
                Case ConsignorConst.EVENT_PRODUCTION_VIEW_OPENED
                    m_nStopTick = GetTickCount()
                    m_PVIsLoaded = True
                    Say("PV loaded." & GetTimeMs())
                    LoadShipmentinPV()
                ' Focus and navigation events are received but take no action.
                Case ConsignorConst.EVENT_PRODUCTION_VIEW_GOT_FOCUS
                Case ConsignorConst.EVENT_PRODUCTION_VIEW_LEFT_FIRST
                Case ConsignorConst.EVENT_PRODUCTION_VIEW_LEFT_LAST
                ' Closes the timing started before loadInProductionView and removes the overlay.
                Case ConsignorConst.EVENT_PRODUCTION_VIEW_SHIPMENT_LOADED
                    m_nStopTick = GetTickCount()
                    Say("Shipment loaded." & GetTimeMs())
                    frmWait.Hide()

            End Select
        End If

        ' Always passed on, so the form still handles every message, including the API's.
        MyBase.WndProc(m)
    End Sub

    ''' <summary>
    ''' The first call opens the view inside the panel. Later calls re-show a hidden panel and load
    ''' the placeholder shipment into it. Both paths parse the actor and product boxes first, so bad
    ''' text throws before anything changes.
    ''' </summary>
    Private Sub ShowPV()

        Dim nResult As Integer
        Dim nCurrentActorID As Integer
        Dim nSelectedProductID As Integer
        Dim nTickBeforeShow As Integer
        Dim nTickAfterShow As Integer

        nCurrentActorID = Convert.ToInt32(txtActorID.Text)
        nSelectedProductID = Convert.ToInt32(txtProductID.Text)

        If Not m_PVIsLoaded Then
            m_nStartTick = GetTickCount()
            m_ConsignorAPI.setValueInt32(ConsignorConst.OBJ_HANDLE_APP_API, ConsignorConst.PROP_API_CURRENT_ACTOR_ID, nCurrentActorID)
            ' Passes the panel's window handle and the form's own handle, which is the window
            ' whose WndProc receives the API's messages.
            nResult = m_ConsignorAPI.openProductionView(pnlPV.Handle, Me.Handle, 0)
            ' Lets pending messages, such as the view-opened event, be handled before the flags
            ' are set.
            Application.DoEvents()
            If nResult = 0 Then
                pnlPV.Enabled = True
                m_PVIsVisible = True
                m_PVIsLoaded = True

                ' Read only after a successful open, so WndProc can recognise the API's later
                ' events.
                nResult = m_ConsignorAPI.getValueInt32(ConsignorConst.OBJ_HANDLE_APP_API, ConsignorConst.PROP_API_EVENT_MESSAGE_NUMBER, m_nMessageFromAPI)
                If nResult = 0 Then
                End If
            End If
        Else
            ' A visible panel needs nothing, so this branch runs only after btnClosePV_Click has
            ' hidden it.
            If Not m_PVIsVisible Then
                nTickBeforeShow = GetTickCount()
                m_nStartTick = nTickBeforeShow

                pnlPV.Visible = True
                nTickAfterShow = GetTickCount()
                Say("Show PV. Time elapsed " & (nTickAfterShow - nTickBeforeShow).ToString & " ms.")

                If m_nDummyShipmentHandle < 0 Then
                    GetDummyShipment()
                End If

                ' Loads the placeholder shipment; the shipment-loaded event then logs the time
                ' measured from nTickBeforeShow.
                m_ConsignorAPI.loadInProductionView(m_nDummyShipmentHandle)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Closes the view through the API, unlike btnClosePV_Click, which only hides the panel and
    ''' keeps m_PVIsLoaded set.
    ''' </summary>
    Private Sub ClosePV()

        m_ConsignorAPI.closeProductionView()

    End Sub

    ''' <summary>
    ''' Opens the view like ShowPV's first branch but with a literal actor ID, and without setting
    ''' the flags or reading the message number.
    ''' </summary>
    Private Sub ShowPV2()

        Dim nResult As Integer

        m_ConsignorAPI.setValueInt32(ConsignorConst.OBJ_HANDLE_APP_API, ConsignorConst.PROP_API_CURRENT_ACTOR_ID, 63)
        nResult = m_ConsignorAPI.openProductionView(pnlPV.Handle, Me.Handle, 0)
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Walks from the API object to its locations and each location's actors by index, logging
    ''' every name. A count of 0 skips its loop.
    ''' </summary>
    Private Sub Button2_Click(sender As System.Object, e As System.EventArgs) Handles Button2.Click
        Dim nResult As Integer
        Dim nApiHandle As Integer
        Dim nActorHandle As Integer
        Dim nLocationHandle As Integer
        Dim cName As String = String.Empty
        Dim cActorName As String = String.Empty

        Dim nLocationCount As Integer
        Dim nActorCount As Integer

        ' Gets a handle for the API object itself, which is then used as the parent for location
        ' lookups.
        nResult = m_ConsignorAPI.getChild(nApiHandle, ConsignorConst.OBJ_HANDLE_APP_API, ConsignorConst.OBJ_KIND_APP_API)
        m_ConsignorAPI.getValueInt32(nApiHandle, ConsignorConst.PROP_API_LOCATIONS_COUNT, nLocationCount)

        For i As Integer = 0 To nLocationCount - 1

            nResult = m_ConsignorAPI.getChildByIndex(nLocationHandle, nApiHandle, ConsignorConst.OBJ_KIND_LOCATION, i)
            m_ConsignorAPI.getValueString(nLocationHandle, ConsignorConst.PROP_LOCATION_NAME, cName)
            Say("Location " & i.ToString & " = " & cName)

            m_ConsignorAPI.getValueInt32(nLocationHandle, ConsignorConst.PROP_LOCATION_ACTORS_COUNT, nActorCount)

            ' Actors are indexed per location, so n starts again at 0 for each location.
            For n As Integer = 0 To nActorCount - 1
                nResult = m_ConsignorAPI.getChildByIndex(nActorHandle, nLocationHandle, ConsignorConst.OBJ_KIND_ACTOR, n)
                nResult = m_ConsignorAPI.getValueString(nActorHandle, ConsignorConst.PROP_ACTOR_NAME, cActorName)
                Say("  Actor " & n.ToString & " = " & cActorName)
            Next

        Next

    End Sub

    ''' <summary>
    ''' Saves the current shipment handle. Only success is logged, so a failed save leaves no
    ''' message.
    ''' </summary>
    Private Sub btnSaveShipment_Click(sender As System.Object, e As System.EventArgs) Handles btnSaveShipment.Click

        Dim nResult As Integer

        m_nStartTick = GetTickCount()

        nResult = m_ConsignorAPI.save(m_nShipmentHandle)
        If nResult = 0 Then
            m_nStopTick = GetTickCount()
            Say("Shipment saved. Elapsed time = " + (m_nStopTick - m_nStartTick).ToString + " ms.")
        End If

    End Sub

    ''' <summary>
    ''' Submits the current shipment and logs it as printed when the call returns 0.
    ''' </summary>
    Private Sub btnPrintShipment_Click(sender As System.Object, e As System.EventArgs) Handles btnPrintShipment.Click

        Dim nResult As Integer

        m_nStartTick = GetTickCount()

        nResult = m_ConsignorAPI.submit(m_nShipmentHandle)
        If nResult = 0 Then
            m_nStopTick = GetTickCount()
            Say("Shipment printed. Elapsed time = " + (m_nStopTick - m_nStartTick).ToString + " ms.")
        End If

    End Sub

    ''' <summary>
    ''' Prices the current shipment; the result code is discarded.
    ''' </summary>
    Private Sub btnCalculatePrices_Click(sender As System.Object, e As System.EventArgs) Handles btnCalculatePrices.Click

        m_ConsignorAPI.calcPrice(m_nShipmentHandle)

    End Sub

    ''' <summary>
    ''' Hides the view before exiting the API, and each step runs only if its flag shows it is
    ''' needed. Nothing is passed for the event arguments, because neither handler reads them.
    ''' </summary>
    Private Sub Mainform_FormClosing(sender As System.Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        If m_PVIsLoaded Then
            btnClosePV_Click(btnClosePV, Nothing)
        End If
        If m_Connected Then
            btnShutdownAPI_Click(btnExitAPI, Nothing)
        End If

    End Sub

    ''' <summary>
    ''' Each amount's text boxes are enabled only while its check box is checked; Button1 reads
    ''' those boxes only when the box is checked.
    ''' </summary>
    Private Sub chkFixedPrice_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkFixedPrice.CheckedChanged

        tbFixedPrice.Enabled = chkFixedPrice.Checked
        tbFixedPriceCurrency.Enabled = chkFixedPrice.Checked

    End Sub

    ''' <summary>
    ''' Same rule for the COD boxes.
    ''' </summary>
    Private Sub chkCod_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkCod.CheckedChanged

        tbCod.Enabled = chkCod.Checked
        tbCodCurrency.Enabled = chkCod.Checked

    End Sub

    ''' <summary>
    ''' Same rule for the Price1 boxes.
    ''' </summary>
    Private Sub chkPrice1_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkPrice1.CheckedChanged

        tbPrice1.Enabled = chkPrice1.Checked
        tbPrice1Currency.Enabled = chkPrice1.Checked

    End Sub

    ''' <summary>
    ''' Same rule for the Price2 boxes.
    ''' </summary>
    Private Sub chkPrice2_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkPrice2.CheckedChanged

        tbPrice2.Enabled = chkPrice2.Checked
        tbPrice2Currency.Enabled = chkPrice2.Checked

    End Sub

End Class
