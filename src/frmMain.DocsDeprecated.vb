Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports System.Data.Odbc
Imports System.IO
Imports ConversionStorage.UserSettings
Imports CylaDor.ds1TableAdapters
Imports ConversionStorage

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    Private mLogFile As FileStream
    Private mLogWriter As StreamWriter
    Private mLastUpdate As Date
    Private mWarning As Boolean

    Private sWhere As String
    Private mStaticDate As Date
#Region "Document Conversion"

    ''' <summary>
    ''' Copies every source row whose sequence is zero into the destination, in receiving-number
    ''' order, starting at the number typed in txtDocNumber. For each row it adds the user and
    ''' instrument code if they are missing, then writes the document, its event-log entries and its
    ''' book and page reference.
    ''' </summary>
    Public Sub ConvertDocsDeprecated(ByVal conSrc As OdbcConnection, ByVal conDest As OleDbConnection)
        Dim cmSrc As New OdbcCommand
        Dim cmDest As New OleDbCommand
        Dim daSrcDocs As New OdbcDataAdapter

        Dim dtSrcDocs As New DataTable
        Dim rsSrc As OdbcDataReader


        Dim dblValue As Decimal
        Dim sSQL As String

        Dim lDocID As Integer
        Dim lDeptID As Integer
        Dim lInstID As Integer
        Dim lUserID As Integer
        Dim lBookTypeID As Integer
        Dim lPages As Integer
        Dim lCustomerID As Integer

        Dim sCode As String
        Dim sCustom As String
        Dim sRecordDate As String
        Dim sRecordTime As String
        Dim sDeptName As String
        Dim sDocNumber As String
        Dim sRemarks As String
        Dim sValue As String
        Dim sDocDate As String
        Dim sBook As String
        Dim sPage As String
        Dim sMiscDesc As String
        Dim sCreateDate As String
        Dim sUserName As String

        Dim sReturnTo As String
        Dim sReturnAddress2 As String
        Dim sReturnAddress3 As String
        Dim sReturnCity As String
        Dim sReturnState As String
        Dim sReturnPostalCode As String
        Dim sDateReturned As String

        Dim sNotes As String
        Dim dblAmount As Decimal
        Dim sModifiedDate As String

        Dim iStartDocNumber As Integer

        Dim sSQLUpdate As String


        sReturnTo = ""
        sReturnAddress2 = ""
        sReturnAddress3 = ""
        sReturnCity = ""
        sReturnState = ""
        sReturnPostalCode = ""
        sRemarks = ""
        sCustom = ""
        dblAmount = 0
        sNotes = ""
        lPages = 0
        lBookTypeID = 0
        dblValue = 0

        cmSrc.Connection = conSrc
        cmDest.Connection = conDest

        ' mWarning is set only by the missing-department exit below, so callers can tell an early
        ' stop from a completed run.
        mWarning = False

        If cboDepartments.Text = "" Then
            MessageBox.Show("Please select a department from the list.", "No Department Selected")
            mWarning = True
            Exit Sub
        End If
        sDeptName = cboDepartments.Text


        lDeptID = GetDepartmentID(conDest, sDeptName)


        sDocNumber = txtDocNumber.Text & String.Empty


        ' Val of a blank box is 0, so with no start number every row passes the check in the loop.
        iStartDocNumber = Val(sDocNumber & "")

        If txtDocNumber.Text <> String.Empty Then
            sWhere = " AND ReceivingNumber >= " & iStartDocNumber

        End If


        ' SequenceNumber is held as text padded to six characters, so the literal must keep its
        ' leading spaces to match.
        sSQL = "SELECT * FROM CCBOREP.txt WHERE SequenceNumber = '     0' ORDER BY ReceivingNumber"

        cmSrc.CommandText = sSQL

        rsSrc = cmSrc.ExecuteReader()

        Do While rsSrc.Read()

            ' Rows below the start number are skipped here rather than in the query. A start of 0
            ' keeps every row. Val reads a null or non-numeric number as 0.
            If Val(rsSrc.Item("ReceivingNumber") & "") >= iStartDocNumber Then

                'Val 000001 becomes 1
                'is it a valid number?
                'if so, the numeric value of the string is changed into it's numeric counterpart
                'if not, then the original value of the string is kept
                sDocNumber = Trim(rsSrc.Item("ReceivingNumber")) & ""

                If IsNumeric(sDocNumber) Then
                    sDocNumber = Val(sDocNumber & "").ToString
                End If

                ' A null instrument date becomes an empty string, which the document insert writes
                ' as NULL.
                If rsSrc.Item("InstrumentDate-ISO") IsNot DBNull.Value Then
                    sDocDate = Trim(rsSrc.Item("InstrumentDate-ISO")) & ""
                Else
                    sDocDate = ""
                End If

                sUserName = rsSrc.Item("User") & String.Empty
                lUserID = GetUserID(conDest, sUserName)

                ' A user that is not found is added with an empty full name, marked active, with
                ' cash drawer 1. The id is then looked up again.
                If lUserID = 0 Then
                    sSQL = "INSERT INTO Users (" & _
                        "[UserName], " & _
                        "[FullName], " & _
                        "[Active], " & _
                        "[CashDrawerID]) VALUES ('" & _
                        SqlSafe(sUserName) & "', '', " & _
                        1 & ", " & _
                        1 & ")"
                    cmDest.CommandText = sSQL
                    Try
                        cmDest.ExecuteNonQuery()
                    Catch ex As Exception
                        WriteLogEntry("Exception occurred attempting to create user " & sUserName & ": " & ex.Message)
                    Finally
                        ' Flushing here keeps the log on disk even if a later row stops the run.
                        mLogWriter.Flush()
                    End Try
                    lUserID = GetUserID(conDest, sUserName)
                End If

                ' The filing stamp is split into date and time, then joined again further down. A
                ' stamp that is not a date is left for the check below.
                sRecordDate = Trim(rsSrc.Item("FilingDate-ISO") & "")
                sRecordTime = ""
                If IsDate(sRecordDate) Then
                    sRecordTime = TimeValue(sRecordDate)
                    sRecordDate = DateValue(sRecordDate)
                End If


                sCode = rsSrc.Item("InstrumentCode") & ""


                ' These are cleared on every row so that nothing from an earlier row is carried
                ' into this document.
                sReturnTo = ""
                sReturnAddress2 = ""
                sReturnAddress3 = ""
                sReturnCity = ""
                sReturnState = ""
                sReturnPostalCode = ""
                sDateReturned = ""

                ' The create and modify stamps are the time of conversion, not the filing time.
                sCreateDate = DateValue(Now).ToShortDateString & " " & TimeValue(Now).ToShortTimeString

                sModifiedDate = DateValue(Now).ToShortDateString & " " & TimeValue(Now).ToShortTimeString


                sRecordDate = sRecordDate & " " & sRecordTime

                ' If the joined date and time cannot be read as a date, the record date falls back
                ' to 1/1/1900 with no time, and the row is logged.
                If Not IsDate(sRecordDate) Then
                    WriteLogEntry(sDocNumber & "> Invalid record date time " & sRecordDate & ". Defaulting to 1/1/1900.")
                    sRecordDate = "1/1/1900"
                End If

                ' While this stays empty, no 'Modified' event is written for the document.
                sSQLUpdate = ""

                sValue = rsSrc.Item("Consideration") & ""
                ' Val keeps only the leading numeric part, so "1500.00" gives 1500 and a blank or
                ' non-numeric value gives 0.
                dblValue = Val(sValue & "")
                sNotes = rsSrc.Item("Comments") & ""

                'UPDATE STATUS
                UpdateStatus("Converting doc " & sDocNumber, False)

                ' Empty optional fields are written as NULL rather than ''. Creator and
                ' last-modified user are both 1, the return label is flagged on, and eRecorded and
                ' ReceiptID are 0.
                sSQL = "INSERT INTO Documents (" & _
                    "[DocNumber], " & _
                    "[DepartmentID], " & _
                    "[Pages], " & _
                    "[DocumentDate], " & _
                    "[RecordDateTime], " & _
                    "[CustomerID], " & _
                    "[Notes], " & _
                    "[Consideration], " & _
                    "[UCCDesc], " & _
                    "[ReturnTo], " & _
                    "[ReturnAdd1], " & _
                    "[ReturnAdd2], " & _
                    "[ReturnCity], " & _
                    "[ReturnState], " & _
                    "[ReturnZip], " & _
                    "[DateReturned], " & _
                    "[CreateDateTime], " & _
                    "[CreatorID], " & _
                    "[LastModDateTime], " & _
                    "[LastModID], " & _
                    "[PrintReturnLabel], " & _
                    "[eRecorded], " & _
                    "[ReceiptID]) VALUES (" & _
                    "'" & SqlSafe(sDocNumber) & "', " & _
                    lDeptID & ", " & _
                    lPages & ", " & _
                    IIf(sDocDate.ToString = "", "NULL", "'" & SqlSafe(sDocDate) & "'") & ", " & _
                    "'" & sRecordDate & "', " & _
                    lCustomerID & ", " & _
                    "'" & SqlSafe(sNotes) & "', " & _
                    dblValue & ", " & _
                    "'" & SqlSafe(sMiscDesc) & "', " & _
                    "'" & SqlSafe(sReturnTo) & "', " & _
                    IIf(SqlSafe(sReturnAddress2) = "", "NULL", "'" & SqlSafe(sReturnAddress2) & "'") & ", " & _
                    IIf(SqlSafe(sReturnAddress3) = "", "NULL", "'" & SqlSafe(sReturnAddress3) & "'") & ", " & _
                    IIf(SqlSafe(sReturnCity) = "", "NULL", "'" & SqlSafe(sReturnCity) & "'") & ", " & _
                    IIf(SqlSafe(sReturnState) = "", "NULL", "'" & SqlSafe(sReturnState) & "'") & ", " & _
                    IIf(SqlSafe(sReturnPostalCode) = "", "NULL", "'" & SqlSafe(sReturnPostalCode) & "'") & ", " & _
                    IIf(sDateReturned.ToString = "", "NULL", "'" & sDateReturned & "'") & ", " & _
                    "'" & sCreateDate & "', " & _
                    1 & ", " &
                    "'" & sModifiedDate & "', " & _
                    1 & ", " & _
                    1 & ", " & _
                    0 & ", " & _
                    0 & _
                    ")"
                cmDest.CommandText = sSQL


                Try
                    ' A failed insert is logged and the row is skipped, so nothing is written
                    ' against another document with this number.
                    cmDest.ExecuteNonQuery()
                Catch ex As Exception
                    WriteLogEntry("Exception occurred writing document " & sDocNumber & ": " & ex.Message)
                    Continue Do
                Finally
                    mLogWriter.Flush()
                End Try

                ' The id is found by document number. Everything that hangs off the document is
                ' written only when it is above zero.
                lDocID = GetDocID(conDest, sDocNumber)

                If lDocID > 0 Then
                    ' The 'Converted' entry is stamped with the current time and this machine's
                    ' name.
                    sSQL = "INSERT INTO EventLog (" & _
                        "[Title], " & _
                        "[UserID], " & _
                        "[EventDateTime], " & _
                        "[Details], " & _
                        "[ItemType], " & _
                        "[ItemID], " & _
                        "[Workstation]) " & _
                        "VALUES ('Converted', " & _
                        1 & ", '" & _
                        Now.ToLongTimeString & " " & Now.ToShortDateString & "', " & _
                        "'Document " & SqlSafe(sDocNumber) & " was converted into Document Pro.', " & _
                        2 & ", " & _
                        lDocID & ", '" & _
                        GetMachineName() & "')"
                    cmDest.CommandText = sSQL

                    Try
                        cmDest.ExecuteNonQuery()
                    Catch ex As Exception
                        WriteLogEntry(sDocNumber & "> exception occurred attempting to write Document converted record.")
                    End Try


                    ' The 'Created' entry uses the original record date, so the history shows when
                    ' the document was filed.
                    sSQL = "INSERT INTO EventLog (" & _
                        "[Title], " & _
                        "[UserID], " & _
                        "[EventDateTime], " & _
                        "[Details], " & _
                        "[ItemType], " & _
                        "[ItemID], " & _
                        "[WorkflowTaskID]) " & _
                        "VALUES ('Created', " & _
                        1 & ", '" & _
                        sRecordDate & "', " & _
                        "'Document " & SqlSafe(sDocNumber) & " created.', " & _
                        2 & ", " & _
                        lDocID & ", " & _
                        1 & ")"
                    cmDest.CommandText = sSQL
                    Try
                        cmDest.ExecuteNonQuery()
                    Catch ex As Exception
                        WriteLogEntry(sDocNumber & "> exception occurred attempting to write Document created record.")
                    End Try


                    If sSQLUpdate <> "" Then

                        sSQL = "INSERT INTO EventLog (" & _
                            "[Title], " & _
                            "[UserID], " & _
                            "[EventDateTime], " & _
                            "[Details], " & _
                            "[ItemType], " & _
                            "[ItemID]) " & _
                            "VALUES ('Modified', " & _
                            1 & ", '" & _
                            sSQLUpdate & "', " & _
                            "'Document " & SqlSafe(sDocNumber) & " was modified.', " & _
                            2 & ", " & _
                            lDocID & ")"
                        cmDest.CommandText = sSQL
                        Try
                            cmDest.ExecuteNonQuery()
                        Catch ex As Exception
                            WriteLogEntry(sDocNumber & "> exception occurred attempting to write Document created record.")
                        End Try
                    End If
                End If

                ' This lookup runs even when no document was found, so an unknown code is still
                ' added to Instruments.
                lInstID = GetInstIDByCode(conDest, sCode)

                ' A missing code is added with the code as both name and code and BookTypeID 0,
                ' then looked up again for its id.
                If lInstID = 0 Then
                    WriteLogEntry(sDocNumber & "> Instrument not found. Added new instrument using code " & sCode & " for the name and code fields.")
                    sSQL = "INSERT INTO Instruments (" & _
                        "[Name], " & _
                        "[Code], " & _
                        "[BookTypeID], " & _
                        "[Party1], " & _
                        "[Party2], " & _
                        "IsDocumentType, " & _
                        "Active, " & _
                        "CanRelease, " & _
                        "Restricted, " & _
                        "ShowMainTab, " & _
                        "ShowFeeTab, " & _
                        "ShowRelatingTab, " & _
                        "ShowLegalsTab" & _
                        ") VALUES ('" & _
                        SqlSafe(sCode) & "', '" & _
                        SqlSafe(sCode) & "', " & _
                        0 & ", '', '', " & _
                        1 & ", " & _
                        1 & ", " & _
                        0 & ", " & _
                        0 & ", " & _
                        1 & ", " & _
                        1 & ", " & _
                        1 & ", " & _
                        1 & ")"
                    cmDest.CommandText = sSQL
                    Try
                        cmDest.ExecuteNonQuery()
                    Catch ex As Exception
                        WriteLogEntry("Exception occurred adding Instrument " & sCode & ":" & ex.Message)
                    Finally
                        mLogWriter.Flush()
                    End Try
                    lInstID = GetInstIDByCode(conDest, sCode)
                End If

                ' Record doc instruments
                sBook = Trim(rsSrc.Item("FromBookNumber") & String.Empty)

                sPage = Trim(rsSrc.Item("FromPageNumber") & String.Empty)

                ' A book or page that is numerically zero, such as "0000", is stored as empty.
                ' Non-numeric values are kept as they are.
                If IsNumeric(sBook) = True Then
                    If Val(sBook & "") = 0 Then
                        sBook = String.Empty
                    End If
                End If

                If IsNumeric(sPage) = True Then
                    If Val(sPage & "") = 0 Then
                        sPage = String.Empty
                    End If
                End If

                ' The single instrument row is marked as the primary one.
                If lDocID > 0 Then
                    sSQL = "INSERT INTO DocInstruments (" & _
                        "[DocID], " & _
                        "[InstrumentID], " & _
                        "[Book], " & _
                        "[Page], " & _
                        "[IsPrimary]) VALUES (" & _
                        lDocID & ", " & _
                        lInstID & ", '" & _
                        SqlSafe(sBook) & "', '" & _
                        SqlSafe(sPage) & "', " & _
                        1 & ")"
                    cmDest.CommandText = sSQL
                    Try
                        cmDest.ExecuteNonQuery()
                    Catch ex As Exception
                        WriteLogEntry("Exception occurred writing doc instrument for document " & sDocNumber & ": " & ex.Message)
                    Finally
                        mLogWriter.Flush()
                    End Try
                End If

                ' This lets the form repaint the status text and handle input between rows of a
                ' long run.
                System.Windows.Forms.Application.DoEvents()
            End If
        Loop
        rsSrc.Close()

        cmSrc.Dispose()
        cmDest.Dispose()

    End Sub

#End Region

End Class
