Namespace Cylaza.Mediware.CAS.Domain
    Public Class IPBedStatusBLL
        ''' <summary>
        ''' The beds of station nsCode (active ones with "Y") where the page's condition holds; the
        ''' condition names the bed table BED. Type "R" puts the room type in RTC_DESC and the station
        ''' in nsDesc; any other type the station in RTC_DESC and the room type in roomTypeDesc.
        ''' </summary>
        Public Function GetBedStatus(ByVal nsCode As String, ByVal condition As String, ByVal activeOnly As String, ByVal type As String) As DataTable
            Return DataAccess.Query("SELECT * FROM (SELECT b.BD_CODE, b.BDC_NO, b.BDN_OCCNO, b.BDC_OCCUP, b.BDC_VIPBED, b.BDC_ACTIVE, b.NS_CODE, h.REQ_STATUS, " &
                If(type = "R", "t.RTC_DESC RTC_DESC, n.CLC_DESC nsDesc", "n.CLC_DESC RTC_DESC, t.RTC_DESC roomTypeDesc") &
                " FROM bed b JOIN roomtype t ON t.RT_CODE = b.RT_CODE JOIN codelist n ON n.CL_TYPE = 'NST' AND n.CL_CODE = b.NS_CODE" &
                " LEFT JOIN bedhold h ON h.BD_CODE = b.BD_CODE) BED WHERE BED.NS_CODE = @p0 AND (@p1 <> 'Y' OR BED.BDC_ACTIVE = 'Y')" & condition, nsCode, activeOnly)
        End Function

        ''' <summary>
        ''' Beds of room type rtCode in status occup (A available, B blocked) whose number holds
        ''' searchval, of nursing station nsCode and hospital mhCode when given, with their station.
        ''' </summary>
        Public Function GetBeds(ByVal occup As String, ByVal rtCode As String, ByVal nsCode As String, ByVal mhCode As String, ByVal searchval As String) As DataTable
            Return DataAccess.Query("SELECT b.BDC_NO, b.BD_CODE, n.CLC_DESC NSC_DESC FROM bed b JOIN roomtype t ON t.RT_CODE = b.RT_CODE" &
                " LEFT JOIN codelist n ON n.CL_TYPE = 'NST' AND n.CL_CODE = b.NS_CODE WHERE b.BDC_ACTIVE = 'Y' AND b.BDC_OCCUP = @p0 AND b.RT_CODE = @p1" &
                " AND (COALESCE(@p2, '') = '' OR b.NS_CODE = @p2) AND (COALESCE(@p3, '') = '' OR t.MH_CODE = @p3) AND b.BDC_NO LIKE CONCAT('%', @p4, '%')" &
                " ORDER BY b.BDC_NO", occup, rtCode, nsCode, mhCode, searchval)
        End Function
    End Class

    Public Class RoomAllotmentBLL
        ''' <summary>Room bookings made from fromDate to toDate (whole days), of doctor doCode and status (F, A, C) when given.</summary>
        Public Function GetData(ByVal doCode As String, ByVal fromDate As DateTime, ByVal toDate As DateTime, ByVal status As String) As DataTable
            Return DataAccess.Query("SELECT k.BK_SLNO, t.RTC_DESC, k.PT_NO, s.CLC_DESC sacalias, p.PTC_PTNAME, k.BKD_DATE, k.BKD_BOOKING, d.CLC_DESC DOC_NAME, k.BKC_CANCEL" &
                " FROM roombooking k LEFT JOIN patient p ON p.PT_NO = k.PT_NO LEFT JOIN codelist d ON d.CL_TYPE = 'DOC' AND d.CL_CODE = k.DO_CODE" &
                " LEFT JOIN roomtype t ON t.RT_CODE = k.RT_CODE LEFT JOIN codelist s ON s.CL_TYPE = 'SAL' AND s.CL_CODE = p.SA_CODE" &
                " WHERE k.BKD_BOOKING >= @p1 AND k.BKD_BOOKING < @p2 AND (COALESCE(@p0, '') = '' OR k.DO_CODE = @p0)" &
                " AND (COALESCE(@p3, '') = '' OR k.BKC_CANCEL = @p3) ORDER BY k.BKD_BOOKING, k.BK_SLNO", doCode, fromDate, toDate.AddDays(1), status)
        End Function
    End Class

    Public Class PatientBLL
        ''' <summary>A typed patient number in the form patient numbers are stored in.</summary>
        Public Function PatientNumberConvert(ByVal ptNo As String) As String
            Return ptNo.Trim().ToUpper()
        End Function
    End Class

    Public Class IPPettyCashBLL
        Public Function GeDescriptionList(ByVal searchval As String) As DataTable
            Return DataAccess.CodeList("PCD", searchval, "PtC_CODE", "PtC_DESCRIPTION")
        End Function
    End Class

    Public Class IPHeadBLL
        ''' <summary>Procedure categories.</summary>
        Public Function getprocategory(ByVal searchval As String) As DataTable
            Return DataAccess.CodeList("PRC", searchval, "PC_CODE", "PCC_DESC")
        End Function
    End Class
End Namespace
