Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Cylaza.Mediware.CAS.Domain
Imports System.Data
Imports System.Data.SqlClient
Imports System.IO
Imports System.Web.UI.HtmlControls
Imports System.Web
Imports System.Web.Script.Serialization

Partial Class NS_NSMedicineAccept
    Inherits System.Web.UI.Page
    Dim _genFun As New GenFunction
    ''' <summary>
    ''' Shared helper for date formatting and parsing, script registration and logging; the Shared
    ''' page method below cannot reach it and creates its own instance.
    ''' </summary>
    Protected Sub form1_Load(sender As Object, e As EventArgs) Handles form1.Load
        ' Runs only on the first request. It defaults the range to the last two days, so a page
        ' opened on 10/05 shows 08/05 to 10/05. A PT_NO query value locks the patient box and
        ' hides the close button once the document is ready. Postbacks skip all of this and rely
        ' on the button handlers to reload.
        If Not IsPostBack Then
            txtReqFrom.Value = _genFun.GetDateString(Date.Today.AddDays(-2), "dd/MM/yyyy")
            txtReqTo.Value = _genFun.GetDateString(Date.Today, "dd/MM/yyyy")
            If Len(Request("PT_NO")) > 0 Then
                txtPatientID.Value = Request("PT_NO")
                RunScript("$('#DivRightCloseButton').hide();$('#txtPatientID').attr('disabled','disabled');", True)
            End If
            LoadMedBill()
        End If
    End Sub
    ''' <summary>
    ''' Rewrites the patient number, validates the dates and criteria, then binds the bill list and
    ''' asks the client to show the first bill's details; any failed check returns before data is
    ''' fetched.
    ''' </summary>
    Sub LoadMedBill()
        Dim _NSMedAcc As New NSMedicineAcceptBLL
        Dim _dt As DataTable
        Dim bmcslno As String

        If txtPatientID.Value.Trim().Length > 0 Then
            Dim _PatientBLL As New PatientBLL
            ' The converted number replaces the typed one and is also pushed back into the client
            ' box as a JavaScript-encoded string.
            txtPatientID.Value = _PatientBLL.PatientNumberConvert(txtPatientID.Value.Trim())
            RunScript("$('#txtPatientID').val('" + HttpUtility.JavaScriptStringEncode(txtPatientID.Value) + "');", False)
        End If

        ' A blank box leaves its date at DateTime.MinValue, which later checks and the query rely
        ' on.
        Dim FromDate, ToDate As DateTime
        If txtReqFrom.Value <> "" Then
            If (_genFun.ConvertToDate(txtReqFrom.Value.Trim(), FromDate, "dd/MM/yyyy") = False) Then
                RunScript("ShowError('Error','Invalid From Date');")
                Return
            End If
        End If
        If txtReqTo.Value <> "" Then
            If (_genFun.ConvertToDate(txtReqTo.Value.Trim(), ToDate, "dd/MM/yyyy") = False) Then
                RunScript("ShowError('Error','Invalid To Date');")
                Return
            End If
        End If

        ' At least one criterion is required; a patient number alone passes with both dates left
        ' at MinValue.
        If txtPatientID.Value.Trim().Length = 0 And txtReqFrom.Value = "" And txtReqTo.Value = "" Then
            _genFun.RunScript(Me, "ShowError('Warning','Please select any one of the criteria');", False)
            txtPatientID.Focus()
            Return
        End If

        ' A To date without a From date is rejected, but a From date without a To date is allowed
        ' and leaves ToDate at MinValue.
        If txtReqTo.Value <> "" And txtReqFrom.Value = "" Then
            _genFun.RunScript(Me, "ShowError('Warning','Select From Date');", False)
            txtReqFrom.Focus()
            Return
        End If

        Try
            ' The order check runs only when a To date was entered; otherwise a From-only search
            ' (ToDate at MinValue, which is less than any From date) would always fail here.
            If txtReqTo.Value <> "" And ToDate < FromDate Then
                RunScript("ShowError('Warning','To date must be greater than from date')")
                Exit Sub
            End If

            Try

                ' callfrom=MEDDEL passes the "MEDDEL" mode to the query; any other value passes an
                ' empty mode, and Savedata branches on the same value.
                If Request("callfrom") = "MEDDEL" Then
                    _dt = _NSMedAcc.GetMedBillList(Session("OutletCode"), FromDate, ToDate, "MEDDEL", txtPatientID.Value.Trim())
                Else
                    _dt = _NSMedAcc.GetMedBillList(Session("OutletCode"), FromDate, ToDate, "", txtPatientID.Value.Trim())
                End If

                If _dt.Rows.Count > 0 Then
                    bmcslno = _dt.Rows(0)("BMC_SLNO")
                    RunScript("DispMedbillDetl('" & HttpUtility.JavaScriptStringEncode(bmcslno) & "');")
                End If
                RptMedAccept.DataSource = _dt
                RptMedAccept.DataBind()
                ' Wrapped for document ready so the highlight runs after the repeater rows exist
                ' in the page.
                RunScript("$('#tblmedAcc tr:first-child').addClass('selectedCell');", True)
            Catch ex As Exception
                ' Fetch or bind failures are logged and reported to the user, while the outer
                ' catch below only logs.
                _genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
                RunScript("ShowError('Error','Failed to load');")
            End Try
        Catch ex As Exception
            _genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' The key combines the current second with Rnd, so several blocks registered in one request
    ''' get separate keys and are not skipped as duplicates; the final True makes ScriptManager add
    ''' the script tags.
    ''' </summary>
    Private Sub RunScript(Script As String, Optional addScriptTag As Boolean = False)
        If addScriptTag Then
            Script = "$(document).ready(function() {   " & Script & "});"
        End If
        ScriptManager.RegisterClientScriptBlock(Me, Me.GetType(), (DateTime.Now.ToString("yyyyMMddHHmmss") & CStr(Rnd(1500))), Script, True)
    End Sub
    ''' <summary>
    ''' Page method called from client script with a dictionary that must hold "bmcslno"; a missing
    ''' key throws, is caught, and returns an empty string. An empty bmcslno skips the query,
    ''' leaving the new empty table, so the "No data" row is returned.
    ''' </summary>
    <System.Web.Services.WebMethod()> _
    Public Shared Function DispMedbillDetl(paramData As Dictionary(Of String, String)) As String

        Dim _NSMedAcc As New NSMedicineAcceptBLL
        Dim dt As New DataTable
        Dim patFunc As New PatientBLL

        Dim strTable As String = ""
        Dim iCounter As Integer
        Try

            If paramData.Item("bmcslno") <> "" Then
                dt = _NSMedAcc.GetMedDetl(paramData.Item("bmcslno"))
            End If

            ' The markup is assembled as a string and returned for the client to insert; the runat
            ' attribute has no server effect here.
            strTable = "<table id='tblMedAccDetl' class='CommonTable dataTable' style='padding:0px;margin-top:0px' width='100%' border='0' cellspacing='0' cellpadding='4' runat='server'>"
            strTable = strTable & "<thead><tr><th style='width: 5%;'>Sl#</th><th style='width: 30%;'>Item</th><th style='width: 10%;'>Category</th><th style='width: 10%;'>Batch No</th><th style='width: 20%;'>Expiry Date</th>"
            strTable = strTable & "<th style='width: 15%;text-align:center'>Quantity</th><th style='width: 15% ; text-align:center'>Loose Qty</th><th style='width: 15%;text-align:right;padding-right:30px'>MRP</th></tr></thead>"

            If dt.Rows.Count > 0 Then

                strTable = strTable & "<tbody>"
                ' Text columns are HTML-encoded, while the quantity and price columns are written
                ' as they come from the row.
                For Each dr In dt.Rows
                    iCounter = iCounter + 1
                    strTable = strTable & "<tr  class='RwData'><td id='thsl' class='tblRwIndx'>" & iCounter & "</td>"
                    strTable = strTable & "<td style='white-space:normal;width:30%'>" & HttpUtility.HtmlEncode(dr("ITC_DESC")) & "</td>"
                    strTable = strTable & "<td style='white-space:normal'>" & HttpUtility.HtmlEncode(dr("MCC_ALIAS")) & "</td>"
                    strTable = strTable & "<td style='white-space:normal'>" & HttpUtility.HtmlEncode(dr("ITC_BATCHNO")) & "</td>"
                    ' A null expiry date gives an empty cell instead of a formatting failure.
                    If IsDBNull(dr("ITD_EXPDATE")) Then
                        strTable = strTable & "<td style='white-space:normal'></td>"
                    Else
                        strTable = strTable & "<td style='white-space:normal'>" & Format(dr("ITD_EXPDATE"), "dd/MM/yyyy") & "</td>"
                    End If
                    strTable = strTable & "<td style='text-align:center'>" & dr("BDN_QTY") & "</td>"
                    strTable = strTable & "<td style='text-align:center'>" & dr("BDN_LOOSE") & "</td>"
                    ' MRP always shows two decimals, so 12.5 becomes 12.50.
                    strTable = strTable & "<td style='text-align:right;padding-right:30px'>" & Format(dr("ITN_MRP"), "0.00") & "</td>"
                    strTable = strTable & "</tr>"
                Next
                strTable = strTable & "</tbody>"

            Else
                ' colspan 8 matches the eight header columns.
                strTable = strTable & "<tr><td colspan=8>No data available in table</td></tr>"
            End If
            strTable = strTable & "</table>"

            Return strTable
        Catch ex As Exception
            Dim _Gen As New GenFunction
            _Gen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Collects the hidden bill ids of the checked repeater rows and sends them in one call; the
    ''' repeater items must be rebuilt from view state on postback for FindControl to find the
    ''' controls.
    ''' </summary>
    Sub Savedata()
        Dim chkbox As HtmlInputCheckBox
        Dim NSMedAcce As New NSMedicineAcceptBLL
        Dim DrSlnos As New List(Of String)
        Dim DrSlno As String

        Try
            With RptMedAccept
                For i As Integer = 0 To .Items.Count - 1
                    chkbox = DirectCast(.Items(i).FindControl("chkConfirm"), HtmlInputCheckBox)
                    If chkbox.Checked Then
                        DrSlno = DirectCast(.Items(i).FindControl("hidDrslno"), HtmlInputHidden).Value
                        DrSlnos.Add(DrSlno)
                    End If
                Next
            End With

            ' With nothing checked, the user gets a warning and nothing is saved.
            If DrSlnos.Count = 0 Then
                RunScript("ShowError('Warning','Please select any request');")
                Return
            Else
                ' MEDDEL mode records delivery and any other mode records acceptance; both calls
                ' return a Boolean that picks the message.
                If Request("callfrom") = "MEDDEL" Then
                    If NSMedAcce.SaveDelivery(DrSlnos) Then
                        RunScript("ShowError('Info','Data updated successfully');")
                    Else
                        RunScript("ShowError('Error','Failed to save');")
                    End If
                Else
                    If NSMedAcce.SaveAcceptance(DrSlnos) Then
                        RunScript("ShowError('Info','Data updated successfully');")
                    Else
                        RunScript("ShowError('Error','Failed to save');")
                    End If
                End If

            End If
        Catch ex As Exception
            _genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            RunScript("ShowError('Error','Failed to save');")
        End Try
    End Sub

    ''' <summary>
    ''' The list is reloaded after every save attempt, even with no selection or a failed save, so
    ''' the grid shows the stored state.
    ''' </summary>
    Protected Sub btSave_Click(sender As Object, e As EventArgs) Handles btSave.Click
        Savedata()
        LoadMedBill()
    End Sub

    Protected Sub btnShow_Click(sender As Object, e As EventArgs) Handles btnShow.Click
        LoadMedBill()
    End Sub
End Class
