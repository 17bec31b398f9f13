Imports System.IO

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    Private mDate As Date

#Region " UCC DOC NOTES "

    ''' <summary>
    ''' Runs two passes over the department's documents. The first pass appends UCALCPP comments to
    ''' the notes. The second pass fills FileNumber, Consideration and UCCDesc from UCAMCPP, and any
    ''' value that clashes with a stored one goes to the notes instead.
    ''' </summary>
    Public Sub ConvertUCCDocNotes(ByVal conSrc As Odbc.OdbcConnection, ByVal conDest As OleDb.OleDbConnection)
        Dim cmd As New Odbc.OdbcCommand
        Dim cmdDest As New OleDb.OleDbCommand
        Dim da As New Odbc.OdbcDataAdapter
        Dim dr As Odbc.OdbcDataReader
        Dim dt As New DataTable
        Dim intDocID As Integer
        Dim intDeptID As Integer
        Dim lngReceivingNum As Integer
        Dim dblLienAmount As Decimal
        Dim strFileNumber As String
        Dim strCertDate As String
        Dim strComment As String
        Dim strLienNum As String
        Dim strNotes As String
        Dim strReceivingNum As String
        Dim strSQL As String
        Dim strDeptName As String

        cmd.Connection = conSrc
        cmdDest.Connection = conDest

        ' Reset on every call so the caller can tell whether this run ended at a dialog.
        mWarning = False

        ' make sure department is selected
        If cboDepartments.Text = "" Then
            MessageBox.Show("Please select a department from the list.", "No Department Selected")
            mWarning = True
            Exit Sub
        End If

        ' get department id
        strDeptName = cboDepartments.Text
        intDeptID = GetDepartmentID(conDest, strDeptName)

        ' check to see if convert selected docs only - get starting receiving num
        lngReceivingNum = Val(txtReceiving.Text & String.Empty)

        Dim strWhere As String = String.Empty

        If lngReceivingNum > 0 Then strWhere = " WHERE ReceivingNumber >= " & lngReceivingNum

        ' UCC CHANGES - get data from ucalcpp
        strSQL = "SELECT * FROM UCALCPP_UCALCPP.TXT" & strWhere & " ORDER BY ReceivingNumber"
        cmd.CommandText = strSQL
        dr = cmd.ExecuteReader

        While dr.Read
            ' set defaults
            Dim strRecNum As String = String.Empty
            strComment = String.Empty
            strNotes = String.Empty

            ' strRecNum is reset per row, so a null number looks up an empty receiving number and
            ' does not reuse the previous row's document.
            If dr("ReceivingNumber") IsNot System.Convert.DBNull Then
                strRecNum = Trim(CType(dr("ReceivingNumber"), String)) & String.Empty
            End If
            intDocID = GetDocID(conDest, strRecNum, intDeptID)
            UpdateStatus("Converting UCC Notes for doc " & strRecNum, False)

            If dr("Comment") IsNot System.Convert.DBNull Then
                strComment = Trim(CType(dr("Comment"), String)) & String.Empty
            End If

            ' get comment
            If Not String.IsNullOrEmpty(strComment) Then

                ' get current document notes
                strNotes = GetDocNotes(conDest, intDocID)
                If Not String.IsNullOrEmpty(strNotes) Then
                    ' Existing notes come first and the new comment goes on its own line.
                    strComment = strNotes & Environment.NewLine & strComment
                End If

                ' now update
                strSQL = "UPDATE Documents SET Notes = '" & SqlSafe(strComment) & "' WHERE DocID = " & intDocID
                cmdDest.CommandText = strSQL
                cmdDest.ExecuteNonQuery()

            End If

        End While

        ' The reader must be closed before cmd runs the second query.
        dr.Close()

        ' UCC CHANGES - get data from ucamcpp
        strSQL = "SELECT * FROM UCAMCPP_UCAMCPP.TXT" & strWhere
        cmd.CommandText = strSQL
        dr = cmd.ExecuteReader

        While dr.Read
            ' set defaults
            strNotes = String.Empty
            strReceivingNum = String.Empty

            ' get receiving number
            If Not IsDBNull(dr("ReceivingNumber")) Then
                strReceivingNum = dr("ReceivingNumber") & String.Empty
            End If
            intDocID = GetDocID(conDest, strReceivingNum, intDeptID)
            UpdateStatus("Converting UCC Notes for doc " & strReceivingNum, False)

            ' get lien serial number
            If Not IsDBNull(dr("LienSerialNumber")) Then
                strLienNum = Trim(CType(dr("LienSerialNumber"), String))

                ' make sure lien serial number is not already stored in the tx file number
                strFileNumber = GetFileNumber(conDest, intDocID)

                If Not String.IsNullOrEmpty(strFileNumber) Then
                    If Not strFileNumber = strLienNum Then
                        ' store in notes
                        If Not String.IsNullOrEmpty(strNotes) Then
                            strNotes = strNotes & Environment.NewLine
                            ' Clearing the lien number here stops the FileNumber update below, so
                            ' the stored value is kept and the clash is only recorded in the
                            ' notes.
                            strNotes = strNotes & "LIEN SERIAL NUMBER: " & strLienNum
                            strLienNum = String.Empty
                        Else
                            strNotes = strNotes & "LIEN SERIAL NUMBER: " & strLienNum
                            strLienNum = String.Empty
                        End If
                    End If
                End If
            End If

            ' get lien amount
            If Not IsDBNull(dr("LienAmount")) Then
                ' Val ignores the locale and stops at the first character it cannot read, so
                ' "1,250" gives 1.
                dblLienAmount = Val(dr("LienAmount") & String.Empty)

                ' check consideration for lien amount
                Dim dblConsideration As Decimal = GetConsideration(conDest, intDocID)

                ' A stored consideration of zero or less counts as unset, so it is overwritten
                ' without a note.
                If dblConsideration > 0 Then
                    ' make sure they are not equal
                    If Not dblConsideration = dblLienAmount Then
                        ' store in notes
                        If Not String.IsNullOrEmpty(strNotes) Then
                            strNotes = strNotes & Environment.NewLine
                            strNotes = strNotes & "LIEN AMOUNT: " & dblLienAmount
                            dblLienAmount = 0
                        Else
                            strNotes = strNotes & "LIEN AMOUNT: " & dblLienAmount
                            dblLienAmount = 0
                        End If
                    End If
                End If

            End If

            ' get certificate date
            If Not IsDBNull(dr("CertificateDate")) Then
                strCertDate = Trim(CType(dr("CertificateDate"), String))

                ' make sure certificate date is not already stored in the ucc description
                Dim strUCCDesc As String = GetUCCDesc(conDest, intDocID)

                If Not String.IsNullOrEmpty(strUCCDesc) Then
                    ' Dates are compared as trimmed text, so the same date in another format
                    ' counts as a clash and goes to the notes.
                    If Not strUCCDesc = strCertDate Then
                        ' store in notes
                        If Not String.IsNullOrEmpty(strNotes) Then
                            strNotes = strNotes & Environment.NewLine
                            strNotes = strNotes & "CERTIFICATE DATE: " & strCertDate
                            strCertDate = String.Empty
                        Else
                            strNotes = strNotes & "CERTIFICATE DATE: " & strCertDate
                            strCertDate = String.Empty
                        End If
                    End If
                End If
            End If

            ' check for strings
            If Not String.IsNullOrEmpty(strLienNum) Then
                strSQL = "UPDATE Documents SET FileNumber = '" & SqlSafe(strLienNum) & "' WHERE DocID = " & intDocID
                cmdDest.CommandText = strSQL
                ' Each update has its own Try, so one failed field is logged and the other fields
                ' and rows still convert. The flush keeps the log current if the run stops early.
                Try
                    cmdDest.ExecuteNonQuery()
                Catch ex As Exception
                    WriteLogEntry(strReceivingNum & "> exception occurred updating document with Lien Serial Number " & strLienNum)
                Finally
                    mLogWriter.Flush()
                End Try
                ' Cleared after each write so that a later row with a null LienSerialNumber does
                ' not write this row's value again.
                strLienNum = String.Empty
            End If

            ' check for dec
            If dblLienAmount > 0 Then
                strSQL = "UPDATE Documents SET Consideration = " & dblLienAmount & " WHERE DocID = " & intDocID
                cmdDest.CommandText = strSQL
                Try
                    cmdDest.ExecuteNonQuery()
                Catch ex As Exception
                    WriteLogEntry(strReceivingNum & "> exception occurred updating document with Lien Amount " & dblLienAmount)
                Finally
                    mLogWriter.Flush()
                End Try
                ' Reset for the same reason, since the variable lives across rows.
                dblLienAmount = 0
            End If

            ' check for strings
            If Not String.IsNullOrEmpty(strCertDate) Then
                strSQL = "UPDATE Documents SET UCCDesc = '" & SqlSafe(strCertDate) & "' WHERE DocID = " & intDocID
                cmdDest.CommandText = strSQL
                Try
                    cmdDest.ExecuteNonQuery()
                Catch ex As Exception
                    WriteLogEntry(strReceivingNum & "> exception occurred updating document with Certificate Date " & strCertDate)
                Finally
                    mLogWriter.Flush()
                End Try
                ' Reset for the same reason, since the variable lives across rows.
                strCertDate = String.Empty
            End If

            ' check for new notes
            If Not String.IsNullOrEmpty(strNotes) Then

                ' get current document notes
                Dim strDocNotes As String = GetDocNotes(conDest, intDocID)

                If Not String.IsNullOrEmpty(strDocNotes) Then
                    strDocNotes = strDocNotes & Environment.NewLine
                    strDocNotes = strDocNotes & strNotes
                    strNotes = String.Empty
                Else
                    strDocNotes = strDocNotes & strNotes
                    strNotes = String.Empty
                End If

                If Not String.IsNullOrEmpty(strDocNotes) Then
                    strSQL = "UPDATE Documents SET Notes = '" & SqlSafe(strDocNotes) & "' WHERE DocID = " & intDocID
                    cmdDest.CommandText = strSQL
                    Try
                        cmdDest.ExecuteNonQuery()
                    Catch ex As Exception
                        WriteLogEntry(strReceivingNum & "> exception occurred updating document with notes")
                    Finally
                        mLogWriter.Flush()
                    End Try
                    strDocNotes = String.Empty

                End If

            End If

        End While

        dr.Close()
        cmd.Dispose()
        cmdDest.Dispose()

    End Sub

#End Region

End Class
