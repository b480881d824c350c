Imports System
Imports Cylaza.Mediware.CAS.Domain
Imports Cylaza.Mediware.CAS.Core
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Partial Class NS_PrecCatheterization
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' A new page object, with new helpers, is made for each request; the methods below share these
    ''' two, though some still create a local GenFunction.
    ''' </summary>
    Private _PreCatBll As New PreCatherizationBLL
    Private _genFun As New GenFunction

    ''' <summary>
    ''' Fills the header from the query string's Pt_No and IpNo: name, gender and age, then nursing
    ''' station, bed, room type and room, then the latest height and weight. SavePrecathProcedure
    ''' later reads the patient, admission, height and weight back from these divs rather than from
    ''' the query string, so what is shown here is what gets saved.
    ''' </summary>
    Private Sub LoadPatientInfo() 'get patient information
        Dim dept_unit, bed_no, room_TYPE, PatientName As String
        bed_no = ""
        Dim PtNo, ageInfo As String
        Dim _PatientBll As New Cylaza.Mediware.CAS.Domain.PatientBLL
        Dim _InPatientBll As New InPatientBLL
        Dim _dt As New DataTable()
        Dim IpNo As String
        PtNo = Request("Pt_No")
        IpNo = Request("IpNo")
        dept_unit = Request("AdmitDate")

        Try

            ' A missing Pt_No or IpNo leaves the variable Nothing, so Length throws and the Catch
            ' below logs it; the header then stays filled only as far as it got.
            If PtNo.Length > 0 Then

                _dt = _PatientBll.GetPatientById(PtNo, "", "", "", "")
                Div_Patient_ID.InnerText = PtNo
                ' Doubled dots collapse to one, then StrConv capitalises each word and lowercases
                ' the rest, e.g. "ABC DEF" becomes "Abc Def". Rows(0) assumes the patient exists;
                ' an empty result throws into the Catch.
                PatientName = StrConv(_dt.Rows(0)("PTC_PTNAME").ToString.Replace("..", "."), VbStrConv.ProperCase)

                Div_IP_Number.InnerText = IpNo
                ' Each age part is added only when it is not NULL and above 0, e.g. gender "M", 45
                ' years, 0 months and NULL days give "M/ 45Y ".
                ageInfo = _dt.Rows(0)("Gender") + "/ "
                If Not IsDBNull(_dt.Rows(0)("PTN_YEARAGE")) AndAlso _dt.Rows(0)("PTN_YEARAGE") > 0 Then
                    ageInfo = ageInfo & _dt.Rows(0)("PTN_YEARAGE") & "Y "
                End If
                If Not IsDBNull(_dt.Rows(0)("PTN_MONTHAGE")) AndAlso _dt.Rows(0)("PTN_MONTHAGE") > 0 Then
                    ageInfo = ageInfo & _dt.Rows(0)("PTN_MONTHAGE") & "M "
                End If

                If Not IsDBNull(_dt.Rows(0)("PTN_DAYAGE")) AndAlso _dt.Rows(0)("PTN_DAYAGE") > 0 Then
                    ageInfo = ageInfo & _dt.Rows(0)("PTN_DAYAGE") & "D"
                End If

                ' Name and age are HTML-encoded separately; only the comma, the spaces and the
                ' span around the age are raw markup.
                Div_Patient_Name.InnerHtml = Server.HtmlEncode(PatientName) + "&nbsp;, " + " <span>" + Server.HtmlEncode(ageInfo) + "</span>"

            End If
            Dim dtbed As DataTable
            ' The bed details come before the height and weight inside the same Try, so a missing
            ' admission row (Rows(0) on an empty table) also leaves height and weight blank.
            If IpNo.Length > 0 Then
                dtbed = _InPatientBll.GetPatientBedInfoById(IpNo, "")

                ' DataRow looks up column names case-insensitively when there is no exact match,
                ' so these mixed-case names find the lower-case columns of the query. Only
                ' RMC_DESC is checked for NULL.
                dept_unit = dtbed.Rows(0)("Nursing_Station")
                Div_Nursing_Station.InnerText = dept_unit
                bed_no = dtbed.Rows(0)("Bed_Number")
                Div_Bed_Number.InnerText = bed_no
                room_TYPE = dtbed.Rows(0)("Room_Type")
                Div_Room_Type.InnerText = room_TYPE
                If Not IsDBNull(dtbed.Rows(0)("RMC_DESC")) Then
                    Div_Room.InnerText = dtbed.Rows(0)("RMC_DESC")
                Else
                    Div_Room.InnerText = ""
                End If



            End If

            ''height and weight''
            If PtNo.Length > 0 Then
                Dim dt_HW As DataTable = _PreCatBll.GetHeightWeightByPtNo(PtNo)
                If dt_HW.Rows.Count > 0 Then
                    ' The unit follows the number after one space; SavePrecathProcedure recovers
                    ' the number with Split(" ")(0), e.g. "165.5 Cm" gives "165.5", which the save
                    ' casts to numeric.
                    Div_Height.InnerText = dt_HW.Rows(0)("OPN_HEIGHT") & " " & "Cm"
                    Div_Weight.InnerText = dt_HW.Rows(0)("OPN_WEIGHT") & " " & "Kg"
                End If

            End If

        Catch ex As Exception
            Dim gen As New GenFunction
            ' The error is only logged: the page still renders with whatever header fields were
            ' filled before the failure.
            gen.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try

    End Sub
    ''' <summary>
    ''' Binds the patient's saved records for the admission to RptPrevData, numbered from 1 in
    ''' record order; RptPrevData_ItemCommand reads an item's record number, patient, admission and
    ''' entry date back from its controls.
    ''' </summary>
    Public Sub MasterRepeaterFill()
        Dim dtSaved As New DataTable
        dtSaved.Columns.Add("SL_N0")
        dtSaved.Columns.Add("ReqNo")
        dtSaved.Columns.Add("PT_NO")
        dtSaved.Columns.Add("IP_NO")
        dtSaved.Columns.Add("ENTRYDATE")
        Dim PtNo, IpNo As String
        PtNo = Request("Pt_No").ToString()
        IpNo = Request("IpNo").ToString()
        dtSaved = _PreCatBll.GetMasterDataForPatient(PtNo, IpNo)
        RptPrevData.DataSource = dtSaved
        RptPrevData.DataBind()
    End Sub

    ''' <summary>
    ''' Builds one checklist row per procedure with the patient's latest result and binds it to
    ''' RptProcData. CheckStat is "Y" when any result value was found and "N" otherwise; GroupPdCode
    ''' lists the part codes of procedures made of parts. FillProcData repeats this same build and
    ''' then overlays a saved record's ticks, so a change to how rows are built is needed in both.
    ''' </summary>
    Private Sub Fillrepeater()

        Dim dr As DataRow
        Dim dtPrecath As DataTable
        dtPrecath = New DataTable
        dtPrecath.Columns.Add("Slno")
        dtPrecath.Columns.Add("TestDet")
        dtPrecath.Columns.Add("TestVal")
        ' Clone copies only the three-column schema; the new table then adds CheckStat,
        ' GroupPdCode and PD_CODE, all string columns.
        Dim dtprecath_new As DataTable = dtPrecath.Clone()
        dtprecath_new.Columns.Add("CheckStat")
        dtprecath_new.Columns.Add("GroupPdCode")
        dtprecath_new.Columns.Add("PD_CODE")
        dtPrecath = _PreCatBll.GetProcedureDataForCath("", "")
        Dim GrpDesc As String = ""
        Dim GrpCode As String = ""
        Dim PtNo As String = Request("Pt_No").ToString()
        Dim Pdcode_New As String = ""
        For Each row As DataRow In dtPrecath.Rows
            dr = dtprecath_new.NewRow()
            Dim TestVal As String = ""
            Dim Units As String = ""
            ' Stays "N" unless some part or the single test has a non-empty character or numeric
            ' result.
            Dim checkStatus As String = "N"
            Dim TestValcomb As String = ""
            Dim CheckStatcomb As String = ""
            Pdcode_New = row("PD_CODE").ToString()
            Dim dt As DataTable = _PreCatBll.GetGroupDataValues(PtNo, Pdcode_New)
            Dim counter As Integer = 0
            ' A procedure made of parts takes this branch only when the patient has a result for
            ' at least one part; otherwise it falls through to the single-test lookup by its own
            ' PD_CODE.
            If dt.Rows.Count > 0 And dt IsNot Nothing Then
                For Each combRow As DataRow In dt.Rows
                    counter = counter + 1
                    ' The numeric result is checked second, so it wins when both are present:
                    ' character "NEG" and numeric "0.5" show "0.5".
                    If combRow("TEST_CHAR_RES").ToString <> "" Then
                        TestVal = combRow("TEST_CHAR_RES").ToString
                        checkStatus = "Y"
                    End If

                    If combRow("TEST_NUM_RESULT").ToString <> "" Then
                        TestVal = combRow("TEST_NUM_RESULT").ToString
                        checkStatus = "Y"
                    End If

                    ' TestVal and Units are declared per procedure, not per part, so a part with
                    ' an empty value or unit shows the one from the part before it.
                    If combRow("TEST_UNIT").ToString <> "" Then
                        Units = combRow("TEST_UNIT").ToString
                    End If

                    GrpDesc = combRow("GRPDESC").ToString
                    GrpCode = combRow("GrpCode").ToString

                    ' Every part but the last is followed by "," in the text and "|" in the codes.
                    ' Parts Hb/HB (12 g/dL) and Plt/PLT (250 K/uL) give TestVal " Hb - 12 g/dL,
                    ' Plt - 250 K/uL" and GroupPdCode " HB| PLT", both with leading spaces.
                    If counter < dt.Rows.Count Then
                        TestValcomb = TestValcomb + " " + GrpDesc + " - " & TestVal + " " + Units + ","
                        CheckStatcomb = CheckStatcomb + " " + GrpCode + "|"
                    Else
                        TestValcomb = TestValcomb + " " + GrpDesc + " - " & TestVal + " " + Units
                        CheckStatcomb = CheckStatcomb + " " + GrpCode
                    End If


                Next
                dr("TestVal") = TestValcomb
                dr("GroupPdCode") = CheckStatcomb
                dr("PD_CODE") = Pdcode_New
            Else
                ' Single test: the latest lab result whose test code equals this procedure's
                ' PD_CODE.
                Dim dtTestValues As DataTable = _PreCatBll.GetTestValues(PtNo, Pdcode_New)
                If dtTestValues.Rows.Count > 0 Then
                    If dtTestValues.Rows(0)("TEST_CHAR_RES").ToString <> "" Then
                        TestVal = dtTestValues.Rows(0)("TEST_CHAR_RES").ToString
                        checkStatus = "Y"
                    End If
                    If dtTestValues.Rows(0)("TEST_NUM_RESULT").ToString <> "" Then  'checking for numeric value
                        TestVal = dtTestValues.Rows(0)("TEST_NUM_RESULT").ToString
                        checkStatus = "Y"
                    End If
                    If dtTestValues.Rows(0)("TEST_UNIT").ToString <> "" Then
                        Units = dtTestValues.Rows(0)("TEST_UNIT").ToString
                    End If

                    ' Value and unit are joined with no space, e.g. "12" and "mg/dL" give
                    ' "12mg/dL"; GroupPdCode is left unset (DBNull) on this path.
                    dr("TestVal") = TestVal + "" + Units
                    dr("PD_CODE") = row("PD_CODE").ToString()
                Else
                    Units = ""
                    ' With no result at all, dashes are shown and the procedure stays unticked.
                    TestVal = "------"
                    checkStatus = "N"
                    dr("TestVal") = TestVal + "" + Units
                    dr("GroupPdCode") = ""
                    dr("PD_CODE") = Pdcode_New
                End If
            End If
            dr("Slno") = row("Slno").ToString()
            dr("TestDet") = row("TestDet").ToString()
            dr("CheckStat") = checkStatus
            dtprecath_new.Rows.Add(dr)

        Next

        ' Items expose lblSlno, LblTest, LblValue, hidPdcode, hidPdCodeValues and chkSelted, which
        ' ValidatePage, SavePrecathProcedure and FillProcData read back by those IDs.
        RptProcData.DataSource = dtprecath_new
        RptProcData.DataBind()

    End Sub

    ''' <summary>
    ''' Builds the instruction table from the instruction master into PlhPrecathinstr. Page_Load
    ''' calls it on every request, postbacks included, because these controls are created in code
    ''' and must exist again for posted values to reach them and for the click and edit handlers to
    ''' find them. Each control's ID embeds the row's index in master order; SavePrecathProcedure
    ''' and RefillValues recompute the same IDs, so a changed ID pattern must be matched in all
    ''' three.
    ''' </summary>
    Private Sub FillInstructions()

        Dim dtInstructionDataMaster As New DataTable()

        dtInstructionDataMaster = _PreCatBll.GetIstructionDataFromMaster()

        If dtInstructionDataMaster.Rows.Count > 0 Then

            ' SavePrecathProcedure reads this copy back from view state on postback.
            Me.ViewState("ItemData") = dtInstructionDataMaster

            Dim tabMasterInstructions As HtmlTable = New HtmlTable()
            tabMasterInstructions.Attributes.Add("width", "100%")
            tabMasterInstructions.Attributes.Add("cellpadding", "6")
            tabMasterInstructions.Attributes.Add("cellspacing", "")
            tabMasterInstructions.Attributes.Add("style", "margin-bottom: 35px;text-align:left;")
            tabMasterInstructions.ID = "TabMasterInstructions"

            For DtRowCnt As Integer = 0 To dtInstructionDataMaster.Rows.Count - 1

                Dim tblRow As HtmlTableRow = New HtmlTableRow()
                tblRow.Attributes.Add("style", "background-color: #F7F7F7;")

                ' The row ID is the instruction's PCN_SLNO; SavePrecathProcedure saves it as
                ' PC_SLNO, which GetChildDataValues joins back to cath_instruction.
                tblRow.ID = dtInstructionDataMaster.Rows(DtRowCnt)("PCN_SLNO").ToString()

                Dim tblCell_SlNo As HtmlTableCell = New HtmlTableCell()
                tblCell_SlNo.Attributes.Add("style", "vertical-align:text-top;")
                tblCell_SlNo.InnerText = dtInstructionDataMaster.Rows(DtRowCnt)("Slno").ToString()
                tblRow.Controls.Add(tblCell_SlNo)

                Dim tblCell_Instruction As HtmlTableCell = New HtmlTableCell()
                tblCell_Instruction.Attributes.Add("style", "vertical-align:text-top;")
                tblCell_Instruction.InnerText = dtInstructionDataMaster.Rows(DtRowCnt)("PCC_DESC").ToString()
                tblRow.Controls.Add(tblCell_Instruction)

                Dim tblCell_ControlType As HtmlTableCell = New HtmlTableCell()
                tblCell_ControlType.Attributes.Add("style", "vertical-align:text-bottom;")

                Dim ControlCounter As Integer = 0

                ' The layout depends on PCC_DESCVALUE: several "|"-separated options give a
                ' checkbox list, a single value gives the rate and hours boxes, and an empty value
                ' gives the Yes/No pair or a blank cell.
                If dtInstructionDataMaster.Rows(DtRowCnt)("PCC_DESCVALUE").ToString() <> "" Then

                    Dim ULelem As HtmlGenericControl = New HtmlGenericControl("ul")
                    ' SavePrecathProcedure finds a row's option list by this ID.
                    ULelem.ID = "ULelem_" + DtRowCnt.ToString()
                    ULelem.Attributes.Add("style", "list-style-type: none;padding-left:0px;line-height:20px;list-style-position: inside")

                    Dim aryControls As String() = dtInstructionDataMaster.Rows(DtRowCnt)("PCC_DESCVALUE").ToString().Split("|")

                    If aryControls.Length > 1 Then 'checkbox

                        For intcnt As Integer = 0 To aryControls.Length - 1

                            Dim LitSubControls As HtmlGenericControl = New HtmlGenericControl("li")
                            LitSubControls.Attributes.Add("style", "width:100%;")
                            Dim ChkbxInstruction As New CheckBox()
                            ' The ID is "chks_{row+option}_{row}", e.g. row 2, option 1 gives
                            ' "chks_3_2". The trailing row number lets RefillValues pick a row's
                            ' boxes by suffix, and subtracting the row from the middle number
                            ' gives back the option index (3 - 2 = 1).
                            ChkbxInstruction.ID = "chks_" + (DtRowCnt + intcnt).ToString() + "_" + (DtRowCnt).ToString()
                            ChkbxInstruction.CssClass = "checkclass"
                            ' Only a row whose PCC_DESC is exactly "Pre-Medications" gets a text
                            ' box beside each option, "txtipval_{row+100}_{option}", e.g. row 4,
                            ' option 0 gives "txtipval_104_0".
                            If dtInstructionDataMaster.Rows(DtRowCnt)("PCC_DESC").ToString() <> "Pre-Medications" Then
                                ChkbxInstruction.Text = aryControls(intcnt).ToString()
                                LitSubControls.Controls.Add(ChkbxInstruction)
                            Else
                                ChkbxInstruction.Text = aryControls(intcnt).ToString()
                                Dim TxtRate1 As New TextBox
                                TxtRate1.ID = "txtipval_" + (DtRowCnt + 100).ToString() + "_" + intcnt.ToString()
                                TxtRate1.Attributes.Add("maxlength", "30")
                                LitSubControls.Controls.Add(ChkbxInstruction)
                                LitSubControls.Controls.Add(New LiteralControl("&nbsp;"))
                                LitSubControls.Controls.Add(New LiteralControl("&nbsp;"))
                                LitSubControls.Controls.Add(TxtRate1)
                            End If

                            ULelem.Controls.Add(LitSubControls)
                        Next
                        tblCell_ControlType.Controls.Add(ULelem)

                    Else 'Free type

                        Dim TxtRate As New TextBox
                        TxtRate.Attributes.Add("style", "width:20%;")
                        ' The two boxes are "txtipval_{row+100}" and "txtipval_{row+200}", e.g.
                        ' row 7 gives "txtipval_107" and "txtipval_207".
                        TxtRate.ID = "txtipval_" + (DtRowCnt + 100).ToString()
                        TxtRate.Attributes.Add("maxlength", "30")

                        Dim TxtHours As New TextBox
                        TxtHours.Attributes.Add("style", "width:20%;")
                        TxtHours.ID = "txtipval_" + (DtRowCnt + 200).ToString()
                        TxtHours.Attributes.Add("maxlength", "30")

                        ' The value is split on "-" and pieces 3 and 6 are shown between the
                        ' boxes, so it needs at least seven pieces or the indexing throws.
                        ' SavePrecathProcedure rebuilds the saved text from fixed words, not from
                        ' these pieces.
                        Dim Aryvalues As String() = aryControls(0).Split("-")
                        ' X ml/hr from H  onwards

                        tblCell_ControlType.Controls.Add(TxtRate)       '1st text value
                        tblCell_ControlType.Controls.Add(New LiteralControl("&nbsp;"))
                        tblCell_ControlType.Controls.Add(New LiteralControl(Aryvalues(3).ToString()))   '2nd text value
                        tblCell_ControlType.Controls.Add(New LiteralControl("&nbsp;"))
                        tblCell_ControlType.Controls.Add(TxtHours)      '3rd text value
                        tblCell_ControlType.Controls.Add(New LiteralControl("&nbsp;"))
                        tblCell_ControlType.Controls.Add(New LiteralControl(Aryvalues(6).ToString()))   '4th text value
                        ' Marks a rate-and-hours row: it gets no "C" checkbox and no remark box,
                        ' whatever PCC_CTRLTYPE says.
                        ControlCounter = 1
                    End If
                Else
                    '3rd type control Anesthesiologist
                    Dim litAnes As HtmlGenericControl = New HtmlGenericControl("ul")

                    ' Matched on the exact description text. Both boxes call the page's mutex
                    ' script on click; on save, Yes is taken when both are ticked.
                    If dtInstructionDataMaster.Rows(DtRowCnt)("PCC_DESC").ToString() = "Anaesthologist to be informed" Then
                        Dim ChkbxAnaesY As New CheckBox()
                        ChkbxAnaesY.ID = "ChkAnaesY_" + DtRowCnt.ToString()
                        ChkbxAnaesY.Attributes.Add("onclick", "javascript:mutex(this)")
                        ChkbxAnaesY.Text = "Yes"
                        ChkbxAnaesY.CssClass = "checkclass"
                        tblCell_ControlType.Controls.Add(ChkbxAnaesY)
                        Dim ChkbxAnaesN As New CheckBox()
                        ChkbxAnaesN.ID = "ChkAnaesN_" + DtRowCnt.ToString()
                        ChkbxAnaesN.CssClass = "checkclass"
                        ChkbxAnaesN.Attributes.Add("onclick", "javascript:mutex(this)")
                        ChkbxAnaesN.Text = "No"
                        tblCell_ControlType.Controls.Add(New LiteralControl("&nbsp;"))
                        tblCell_ControlType.Controls.Add(New LiteralControl("&nbsp;"))
                        tblCell_ControlType.Controls.Add(ChkbxAnaesN)
                        tblCell_ControlType.Controls.Add(New LiteralControl("&nbsp;"))


                    Else
                        tblCell_ControlType.InnerHtml = "&nbsp;"
                    End If

                End If

                If ControlCounter <> 1 Then
                    ' Type "C" adds one box "ChkCeck_{row}" with text "Y"; when it is ticked,
                    ' SavePrecathProcedure stores "Y" as both the value and the remark of the row.
                    If dtInstructionDataMaster.Rows(DtRowCnt)("PCC_CTRLTYPE").ToString() = "C" Then

                        Dim ChkbxY As New CheckBox()
                        ChkbxY.ID = "ChkCeck_" + DtRowCnt.ToString()
                        ChkbxY.CssClass = "checkclass1"
                        ChkbxY.Text = "Y"
                        tblCell_ControlType.Controls.Add(ChkbxY)

                    End If
                End If

                tblRow.Controls.Add(tblCell_ControlType)

                Dim tblCell_Remark As HtmlTableCell = New HtmlTableCell()
                tblCell_Remark.Attributes.Add("style", "vertical-align:text-top")
                If ControlCounter <> 1 Then
                    ' Type "T" adds a multi-line remark box "txtcontroltype_{row}" whose text is
                    ' saved as the row's remark.
                    If dtInstructionDataMaster.Rows(DtRowCnt)("PCC_CTRLTYPE").ToString() = "T" Then
                        Dim txtRemark As New TextBox
                        txtRemark.Attributes.Add("style", "width:92%;height:100%;resize:none;")
                        txtRemark.Attributes.Add("maxlength", "500")
                        txtRemark.ID = "txtcontroltype_" + DtRowCnt.ToString()
                        txtRemark.TextMode = TextBoxMode.MultiLine
                        tblCell_Remark.Controls.Add(txtRemark)
                    End If
                Else
                    tblCell_Remark.Controls.Add(New LiteralControl("&nbsp;"))
                End If


                tblRow.Controls.Add(tblCell_Remark)
                tabMasterInstructions.Controls.Add(tblRow)




            Next

            ' The table is added only when the master has rows; with none, SavePrecathProcedure
            ' finds no TabMasterInstructions and its save ends in its Catch.
            PlhPrecathinstr.Controls.Add(tabMasterInstructions)

        End If

    End Sub
    ''' <summary>
    ''' Shows sMessage in #divMessage through jQuery, or clears and hides it when sMessage is empty;
    ''' with bAutoHide it fades out after 6000 ms.
    ''' </summary>
    Private Sub ShowMessage(ByVal sMessage As String, Optional ByVal bAutoHide As Boolean = True)
        Dim gen As New GenFunction
        Dim str As String
        If sMessage = "" Then
            str = "$('#divMessage').html('').hide();"
        Else
            str = "$('#divMessage').html('" & sMessage & "');" & _
                "$('#divMessage').show();"
            If bAutoHide Then str = str & "$('#divMessage').delay(6000).fadeOut('slow');"
        End If
        gen.RunScript(Me, str, False)
    End Sub


    ''' <summary>
    ''' Runs only when ValidatePage finds a ticked procedure. Builds the record from the header
    ''' divs, the session and the hidden edit fields, then one detail row per ticked procedure
    ''' followed by one per instruction table row, and hands all of them to SavePreCathInvestigation
    ''' with hdnMode's value. Any exception here is logged and shown as the same warning as a failed
    ''' save.
    ''' </summary>
    Private Sub SavePrecathProcedure()
        Try
            If ValidatePage() Then
                Dim _PrecatBO As PreCatherizationDto
                Dim lstPrecat As List(Of PreCatherizationDto)
                Dim result As Boolean
                Dim PinsertDate As Date

                _PrecatBO = New PreCatherizationDto
                lstPrecat = New List(Of PreCatherizationDto)

                'get values from the port Patient info
                _PrecatBO.PatientNo = Div_Patient_ID.InnerText()
                _PrecatBO.IpNo = Div_IP_Number.InnerText()
                _PrecatBO.DoCode = Request("DoCode").ToString()

                ' A blank div gives Nothing, stored as NULL; otherwise the number before the unit
                ' is kept.
                If (Div_Weight.InnerText.Trim() <> "") Then

                    _PrecatBO.PWeight = Div_Weight.InnerText.Split(" ")(0)
                Else
                    _PrecatBO.PWeight = Nothing
                End If

                If (Div_Height.InnerText.Trim() <> "") Then

                    _PrecatBO.PHeight = Div_Height.InnerText.Split(" ")(0)
                Else
                    _PrecatBO.PHeight = Nothing
                End If

                ' HoCode must be in the session; CheckSession guards only UserCode, so a missing
                ' HoCode throws into the Catch.
                _PrecatBO.MultiHospitalCode = Session("HoCode").ToString.Trim()

                Dim dtInstructionDataMaster As DataTable

                dtInstructionDataMaster = Me.ViewState("ItemData")

                ' Formatting and parsing back with the same pattern drops fractional seconds, e.g.
                ' 14:05:09.734 becomes "02:05:09 PM" and reads back as 14:05:09.000. This value is
                ' always the edit date.
                _genFun.ConvertToDate(Date.Now.ToString("dd/MM/yyyy hh:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture), PinsertDate, "dd/MM/yyyy hh:mm:ss tt")

                _PrecatBO.pideditdate = PinsertDate

                ' Edit data is taken only when hdnMode is "E" and a record number is set;
                ' RptPrevData_ItemCommand fills these hidden fields.
                If hdnMode.Value = "E" And hdnPinSlno.Value <> "" Then
                    _PrecatBO.Pin_Slno = hdnPinSlno.Value.Trim()
                    ' Keeps the record's original entry date, parsed from the text
                    ' GetMasterDataForPatient produced; text that does not fit gives
                    ' Date.MinValue.
                    _genFun.ConvertToDate(hdnEntryDate.Value, _PrecatBO.piddate, "dd/MM/yyyy hh:mm:ss tt")
                Else
                    _PrecatBO.piddate = PinsertDate
                End If

                _PrecatBO.UserCode = Session("UserCode").ToString()

                'code to bind header procedure to the bo

                With RptProcData
                    ' Each ticked procedure becomes a detail row with PD_Code set, its slno as
                    ' PC_SLNO and the shown result text as its value; GetSavedProcValues later
                    ' selects these rows by their non-null code.
                    For intcount As Integer = 0 To RptProcData.Items.Count - 1

                        'Create instance of catherization BO class
                        Dim pretaBo As New PreCatherizationDto
                        'Create instance of Check box

                        Dim chk_user As HtmlInputCheckBox = CType(.Items(intcount).FindControl("chkSelted"), HtmlInputCheckBox)

                        If chk_user.Checked = True Then

                            Dim pc_slno As String = ""
                            Dim pdcode As String = ""
                            Dim testval As String = ""
                            pc_slno = CType(.Items(intcount).FindControl("lblSlno"), Label).Text
                            pretaBo.PC_SLNO = pc_slno

                            pdcode = CType(.Items(intcount).FindControl("hidPdcode"), HtmlInputHidden).Value
                            pretaBo.PD_Code = pdcode
                            testval = CType(.Items(intcount).FindControl("LblValue"), Label).Text
                            pretaBo.Pdn_values = testval
                            pretaBo.PN_Verify = "Y"
                            pretaBo.NpoRemark = ""
                            lstPrecat.Add(pretaBo)

                        End If

                    Next

                End With


                'function to bind Master Instructions and remarks

                Dim tblInstructions As New HtmlTable()

                tblInstructions = CType(PlhPrecathinstr.FindControl("TabMasterInstructions"), HtmlTable)

                Dim ChkBxAnaesY, ChkBxAnaesN As CheckBox

                ' The table holds only the rows FillInstructions added, in master order, so
                ' IsCount here equals the DtRowCnt used to build that row's IDs.
                For IsCount As Integer = 0 To tblInstructions.Controls.Count - 1

                    Dim PCSlno As String
                    Dim pdvalues As String
                    Dim CntrlUl2 As Control
                    Dim ChkBxPIstrChrNumFld As CheckBox
                    Dim PrecatBo_Inst As PreCatherizationDto
                    PrecatBo_Inst = New PreCatherizationDto

                    ' Every row is saved, even with nothing entered, which keeps one saved row per
                    ' instruction for RefillValues to match by position.
                    PCSlno = tblInstructions.Rows(IsCount).ID

                    PrecatBo_Inst.PC_SLNO = PCSlno

                    CntrlUl2 = tblInstructions.Controls(IsCount).FindControl("ULelem_" + IsCount.ToString())
                    pdvalues = ""

                    If Not (CntrlUl2 Is Nothing) Then
                        ' Each li holds one option box, found by its rebuilt ID. The separator
                        ' depends on position, not on which later boxes are ticked: with options
                        ' A|B|C, ticking A and B gives "A|B|", while ticking only C gives "C".
                        For intcnt As Integer = 0 To CntrlUl2.Controls.Count - 1

                            ChkBxPIstrChrNumFld = CType(CntrlUl2.Controls(intcnt).FindControl("chks_" + (IsCount + intcnt).ToString() + "_" + IsCount.ToString()), System.Web.UI.WebControls.CheckBox)
                            Dim ipSubRemark As TextBox

                            If ChkBxPIstrChrNumFld.Checked Then
                                ' The option text boxes are paired here by row ID "18", while
                                ' FillInstructions creates them for the "Pre-Medications"
                                ' description; both must name the same master row for the typed
                                ' text to be kept. A ticked option is stored as "option ~ text".
                                If PCSlno = "18" Then
                                    ipSubRemark = CType(PlhPrecathinstr.FindControl("txtipval_" + (IsCount + 100).ToString() + "_" + intcnt.ToString()), TextBox)
                                    If ipSubRemark IsNot Nothing Then
                                        If intcnt < CntrlUl2.Controls.Count - 1 Then
                                            pdvalues += ChkBxPIstrChrNumFld.Text + " ~ " + ipSubRemark.Text + "|"
                                        Else
                                            pdvalues += ChkBxPIstrChrNumFld.Text + " ~ " + ipSubRemark.Text
                                        End If
                                    End If
                                Else
                                    If intcnt < CntrlUl2.Controls.Count - 1 Then
                                        pdvalues += ChkBxPIstrChrNumFld.Text + "|"
                                    Else
                                        pdvalues += ChkBxPIstrChrNumFld.Text
                                    End If
                                End If


                            End If



                        Next



                    End If

                    ' Yes is checked first, so it wins if both boxes are ticked; the box text
                    ' "Yes" or "No" is appended.
                    ChkBxAnaesY = CType(PlhPrecathinstr.FindControl("ChkAnaesY_" + IsCount.ToString()), CheckBox) 'function for anesthesiologist control type
                    ChkBxAnaesN = CType(PlhPrecathinstr.FindControl("ChkAnaesN_" + IsCount.ToString()), CheckBox)


                    If Not ChkBxAnaesY Is Nothing Then
                        If ChkBxAnaesY.Checked = True Then
                            pdvalues += ChkBxAnaesY.Text

                        ElseIf ChkBxAnaesN.Checked = True Then
                            pdvalues += ChkBxAnaesN.Text
                        End If

                    End If

                    Dim TxtboxV1 As TextBox
                    Dim Txtboxhrs As TextBox

                    ' These boxes exist only on rate-and-hours rows. There the text is "rate ml/hr
                    ' from hours onwards", e.g. 10 and 6 give "10 ml/hr from 6 onwards", and it
                    ' replaces anything gathered above; on other rows it is three spaces and is
                    ' ignored.
                    TxtboxV1 = CType(PlhPrecathinstr.FindControl("txtipval_" + (IsCount + 100).ToString()), TextBox)
                    Txtboxhrs = CType(PlhPrecathinstr.FindControl("txtipval_" + (IsCount + 200).ToString()), TextBox)

                    Dim tval1 As String = ""
                    Dim tval2 As String = ""
                    Dim tval3 As String = ""
                    Dim tval4 As String = ""
                    Dim TxtValue As String


                    If TxtboxV1 IsNot Nothing Then

                        tval1 = TxtboxV1.Text
                        tval2 = "ml/hr from"
                    End If


                    If Txtboxhrs IsNot Nothing Then


                        tval3 = Txtboxhrs.Text
                        tval4 = "onwards"
                    End If

                    TxtValue = tval1 + " " + tval2 + " " + tval3 + " " + tval4


                    ' With both boxes empty the text is still " ml/hr from  onwards", which is not
                    ' blank and is saved.
                    If Not String.IsNullOrWhiteSpace(TxtValue) Then pdvalues = TxtValue

                    If pdvalues = "" Then
                        pdvalues = String.Empty

                    End If

                    PrecatBo_Inst.Pdn_values = pdvalues

                    Dim ipRemark As TextBox
                    Dim ChkBx As CheckBox
                    ' The remark text is trimmed; rows without a remark box save an empty remark.
                    ipRemark = PlhPrecathinstr.FindControl("txtcontroltype_" + IsCount.ToString() + "")
                    ChkBx = PlhPrecathinstr.FindControl("ChkCeck_" + IsCount.ToString() + "")

                    If ipRemark IsNot Nothing Then
                        PrecatBo_Inst.NpoRemark = ipRemark.Text.Trim()
                    Else
                        PrecatBo_Inst.NpoRemark = ""

                    End If

                    ' A ticked "C" box overrides both the remark and the value with "Y".
                    If ChkBx IsNot Nothing Then
                        If ChkBx.Checked = True Then
                            PrecatBo_Inst.NpoRemark = "Y"
                            PrecatBo_Inst.Pdn_values = "Y"
                        End If
                    End If

                    ' An empty PD_Code becomes NULL through NULLIF in the save, which is how
                    ' GetChildDataValues tells instruction rows from procedure rows.
                    PrecatBo_Inst.PD_Code = String.Empty
                    PrecatBo_Inst.PN_Verify = "Y"

                    lstPrecat.Add(PrecatBo_Inst)

                Next

                ' Mode "E" updates the record in hdnPinSlno and replaces all its detail rows; any
                ' other mode inserts a new record.
                result = _PreCatBll.SavePreCathInvestigation(_PrecatBO, lstPrecat, hdnMode.Value)
                If result Then
                    If hdnMode.Value = "E" Then
                        _genFun.RunScript(Me, "ShowError('Info','Data Updated Successfully');", False)

                    Else
                        _genFun.RunScript(Me, "ShowError('Info','Data Saved Successfully');", False)
                    End If
                    ' The rebuild below passes an empty record number, which matches no saved
                    ' record, so the checklist shows only result-based ticks.
                    _genFun.RunScript(Me, "window.location.reload();", False)
                    Fillrepeater()
                    FillProcData(Div_Patient_ID.InnerText(), Div_IP_Number.InnerText(), "")

                Else
                    ' SavePreCathInvestigation has already logged the exception.
                    _genFun.RunScript(Me, "ShowError('Warning','Error While Update');", False)

                End If

            End If


        Catch ex As Exception
            _genFun.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
            _genFun.RunScript(Me, "ShowError('Warning','Error While Update');", False)
        End Try
    End Sub

    ''' <summary>
    ''' Restores the instruction controls of record Pic_slno. Saved row inx is applied to
    ''' instruction row inx, which holds because every save stores one row per instruction and
    ''' GetChildDataValues returns them in master order; a master changed after saving shifts the
    ''' rows. FillInstructions must already have built the controls in this request.
    ''' </summary>
    Public Sub RefillValues(ByVal pic_pt_no As String, ByVal pic_Ip_No As String, ByVal Pic_slno As String)

        ' Every CheckBox under the placeholder at any depth: the option boxes, the Yes/No pair and
        ' the "C" boxes.
        Dim _ListOfCheckbox As List(Of CheckBox) = PlhPrecathinstr.GetAllControlsByType(Of CheckBox)().ToList()
        Dim Saveddata As New DataTable
        Saveddata = _PreCatBll.GetChildDataValues(pic_pt_no, pic_Ip_No, Pic_slno, Date.MinValue)

        For inx As Integer = 0 To Saveddata.Rows.Count - 1


            Dim lstPin_values As String = Saveddata.Rows(inx)("PIN_VALUES").ToString()

            ' A saved value splits into options on "|", and each option into its text and the
            ' typed text on "~", e.g. "X ~ 2 tabs|Y" gives "X ", " 2 tabs" and "Y".
            Dim aryValues As String() = lstPin_values.Split("|")

            For i As Integer = 0 To aryValues.Length - 1 Step 1

                Dim lstSubControls As String = aryValues(i)

                Dim aryValues_txtBoxtext As String() = lstSubControls.Split("~")

                For Each cb As CheckBox In _ListOfCheckbox
                    ' All of a row's boxes end in "_{row}": the option boxes, ChkAnaesY/N and
                    ' ChkCeck, so a saved "Yes" ticks the Yes box and a saved "Y" ticks the "C"
                    ' box by text.
                    If Not cb.ID.EndsWith("_" + inx.ToString()) Then Continue For 'only this row's boxes

                    If aryValues_txtBoxtext.Length > 1 Then

                        If cb.Text = aryValues_txtBoxtext(0).ToString().Trim() Then
                            cb.Checked = True
                            Dim val As String = cb.ID()
                            ' The middle number minus the row is the option index, e.g. "chks_6_4"
                            ' at row 4 gives 2 and the text box "txtipval_104_2".
                            Dim ival As Integer = CInt(val.Split("_")(1)) - inx

                            Dim txtSubVal As TextBox
                            txtSubVal = CType(PlhPrecathinstr.FindControl("txtipval_" + (inx + 100).ToString() + "_" + ival.ToString()), TextBox)

                            If Not txtSubVal Is Nothing Then

                                txtSubVal.Text = aryValues_txtBoxtext(1).Trim().ToString()
                            End If
                        End If


                    Else

                        ' Compared untrimmed; the empty piece after a trailing "|" matches no box.
                        If cb.Text = aryValues(i).ToString() Then
                            cb.Checked = True
                        End If
                    End If

                Next

            Next

            ' Rate-and-hours text splits on single spaces: "10 ml/hr from 6 onwards" gives five
            ' words with the rate at 0 and the hours at 3; the empty case gives "ml/hr", "from",
            ' "", "onwards", so both boxes clear. A rate or hours containing a space shifts these
            ' positions.
            Dim pin_values As String() = Saveddata.Rows(inx)("PIN_VALUES").ToString().Trim().Split(" ")

            Dim TxtValue1 As TextBox
            TxtValue1 = CType(PlhPrecathinstr.FindControl("txtipval_" + (inx + 100).ToString()), TextBox)

            Dim TxtValue2 As TextBox
            TxtValue2 = CType(PlhPrecathinstr.FindControl("txtipval_" + (inx + 200).ToString()), TextBox)

            ' The boxes exist only on rate-and-hours rows, so other rows with two to five words
            ' change nothing here.
            If pin_values.Length > 1 And pin_values.Length <= 5 Then

                If Not TxtValue1 Is Nothing Then
                    If pin_values(0).Trim().ToString() <> "ml/hr" Then
                        TxtValue1.Text = pin_values(0).Trim().ToString()
                    Else
                        TxtValue1.Text = ""
                    End If
                End If
                If Not TxtValue2 Is Nothing Then
                    If pin_values(3).Trim().ToString() <> "onwards" Then
                        TxtValue2.Text = pin_values(3).Trim().ToString()
                    Else
                        TxtValue2.Text = ""
                    End If
                End If
            End If

            Dim ipRemark As TextBox
            ipRemark = CType(PlhPrecathinstr.FindControl("txtcontroltype_" + inx.ToString()), TextBox)

            If Not ipRemark Is Nothing Then

                ' The remark box exists only on "T" rows.
                ipRemark.Text = Saveddata.Rows(inx)("PIC_NPOREMARK").ToString()

            End If
        Next


    End Sub

    ''' <summary>
    ''' True when any procedure is ticked; otherwise registers the warning script and returns False,
    ''' which stops the save.
    ''' </summary>
    Public Function ValidatePage() As Boolean
        Dim result As Boolean = False
        With RptProcData
            For intcount As Integer = 0 To RptProcData.Items.Count - 1
                Dim chk_user As HtmlInputCheckBox = CType(.Items(intcount).FindControl("chkSelted"), HtmlInputCheckBox)
                If chk_user.Checked = True Then
                    result = True
                End If
            Next
        End With
        If Not result Then
            _genFun.RunScript(Me, "ShowError('Warning','Please Select Any Procedure');", False)
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Response.Redirect in CheckSession ends the request when no user is signed in. The header and
    ''' checklist are built only on the first request and kept across postbacks by the controls' own
    ''' state, but the instruction table is rebuilt every time; being built in Load, it exists
    ''' before the click and ItemCommand handlers run.
    ''' </summary>
    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        _genFun.CheckSession()
        If Not IsPostBack Then
            LoadPatientInfo()
            Fillrepeater()

        End If

        FillInstructions()
    End Sub

    Protected Sub btSave_Click(sender As Object, e As EventArgs) Handles btSave.Click

        SavePrecathProcedure()

    End Sub

    ''' <summary>
    ''' Swaps the view to the list of saved records, hiding the checklist and instructions; EditRow
    ''' swaps back.
    ''' </summary>
    Protected Sub BtnViewPrevious_Click(sender As Object, e As EventArgs) Handles BtnViewPrevious.Click
        MasterRepeaterFill()
        RptPrevData.Visible = True
        h2PCCI.Visible = False
        h2PcCLA.Visible = False
        PlhPrecathinstr.Visible = False
        RptProcData.Visible = False
        btSave.Enabled = True
    End Sub


    ''' <summary>
    ''' EditRow puts the page in edit mode: the hidden fields keep the record number and original
    ''' entry date for the next save, then the checklist is rebuilt with the record's ticks and the
    ''' instructions with its values.
    ''' </summary>
    Protected Sub RptPrevData_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.RepeaterCommandEventArgs) Handles RptPrevData.ItemCommand

        Select Case (e.CommandName)
            Case "EditRow"

                hdnMode.Value = "E"
                Dim ptno As String
                Dim ipno As String
                Dim reqno As String
                Dim pinDate As String
                reqno = DirectCast(e.Item.FindControl("lblreqno"), Label).Text
                ptno = DirectCast(e.Item.FindControl("LblPtNo"), Label).Text
                ipno = DirectCast(e.Item.FindControl("LblIPNo"), Label).Text
                pinDate = DirectCast(e.Item.FindControl("hdnEntryDate"), HtmlInputHidden).Value

                hdnPinSlno.Value = reqno
                hdnEntryDate.Value = pinDate

                RptPrevData.Visible = False
                h2PCCI.Visible = True
                h2PcCLA.Visible = True
                PlhPrecathinstr.Visible = True
                RptProcData.Visible = True
                btSave.Enabled = True

                ' FillProcData rebinds the checklist; RefillValues then fills the instruction
                ' controls that Page_Load already rebuilt in this request.
                FillProcData(ptno, ipno, reqno)

                RefillValues(ptno, ipno, reqno)

        End Select

    End Sub

    ''' <summary>
    ''' Same build as Fillrepeater, then a second pass over the bound items: CheckStat starts from
    ''' each item's chkSelted state and is replaced by the saved PIN_VERIFY where a saved procedure
    ''' row has the same PD_CODE. An empty Pic_slno matches no record, so only result-based ticks
    ''' remain.
    ''' </summary>
    Private Sub FillProcData(ByVal pic_pt_no As String, ByVal pic_Ip_No As String, ByVal Pic_slno As String)

        Dim dr As DataRow
        Dim dtPrecath As DataTable
        dtPrecath = New DataTable
        dtPrecath.Columns.Add("Slno")
        dtPrecath.Columns.Add("TestDet")
        dtPrecath.Columns.Add("TestVal")
        Dim dtprecath_new As DataTable = dtPrecath.Clone()
        dtprecath_new.Columns.Add("CheckStat")
        dtprecath_new.Columns.Add("GroupPdCode")
        dtprecath_new.Columns.Add("PD_CODE")
        dtPrecath = _PreCatBll.GetProcedureDataForCath("", "")
        Dim GrpDesc As String = ""
        Dim GrpCode As String = ""
        ' Lab results use the query string's Pt_No, while the saved rows use the arguments.
        Dim PtNo As String = Request("Pt_No").ToString()
        Dim Pdcode_New As String = ""
        Dim Savedata As New DataTable
        Savedata = _PreCatBll.GetSavedProcValues(pic_pt_no, pic_Ip_No, Pic_slno, Date.MinValue)
        For Each row As DataRow In dtPrecath.Rows
            dr = dtprecath_new.NewRow()
            Dim TestVal As String = ""
            Dim Units As String = ""
            Dim checkStatus As String = "N"
            Dim TestValcomb As String = ""
            Dim CheckStatcomb As String = ""
            Pdcode_New = row("PD_CODE").ToString()
            Dim dt As DataTable = _PreCatBll.GetGroupDataValues(PtNo, Pdcode_New)
            Dim counter As Integer = 0
            If dt.Rows.Count > 0 And dt IsNot Nothing Then
                For Each combRow As DataRow In dt.Rows
                    counter = counter + 1
                    If combRow("TEST_CHAR_RES").ToString <> "" Then
                        TestVal = combRow("TEST_CHAR_RES").ToString
                        checkStatus = "Y"
                    End If

                    If combRow("TEST_NUM_RESULT").ToString <> "" Then
                        TestVal = combRow("TEST_NUM_RESULT").ToString
                        checkStatus = "Y"
                    End If

                    If combRow("TEST_UNIT").ToString <> "" Then
                        Units = combRow("TEST_UNIT").ToString
                    End If

                    GrpDesc = combRow("GRPDESC").ToString
                    GrpCode = combRow("GrpCode").ToString

                    If counter < dt.Rows.Count Then
                        TestValcomb = TestValcomb + " " + GrpDesc + " - " & TestVal + " " + Units + ","
                        CheckStatcomb = CheckStatcomb + " " + GrpCode + "|"
                    Else
                        TestValcomb = TestValcomb + " " + GrpDesc + " - " & TestVal + " " + Units
                        CheckStatcomb = CheckStatcomb + " " + GrpCode
                    End If


                Next
                dr("TestVal") = TestValcomb
                dr("GroupPdCode") = CheckStatcomb
                dr("PD_CODE") = Pdcode_New
            Else
                Dim dtTestValues As DataTable = _PreCatBll.GetTestValues(PtNo, Pdcode_New)
                If dtTestValues.Rows.Count > 0 Then
                    If dtTestValues.Rows(0)("TEST_CHAR_RES").ToString <> "" Then
                        TestVal = dtTestValues.Rows(0)("TEST_CHAR_RES").ToString
                        checkStatus = "Y"
                    End If
                    If dtTestValues.Rows(0)("TEST_NUM_RESULT").ToString <> "" Then  'checking for numeric value
                        TestVal = dtTestValues.Rows(0)("TEST_NUM_RESULT").ToString
                        checkStatus = "Y"
                    End If
                    If dtTestValues.Rows(0)("TEST_UNIT").ToString <> "" Then
                        Units = dtTestValues.Rows(0)("TEST_UNIT").ToString
                    End If

                    dr("TestVal") = TestVal + "" + Units
                    dr("PD_CODE") = row("PD_CODE").ToString()
                Else
                    Units = ""
                    TestVal = "------"
                    checkStatus = "N"
                    dr("TestVal") = TestVal + "" + Units
                    dr("GroupPdCode") = ""
                    dr("PD_CODE") = Pdcode_New
                End If
            End If
            dr("Slno") = row("Slno").ToString()
            dr("TestDet") = row("TestDet").ToString()
            dr("CheckStat") = checkStatus
            dtprecath_new.Rows.Add(dr)

        Next

        RptProcData.DataSource = dtprecath_new
        RptProcData.DataBind()



        Dim dtNew As DataTable = New DataTable

        With RptProcData

            dtNew.Columns.Add("Slno")
            dtNew.Columns.Add("TestDet")
            dtNew.Columns.Add("TestVal")
            dtNew.Columns.Add("CheckStat")
            dtNew.Columns.Add("GroupPdCode")
            dtNew.Columns.Add("PD_CODE")

            If RptProcData.Items.Count > 0 Then
                For iItem As Integer = 0 To RptProcData.Items.Count - 1
                    Dim dr_new As DataRow = dtNew.NewRow()

                    dr_new("Slno") = CType(.Items(iItem).FindControl("lblSlno"), Label).Text
                    dr_new("TestDet") = CType(.Items(iItem).FindControl("LblTest"), Label).Text
                    dr_new("TestVal") = CType(.Items(iItem).FindControl("LblValue"), Label).Text

                    dr_new("GroupPdCode") = CType(.Items(iItem).FindControl("hidPdCodeValues"), HtmlInputHidden).Value
                    dr_new("PD_CODE") = CType(.Items(iItem).FindControl("hidPdcode"), HtmlInputHidden).Value


                    Dim chk_user As HtmlInputCheckBox

                    chk_user = CType(.Items(iItem).FindControl("chkSelted"), HtmlInputCheckBox)

                    If chk_user.Checked = True Then

                        dr_new("CheckStat") = "Y"
                    Else
                        dr_new("CheckStat") = "N"
                    End If

                    ' Saved rows come only from record Pic_slno; a procedure without a matching
                    ' saved row keeps its state from the first pass.
                    For Each row As DataRow In Savedata.Rows
                        If Not IsDBNull(row("PIN_PDCODE")) Then
                            If Not IsDBNull(dr_new("PD_CODE")) Then
                                If row("PIN_PDCODE") = dr_new("PD_CODE") Then
                                    dr_new("CheckStat") = row("PIN_VERIFY")
                                End If

                            End If


                        End If

                    Next


                    dtNew.Rows.Add(dr_new)

                Next


            End If

        End With
        ' Rebinding replaces the first binding, so the repeater shows the overlaid ticks.
        RptProcData.DataSource = dtNew
        RptProcData.DataBind()

    End Sub


End Class
