''' <summary>
''' Lists the bills raised against an outlet's drug requests, reads a bill's items, and stamps
''' requests as accepted or delivered. Every query and every save opens its own connection from the
''' ConnectionString setting and disposes it when done. SaveAcceptance moves a request from the
''' default list, where the accepted date is null, into the MEDDEL list. SaveDelivery then drops it
''' from that list.
''' </summary>
Public Class NSMedicineAcceptBLL
    Private Shared Function OpenConnection() As MySqlConnection
        Dim connection As New MySqlConnection(ConfigurationManager.ConnectionStrings("ConnectionString").ConnectionString)
        connection.Open()
        Return connection
    End Function

    Private Shared Function Fill(command As MySqlCommand) As DataTable
        Dim table As New DataTable
        ' The connection is disposed before returning; the filled DataTable keeps its rows, so
        ' callers never hold a connection.
        Using connection As MySqlConnection = OpenConnection()
            command.Connection = connection
            Using adapter As New MySqlDataAdapter(command)
                adapter.Fill(table)
            End Using
        End Using
        Return table
    End Function

    ' Bills issued against the outlet's drug requests: not accepted yet, or with callFrom "MEDDEL" accepted
    ' and not delivered. A date left as Date.MinValue sets no bound; the To date takes in its whole day.
    Public Function GetMedBillList(outletCode As String, fromDate As Date, toDate As Date, callFrom As String, patientNo As String) As DataTable
        Dim command As New MySqlCommand("SELECT BM.BM_NO, BM.BMD_DATE, PH.PHC_NAME, DR.DRD_DATE, DR.pt_no, PT.HOC_PTNAME, DR.DR_SLNO, BM.BMC_SLNO" &
            " FROM BILL_MAST BM JOIN DRUG_REQUEST DR ON DR.DR_SLNO = BM.DR_SLNO" &
            " JOIN PHARMACY PH ON PH.PHC_CODE = BM.PHC_CODE JOIN PATIENT PT ON PT.pt_no = DR.pt_no" &
            " WHERE DR.DRC_OUTLET = @outlet")
        command.Parameters.AddWithValue("@outlet", outletCode)
        If callFrom = "MEDDEL" Then
            command.CommandText &= " AND DR.DRD_ACCEPTED IS NOT NULL AND DR.DRD_DELIVERED IS NULL"
        Else
            command.CommandText &= " AND DR.DRD_ACCEPTED IS NULL"
        End If
        If fromDate <> Date.MinValue Then
            command.CommandText &= " AND BM.BMD_DATE >= @from"
            ' .Date drops the time, so the whole From day counts.
            command.Parameters.AddWithValue("@from", fromDate.Date)
        End If
        If toDate <> Date.MinValue Then
            command.CommandText &= " AND BM.BMD_DATE < @to"
            ' The bound is exclusive at the next midnight: a toDate of 10 March gives BMD_DATE <
            ' 11 March 00:00, so a bill at 23:00 on 10 March is kept.
            command.Parameters.AddWithValue("@to", toDate.Date.AddDays(1))
        End If
        ' VB compares Nothing equal to "", so an empty or Nothing patientNo adds no filter.
        If patientNo <> "" Then
            command.CommandText &= " AND DR.pt_no = @ptno"
            command.Parameters.AddWithValue("@ptno", patientNo)
        End If
        command.CommandText &= " ORDER BY BM.BMD_DATE, BM.BM_NO"
        Return Fill(command)
    End Function

    Public Function GetMedDetl(bmcslno As String) As DataTable
        Dim command As New MySqlCommand("SELECT IT.ITC_DESC, MC.MCC_ALIAS, IT.ITC_BATCHNO, IT.ITD_EXPDATE, BD.BDN_QTY, BD.BDN_LOOSE, IT.ITN_MRP" &
            " FROM BILL_DETL BD JOIN ITEM IT ON IT.ITC_CODE = BD.ITC_CODE JOIN MED_CATEGORY MC ON MC.MCC_CODE = IT.MCC_CODE" &
            " WHERE BD.BMC_SLNO = @bmcslno ORDER BY BD.BD_SLNO")
        command.Parameters.AddWithValue("@bmcslno", bmcslno)
        Return Fill(command)
    End Function

    Public Function SaveAcceptance(drSlnos As List(Of String)) As Boolean
        Return SaveDate("DRD_ACCEPTED", drSlnos)
    End Function

    Public Function SaveDelivery(drSlnos As List(Of String)) As Boolean
        Return SaveDate("DRD_DELIVERED", drSlnos)
    End Function

    ' Records the date and time in the given column of each drug request, in one transaction.
    Private Shared Function SaveDate(column As String, drSlnos As List(Of String)) As Boolean
        Try
            Using connection As MySqlConnection = OpenConnection(), transaction As MySqlTransaction = connection.BeginTransaction()
                ' A column name cannot be a parameter, so it is built into the text; the two
                ' public wrappers pass only fixed names.
                Dim command As New MySqlCommand("UPDATE DRUG_REQUEST SET " & column & " = NOW() WHERE DR_SLNO = @drslno", connection, transaction)
                Dim parameter As MySqlParameter = command.Parameters.Add("@drslno", MySqlDbType.Int32)
                ' One command and parameter serve every id. An empty list runs no update and still
                ' returns True.
                For Each drSlno As String In drSlnos
                    ' CInt throws on a non-numeric id before Commit, and disposing the uncommitted
                    ' transaction rolls back the earlier updates in the batch.
                    parameter.Value = CInt(drSlno)
                    command.ExecuteNonQuery()
                Next
                transaction.Commit()
            End Using
            Return True
        Catch ex As Exception
            Dim _Gen As New GenFunction
            ' The ids are logged joined by commas; the caller learns only False.
            _Gen.AddToLogFile("Method : SaveDate(" & column & ") , Exception: " & ex.Message, ex, String.Join(",", drSlnos), "")
            Return False
        End Try
    End Function
End Class
