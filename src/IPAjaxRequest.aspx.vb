' Serves as an AJAX endpoint page. Each load first checks that the session holds a user code, then
' loads the hospital's decimal-places setting into a page-level field. It then uses the ReqType
' request value to pick one routine of this class and passes request values to it as arguments.
' Any exception raised while loading the setting or running a routine is logged and not rethrown.
Imports System.Web
Imports System.Linq
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain
Imports System.Security.Cryptography
Imports System.IO

Partial Public Class IP_IPAjaxRequest
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Holds the hospital's decimal-places setting for the current request. It is set on every load
    ''' that passes the session check, before any routine runs, so routines that read it get the
    ''' hospital value, or 2 when that setting is blank.
    ''' </summary>
    Dim decimalCount As Decimal

    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load

        ' Len of a missing session entry is 0, so an absent or empty UserCode returns only the
        ' "Session Expired." text and no request type is handled.
        If Len(Session("UserCode")) <= 0 Then

            Response.Write("Session Expired.")

        Else
            Try


                Dim oHosptDto As New HospitalDto()
                Dim oHospitalBLL As New HospitalBLL()
                Dim oCriteria As New Criteria
                ' Retrieve is called with an empty Criteria and only the first record is used. If
                ' no record comes back, the (0) index throws, the Catch below logs it, and no
                ' request type runs.
                oHosptDto = oHospitalBLL.Retrieve(oCriteria)(0)
                ' A Nothing value compares equal to "" here, so it also falls back to 2. As an
                ' example, "3" becomes 3 through CDec, while non-numeric text makes CDec throw
                ' into the Catch.
                If oHosptDto.HospitalDecimal <> "" Then

                    decimalCount = CDec(oHosptDto.HospitalDecimal)
                Else
                    decimalCount = 2
                End If

                ' A ReqType that is missing or matches no Case runs nothing, and this method
                ' writes no response for it.
                Select Case Request("ReqType")

                    Case "GetCustomermulti"
                        GetCustomermulti(Request("Word"))

                    Case "IP_DoctorList"

                        IP_DoctorList(Request("MhCode"), Request("searchval"))

                    Case "IP_DoctorList2"

                        IP_DoctorList2(Request("MhCode"), Request("searchval"))

                    Case "IP_StillBirthDoctorList"

                        IP_StillBirthDoctorList(Request("MhCode"), Request("searchval"))

                    Case "IP_ICDSCategory"

                        IP_ICDSCategoryList(Request("searchval"))

                    Case "IP_ICDSDescription"

                        IP_ICDSDescriptionList(Request("IcCode"), Request("searchval"))

                    Case "IP_SetBLCounter"

                        IP_SetBLBindCounter(Request("MHCODE"))

                    Case "Ip_GetRoomTypeForBlocking"

                        Ip_GetRoomTypeForBlocking(Request("MhCode"), Request("searchval"))

                    Case "IP_GetBedForBlocking"

                        IP_GetBedForBlocking(Request("rtCode"), Request("searchval"))
                    Case "IP_SetMHCode"
                        IP_SetMHCodeSession(Request("MH_Code"), Request("CounterCode"), Request("countername"))

                    Case "NS-BedStatus"
                        ' When Rc_Code is absent, an empty string is passed instead, so
                        ' NS_GetBedStatus never gets Nothing for that argument.
                        If Not IsNothing(Request("Rc_Code")) Then
                            NS_GetBedStatus(Request("NSCode"), Request("Rc_Code"))
                        Else
                            NS_GetBedStatus(Request("NSCode"), "")
                        End If

                    Case "IP_IpList"

                        ' Only the Filter value comes from the request; the first argument is
                        ' always an empty string for this request type.
                        GetIp_List("", Request("Filter"))

                    Case "IP_IpListAdm"
                        ' All ten values come straight from the request, and any key that is
                        ' absent arrives as Nothing.
                        GetIp_ListForAdmission(Request("ptno"), Request("ChkPList"), Request("dcname"), Request("cusname"), Request("insname"), Request("ptname"), Request("phn"), Request("admfrom"), Request("admto"), Request("MhCode"))

                    Case "IP_GetSalutation"
                        IP_GetSalutation(Request("searchval"))

                    Case "IP_GetDelivery"
                        IP_GetDelivery(Request("searchval"))

                    Case "IP_GetDeliveryType"
                        IP_GetDeliveryType(Request("searchval"))

                    Case "IP_GetGravida"
                        IP_GetGravida(Request("searchval"))

                    Case "IP_GetPara"
                        IP_GetPara(Request("searchval"))

                    Case "IP_GetGender"
                        IP_GetGender(Request("Id"), Request("searchval"))

                    Case "IP_GetReasonForAdmissionType2"
                        IP_GetReasonForAdmissionType2(Request("searchval"))

                    Case "IP_AdmGetRoomType"
                        IP_AdmRoomTypes(Request("searchval"))

                    Case "IP_BedDetails"
                        IP_BedDetails(Request("roomTypeCode"), Request("searchval"))

                    Case "GetScheme"
                        SchemeList(Request("sWord"))

                    Case "IP_GetPackage"
                        IP_GetPackage(Request("sWord"), Request("Rccode"), Request("Rtcode"), Request("Sccode"))

                    Case "IP_GetState"
                        IP_StateList(Request("sWord"), Request("nccode"))

                    Case "IP_GetAdmissionCategory"
                        IP_GetAdmissionCategory(Request("sWord"))

                    Case "IP_GetNursingStation"
                        IP_GetNursingStation(Request("MhCode"), Request("searchval"))

                    Case "IP_GetRoomType"
                        IP_GetRoomType(Request("rcCode"), Request("MhCode"), Request("Ptno"), Request("blockedstatus"), Request("bookedroomtype"), Request("nsCode"), Request("searchval"))

                    Case "IP_GetBed"
                        IP_GetBed(Request("rcCode"), Request("nsCode"), Request("MhCode"), Request("selectionstatus"), Request("roomcatcode"), Request("blockedstatus"), Request("searchval"), Request("ptno"))

                    ' IP_GetDoctor serves two request types. This one passes "" as the third
                    ' argument, while IP_GetAssignedDoctor below passes the txtInput value.
                    Case "IP_GetDoctor"
                        IP_GetDoctor(Request("MhCode"), Request("searchval"), "")

                    Case "IP_GetSearchDoctor"
                        IP_GetSearchDoctor(Request("MhCode"), Request("searchval"))

                    Case "IP_GetAdmissionType"
                        IP_GetAdmissionType(Request("searchval"))

                    Case "IP_GetReasonForAdmissionType"
                        IP_GetReasonForAdmissionType(Request("searchval"))

                    Case "IP_RelationsList"
                        IP_RelationsList(Request("sWord"))

                    Case "IP_Description"
                        IP_Description(Request("searchval"))

                    Case "getprocategory"
                        getprocategory(Request("MhCode"), Request("searchval"))

                    Case "RoomAlot"
                        RoomAlotmnt()

                    Case "Getidproof"
                        IP_Getid(Request("searchval"))

                    Case "GetExchangeRate"

                        GetExchangeRate(Request("searchval"))

                    Case "GetRoomTypeIpBooking"

                        IP_GetRoomTypeForIPBooking(Request("searchval"))

                    Case "IP_GetRoomTypeBS"
                        ' The fourth to sixth arguments are fixed empty strings; only the rest
                        ' come from the request.
                        IP_GetRoomTypeBS(Request("rcCode"), Request("MhCode"), Request("searchval"), "", "", "", Request("Word"), Request("Mode"), Request("SharedRoomType"))
                    Case "GetNursingStation"
                        LoadNursingStation(Request("usCode"), Request("oucode"), Request("from"), Request("Word"))
                    Case "IP_GetEncounterEndStartType"
                        IP_GetEncounterType(Request("Type"), Request("searchval"), Request("Emergency"))
                    Case "IP_GetAssignedDoctor"
                        ' This reuses the same doctor lookup as IP_GetDoctor, but with the
                        ' caller's txtInput as the third argument.
                        IP_GetDoctor(Request("MhCode"), Request("searchval"), Request("txtInput"))
                End Select

            Catch ex As Exception
                ' Errors from the hospital lookup, the decimal conversion or any routine end here
                ' and are not rethrown. The client gets whatever was already written before the
                ' failure.
                Dim oGenFunction As New GenFunction()
                ' GetCurrentMethod is evaluated inside Page_Load, so the log always names
                ' Page_Load rather than the routine that failed. The raw URL is logged, which
                ' includes the ReqType query value when it was sent that way.
                oGenFunction.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " + ex.Message + " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            End Try
        End If

    End Sub


End Class
