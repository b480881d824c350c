Namespace Cylaza.Mediware.CAS.Domain

    '''<summary>
    '''A pre-catheterization record (patient, admission, doctor, height, weight, hospital, user, dates), or one of its
    '''detail rows: a ticked procedure (PD_Code set) or an instruction (PD_Code empty).
    '''</summary>
    Public Class PreCatherizationDto
        Public Property Pin_Slno As String
        Public Property PatientNo As String
        Public Property IpNo As String
        Public Property DoCode As String
        Public Property PHeight As String
        Public Property PWeight As String
        Public Property MultiHospitalCode As String
        Public Property UserCode As String
        Public Property piddate As Date
        Public Property pideditdate As Date
        Public Property PC_SLNO As String
        Public Property PD_Code As String
        Public Property Pdn_values As String
        Public Property NpoRemark As String
        Public Property PN_Verify As String
    End Class

End Namespace
