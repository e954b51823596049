Imports System.Globalization

''' <summary>Open the worklist, search it, clear the filters (sample data of stubs/sample-data.sql)</summary>
Public Class WorklistTests
    ''' <summary>
    ''' Today as day/month/year in the invariant culture, so it matches the page's date fields
    ''' whatever the machine's culture. It is the expected From and To value after sign-in and after
    ''' Clear.
    ''' </summary>
    Private ReadOnly Today As String = Date.Now.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)
    ''' <summary>
    ''' Expected rows in the order the page lists them. One name appears twice because it has two
    ''' rows, so Assert.Equal checks count and order, not just membership.
    ''' </summary>
    Private ReadOnly TodaysRows As String() = {"ARUN KUMAR", "ARUN KUMAR", "BINDU MATHEW", "CHACKO VARGHESE", "DEVI NAIR"}

    <Fact>
    Public Sub OpenListsTodaysStudiesOfTheUsersGroupsWithTheirStates()
        ' Signing in with no arguments gives the default worklist. The asserts then read the date
        ' inputs and hidden flags from that first page.
        Dim s As Site = Site.SignIn()
        Assert.Equal(TodaysRows, s.Rows())
        Assert.Equal(Today, s.Value("txtFromDate"))
        Assert.Equal(Today, s.Value("txtToDate"))
        Assert.Equal("Y", s.Value("hidOrderViewStatus"))
        Assert.Equal("N", s.Value("hdnPageAutoRefresh"))
        ' Each of the five states must appear as a title attribute somewhere in the page. Contains
        ' on the raw HTML proves presence only, not which row carries it.
        For Each state As String In {"Pending", "Ordered", "Entered", "Provisional", "Verified"}
            Assert.Contains("title='" & state & "'", s.Html)
        Next
        Assert.Contains("title='High Priority'", s.Html)
        ' The viewer link carries the patient number padded to ten digits, the same form the
        ' patient-number search writes back into txtPtNo.
        Assert.Contains("href='http://localhost/pacs/viewer?PatientID=0000000123'", s.Html)
        Assert.Contains("title='Verified Report'", s.Html) ' MODIFY_AFTER_VERIFCATION: the verifier may edit
        Assert.Contains("$('.ClsAddr').hide();", s.Html)
    End Sub

    <Fact>
    Public Sub OpenWithoutSignInGoesToTheSignInAndAutoRefreshIsKept()
        Dim s As New Site
        ' A fresh Site with no sign-in is sent on to the stub sign-in page. The final request URI
        ' carries a ReturnUrl, so the original query string is not lost.
        Assert.Contains("/stubs/Login.aspx?ReturnUrl=", s.Open("?DoCode=1&AutoRefresh=Y").RequestMessage.RequestUri.ToString())
        ' Signing in as RAD2 with the same query shows AutoRefresh=Y reaching the hidden refresh
        ' flag.
        s = Site.SignIn("RAD2", "?DoCode=1&AutoRefresh=Y")
        Assert.Equal("Y", s.Value("hdnPageAutoRefresh"))
        Assert.DoesNotContain("title='Verified Report'", s.Html) ' no right to modify after verification
        Assert.Equal({"CHACKO VARGHESE", "DEVI NAIR"}, s.Rows()) ' RAD2 has the X-ray group only
        ' a hospital whose PACS link takes user and password, and whose outlet has no order numbers; a user given no groups sees all
        s = Site.SignIn("CLINIC")
        Assert.Equal({"GEORGE PAUL", "HANNA ISSAC"}, s.Rows())
        ' For this hospital the viewer link uses another path and appends Username and Password
        ' query values.
        Assert.Contains("href='http://localhost/pacs/open?PatientID=201&Username=clinic&Password=secret'", s.Html)
        Assert.Contains("$('.HidOrder').hide();", s.Html)
    End Sub

    <Fact>
    Public Sub SearchByPatientNumberInEachMatchMode()
        Dim s As Site = Site.SignIn()
        ' EX with "123" matches only the padded number. Afterwards the field holds the padded
        ' form, as the next assert shows.
        Assert.Equal({"CHACKO VARGHESE"}, s.Click("btnSearch", {"txtPtNo", "123"}, {"cmbSearch", "EX"}))
        Assert.Equal("0000000123", s.Value("txtPtNo"))
        ' By these results, AW finds "10" inside four numbers, ED finds the one ending in "02",
        ' and ST finds none because the padded numbers begin with zeros.
        Assert.Equal({"ARUN KUMAR", "ARUN KUMAR", "BINDU MATHEW", "DEVI NAIR"}, s.Click("btnSearch", {"txtPtNo", "10"}, {"cmbSearch", "AW"}))
        Assert.Equal({"BINDU MATHEW"}, s.Click("btnSearch", {"txtPtNo", "02"}, {"cmbSearch", "ED"}))
        Assert.Empty(s.Click("btnSearch", {"txtPtNo", "10"}, {"cmbSearch", "ST"}))
    End Sub

    <Fact>
    Public Sub SearchByTheTextAndCodeFilters()
        Dim s As Site = Site.SignIn()
        ' Field values persist between clicks on the same Site, so each step blanks the previous
        ' filter before setting the next.
        Assert.Equal({"BINDU MATHEW"}, s.Click("btnSearch", {"txtPtName", "bin"}, {"cmbSearch", "ST"}))
        Assert.Equal({"ARUN KUMAR", "ARUN KUMAR", "CHACKO VARGHESE"}, s.Click("btnSearch", {"txtPtName", ""}, {"txtPtAddress", "mg road"}, {"cmbSearch", "EX"}))
        Assert.Equal({"CHACKO VARGHESE"}, s.Click("btnSearch", {"txtPtAddress", ""}, {"txtBillNo", "000103"}))
        Assert.Equal({"DEVI NAIR"}, s.Click("btnSearch", {"txtBillNo", ""}, {"txtMobile", "9847000104"}))
        ' Lookup filters send both the visible text and a hidden code field; the hidden field
        ' names are used exactly as the page posts them.
        Assert.Equal({"ARUN KUMAR"}, s.Click("btnSearch", {"txtMobile", ""}, {"txtTest", "CT ABDOMEN"}, {"hdnTest", "P2"}))
        Assert.Equal({"BINDU MATHEW"}, s.Click("btnSearch", {"txtTest", ""}, {"txtOrderNo", "103"}))
        Assert.Equal({"ARUN KUMAR", "ARUN KUMAR"}, s.Click("btnSearch", {"txtOrderNo", ""}, {"txtProGroup", "CT SCAN"}, {"hdnProGroup", "G1"}))
        Assert.Equal({"BINDU MATHEW", "DEVI NAIR"}, s.Click("btnSearch", {"txtProGroup", ""}, {"txtCategory", "EMERGENCY"}, {"hdncatcode", "C2"}))
        Assert.Equal({"BINDU MATHEW", "DEVI NAIR"}, s.Click("btnSearch", {"txtCategory", ""}, {"txtRefDr", "DR. BEENA THOMAS"}, {"hdnRefDr", "D2"}))
        Assert.Equal({"CHACKO VARGHESE"}, s.Click("btnSearch", {"txtRefDr", ""}, {"txtAssignedDr", "DR. RAVI SHANKAR"}, {"hdnAssihnedDr", "R1"}))
        Assert.Equal({"CHACKO VARGHESE"}, s.Click("btnSearch", {"txtAssignedDr", ""}, {"txtKeyword", "lung"}, {"cmbSearch", "AW"}))
    End Sub

    <Fact>
    Public Sub SearchByStatusTagPriorityAndAssignment()
        Dim s As Site = Site.SignIn()
        ' E, C, V and O each narrow to a different set of rows. ALL lifts that narrowing so only
        ' priority H applies.
        Assert.Equal({"BINDU MATHEW"}, s.Click("btnSearch", {"cmdStatus", "E"}))
        Assert.Equal({"CHACKO VARGHESE"}, s.Click("btnSearch", {"cmdStatus", "C"}))
        Assert.Equal({"DEVI NAIR"}, s.Click("btnSearch", {"cmdStatus", "V"}))
        Assert.Equal({"ARUN KUMAR", "ARUN KUMAR"}, s.Click("btnSearch", {"cmdStatus", "O"}))
        Assert.Equal({"CHACKO VARGHESE"}, s.Click("btnSearch", {"cmdStatus", "ALL"}, {"cmbPriorityFilter", "H"}))
        ' a tag finds its study whatever the dates
        Assert.Equal({"CHACKO VARGHESE"}, s.Click("btnSearch", {"cmbPriorityFilter", ""}, {"txtTagSearch", "followup"}, {"txtFromDate", "01/01/2000"}, {"txtToDate", "01/01/2000"}))
        ' Nothing for chkUnAssigned here, then "on" below, switches between the two assignment
        ' views. Only membership is checked, since other rows may fall into either view.
        Dim mine As List(Of String) = s.Click("btnSearch", {"txtTagSearch", ""}, {"txtFromDate", Today}, {"txtToDate", Today}, {"chkUnAssigned", Nothing})
        Assert.Contains("CHACKO VARGHESE", mine)
        Assert.DoesNotContain("BINDU MATHEW", mine)
        Dim unassigned As List(Of String) = s.Click("btnSearch", {"chkUnAssigned", "on"}, {"chkAssigned", Nothing})
        Assert.Contains("BINDU MATHEW", unassigned)
        Assert.DoesNotContain("CHACKO VARGHESE", unassigned)
    End Sub

    <Fact>
    Public Sub DatesWidenTheListAndBadDatesAreReported()
        Dim s As Site = Site.SignIn()
        Dim yesterday As String = Date.Now.AddDays(-1).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)
        ' A From date of yesterday widens the list to six rows, with the yesterday-only row first.
        Assert.Equal("ELIAS JOSEPH", s.Click("btnSearch", {"txtFromDate", yesterday}).First())
        Assert.Equal(6, s.Rows().Count)
        ' From after To: the warning, and the list stays
        Assert.Equal(6, s.Click("btnSearch", {"txtFromDate", Today}, {"txtToDate", yesterday}).Count)
        Assert.Contains("ShowError('Warning','From date cannot be greater than To date');", s.Html)
        ' 31/02 is no real date, so the page reports a load error and the six rows from the
        ' previous search stay.
        Assert.Equal(6, s.Click("btnSearch", {"txtToDate", "31/02/2026"}).Count)
        Assert.Contains("ShowError('Error','Error on loading results ');", s.Html)
    End Sub

    <Fact>
    Public Sub ClearResetsEveryFilterAndListsToday()
        Dim s As Site = Site.SignIn()
        ' Many filters are set at once, including an old From date, so the asserts below show
        ' Clear resetting each one.
        s.Click("btnSearch", {"txtPtName", "bindu"}, {"cmdStatus", "E"}, {"cmbSearch", "ST"}, {"txtTagSearch", "x"}, {"cmbPriorityFilter", "L"}, {"txtFromDate", "01/01/2000"})
        Assert.Equal(TodaysRows, s.Click("btnClear"))
        Assert.Equal("", s.Value("txtPtName"))
        Assert.Equal("", s.Value("txtTagSearch"))
        ' After Clear, status returns to ALL and match mode to AW, the same defaults the first
        ' sign-in uses.
        Assert.Equal("ALL", s.Value("cmdStatus"))
        Assert.Equal("AW", s.Value("cmbSearch"))
        Assert.Equal("", s.Value("cmbPriorityFilter"))
        Assert.Equal(Today, s.Value("txtFromDate"))
    End Sub
End Class
