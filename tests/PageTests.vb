Imports System.IO
Imports System.Net
Imports System.Text.RegularExpressions
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

'''<summary>
'''The jobs of shared/JOBS.md through the running page, each as a browser does it, checked against PostgreSQL.
'''</summary>
Public Class PageTests

    ''' <summary>
    ''' Each test starts with both investigation tables empty. Tests also run one at a time, so no
    ''' test can clear another test's records while it is running.
    ''' </summary>
    Public Sub New()
        Site.ClearRecords()
    End Sub

    ''' <summary>
    ''' Reads back every header row saved through the page, so a test can count them or compare
    ''' their columns.
    ''' </summary>
    Private Shared Function Records() As DataTable
        Return Site.Query("SELECT * FROM precath_investigation")
    End Function

    ''' <summary>
    ''' Keys each detail row by pin_pdcode, or by pc_slno as text when pin_pdcode is null, and joins
    ''' pin_values and pic_nporemark with " / ". For example, values "Y" with remark "Y" becomes "Y
    ''' / Y". ToDictionary throws on a repeated key, so a duplicated detail row fails the test.
    ''' </summary>
    Private Shared Function Rows() As Dictionary(Of String, String)
        Return Site.Query("SELECT coalesce(pin_pdcode, CAST(pc_slno AS text)) AS k, pin_values || ' / ' || pic_nporemark AS v FROM precath_investigation_detail").
            Rows.Cast(Of DataRow)().ToDictionary(Function(r) CStr(r("k")), Function(r) CStr(r("v")))
    End Function

    '''<summary>Saves a record as a nurse would: HBsAg unticked, an option, Y, a rate, Yes, a dose and a remark.</summary>
    Private Shared Function SaveExample(ByVal browser As Site) As String
        ' Loads the page fresh and posts its own form back through btSave. The lambda edits the
        ' posted fields first, so the record holds what the page pre-ticks plus these changes.
        Return browser.Click(browser.GetText(Site.PagePath), "btSave",
            Sub(form)
                ' Unticks the third checklist row (the "Negative" result in Job2). That leaves
                ' three procedure rows in the saved record: CBC, CREAT and COAG.
                form.Remove("RptProcData$ctl03$chkSelted")
                form("chks_1_0") = "on"
                form("ChkCeck_1") = "on"
                form("txtipval_102") = "100"
                form("txtipval_202") = "6"
                form("ChkAnaesY_3") = "on"
                form("chks_5_5") = "on"
                form("txtipval_105_0") = "75mg"
                ' Appends to the text the textarea already holds instead of replacing it.
                form("txtcontroltype_6") &= "No contrast allergy"
            End Sub)
    End Function

    <Fact>
    Public Sub WithoutSignIn_ThePageSendsToTheSignIn()
        ' This browser does not follow redirects, so the response is the redirect itself.
        Dim response = New Site(signIn:=False).GetResponse(Site.PagePath)
        ' The Location header may be relative, so it is resolved against the site URL before its
        ' path is compared.
        Dim location As New Uri(New Uri(Site.Url), response.Headers.Location)
        Assert.Equal(HttpStatusCode.Found, response.StatusCode)
        Assert.Equal("/stubs/Login.aspx", location.AbsolutePath)
        ' The return URL arrives percent-encoded and is unescaped before the comparison.
        Assert.Equal("?ReturnUrl=" + Site.PagePath, Uri.UnescapeDataString(location.Query))
    End Sub

    <Fact>
    Public Sub Job1_TheHeaderShowsThePatient()
        Dim page As String = New Site().GetText(Site.PagePath)
        ' Div returns the trimmed inner HTML, so entities and nested markup are compared as raw
        ' text.
        Assert.Equal("PT1001", Site.Div(page, "Div_Patient_ID"))
        Assert.Equal("Rajesh Kumar&nbsp;,  <span>M/ 45Y 2M </span>", Site.Div(page, "Div_Patient_Name"))
        Assert.Equal("IP5001", Site.Div(page, "Div_IP_Number"))
        Assert.Equal("Cardiac Ward", Site.Div(page, "Div_Nursing_Station"))
        Assert.Equal("170 Cm", Site.Div(page, "Div_Height"))
        Assert.Equal("68 Kg", Site.Div(page, "Div_Weight"))
        Assert.Equal("Semi Private", Site.Div(page, "Div_Room_Type"))
        Assert.Equal("Room 204", Site.Div(page, "Div_Room"))
        Assert.Equal("B-12", Site.Div(page, "Div_Bed_Number"))
        'a newborn whose name holds an ampersand, with no year or month age
        Site.Query("INSERT INTO patient VALUES ('PT1002', 'BABY OF MEENA & RAVI', 'F', NULL, NULL, 3) ON CONFLICT DO NOTHING")
        ' PT1002 is requested with an empty IpNo. The expected name is title-cased with its &
        ' HTML-encoded, and the age shows only days because the year and month columns are null.
        page = New Site().GetText("/NS/PrecCatheterization.aspx?Pt_No=PT1002&IpNo=&DoCode=D001")
        Assert.Equal("Baby Of Meena &amp; Ravi&nbsp;,  <span>F/ 3D</span>", Site.Div(page, "Div_Patient_Name"))
    End Sub

    <Fact>
    Public Sub Job2_TheChecklistShowsEachProceduresResult()
        Dim page As String = New Site().GetText(Site.PagePath)
        ' Captures the text directly after each opening tag that contains LblValue, in page order.
        ' The fifth procedure shows dashes.
        Dim results = Regex.Matches(page, "LblValue[^>]*>([^<]*)<").Cast(Of Match)().Select(Function(m) m.Groups(1).Value)
        Assert.Equal({" Haemoglobin - 13.5 g/dL, Total WBC Count - 7800 cells/cumm, Platelet Count - 2.5 lakhs/cumm",
                      "1.1mg/dL", "Negative", " Prothrombin Time - 13 sec, APTT - 31 sec", "------"}, results)
        Dim form As Dictionary(Of String, String) = Site.Fields(page)
        ' Fields keeps only ticked boxes, so the first four procedure rows come ticked and the
        ' fifth posts no chkSelted field.
        Assert.Equal({True, True, True, True, False}, {1, 2, 3, 4, 5}.Select(Function(i) form.ContainsKey("RptProcData$ctl0" + i.ToString() + "$chkSelted")))
    End Sub

    <Fact>
    Public Sub Job3_TheInstructionsAreDrawnFromTheMaster()
        Dim page As String = New Site().GetText(Site.PagePath)
        ' These are exact string and pattern matches, so attribute order and spacing in the
        ' rendered markup matter.
        Assert.Contains("<input id=""chks_2_0"" type=""checkbox"" name=""chks_2_0"" /><label for=""chks_2_0"">Left wrist</label>", page)
        Assert.Contains("<label for=""ChkCeck_1"">Y</label>", page)
        Assert.Matches("name=""txtipval_102""[^>]*/>&nbsp;ml/hr from&nbsp;<input[^>]*name=""txtipval_202""[^>]*/>&nbsp;onwards", page)
        ' Both the Yes and No boxes call mutex(this) when clicked.
        Assert.Matches("id=""ChkAnaesY_3""[^>]*onclick=""javascript:mutex\(this\)"" /><label for=""ChkAnaesY_3"">Yes</label>", page)
        Assert.Matches("id=""ChkAnaesN_3""[^>]*onclick=""javascript:mutex\(this\)"" /><label for=""ChkAnaesN_3"">No</label>", page)
        Assert.Matches("<label for=""chks_6_5"">Clopidogrel</label></span>&nbsp;&nbsp;<input type=""text"" name=""txtipval_105_1""", page)
        Assert.Matches("<textarea[^>]*name=""txtcontroltype_6""", page)
    End Sub

    <Fact>
    Public Sub Job4_SaveWithNothingTickedWarnsInThePanelAndStoresNothing()
        Dim browser As New Site()
        Dim form As Dictionary(Of String, String) = Site.Fields(browser.GetText(Site.PagePath))
        ' ToList copies the keys first, so removing entries does not change the collection being
        ' looped over.
        For Each name As String In form.Keys.Where(Function(k) k.EndsWith("$chkSelted")).ToList()
            form.Remove(name)
        Next
        ' These three fields make up an UpdatePanel partial postback. With async:=True, Post also
        ' adds the X-MicrosoftAjax header, so the answer is a delta rather than a full page.
        form("ScriptManager1") = "UpdatePanel1|btSave"
        form("__ASYNCPOST") = "true"
        form("btSave") = "Save[Alt+S]"
        Dim delta As String = browser.Post(Site.PagePath, form, async:=True)
        Assert.Contains("ShowError('Warning','Please Select Any Procedure');", delta)
        ' The warning comes back and no header row is written.
        Assert.Equal(0, Records().Rows.Count)
    End Sub

    <Fact>
    Public Sub Job4_SaveStoresTheRecordWithItsRows()
        Dim page As String = SaveExample(New Site())
        Assert.Contains("ShowError('Info','Data Saved Successfully');", page)
        Dim record As DataRow = Records().Rows.Cast(Of DataRow)().Single()
        ' Patient, IP and doctor come from the query string, and hospital and user come from the
        ' sign-in. Height and weight match the header's "170 Cm" and "68 Kg".
        Assert.Equal({"PT1001", "IP5001", "D001", "170", "68", "H01", "U01"},
                     {"pt_no", "ip_no", "do_code", "p_height", "p_weight", "ho_code", "user_code"}.Select(Function(c) record(c).ToString()))
        ' A freshly inserted record has identical entry and edit dates.
        Assert.Equal(record("entry_date"), record("edit_date"))
        ' Procedure rows are keyed by their code and have empty remarks, while instruction rows
        ' are keyed by number. For example, rate 100 and hour 6 combine into "100 ml/hr from 6
        ' onwards". Rows 15 and 20 store empty values.
        Assert.Equal(New Dictionary(Of String, String) From {
            {"CBC", " Haemoglobin - 13.5 g/dL, Total WBC Count - 7800 cells/cumm, Platelet Count - 2.5 lakhs/cumm / "},
            {"CREAT", "1.1mg/dL / "}, {"COAG", " Prothrombin Time - 13 sec, APTT - 31 sec / "},
            {"11", "Right wrist| / "}, {"12", "Y / Y"}, {"13", "100 ml/hr from 6 onwards / "}, {"14", "Yes / "},
            {"15", " / "}, {"18", "Aspirin ~ 75mg| / "}, {"20", " / No contrast allergy"}}, Rows())
    End Sub

    <Fact>
    Public Sub Job5_ViewPreviousListsTheRecords()
        Dim browser As New Site()
        SaveExample(browser)
        ' The list is opened from a fresh page load, not from the save response.
        Dim page As String = browser.Click(browser.GetText(Site.PagePath), "BtnViewPrevious")
        ' The expected date uses the 12-hour clock with AM/PM, in the invariant culture, so it
        ' does not depend on the test machine's locale.
        Dim entry As Date = CDate(Records().Rows(0)("entry_date"))
        Assert.Matches("RptPrevData_ctl01_lblslno_0"">1</span>", page)
        Assert.Matches("RptPrevData_ctl01_lblReqDate_0"">" + entry.ToString("dd/MM/yyyy hh:mm:ss tt", Globalization.CultureInfo.InvariantCulture) + "</span>", page)
        Assert.Matches("RptPrevData_ctl01_LblPtNo_0"">PT1001</span>", page)
        Assert.Matches("RptPrevData_ctl01_LblIPNo_0"">IP5001</span>", page)
        Assert.Matches("<input type=""image"" name=""RptPrevData\$ctl01\$imgEdit""[^>]*src=""../Img/Edit.png""", page)
        ' One saved record gives exactly one list row.
        Assert.DoesNotContain("RptPrevData$ctl02", page)
    End Sub

    <Fact>
    Public Sub Job6_EditFillsTheRecordBackAndSaveUpdatesIt()
        Dim browser As New Site()
        SaveExample(browser)
        Dim saved As DataRow = Records().Rows(0)
        Dim list As String = browser.Click(browser.GetText(Site.PagePath), "BtnViewPrevious")
        ' An image button posts its click coordinates as name.x and name.y. Click sets .x to "1"
        ' and the lambda adds .y.
        Dim page As String = browser.Click(list, "RptPrevData$ctl01$imgEdit.x", Sub(form) form("RptPrevData$ctl01$imgEdit.y") = "1")
        Dim filled As Dictionary(Of String, String) = Site.Fields(page)
        ' hdnMode "E" is asserted alongside the refilled fields. The textarea value is trimmed
        ' before comparing.
        Assert.Equal({"E", "on", "on", "on", "on", "100", "6", "on", "on", "75mg", "No contrast allergy"},
                     {"hdnMode", "RptProcData$ctl01$chkSelted", "RptProcData$ctl04$chkSelted", "chks_1_0", "ChkCeck_1", "txtipval_102",
                      "txtipval_202", "ChkAnaesY_3", "chks_5_5", "txtipval_105_0"}.Select(Function(k) filled(k)).Concat({filled("txtcontroltype_6").Trim()}))
        'only the saved row's own boxes: the "Y" of row 1 and Yes tick no other row's "Y" or Yes
        Assert.False(filled.ContainsKey("ChkCeck_4") OrElse filled.ContainsKey("ChkAnaesN_3"))

        ' Posts the refilled form back with only the rate changed.
        page = browser.Click(page, "btSave", Sub(form) form("txtipval_102") = "120")
        Assert.Contains("ShowError('Info','Data Updated Successfully');", page)
        Dim updated As DataRow = Records().Rows.Cast(Of DataRow)().Single()
        ' The update keeps the same pin_slno and entry date and does not add a second header row.
        Assert.Equal(saved("pin_slno"), updated("pin_slno"))
        Assert.Equal(saved("entry_date"), updated("entry_date"))
        Dim stored As Dictionary(Of String, String) = Rows()
        Assert.Equal("120 ml/hr from 6 onwards / ", stored("13"))
        Assert.Equal(" / No contrast allergy", stored("20"))
        ' Instruction rows that were saved empty stay empty after the update.
        Assert.Equal(" / ", stored("15"))
    End Sub

    <Fact>
    Public Sub Job7_PageScriptsAreServedAndFailuresAreLogged()
        Dim browser As New Site()
        Dim page As String = browser.GetText(Site.PagePath)
        For Each script As String In {"Js/util.js", "Js/NS/PrecCatheterization.js"}
            Assert.Contains("<script src=""../" + script + """", page)
            Assert.Equal(HttpStatusCode.OK, browser.GetResponse("/" + script).StatusCode)
        Next
        ' The log sits under src/App_Data of the folder found by Site.Root.
        Dim log As String = Path.Combine(Site.Root, "src", "App_Data", "Error.log")
        ' The log is deleted first, so the assertion sees only what the next request writes.
        File.Delete(log)
        ' The request names a patient and IP number that the database holds no rows for; the page
        ' is expected to log a LoadPatientInfo exception.
        browser.GetText("/NS/PrecCatheterization.aspx?Pt_No=PT9999&IpNo=IP9999&DoCode=D001")
        Assert.Contains("Method : LoadPatientInfo , Exception: ", File.ReadAllText(log))
    End Sub

End Class
