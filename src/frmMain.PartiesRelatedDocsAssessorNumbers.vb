Imports ConversionStorage
Imports ConversionStorage.Domain
Imports ConversionStorage.DataController
Imports System.IO
Imports Atalasoft.Imaging.Codec
Imports Atalasoft.Imaging
Imports System.Data.Odbc
Imports System.Data.OleDb
Imports System.Text

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region " Fields "

#End Region

#Region " Methods "

    ''' <summary>
    ''' Converts grantors, then grantees, from two legacy tables into party records on documents in
    ''' the selected department. Optional starting document, starting receiving number and row limit
    ''' come from the text boxes. Rows whose document is not found are logged and not stored.
    ''' </summary>
    Public Sub ConvertParties(ByVal conSrc As OdbcConnection, ByVal conDest As System.Data.OleDb.OleDbConnection)
        Dim cmdSrc As New OdbcCommand ' Command that links to and retrieves data from the source database
        Dim cmdDest As New OleDbCommand ' Command that links to and retrieves data from the destination database
        Dim reader As OdbcDataReader ' Data reader which moves records from the source to the destination database
        Dim adaptor As New OdbcDataAdapter ' Adapter that allows the retrieval of records from the source database
        Dim table As New DataTable ' Table to store source database records
        Dim sql As String ' SQL that will be executed on both databases
        Dim grantorName As String ' Grantor's Name to store in the destination database
        Dim granteeName As String ' Grantee's Name to store in the destination database
        Dim grantorArray As New List(Of Party)
        Dim granteeArray As New List(Of Party)
        Dim newParty As Party
        Dim docNumber As String
        Dim prevDocNumber As String = String.Empty
        Dim docID As Integer
        Dim deptID As Integer
        Dim deptName As String
        Dim docStartNumVal As Integer
        Dim docStart As String
        Dim grantorSortOrder As Integer
        Dim granteeSortOrder As Integer
        Dim nameSuffix As String
        Dim topVar As String
        Dim topVal As Integer
        Dim whereVal As String
        Dim startReceiving As Integer

        ' Links command to source database
        cmdSrc.Connection = conSrc
        ' Links command to output database
        cmdDest.Connection = conDest
        docStart = txtDocNumber.Text & String.Empty
        ' Val parses the leading digits, so "1200" gives 1200 and an empty box gives 0.
        docStartNumVal = Val(docStart & String.Empty)
        ' A blank combo box compares equal to Nothing, so the conversion stops here before any
        ' query runs. mWarning records that this step ended early.
        If cboDepartments.Text = Nothing Then
            MessageBox.Show("Please select a department from the list.", "No Department Selected")
            mWarning = True
            Return
        End If
        ' Gets the DepartmentID to be used for creating documents
        deptName = cboDepartments.Text
        ' Documents are matched only within this department, so the same receiving number in
        ' another department is not picked up.
        deptID = GetDepartmentID(conDest, deptName)

        ' A blank or zero starting receiving number adds no WHERE clause. The same bound applies
        ' to both the grantor and grantee queries.
        startReceiving = Val(txtReceiving.Text & String.Empty)
        whereVal = String.Empty
        If startReceiving > 0 Then whereVal = " WHERE ReceivingNumber >= " & startReceiving

        ' A blank or zero row count adds no TOP clause. The limit applies separately to each of
        ' the two queries.
        topVal = Val(txtRows.Text & String.Empty)
        topVar = String.Empty
        If topVal > 0 Then topVar = " TOP " & topVal

        ' Example: rows "500" and receiving "1200" give "SELECT TOP 500 * FROM
        ' CCCCALCPP_CCALCPP.TXT WHERE ReceivingNumber >= 1200 ORDER BY ...". The sort by receiving
        ' number keeps each document's parties adjacent.
        sql = "SELECT" & topVar & " * FROM CCCCALCPP_CCALCPP.TXT" & whereVal & " ORDER BY ReceivingNumber, SequenceNumber, GrantorSequenceNumber"
        ' Defines SELECT SQL statement for grantor
        cmdSrc.CommandText = sql
        ' Executes SELECT statement for the adapter and places data into the DataReader
        reader = cmdSrc.ExecuteReader
        ' While data exists in the DataReader, insert DataReader data into the destination database
        While reader.Read()
            ' Creates a grantor record for every line in the reader
            If (reader.Item("ReceivingNumber") IsNot System.Convert.DBNull) AndAlso (String.IsNullOrEmpty(docStart) _
                Or Val(reader.Item("ReceivingNumber") & String.Empty) >= docStartNumVal) Then
                ' This branch is reached only for rows with a receiving number at or above the
                ' starting document number. When the starting document box is empty, every row
                ' with a receiving number qualifies.
                Dim dfdList As New List(Of DirtyFieldData)


                If reader.Item("ReceivingNumber") IsNot System.Convert.DBNull Then
                    docNumber = Trim(reader.Item("ReceivingNumber"))
                Else
                    docNumber = "0"
                End If

                'Set the Docnumber
                Dim dfd As New DirtyFieldData
                dfd.DataType = ConvertedDataType.String
                dfd.FieldName = "DocNumber"
                dfd.SingleValue = docNumber
                dfdList.Add(dfd)

                ' A result above zero is treated as a found document. Any other result is logged
                ' below and no party is stored.
                docID = GetDocID(conDest, docNumber, deptID)


                ' The suffix is reset on every row so one party's suffix cannot carry over to the
                ' next.
                nameSuffix = String.Empty
                If reader.Item("NameSuffix") IsNot System.Convert.DBNull Then
                    nameSuffix = reader.Item("NameSuffix") & String.Empty
                End If

                If (reader.Item("GrantorName-60") IsNot System.Convert.DBNull) Then
                    If (Not String.IsNullOrEmpty(nameSuffix)) Then
                        ' The suffix is appended after a single space, untrimmed, for example
                        ' "SMITH JOHN" and "JR" give "SMITH JOHN JR".
                        grantorName = Trim(reader.Item("GrantorName-60")) & " " & nameSuffix
                    Else
                        grantorName = Trim(reader.Item("GrantorName-60")) & String.Empty
                    End If
                Else
                    grantorName = String.Empty
                End If
                dfd = New DirtyFieldData
                dfd.DataType = ConvertedDataType.String
                dfd.FieldName = "PartyName"
                dfd.SingleValue = grantorName
                dfdList.Add(dfd)

                ' The numbering restarts whenever the receiving number changes, which depends on
                ' the ORDER BY keeping each document's rows together. For example, rows for 1001,
                ' 1001, 1002 get sort orders 1, 2, 1.
                If docNumber <> prevDocNumber Then
                    grantorSortOrder = 0
                End If
                grantorSortOrder += 1
                dfd = New DirtyFieldData
                dfd.DataType = ConvertedDataType.Numeric
                dfd.FieldName = "SortOrder"
                dfd.SingleValue = grantorSortOrder
                dfdList.Add(dfd)


                'set the type to Grantor
                dfd = New DirtyFieldData
                dfd.DataType = ConvertedDataType.Numeric
                dfd.FieldName = "PartyType"
                dfd.SingleValue = Enumerations.DocumentPartyType.firstPartyGrantors
                dfdList.Add(dfd)

                ' The raw name, sort order and type go through the cleaner as field entries. The
                ' Party built below takes its values from the result, not from the locals.
                Dim cleanedParty As CleanedUpParty = PartyTextCleaner.Clean(dfdList)


                newParty = New Party

                '
                ' Map the cleaned up fields only!!
                '

                ' Sets the document ID from the destination database for use in the PartyDef record
                newParty.DocumentID = docID
                ' Sets the grantor from the source database for use in the PartyDef record
                newParty.PartyName = cleanedParty.PartyName
                ' Sets the party type to a Grantor (1) for use in the PartyDef record
                newParty.PartyType = cleanedParty.PartyType
                ' Sets the sort order for use in the PartyDef record
                newParty.SortOrder = cleanedParty.SortOrder

                ' Places the grantor into an array
                grantorArray.Add(newParty)

                UpdateStatus("Converting grantor " & grantorName & " for doc " & docNumber, False)

                ' Inserts the grantor data from the DataReader into the destination database only if the document exists
                If docID > 0 Then
                    Try
                        DataController.Parties.StoreParty(newParty)

                    Catch ex As Exception
                        ' A failed store skips only this party. The loop continues with the next
                        ' row.
                        WriteLogEntry(docNumber & "> exception occurred writing grantor record: " & newParty.PartyName)
                    Finally
                        ' The log is flushed after every attempted store, whether it succeeded or
                        ' failed, so entries reach the file as the run progresses.
                        mLogWriter.Flush()
                    End Try
                Else
                    WriteLogEntry(docNumber & "> no document found for grantor " & newParty.PartyName)
                End If
            End If
            ' This is set after every row, including rows the filter skipped. For those rows
            ' docNumber still holds the last number that was processed, so the sort numbering
            ' continues unbroken.
            prevDocNumber = docNumber
        End While
        reader.Close()

        ' Defines SELECT SQL statement for the grantee
        sql = "SELECT" & topVar & " * FROM CCCCAMCPP_CCAMCPP.TXT" & whereVal & " ORDER BY ReceivingNumber, SequenceNumber, GranteeSequenceNumber"
        cmdSrc.CommandText = sql
        ' Executes SELECT statement for the adapter and places data into the DataReader
        reader = cmdSrc.ExecuteReader
        ' While data exists in the DataReader, insert DataReader data into the destination database
        While reader.Read()
            ' Creates a grantee record for every line in the reader
            If reader.Item("ReceivingNumber") IsNot System.Convert.DBNull AndAlso (String.IsNullOrEmpty(docStart) _
                Or Val(reader.Item("ReceivingNumber") & String.Empty) >= docStartNumVal) Then
                Dim dfdList As New List(Of DirtyFieldData)

                If reader.Item("ReceivingNumber") IsNot System.Convert.DBNull Then
                    docNumber = Trim(reader.Item("ReceivingNumber"))
                Else
                    docNumber = "0"
                End If

                'Set the Docnumber
                Dim dfd As New DirtyFieldData
                dfd.DataType = ConvertedDataType.String
                dfd.FieldName = "DocNumber"
                dfd.SingleValue = docNumber
                dfdList.Add(dfd)

                docID = GetDocID(conDest, docNumber, deptID)

                nameSuffix = String.Empty
                If reader.Item("NameSuffix") IsNot System.Convert.DBNull Then
                    nameSuffix = reader.Item("NameSuffix") & String.Empty
                End If

                If (reader.Item("GranteeName-60") IsNot System.Convert.DBNull) Then
                    If (Not String.IsNullOrEmpty(nameSuffix)) Then
                        granteeName = Trim(reader.Item("GranteeName-60")) & " " & nameSuffix
                    Else
                        granteeName = Trim(reader.Item("GranteeName-60")) & String.Empty
                    End If
                Else
                    granteeName = String.Empty
                End If
                dfd = New DirtyFieldData
                dfd.DataType = ConvertedDataType.String
                dfd.FieldName = "PartyName"
                dfd.SingleValue = granteeName
                dfdList.Add(dfd)

                ' The grantee numbering restarts on each new receiving number. prevDocNumber still
                ' holds the last grantor's number when this pass begins, but granteeSortOrder
                ' starts at zero, so the first grantee still gets 1.
                If docNumber <> prevDocNumber Then
                    granteeSortOrder = 0
                End If
                granteeSortOrder += 1
                dfd = New DirtyFieldData
                dfd.DataType = ConvertedDataType.Numeric
                dfd.FieldName = "SortOrder"
                dfd.SingleValue = granteeSortOrder
                dfdList.Add(dfd)


                'set the type to Grantee
                dfd = New DirtyFieldData
                dfd.DataType = ConvertedDataType.Numeric
                dfd.FieldName = "PartyType"
                dfd.SingleValue = Enumerations.DocumentPartyType.secondPartyGrantees
                dfdList.Add(dfd)

                Dim cleanedParty As CleanedUpParty = PartyTextCleaner.Clean(dfdList)

                newParty = New Party

                '
                ' Map the cleaned up fields only!!
                '

                ' Sets the document ID from the destination database for use in the PartyDef record
                newParty.DocumentID = docID
                ' Sets the grantee from the source database for use in the PartyDef record
                newParty.PartyName = cleanedParty.PartyName
                ' Sets the party type to a Grantee (2) for use in the PartyDef record
                newParty.PartyType = cleanedParty.PartyType
                ' Sets the sort order for use in the PartyDef record
                newParty.SortOrder = cleanedParty.SortOrder

                ' Places the grantee into an array
                granteeArray.Add(newParty)

                UpdateStatus("Converting grantee " & granteeName & " for doc " & docNumber, False)

                ' Inserts the grantee data from the DataReader into the destination database only if the document exists
                If docID > 0 Then
                    Try
                        DataController.Parties.StoreParty(newParty)
                    Catch ex As Exception
                        WriteLogEntry(docNumber & "> exception occurred writing party record: " & newParty.PartyName)
                    Finally
                        mLogWriter.Flush()
                    End Try
                Else
                    WriteLogEntry(docNumber & "> no document found for grantee " & newParty.PartyName)
                End If
            End If
            prevDocNumber = docNumber
        End While
        reader.Close()

        ' Disposes of resources used by the database commands and document object
        cmdSrc.Dispose()
        cmdDest.Dispose()

    End Sub

    ''' <summary>
    ''' Adds addresses to parties that already exist. Rows whose party lookup finds nothing are not
    ''' inserted, so the parties must be converted first.
    ''' </summary>
    Public Sub ConvertPartyAddresses(ByVal conSrc As OdbcConnection, ByVal conDest As System.Data.OleDb.OleDbConnection)
        Dim cmdSrc As New OdbcCommand
        Dim cmdDest As New OleDbCommand
        Dim reader As Odbc.OdbcDataReader
        Dim adapter As New Odbc.OdbcDataAdapter
        Dim table As New DataTable
        Dim sql As String
        Dim docID As Integer
        Dim docNumber As String
        Dim partyID As Integer
        Dim partyType As Integer
        Dim address1 As String
        Dim address2 As String
        Dim city As String
        Dim state As String
        Dim zip As String

        cmdSrc.Connection = conSrc
        cmdDest.Connection = conDest
        sql = "SELECT * FROM rcgrna.txt"

        cmdSrc.CommandText = sql
        reader = cmdSrc.ExecuteReader
        While reader.Read()
            docNumber = reader.Item("DocNumber") & ""
            If IsNumeric(docNumber) Then
                ' Val drops leading zeros from numeric document numbers, so "000123" is looked up
                ' as "123".
                docNumber = Val(docNumber & "").ToString
            End If
            'Lookup the docID
            docID = GetDocID(conDest, docNumber)

            'Lookup the partyID
            partyType = Val(reader.Item("GFlag") & "")
            partyID = Val(reader.Item("GRec") & "")

            ' The GRec value is passed with the document ID to locate the party, and the local
            ' variable is then overwritten with the resulting PartyID.
            partyID = GetPartyID(conDest, docID, partyID)

            If reader.Item("Addr1") IsNot System.Convert.DBNull Then
                address1 = Trim(reader.Item("Addr1")) & ""
            Else
                address1 = ""
            End If
            If reader.Item("Addr2") IsNot System.Convert.DBNull Then
                address2 = Trim(reader.Item("Addr2")) & ""
            Else
                address2 = ""
            End If
            If reader.Item("City") IsNot System.Convert.DBNull Then
                city = Trim(reader.Item("City")) & ""
            Else
                city = ""
            End If
            If reader.Item("State") IsNot System.Convert.DBNull Then
                state = Trim(reader.Item("State")) & ""
            Else
                state = ""
            End If
            If reader.Item("Zip") IsNot System.Convert.DBNull Then
                zip = Trim(reader.Item("Zip")) & ""
            Else
                zip = ""
            End If
            ' A nine-digit zip is split into ZIP+4 form, for example "123456789" becomes
            ' "12345-6789". Other lengths are stored as read.
            If zip.Length > 5 AndAlso zip.Length = 9 Then
                zip = zip.Substring(0, 5) & "-" & Microsoft.VisualBasic.Right(zip, 4)
            End If

            UpdateStatus("Converting party addresses for doc " & docNumber, False)

            If partyID <> Nothing Then
                If Not (address1 & address2 & city & state = "") And (Not (zip = "") And Not (zip = "00000-0000")) Then
                    sql = "INSERT INTO PartyAddresses ([PartyID], [Address1], [Address2], [City], [State], [Zip]) VALUES (" & partyID & _
                          ", '" & SqlSafe(address1) & "', '" & SqlSafe(address2) & "', '" & SqlSafe(city) & "', '" & SqlSafe(state) & "', '" & SqlSafe(zip) & "')"

                    cmdDest.CommandText = sql
                    Try
                        cmdDest.ExecuteNonQuery()
                    Catch ex As Exception
                        WriteLogEntry(docNumber & "> exception occurred writing party address: " & ex.Message)
                    End Try
                End If
            Else
                WriteLogEntry("Document " & docNumber & " had no grantee in Document Pro.")
            End If
        End While
        reader.Close()

        ' Disposes of resources used by the database commands and document object
        cmdSrc.Dispose()
        cmdDest.Dispose()
    End Sub

    ''' <summary>
    ''' Links each document in the selected department to its related document. The link is stored
    ''' by ID when the related document is found and by number text otherwise.
    ''' </summary>
    Public Sub ConvertRelatedDocs(ByVal conSrc As OdbcConnection, ByVal conDest As System.Data.OleDb.OleDbConnection)
        Dim cmdSrc As New OdbcCommand ' Command that links to and retrieves data from the source database
        Dim cmdSrc2 As New OdbcCommand ' Command that links to and retrieves data from the source database
        Dim cmdDest As New OleDbCommand ' Command that links to and retrieves data from the destination database
        Dim reader As OdbcDataReader ' Data reader which moves records from the source to the destination database
        Dim adaptor As New OdbcDataAdapter ' Adapter that allows the retrieval of records from the source database
        Dim table As New DataTable ' Table to store source database records
        Dim sql As String ' SQL that will be executed on both databases
        Dim docNumber As String
        Dim relatedDocNumber As String
        Dim docID As Integer
        Dim relatedDocID As Integer
        Dim deptID As Integer
        Dim deptName As String


        ' Links command to source database
        cmdSrc.Connection = conSrc
        cmdSrc2.Connection = conSrc
        ' Links command to output database
        cmdDest.Connection = conDest

        ' The conversion stops before any query runs if no department is chosen, and mWarning is
        ' set.
        If cboDepartments.Text = Nothing Then
            MessageBox.Show("Please select a department from the list.", "No Department Selected")
            mWarning = True
            Return
        End If
        ' Gets the DepartmentID to be used for creating documents
        deptName = cboDepartments.Text
        deptID = GetDepartmentID(conDest, deptName)

        ' DISTINCT removes repeated document and related-document pairs, so each link is inserted
        ' once.
        sql = "SELECT DISTINCT DocNumber, RelatedDocNum FROM rcxrf.txt"
        ' Defines SELECT SQL statement
        cmdSrc.CommandText = sql
        ' Executes SELECT statement for the adapter and places data into the DataReader
        reader = cmdSrc.ExecuteReader

        ' While data exists in the DataReader, insert DataReader data into the destination database
        While reader.Read()
            docNumber = Trim(reader.Item("DocNumber")) & ""

            ' Numeric document numbers go through Val, so leading zeros are dropped, for example
            ' "00045" becomes "45".
            If IsNumeric(docNumber) Then
                docNumber = Val(docNumber & "").ToString()
            End If

            If reader.Item("RelatedDocNum") IsNot System.Convert.DBNull Then
                relatedDocNumber = Trim(reader.Item("RelatedDocNum")) & ""
                If IsNumeric(relatedDocNumber) Then
                    relatedDocNumber = Val(relatedDocNumber & "").ToString()
                End If
            Else
                relatedDocNumber = ""
            End If

            ' Looks up the DocID from the output database for the document
            docID = GetDocID(conDest, docNumber, deptID)
            relatedDocID = GetDocID(conDest, relatedDocNumber)
            ' When the related document exists, its number is cleared so the link is held by ID
            ' alone. Otherwise the number text is stored along with whatever ID the lookup
            ' returned.
            If relatedDocID > 0 Then relatedDocNumber = ""
            UpdateStatus("Converting related docs " & docNumber, False)
            ' Ensures that the DocID is a number. A value of zero indicates that the document was not found
            If docID > 0 Then
                ' Defines INSERT SQL statement for related doc
                sql = "INSERT INTO RelatedDocs ([RelatedDocID], [DocID], [RelatedDocNumber], [PartialRelease], [FullRelease], [Released])VALUES (" & relatedDocID & ", " & docID & ", ?, " & 0 & ", " & 0 & ", " & 0 & ")"
                ' Defines command to be used for inserting a related doc into the destination database
                cmdDest.CommandText = sql
                ' The command is reused for every row, so its parameters are cleared first. OLE DB
                ' binds "?" placeholders by position, so the parameter name is ignored and the
                ' order in which parameters are added must match the SQL.
                cmdDest.Parameters.Clear()
                cmdDest.Parameters.AddWithValue("@RelatedDocNumber", relatedDocNumber)
                ' Inserts the related doc record into the destination database
                cmdDest.ExecuteNonQuery()
            Else
                ' No document was found
                WriteLogEntry("DocNumber " & docNumber & " no document found for related doc " & relatedDocNumber & ".")
            End If
        End While
        reader.Close()

        ' Disposes of resources used by the database commands and document object
        cmdDest.Dispose()
        cmdSrc.Dispose()
    End Sub

    ''' <summary>
    ''' Attaches assessor parcel numbers to documents in the selected department. Documents that are
    ''' not found are logged.
    ''' </summary>
    Public Sub ConvertAssessorNumbers(ByVal conSrc As OdbcConnection, ByVal conDest As System.Data.OleDb.OleDbConnection)
        Dim cmdSrc As New OdbcCommand ' Command that links to and retrieves data from the source database
        Dim cmdSrc2 As New OdbcCommand ' Command that links to and retrieves data from the source database
        Dim cmdDest As New OleDbCommand ' Command that links to and retrieves data from the destination database
        Dim reader As OdbcDataReader ' Data reader which moves records from the source to the destination database
        Dim adaptor As New OdbcDataAdapter ' Adapter that allows the retrieval of records from the source database
        Dim table As New DataTable ' Table to store source database records
        Dim sql As String ' SQL that will be executed on both databases
        Dim docNumber As String
        Dim parcel As String
        Dim docID As Integer
        Dim deptID As Integer
        Dim deptName As String
        ' Links command to source database
        cmdSrc.Connection = conSrc
        cmdSrc2.Connection = conSrc
        ' Links command to output database
        cmdDest.Connection = conDest

        ' The conversion stops before any query runs if no department is chosen, and mWarning is
        ' set.
        If cboDepartments.Text = Nothing Then
            MessageBox.Show("Please select a department from the list.", "No Department Selected")
            mWarning = True
            Return
        End If
        ' Gets the DepartmentID to be used for creating documents
        deptName = cboDepartments.Text
        deptID = GetDepartmentID(conDest, deptName)


        ' DISTINCT removes repeated document and parcel pairs, so each assessor number is inserted
        ' once per document.
        sql = "SELECT DISTINCT DocNumber, Parcel FROM rcpcl.txt"
        ' Defines SELECT SQL statement
        cmdSrc.CommandText = sql
        ' Executes SELECT statement for the adapter and places data into the DataReader
        reader = cmdSrc.ExecuteReader

        ' While data exists in the DataReader, insert DataReader data into the destination database
        While reader.Read()
            docNumber = Trim(reader.Item("DocNumber")) & ""
            If IsNumeric(docNumber) Then
                docNumber = Val(docNumber & "").ToString
            End If
            ' The parcel is kept as read, without trimming, and is passed as a parameter to the
            ' insert.
            parcel = reader.Item("Parcel") & ""

            ' Looks up the DocID from the output database for the document
            docID = GetDocID(conDest, docNumber, deptID)

            UpdateStatus("Converting assessor numbers for doc " & docNumber, False)

            ' Val reads only the leading numeric part, so blank parcels, all-zero parcels and
            ' parcels that start with a letter are skipped. For example, "012-345" gives 12 and is
            ' kept, while "A-12" gives 0 and is dropped.
            If Val(parcel & "") <> 0 Then
                ' Ensures that the DocID is a number. A value of zero indicates that the document was not found
                If docID > 0 Then
                    ' Defines INSERT SQL statement for assessor number
                    sql = "INSERT INTO AssessorNumbers (DocID, AssessorNumber, FromReceipt) VALUES (" & docID & ", ?, " & 0 & ")"
                    ' Defines command to be used for inserting an assessor number into the destination database
                    cmdDest.CommandText = sql
                    ' The command is reused for every row, so its parameters are cleared first.
                    ' The single "?" placeholder is bound by position, not by the parameter name.
                    cmdDest.Parameters.Clear()
                    cmdDest.Parameters.AddWithValue("@AssessorNumber", parcel)
                    ' Inserts the assessor number record into the destination database
                    cmdDest.ExecuteNonQuery()
                Else
                    ' No document was found
                    WriteLogEntry("DocNumber " & docNumber & " no document found for parcel " & parcel & ".")
                End If
            End If
        End While
        reader.Close()

        ' Disposes of resources used by the database commands and document object
        cmdDest.Dispose()
        cmdSrc.Dispose()
    End Sub

#End Region

End Class
