Imports Cylaza.Mediware.CAS.Core
Imports Npgsql

Namespace Cylaza.Mediware.CAS.Domain

    '''<summary>
    '''The pre-catheterization checklist and instructions: masters, the patient's results and the saved records.
    '''</summary>
    Public Class PreCatherizationBLL

        '''<summary>
        '''The patient's latest height (cm) and weight (kg).
        '''</summary>
        Public Function GetHeightWeightByPtNo(ByVal ptNo As String) As DataTable
            Return GetTable("SELECT opn_height, opn_weight FROM op_nursing WHERE pt_no = @p0 ORDER BY entry_date DESC LIMIT 1", ptNo)
        End Function

        '''<summary>
        '''The checklist's procedures in order. The page passes the two filters empty.
        '''</summary>
        Public Function GetProcedureDataForCath(ByVal filter1 As String, ByVal filter2 As String) As DataTable
            Return GetTable("SELECT pd_code, slno, testdet FROM cath_procedure ORDER BY slno")
        End Function

        '''<summary>
        '''For a procedure made of parts, each part that the patient has a result for, with its latest result.
        '''</summary>
        Public Function GetGroupDataValues(ByVal ptNo As String, ByVal pdCode As String) As DataTable
            Return GetTable("SELECT DISTINCT ON (p.slno) p.grpdesc, p.grpcode, r.test_char_res, r.test_num_result, r.test_unit " +
                            "FROM cath_procedure_part p JOIN lab_result r ON r.test_code = p.grpcode AND r.pt_no = @p0 " +
                            "WHERE p.pd_code = @p1 ORDER BY p.slno, r.result_date DESC", ptNo, pdCode)
        End Function

        '''<summary>
        '''The patient's latest result of a single test.
        '''</summary>
        Public Function GetTestValues(ByVal ptNo As String, ByVal pdCode As String) As DataTable
            Return GetTable("SELECT test_char_res, test_num_result, test_unit FROM lab_result WHERE pt_no = @p0 AND test_code = @p1 " +
                            "ORDER BY result_date DESC LIMIT 1", ptNo, pdCode)
        End Function

        '''<summary>
        '''The instruction master in order.
        '''</summary>
        Public Function GetIstructionDataFromMaster() As DataTable
            Return GetTable("SELECT pcn_slno, slno, pcc_desc, pcc_descvalue, pcc_ctrltype FROM cath_instruction ORDER BY slno")
        End Function

        '''<summary>
        '''The patient's records of the admission, numbered 1, 2, ...; ENTRYDATE as "dd/MM/yyyy hh:mm:ss tt".
        '''</summary>
        Public Function GetMasterDataForPatient(ByVal ptNo As String, ByVal ipNo As String) As DataTable
            Return GetTable("SELECT row_number() OVER (ORDER BY pin_slno) AS sl_n0, pin_slno AS reqno, pt_no, ip_no, " +
                            "to_char(entry_date, 'DD/MM/YYYY HH12:MI:SS AM') AS entrydate FROM precath_investigation " +
                            "WHERE pt_no = @p0 AND ip_no = @p1 ORDER BY pin_slno", ptNo, ipNo)
        End Function

        '''<summary>
        '''The procedure rows of record slno. The page passes Date.MinValue, which filters nothing.
        '''</summary>
        Public Function GetSavedProcValues(ByVal ptNo As String, ByVal ipNo As String, ByVal slno As String, ByVal entryDate As Date) As DataTable
            Return GetTable("SELECT d.pin_pdcode, d.pin_verify FROM precath_investigation_detail d JOIN precath_investigation h USING (pin_slno) " +
                            "WHERE h.pt_no = @p0 AND h.ip_no = @p1 AND CAST(h.pin_slno AS text) = @p2 AND d.pin_pdcode IS NOT NULL", ptNo, ipNo, slno)
        End Function

        '''<summary>
        '''The instruction rows of record slno, in the instruction master's order. The page passes Date.MinValue, which filters nothing.
        '''</summary>
        Public Function GetChildDataValues(ByVal ptNo As String, ByVal ipNo As String, ByVal slno As String, ByVal entryDate As Date) As DataTable
            Return GetTable("SELECT d.pin_values, d.pic_nporemark FROM precath_investigation_detail d JOIN precath_investigation h USING (pin_slno) " +
                            "JOIN cath_instruction i ON i.pcn_slno = d.pc_slno " +
                            "WHERE h.pt_no = @p0 AND h.ip_no = @p1 AND CAST(h.pin_slno AS text) = @p2 AND d.pin_pdcode IS NULL ORDER BY i.slno", ptNo, ipNo, slno)
        End Function

        '''<summary>
        '''Stores a record with its detail rows in one transaction: with mode "E" it updates record Pin_Slno and
        '''replaces its rows, else it adds a new record. True when stored.
        '''</summary>
        Public Function SavePreCathInvestigation(ByVal record As PreCatherizationDto, ByVal rows As List(Of PreCatherizationDto), ByVal mode As String) As Boolean
            Try
                Using con As NpgsqlConnection = NewConnection()
                    con.Open()
                    Using tran As NpgsqlTransaction = con.BeginTransaction()
                        Dim pinSlno As Object
                        If mode = "E" Then
                            pinSlno = NewCommand(con, "UPDATE precath_investigation SET do_code = @p1, p_height = CAST(@p2 AS numeric), " +
                                                 "p_weight = CAST(@p3 AS numeric), ho_code = @p4, user_code = @p5, entry_date = @p6, edit_date = @p7 " +
                                                 "WHERE CAST(pin_slno AS text) = @p0 RETURNING pin_slno",
                                                 {record.Pin_Slno, record.DoCode, record.PHeight, record.PWeight, record.MultiHospitalCode,
                                                  record.UserCode, record.piddate, record.pideditdate}).ExecuteScalar()
                            NewCommand(con, "DELETE FROM precath_investigation_detail WHERE pin_slno = @p0", {pinSlno}).ExecuteNonQuery()
                        Else
                            pinSlno = NewCommand(con, "INSERT INTO precath_investigation (pt_no, ip_no, do_code, p_height, p_weight, ho_code, user_code, " +
                                                 "entry_date, edit_date) VALUES (@p0, @p1, @p2, CAST(@p3 AS numeric), CAST(@p4 AS numeric), @p5, @p6, @p7, @p8) " +
                                                 "RETURNING pin_slno",
                                                 {record.PatientNo, record.IpNo, record.DoCode, record.PHeight, record.PWeight, record.MultiHospitalCode,
                                                  record.UserCode, record.piddate, record.pideditdate}).ExecuteScalar()
                        End If
                        For Each row As PreCatherizationDto In rows
                            NewCommand(con, "INSERT INTO precath_investigation_detail (pin_slno, pc_slno, pin_pdcode, pin_values, pic_nporemark, pin_verify) " +
                                       "VALUES (@p0, CAST(@p1 AS integer), NULLIF(@p2, ''), @p3, @p4, @p5)",
                                       {pinSlno, row.PC_SLNO, row.PD_Code, row.Pdn_values, row.NpoRemark, row.PN_Verify}).ExecuteNonQuery()
                        Next
                        tran.Commit()
                    End Using
                End Using
                Return True
            Catch ex As Exception
                Dim gen As New GenFunction
                gen.AddToLogFile("Method : SavePreCathInvestigation , Exception: " + ex.Message, ex, record.UserCode, record.PatientNo)
                Return False
            End Try
        End Function

    End Class

End Namespace
