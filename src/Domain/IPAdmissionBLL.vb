Namespace Cylaza.Mediware.CAS.Domain
    Public Class IPAdmissionBLL
        ''' <summary>
        ''' Admissions up to toDate in nursing station nsCode (all when empty), still admitted or
        ''' discharged within the last dischargeHours hours. Mode "" gives one row per admission with the
        ''' patient's own bed; mode "BS" one row per open bed allocation, the patient's and bystanders'.
        ''' The page passes doCode and sFilter empty.
        ''' </summary>
        Public Function GetIPList(ByVal toDate As DateTime, ByVal nsCode As String, ByVal doCode As String, ByVal dischargeHours As Integer, ByVal sFilter As String, ByVal mode As String) As DataTable
            Dim beds As String = If(mode = "BS", " JOIN rmall m ON m.IP_NO = a.IP_NO AND m.RMD_RELESEDATE IS NULL JOIN bed b ON b.BD_CODE = m.BD_CODE", " LEFT JOIN bed b ON b.BD_CODE = a.BD_CODE")
            Return DataAccess.Query("SELECT a.IP_NO, a.PT_NO, p.PTC_PTNAME PTNAME, s.CLC_DESC sac_alias, a.IPD_DATE, n.CLC_DESC NSC_DESC, a.DO_CODE DOCODE," &
                " d.CLC_DESC Doc_Name, p.PTC_PHOTO PATIENTPHOTO, p.PTN_YEARAGE, p.PTN_MONTHAGE, p.PTN_DAYAGE, p.PTC_SEX, b.BD_CODE, b.BDC_NO, " &
                If(mode = "BS", "m.RMC_OCCUPBY", "'P'") & " Rmc_Occupby, p.PTC_NATIONALITY, u.CLC_DESC USC_NAME, a.INS_SLNO, a.SC_CODE, sc.CLC_DESC SCC_DESC," &
                " p.PTC_PTTYPE pttype, a.CU_CODE Cu_code, c.CUC_NAME CuC_name, (SELECT COUNT(*) FROM surgeryreq r WHERE r.IP_NO = a.IP_NO) SurgeryReqcount," &
                " a.IPC_MLC Ipc_Mlc, a.PKC_STATUS Pkc_Status, a.CV_SLNO, a.TR_SLNO, a.IPC_INFECT InfectStatus, a.IPC_STATUS ipc_status," &
                " (SELECT COUNT(*) FROM rounds r WHERE r.IP_NO = a.IP_NO AND DATE(r.RDD_DATE) = CURDATE()) RoundsCnt" &
                " FROM ipadmiss a JOIN patient p ON p.PT_NO = a.PT_NO" & beds &
                " LEFT JOIN codelist s ON s.CL_TYPE = 'SAL' AND s.CL_CODE = p.SA_CODE LEFT JOIN codelist n ON n.CL_TYPE = 'NST' AND n.CL_CODE = b.NS_CODE" &
                " LEFT JOIN codelist d ON d.CL_TYPE = 'DOC' AND d.CL_CODE = a.DO_CODE LEFT JOIN codelist u ON u.CL_TYPE = 'USR' AND u.CL_CODE = a.US_CODE" &
                " LEFT JOIN codelist sc ON sc.CL_TYPE = 'SCH' AND sc.CL_CODE = a.SC_CODE LEFT JOIN customer c ON c.CU_CODE = a.CU_CODE" &
                " WHERE a.IPD_DATE <= @p0 AND (COALESCE(@p1, '') = '' OR b.NS_CODE = @p1)" &
                " AND (a.IPC_STATUS IS NULL OR a.IPD_DISC >= NOW() - INTERVAL @p2 HOUR) ORDER BY a.IPD_DATE, a.IP_NO", toDate, nsCode, dischargeHours)
        End Function

        ''' <summary>
        ''' Admissions of hospital mhCode narrowed by each criterion that is given: patient number,
        ''' the texts (contained), the admission dates and, with chkPList "Y", patients still admitted.
        ''' </summary>
        Public Function GetIPListSearch(ByVal ptNo As String, ByVal chkPList As String, ByVal dcName As String, ByVal cusName As String, ByVal insName As String, ByVal ptName As String, ByVal phone As String, ByVal admFrom As DateTime, ByVal admTo As DateTime, ByVal mhCode As String) As DataTable
            Return DataAccess.Query("SELECT a.IP_NO, a.PT_NO, a.DO_CODE, a.IPD_DATE, a.IPC_STATUS, s.CLC_DESC SACALIAS, p.PTC_PTNAME, d.CLC_DESC DOC_NAME," &
                " i.CLC_DESC INC_DESC, c.CUC_NAME FROM ipadmiss a JOIN patient p ON p.PT_NO = a.PT_NO JOIN codelist d ON d.CL_TYPE = 'DOC' AND d.CL_CODE = a.DO_CODE" &
                " LEFT JOIN codelist s ON s.CL_TYPE = 'SAL' AND s.CL_CODE = p.SA_CODE LEFT JOIN codelist i ON i.CL_TYPE = 'INS' AND i.CL_CODE = a.INS_SLNO" &
                " LEFT JOIN customer c ON c.CU_CODE = a.CU_CODE WHERE (COALESCE(@p0, '') = '' OR a.PT_NO = @p0) AND (COALESCE(@p1, '') <> 'Y' OR a.IPC_STATUS IS NULL)" &
                " AND d.CLC_DESC LIKE CONCAT('%', @p2, '%') AND COALESCE(c.CUC_NAME, '') LIKE CONCAT('%', @p3, '%') AND COALESCE(i.CLC_DESC, '') LIKE CONCAT('%', @p4, '%')" &
                " AND p.PTC_PTNAME LIKE CONCAT('%', @p5, '%') AND COALESCE(p.PTC_PHONE, '') LIKE CONCAT('%', @p6, '%') AND (@p7 IS NULL OR a.IPD_DATE >= @p7)" &
                " AND (@p8 IS NULL OR a.IPD_DATE < @p8) AND (COALESCE(@p9, '') = '' OR a.IPC_MHCODE = @p9) ORDER BY a.IPD_DATE, a.IP_NO",
                ptNo, chkPList, dcName, cusName, insName, ptName, phone, If(admFrom = Date.MinValue, Nothing, CObj(admFrom)), If(admTo = Date.MinValue, Nothing, CObj(admTo.AddDays(1))), mhCode)
        End Function

        ''' <summary>The hospital's customers for which the page's condition holds.</summary>
        Public Function GetCustomermulti(ByVal whereCondition As String, ByVal hoCode As String) As DataTable
            Return DataAccess.Query("SELECT CU_CODE, CUC_NAME, CUC_INSURANCE FROM customer WHERE MH_CODE = @p0 AND " & whereCondition & " ORDER BY CUC_NAME", hoCode)
        End Function

        Public Function GetExchangeRate(ByVal whereCondition As String) As DataTable
            Return DataAccess.Query("SELECT CR_CODE Cr_Code, CR_NAME Cr_Name, CR_RATE Cr_Rate, CR_NOTATION Cr_Notation FROM currency WHERE " & whereCondition & " ORDER BY CR_NAME")
        End Function

        ''' <summary>All room types of the hospital.</summary>
        Public Function GetRoomType(ByVal hoCode As String) As DataTable
            Return DataAccess.Query("SELECT RT_CODE Rt_Code, RTC_DESC Rtc_Desc, RTC_ALIAS Rtc_Alias FROM roomtype WHERE MH_CODE = @p0 ORDER BY RTC_DESC", hoCode)
        End Function

        ''' <summary>
        ''' Room types of the hospital whose text or alias holds searchval, narrowed by room category,
        ''' booked room type and nursing station (one of its beds) when each is given; ptNo,
        ''' blockedStatus and sharedRoomType do not narrow it.
        ''' </summary>
        Public Function GetRoomType(ByVal rcCode As String, ByVal mhCode As String, ByVal ptNo As String, ByVal bookedRoomType As String, ByVal blockedStatus As String, ByVal nsCode As String, ByVal searchval As String, ByVal sharedRoomType As String) As DataTable
            Return DataAccess.Query("SELECT RTC_DESC, RT_CODE, RTC_ALIAS, RTN_TARIFF FROM roomtype r WHERE MH_CODE = @p0 AND (COALESCE(@p1, '') = '' OR RC_CODE = @p1)" &
                " AND (COALESCE(@p2, '') = '' OR RT_CODE = @p2) AND (COALESCE(@p3, '') = '' OR EXISTS (SELECT 1 FROM bed b WHERE b.RT_CODE = r.RT_CODE AND b.NS_CODE = @p3))" &
                " AND (RTC_DESC LIKE CONCAT('%', @p4, '%') OR RTC_ALIAS LIKE CONCAT('%', @p4, '%')) ORDER BY RTC_DESC", mhCode, rcCode, bookedRoomType, nsCode, searchval)
        End Function

        ''' <summary>Encounter types of that kind and emergency flag ("N" when not given).</summary>
        Public Function GetEncounterType(ByVal type As String, ByVal searchval As String, ByVal emergency As String) As DataTable
            Return DataAccess.Query("SELECT EC_CODE, ECC_DESC FROM enctype WHERE ECC_TYPE = @p0 AND ECC_EMERGENCY = COALESCE(@p2, 'N')" &
                " AND ECC_DESC LIKE CONCAT('%', @p1, '%') ORDER BY ECC_DESC", type, searchval, emergency)
        End Function

        Public Function GetMultiDoctor(ByVal mhCode As String, ByVal searchval As String) As DataTable
            Return DataAccess.CodeList("DOC", searchval, "DO_CODE", "DOC_NAME", mhCode)
        End Function

        Public Function GetAdmissionType() As DataTable
            Return DataAccess.CodeList("ADT", "", "AD_CODE", "ADC_DESCRIPTION")
        End Function

        Public Function GetReasonForAdmissionType(ByVal searchval As String) As DataTable
            Return DataAccess.Query("SELECT RSC_DESC, RS_CODE, RSN_DAYS FROM admreason WHERE RSC_DESC LIKE CONCAT('%', @p0, '%') ORDER BY RSC_DESC", searchval)
        End Function

        ''' <summary>
        ''' Packages by name: Amount is the package's rate for the room category, room type and scheme
        ''' where one is set, else its own amount (PackAmount).
        ''' </summary>
        Public Function GetDatatableForPackage(ByVal sWord As String, Optional ByVal pkCode As String = "", Optional ByVal rcCode As String = "", Optional ByVal rtCode As String = "", Optional ByVal scCode As String = "") As DataTable
            Return DataAccess.Query("SELECT p.PK_CODE, p.PKC_DESC, COALESCE((SELECT MAX(r.PRN_AMOUNT) FROM packagerate r WHERE r.PK_CODE = p.PK_CODE" &
                " AND (r.RC_CODE IS NULL OR r.RC_CODE = @p1) AND (r.RT_CODE IS NULL OR r.RT_CODE = @p2) AND (r.SC_CODE IS NULL OR r.SC_CODE = @p3)), p.PKN_AMOUNT) Amount," &
                " p.PKN_AMOUNT PackAmount, p.PKN_IPSTAY pkc_ipstay FROM ippackage p WHERE p.PKC_DESC LIKE CONCAT('%', @p0, '%') ORDER BY p.PKC_DESC", sWord, rcCode, rtCode, scCode)
        End Function

        Public Function GetAllScheme(ByVal sWord As String) As DataTable
            Return DataAccess.CodeList("SCH", sWord, "SC_CODE", "SCC_DESC")
        End Function

        Public Function GetID(ByVal searchval As String) As DataTable
            Return DataAccess.CodeList("IDP", searchval, "ID_CODE", "IDC_DESC")
        End Function

        ''' <summary>A code list (type as in db/schema.sql) as CODE and DESCR, of one parent when given.</summary>
        Public Function GetCodeList(ByVal type As String, ByVal searchval As String, Optional ByVal parent As String = Nothing) As DataTable
            Return DataAccess.CodeList(type, searchval, "CODE", "DESCR", parent)
        End Function

        ''' <summary>The nursing stations of hospital ouCode that user usCode is assigned to.</summary>
        Public Function GetUserNursingStations(ByVal usCode As String, ByVal ouCode As String, ByVal searchval As String) As DataTable
            Return DataAccess.Query("SELECT n.CL_CODE CODE, n.CLC_DESC DESCR FROM codelist n JOIN usernurse u ON u.NS_CODE = n.CL_CODE WHERE n.CL_TYPE = 'NST'" &
                " AND n.CL_PARENT = @p1 AND u.US_CODE = @p0 AND n.CLC_DESC LIKE CONCAT('%', @p2, '%') ORDER BY n.CLC_DESC", usCode, ouCode, searchval)
        End Function
    End Class
End Namespace
