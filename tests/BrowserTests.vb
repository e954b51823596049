' These tests drive the radiology page through Selenium in headless Chromium. Each instance starts
' its own ChromeDriver and Dispose quits it. SignIn loads the page, is sent to the sign-in page,
' and comes back. Find waits for the first visible element matching a selector. SaveAndSeeInRow
' waits for the list to be redrawn after a dialog saves, telling this by the old row going stale.
Imports OpenQA.Selenium
Imports OpenQA.Selenium.Chrome
Imports OpenQA.Selenium.Support.UI

''' <summary>The page in headless Chromium (Debian's chromium and chromedriver), used with the mouse and keyboard</summary>
Public Class BrowserTests
    Implements IDisposable

    Private ReadOnly driver As ChromeDriver
    Private ReadOnly wait As WebDriverWait

    Public Sub New()
        Dim options As New ChromeOptions With {.BinaryLocation = "/usr/bin/chromium"}
        options.AddArguments("--headless", "--no-sandbox", "--disable-gpu", "--no-first-run", "--disable-background-networking", "--disable-component-update", "--disable-sync", "--window-size=1600,900")
        ' The browser console is captured at every level so a test can check it for Severe
        ' entries.
        options.SetLoggingPreference(LogType.Browser, LogLevel.All)
        driver = New ChromeDriver(ChromeDriverService.CreateDefaultService("/usr/bin", "chromedriver"), options)
        wait = New WebDriverWait(driver, TimeSpan.FromSeconds(10))
        ' A condition that touches an element replaced by a postback is retried instead of ending
        ' the wait.
        wait.IgnoreExceptionTypes(GetType(StaleElementReferenceException))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        driver.Quit()
    End Sub

    Private Sub SignIn(query As String)
        ' CheckSession sends a visitor without UserCode to the sign-in page with ReturnUrl set to
        ' this page and query. Signing in there returns to the page.
        driver.Navigate().GoToUrl(Site.BaseUrl & Site.PageUrl & query)
        driver.FindElement(By.Id("txtUser")).SendKeys("ADMIN")
        driver.FindElement(By.Id("btnSignIn")).Click()
    End Sub

    Private Function Find(css As String) As IWebElement
        ' The wait keeps polling while this yields Nothing, and it throws when the timeout runs
        ' out. Hidden elements that match the same selector are skipped.
        Return wait.Until(Function(d) d.FindElements(By.CssSelector(css)).FirstOrDefault(Function(e) e.Displayed))
    End Function

    ''' <summary>Sets From a day back with the date picker's keys</summary>
    Private Sub PickYesterdayAsFrom()
        Find("[id$=_txtFromDate]").Click()
        Find("[id$=_txtFromDate]").SendKeys(Keys.Control & Keys.Left & Keys.Enter)
    End Sub

    Private Function Rows() As String
        ' Joining the names with "|" lets a wait compare the whole list in order, for example
        ' "ELIAS JOSEPH|CHACKO VARGHESE".
        Return String.Join("|", driver.FindElements(By.CssSelector("td.chkpatname")).Select(Function(e) e.Text.Trim()))
    End Function

    ''' <summary>Types into the box and clicks the item of its look-up list</summary>
    Private Sub LookUp(box As String, typed As String, item As String)
        Find(box).SendKeys(typed)
        ' The item is found by its text as a quoted script argument in either href or onclick.
        ' "X-RAY CHEST PA" matches a link whose href holds 'X-RAY CHEST PA'.
        Find("#divLookup a[href*=""'" & item & "'""], #divLookup a[onclick*=""'" & item & "'""]").Click()
    End Sub

''' <summary>Clicks the dialog's first button, then waits until the list is searched again and the row's cell holds the text</summary>
    Private Sub SaveAndSeeInRow(name As String, cell As String, text As String)
        ' The row is kept from before the click so the wait can tell when the list has been
        ' replaced.
        Dim before As IWebElement = RowOf(name)
        Find(".ui-dialog-buttonpane button").Click()
        wait.Until(Function(d)
                       Try
                           ' The expression is always False while the old row is still attached.
                           ' Only touching a replaced row throws, and then the new row is checked.
                           Return before.Displayed AndAlso False
                       Catch ex As StaleElementReferenceException
                           Return RowOf(name).FindElement(By.CssSelector(cell)).Text.Contains(text)
                       End Try
                   End Function)
    End Sub

    Private Function RowOf(name As String) As IWebElement
        ' FindElement throws at once when no row has that title. Inside a WebDriverWait that
        ' NotFoundException is ignored by default, so the wait tries again.
        Return driver.FindElement(By.XPath("//tr[td[@title='" & name & "']]"))
    End Function

    <Fact>
    Public Sub DatePickerLookUpAndSearchWorkWithNoScriptError()
        SignIn("?DoCode=1")
        ' The console is checked right after the page loads, leaving out favicon errors.
        Assert.Empty(driver.Manage().Logs.GetLog(LogType.Browser).Where(Function(l) l.Level = LogLevel.Severe AndAlso Not l.Message.Contains("favicon")))
        PickYesterdayAsFrom()
        ' The invariant culture keeps the expected dd/MM/yyyy text independent of the machine's
        ' culture.
        Assert.Equal(Date.Now.AddDays(-1).ToString("dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture), Find("[id$=_txtFromDate]").GetAttribute("value"))
        LookUp("[id$=_txtTest]", "x-ray ch", "X-RAY CHEST PA")
        wait.Until(Function(d) d.FindElement(By.CssSelector("[id$=_hdnTest]")).GetAttribute("value") = "P4") ' the item's link runs after the click
        Find("[id$=_btnSearch]").Click()
        wait.Until(Function(d) Rows() = "ELIAS JOSEPH|CHACKO VARGHESE")
    End Sub

    <Fact>
    Public Sub DialogsAssignSetThePriorityAndTagAStudy()
        SignIn("?DoCode=1")
        PickYesterdayAsFrom()
        Find("[id$=_btnSearch]").Click()
        ' Only the first row is checked, as other rows may follow it.
        wait.Until(Function(d) Rows().StartsWith("ELIAS JOSEPH"))

        RowOf("ELIAS JOSEPH").FindElement(By.CssSelector(".btnAssign")).Click()
        LookUp("#txtRadiologist", "sara", "DR. SARA JOHN")
        SaveAndSeeInRow("ELIAS JOSEPH", ".chkAssignedto", "DR. SARA JOHN") ' Assign

        RowOf("ELIAS JOSEPH").FindElement(By.CssSelector(".btnPriority")).Click()
        Find("[id$=_cmbPriority] option[value=L]").Click()
        SaveAndSeeInRow("ELIAS JOSEPH", ".chkPriority", "Low") ' Save

        RowOf("ELIAS JOSEPH").FindElement(By.CssSelector(".clsTags")).Click()
        Find("#txtNewTag").SendKeys("WATCH")
        Find("#txtNewSubTag").SendKeys("RIB")
        Find(".ui-dialog-buttonpane button").Click() ' Save
        wait.Until(Function(d) d.FindElement(By.Id("divTagList")).Text.Contains("(1) RIB"))
        Find("#divTagList .btnaddnewtag").Click()
        Find("#divTagList input.txtSubTag").SendKeys("LEFT")
        Find(".ui-dialog-buttonpane button").Click()
        wait.Until(Function(d) d.FindElement(By.Id("divTagList")).Text.Contains("(2) LEFT"))
        Find("#divTagList .btnDelete").Click()
        ' Deleting the main tag also removes its sub-tags, so the list ends up empty.
        wait.Until(Function(d) d.FindElement(By.Id("divTagList")).Text = "")
    End Sub

    <Fact>
    Public Sub AutoRefreshSearchesTheListAgain()
        SignIn("?DoCode=1&AutoRefresh=Y")
        Find("[id$=_txtPtName]").SendKeys("ARUN") ' kept by the next search
        ' The rows change only when the page refreshes itself, so this wait gets far longer than
        ' the 10 seconds used elsewhere.
        wait.Timeout = TimeSpan.FromSeconds(75)
        wait.Until(Function(d) Rows() = "ARUN KUMAR|ARUN KUMAR")
    End Sub
End Class
