Imports ConversionStorage.Domain

''' <summary>
''' Builds one DirtyDocument from the named index fields of a scanned record, covering land and
''' marriage records alike.
''' </summary>
Public Class DocumentXmlCleaner
    ''' <summary>
    ''' Single-valued fields are copied or normalised as soon as they are met. Legal descriptions
    ''' and related book/page/document references are staged in DataTables and only emitted after
    ''' every field is read, because values from separate fields are paired by position. A field
    ''' name not listed below is ignored.
    ''' </summary>
    Public Shared Function Clean(dirtyDocumentFields As List(Of DirtyDocumentField)) As DirtyDocument
        Dim bookPage, parsedBook, parsedPage As String
        Dim cleanDocument As New DirtyDocument
        ' Columns added by name alone are String-typed. Numbers such as RowCount and Sort are
        ' therefore stored as text.
        Dim relatedDocNumberTable, relatedBookTable, relatedPageTable, legalTable, lotBlockTable, saxLotNoTable As DataTable
        ' This one counter is shared by the Sub and SubCondo2 cases and is not reset between them.
        ' It only advances when a row is added, so LegalSort keeps the order in which legal rows
        ' were met across both fields.
        Dim sort As Integer = 0

        ' Each call builds these staging tables fresh, so no rows carry over from one document to
        ' the next. legalTable is created further down. No table is read until the loop over all
        ' fields has finished.
        relatedDocNumberTable = New DataTable
        relatedBookTable = New DataTable
        relatedPageTable = New DataTable
        lotBlockTable = New DataTable
        saxLotNoTable = New DataTable

        ' The three related-document tables share one column layout, so the loops after the field
        ' loop can read every row the same way, whichever field filled it. A column that a given
        ' field does not set holds String.Empty, not DBNull.
        relatedDocNumberTable.Columns.Add("RelatedDocNumber")
        relatedDocNumberTable.Columns.Add("RelatedBook")
        relatedDocNumberTable.Columns.Add("RelatedPage")
        relatedDocNumberTable.Columns.Add("RowCount")

        relatedBookTable.Columns.Add("RelatedDocNumber")
        relatedBookTable.Columns.Add("RelatedBook")
        relatedBookTable.Columns.Add("RelatedPage")
        relatedBookTable.Columns.Add("RowCount")

        relatedPageTable.Columns.Add("RelatedDocNumber")
        relatedPageTable.Columns.Add("RelatedBook")
        relatedPageTable.Columns.Add("RelatedPage")
        relatedPageTable.Columns.Add("RowCount")

        ' Staging for Sub values. Quarter receives the normalised second-last segment and Sixteen
        ' the raw last segment. SixtyFour and Remarks are written as empty and are changed only by
        ' the SixtyFourthSection merge after the loop.
        lotBlockTable.Columns.Add("Range")
        lotBlockTable.Columns.Add("Township")
        lotBlockTable.Columns.Add("Section")
        lotBlockTable.Columns.Add("Quarter")
        lotBlockTable.Columns.Add("Sixteen")
        lotBlockTable.Columns.Add("SixtyFour")
        lotBlockTable.Columns.Add("Legal")
        lotBlockTable.Columns.Add("Remarks")
        lotBlockTable.Columns.Add("Sort")
        lotBlockTable.Columns.Add("RowCount")

        ' Staging for SubCondo2 values. It has the same layout as lotBlockTable plus a Lot column,
        ' which each row fills from the last segment of its value. The merge after the loop can
        ' fill SixtyFour and Remarks here as well.
        saxLotNoTable.Columns.Add("Range")
        saxLotNoTable.Columns.Add("Township")
        saxLotNoTable.Columns.Add("Section")
        saxLotNoTable.Columns.Add("Quarter")
        saxLotNoTable.Columns.Add("Sixteen")
        saxLotNoTable.Columns.Add("SixtyFour")
        saxLotNoTable.Columns.Add("Lot")
        saxLotNoTable.Columns.Add("Legal")
        saxLotNoTable.Columns.Add("Remarks")
        saxLotNoTable.Columns.Add("Sort")
        saxLotNoTable.Columns.Add("RowCount")


        ' Holds SixtyFourthSection values by position until all fields are read, because they are
        ' merged into the Sub or SubCondo2 rows with the same RowCount.
        legalTable = New DataTable
        ' RowCount is the 1-based position of each value within the SixtyFourthSection field. It
        ' is the only key the merge uses to pair a value with a Sub or SubCondo2 row.
        legalTable.Columns.Add("SixtyFourth")
        legalTable.Columns.Add("RowCount")

        ' Each field is handled as it is met. Staged cases depend on the RowCount numbering set
        ' here, and the merge into Legal entries runs only once every field has been read.
        With cleanDocument
            ' dirtyDocumentFields must not be Nothing. An empty list returns a document in which
            ' this method has set nothing and added no related or legal entries.
            For Each dirtyDocumentField In dirtyDocumentFields
                Select Case dirtyDocumentField.FieldName
                    Case "System_DocumentType"
                        ' The first type is always taken. A later value replaces it only while the
                        ' current type is "GeneralRecordings", so a more specific type that was
                        ' already set is kept.
                        If String.IsNullOrEmpty(.DocumentType) Or .DocumentType = "GeneralRecordings" Then
                            .DocumentType = dirtyDocumentField.SingleValue
                        End If
                    Case "DocNumber"
                        .DocNumber = dirtyDocumentField.SingleValue
                    Case "IdocSysProp_ReceiptNumber"
                        .ReceiptNumber = dirtyDocumentField.SingleValue
                    ' DocumentDate is copied as raw text. The DocDate case further down writes the
                    ' same target after normalising, so whichever of the two comes later in the
                    ' list decides the stored form.
                    Case "DocumentDate"
                        .DocDate = dirtyDocumentField.SingleValue
                    Case "RecordDate"
                        ' RecordDate and RecordingDate both write RecordDateTime. Consideration
                        ' and QDxConsideration share a target, and so do Notes and Comments.
                        ' Whichever field comes later in the list wins.
                        .RecordDateTime = dirtyDocumentField.SingleValue
                    ' The raw text is kept here. QDxConsideration, which writes the same target,
                    ' passes its value through Val first.
                    Case "Consideration"
                        .Consideration = dirtyDocumentField.SingleValue
                    Case "Notes"
                        .Notes = dirtyDocumentField.SingleValue
                    Case "UserID"
                        .UserID = dirtyDocumentField.SingleValue
                    Case "InstrumentID"
                        .InstID = dirtyDocumentField.SingleValue

                    Case "System_IDoc_AttachmentId"
                        ' Attachment ids are appended in order. Repeated occurrences of the field
                        ' add to the list rather than replace it.
                        For Each value In dirtyDocumentField.Values
                            .ImageID.Add(value)
                        Next

                    Case "System_ExternalId"
                        .ExternalId = dirtyDocumentField.SingleValue
                    Case "version"
                        .Version = dirtyDocumentField.SingleValue
                    Case "Workflow_Event_Id"
                        .WorkflowEventId = dirtyDocumentField.SingleValue
                    Case "wfStatus"
                        .WorkflowStatus = dirtyDocumentField.SingleValue
                    Case "wfStatusDate"
                        .WfStatusDate = dirtyDocumentField.SingleValue
                    Case "ReturnAddress1"
                        .ReturnAdd1 = dirtyDocumentField.SingleValue
                    Case "ReturnAddress2"
                        .ReturnAdd2 = dirtyDocumentField.SingleValue
                    Case "ReturnAddress3"
                        .ReturnAdd3 = dirtyDocumentField.SingleValue
                    Case "ReturnAddress4"
                        .ReturnAdd4 = dirtyDocumentField.SingleValue
                    Case "Return1"
                        .Return1 = dirtyDocumentField.SingleValue
                    Case "Return2"
                        .Return2 = dirtyDocumentField.SingleValue
                    Case "Return3"
                        .Return3 = dirtyDocumentField.SingleValue
                    Case "Return4"
                        .Return4 = dirtyDocumentField.SingleValue
                    Case "MarriageLic"
                        .ML = dirtyDocumentField.SingleValue
                    Case "TotalFees"
                        ' Appending String.Empty turns Nothing into "", which Val reads as 0. Val
                        ' stops at the first character that is not part of a number, so "12.50
                        ' USD" gives 12.5 and "1,234" gives 1.
                        .TotalFees = Val(dirtyDocumentField.SingleValue & String.Empty)
                    Case "DocumentaryFee"
                        ' This uses the same Val conversion as TotalFees. A value that begins with
                        ' a symbol or letter, such as "$5", gives 0 because Val stops before
                        ' reading any digit.
                        .DocumentaryFee = Val(dirtyDocumentField.SingleValue & String.Empty)
                    Case "RecFee"
                        .RecFee = Val(dirtyDocumentField.SingleValue & String.Empty)
                    Case "RecordingFee"
                        .RecordingFee = Val(dirtyDocumentField.SingleValue & String.Empty)
                    Case "SurchargeFee"
                        .SurchargeFee = Val(dirtyDocumentField.SingleValue & String.Empty)
                    Case "QDxConsideration"
                        ' Unlike the Consideration case, this passes the value through Val. So
                        ' "1,500" stored through this field becomes 1, while the same text stored
                        ' through Consideration is kept whole.
                        .Consideration = Val(dirtyDocumentField.SingleValue & String.Empty)
                    Case "NumPages"
                        ' The page count comes from Val, so "3 pages" gives 3 and an empty or
                        ' missing value gives 0.
                        .Pages = Val(dirtyDocumentField.SingleValue & String.Empty)
                    Case "RecordingDate"
                        ' SingleValue must not be Nothing here, because EndsWith is called on it
                        ' directly. The same holds for each date and zip case below that calls a
                        ' string method without first appending String.Empty.
                        Dim recDate As String = dirtyDocumentField.SingleValue
                        ' A value ending in "T" loses its last three characters and is then
                        ' trimmed. A 22-character value keeps its first 19.
                        If recDate.EndsWith("T") Then
                            ' The value must be at least three characters long once it ends in
                            ' "T", or Substring receives a negative length and throws.
                            recDate = Trim(recDate.Substring(0, recDate.Length - 3))
                        End If
                        ' Text that is not a date is kept as it is. The output follows the
                        ' current culture, for example "3/4/2012 2:05:00 PM" under en-US.
                        If IsDate(recDate) Then recDate = DateValue(recDate).ToShortDateString & " " & TimeValue(recDate).ToLongTimeString
                        .RecordDateTime = recDate
                    Case "DocDate"
                        Dim docDate As String = dirtyDocumentField.SingleValue
                        If docDate.EndsWith("T") Then
                            docDate = Trim(docDate.Substring(0, docDate.Length - 3))
                        End If

                        ' An empty or unparseable DocDate becomes 1/1/1900 instead of staying
                        ' blank.
                        If Not String.IsNullOrEmpty(docDate) Then
                            If IsDate(docDate) Then
                                ' Only the date part survives. For example, "3/4/2012 2:05 PM"
                                ' becomes "3/4/2012" under en-US.
                                docDate = DateValue(docDate).ToShortDateString
                            Else
                                ' The raw text is not kept when IsDate rejects it. The fixed
                                ' fallback date replaces it, unlike RecordingDate, which keeps
                                ' unparseable text.
                                docDate = DateValue("1/1/1900").ToShortDateString
                            End If
                        Else
                            docDate = DateValue("1/1/1900")
                        End If
                        ' This overwrites whatever DocumentDate wrote earlier in the list. A later
                        ' DocumentDate field in turn overwrites this normalised value with raw
                        ' text.
                        .DocDate = docDate
                    Case "Legal"
                        For Each value In dirtyDocumentField.Values
                            Dim lot As String
                            Dim block As String
                            Dim remarks As String
                            Dim legal As String
                            Dim x As String
                            x = value
                            lot = String.Empty
                            block = String.Empty
                            remarks = String.Empty
                            legal = String.Empty

                            If x.EndsWith(Chr(254)) Then x = x.Substring(0, x.Length - 1)
                            If Not x.EndsWith(Chr(254)) Then
                                lot = Right(x, x.Length - (x.LastIndexOf(Chr(254)) + 1))
                            End If
                            x = x.Substring(0, x.Length - (lot.Length + 1))
                            If Not x.EndsWith(Chr(254)) Then
                                block = Right(x, x.Length - (x.LastIndexOf(Chr(254)) + 1))
                            End If
                            x = x.Substring(0, x.Length - (block.Length + 1))
                            If Not x.EndsWith(Chr(254)) Then
                                remarks = Right(x, x.Length - (x.LastIndexOf(Chr(254)) + 1))
                            End If
                            x = x.Substring(0, x.Length - (remarks.Length + 1))
                            If Not x.EndsWith(Chr(254)) Then
                                legal = x
                            End If

                        Next
                    Case "SixtyFourthSection"
                        ' Numbering restarts at 1 each time this field is met. A second
                        ' SixtyFourthSection field would add another run numbered 1, 2 and so on,
                        ' and would raise the row count that the merge compares.
                        Dim rowCount As Integer = 1
                        For Each value In dirtyDocumentField.Values
                            Dim row As DataRow
                            row = legalTable.NewRow
                            ' String.Concat with String.Empty stores "" instead of Nothing in the
                            ' cell. The same pattern is used for every staged value below.
                            row("SixtyFourth") = String.Concat(value, String.Empty)
                            row("RowCount") = rowCount
                            legalTable.Rows.Add(row)

                            rowCount += 1
                        Next
                    Case "Sub"
                        ' rowCount restarts at 1 for each Sub field, while sort continues from the
                        ' counter shared with SubCondo2, so RowCount and Sort can differ on the
                        ' same row.
                        Dim rowCount As Integer = 1
                        For Each value In dirtyDocumentField.Values
                            Dim range As String
                            Dim twp As String
                            Dim sixteen As String
                            Dim section As String
                            Dim sixtyFour As String
                            Dim x As String
                            x = value
                            range = String.Empty
                            twp = String.Empty
                            sixteen = String.Empty
                            section = String.Empty
                            sixtyFour = String.Empty

                            'Get Sections
                            If x.EndsWith(Chr(254)) Then x = x.Substring(0, x.Length - 1)
                            ' A Sub value needs at least four Chr(254) separators, not counting an
                            ' optional trailing one. With fewer, a cut length goes negative and
                            ' Substring throws.
                            If Not x.EndsWith(Chr(254)) Then
                                ' Right with a length of x.Length minus (index of the last
                                ' separator + 1) returns exactly the text after that separator. If
                                ' x has no separator at all, LastIndexOf gives -1 and the whole of
                                ' x is taken.
                                sixtyFour = Right(x, x.Length - (x.LastIndexOf(Chr(254)) + 1))
                            End If
                            ' Values are parsed from the right: each step takes the text after the
                            ' last Chr(254), then cuts that segment plus one separator. An empty
                            ' segment (two separators in a row) stays empty and only its separator
                            ' is cut. For example, "12þ34þ5þNEþSW" gives sixtyFour "SW", sixteen
                            ' "NE", section "05", twp "34" and range "12".
                            x = x.Substring(0, x.Length - (sixtyFour.Length + 1))
                            If Not x.EndsWith(Chr(254)) Then
                                sixteen = Right(x, x.Length - (x.LastIndexOf(Chr(254)) + 1))
                            End If

                            ' The cut uses the segment's raw length. Normalising happens only
                            ' afterwards, because adding "2" or "4" first would make the cut
                            ' remove one character too many.
                            x = x.Substring(0, x.Length - (sixteen.Length + 1))
                            ' This normalises the quarter call. "N/2" becomes "N2", "N" becomes
                            ' "N2", and "NE" becomes "NE4". Two-character values that already
                            ' contain a 2 are left as they are.
                            If sixteen.Contains("/2") Then
                                sixteen = sixteen.Replace("/2", "2")
                            ElseIf sixteen.Length = 1 Then
                                sixteen = String.Concat(sixteen, "2")
                            ElseIf sixteen.Length = 2 And sixteen.Contains("2") = False Then
                                sixteen = String.Concat(sixteen, "4")
                            End If

                            If Not x.EndsWith(Chr(254)) Then
                                section = Right(x, x.Length - (x.LastIndexOf(Chr(254)) + 1))
                            End If

                            ' This cut also uses the raw section text. The two-digit padding below
                            ' runs afterwards, so a section of "5" removes two characters (the
                            ' digit and its separator), not three.
                            x = x.Substring(0, x.Length - (section.Length + 1))
                            ' Sections are padded to two digits only when present, so "5" becomes
                            ' "05".
                            If Not String.IsNullOrEmpty(section) Then section = section.PadLeft(2, "0"c)

                            ' The township is taken the same way, as the text after the last
                            ' remaining separator.
                            If Not x.EndsWith(Chr(254)) Then
                                twp = Right(x, x.Length - (x.LastIndexOf(Chr(254)) + 1))
                            End If
                            x = x.Substring(0, x.Length - (twp.Length + 1))
                            ' After four cuts, whatever remains is taken whole as range. So extra
                            ' separators at the front stay inside it, and "Aþ12þ34þ5þNEþSW" gives
                            ' range "Aþ12".
                            If Not x.EndsWith(Chr(254)) Then
                                range = x
                            End If

                            ' A row is added when at least one of the five parts is non-empty. A
                            ' value made only of separators, such as five in a row, parses without
                            ' error but is skipped and uses neither a sort number nor a RowCount.
                            If Not String.IsNullOrEmpty(range) Or Not String.IsNullOrEmpty(twp) Or Not String.IsNullOrEmpty(section) Or Not String.IsNullOrEmpty(sixteen) Or Not String.IsNullOrEmpty(sixtyFour) Then
                                ' sort is raised before it is used, so the first legal row of the
                                ' document gets 1 and later rows follow in the order they were
                                ' met.
                                sort += 1
                                Dim row As DataRow
                                row = lotBlockTable.NewRow
                                row("Range") = String.Concat(range, String.Empty)
                                row("Township") = String.Concat(twp, String.Empty)
                                row("Section") = String.Concat(section, String.Empty)
                                row("Quarter") = String.Concat(sixteen, String.Empty)
                                row("Sixteen") = String.Concat(sixtyFour, String.Empty)
                                ' This stays empty until the merge after the loop copies in the
                                ' SixtyFourthSection value with the same RowCount, if the row
                                ' counts match.
                                row("SixtyFour") = String.Empty
                                ' Combines the two calls, for example "SW" & "NE4" = "SWNE4".
                                row("Legal") = String.Concat(sixtyFour, String.Empty, sixteen, String.Empty)
                                ' Remarks is filled only by that merge. Without it the cell stays
                                ' empty, and the Legal built from this row then gets an empty
                                ' Notes.
                                row("Remarks") = String.Empty
                                row("Sort") = sort
                                ' rowCount advances only when a row is added, but
                                ' SixtyFourthSection numbers every value. The merge below pairs
                                ' the two by RowCount, so it expects no Sub value to be entirely
                                ' empty.
                                row("RowCount") = rowCount
                                lotBlockTable.Rows.Add(row)
                                rowCount += 1
                            End If
                        Next
                    Case "SubCondo2"
                        ' rowCount restarts at 1 per SubCondo2 field, just as in Sub. The merge
                        ' therefore pairs SixtyFourthSection values with SubCondo2 rows by
                        ' position within this field alone.
                        Dim rowCount As Integer = 1
                        For Each value In dirtyDocumentField.Values
                            Dim lot As String
                            Dim range As String
                            Dim twp As String
                            Dim sixteen As String
                            Dim section As String
                            Dim sixtyFour As String
                            Dim secNo As String
                            Dim x As String
                            x = value
                            lot = String.Empty
                            range = String.Empty
                            twp = String.Empty
                            section = String.Empty
                            sixteen = String.Empty
                            sixtyFour = String.Empty
                            secNo = String.Empty

                            'Get Sections
                            If Not x.EndsWith(Chr(254)) Then
                                ' Unlike Sub, a trailing separator is not trimmed first, so a
                                ' value ending in Chr(254) gets an empty secNo. Five cuts follow,
                                ' so a value needs at least five separators, a trailing one
                                ' included. For example, "Lþ1þ2þNEþSWþ7" gives secNo "7",
                                ' sixtyFour "SW4", sixteen "NE4", twp "02", range "1" and lot "L".
                                secNo = Right(x, x.Length - (x.LastIndexOf(Chr(254)) + 1))
                            End If
                            x = x.Substring(0, x.Length - (secNo.Length + 1))
                            If Not x.EndsWith(Chr(254)) Then
                                sixtyFour = Right(x, x.Length - (x.LastIndexOf(Chr(254)) + 1))
                            End If
                            ' As in Sub, the cut uses the raw segment length before normalising.
                            x = x.Substring(0, x.Length - (sixtyFour.Length + 1))
                            ' These are the same quarter-call rules as in Sub. "S/2" gives "S2",
                            ' "S" gives "S2", "SW" gives "SW4", and "W2" is kept.
                            If sixtyFour.Contains("/2") Then
                                sixtyFour = sixtyFour.Replace("/2", "2")
                            ElseIf sixtyFour.Length = 1 Then
                                sixtyFour = String.Concat(sixtyFour, "2")
                            ElseIf sixtyFour.Length = 2 And sixtyFour.Contains("2") = False Then
                                sixtyFour = String.Concat(sixtyFour, "4")
                            End If
                            If Not x.EndsWith(Chr(254)) Then
                                sixteen = Right(x, x.Length - (x.LastIndexOf(Chr(254)) + 1))
                            End If
                            ' sixteen is cut at its raw length before the same normalisation is
                            ' applied to it.
                            x = x.Substring(0, x.Length - (sixteen.Length + 1))
                            If sixteen.Contains("/2") Then
                                sixteen = sixteen.Replace("/2", "2")
                            ElseIf sixteen.Length = 1 Then
                                sixteen = String.Concat(sixteen, "2")
                            ElseIf sixteen.Length = 2 And sixteen.Contains("2") = False Then
                                sixteen = String.Concat(sixteen, "4")
                            End If
                            ' Joins the normalised calls, smaller one first. For example, "SW4"
                            ' and "NE4" become "SW4NE4".
                            section = String.Concat(sixtyFour, sixteen)
                            If Not x.EndsWith(Chr(254)) Then
                                twp = Right(x, x.Length - (x.LastIndexOf(Chr(254)) + 1))
                            End If
                            ' The cut uses twp before padding, so a one-digit township removes two
                            ' characters.
                            x = x.Substring(0, x.Length - (twp.Length + 1))
                            ' The padding also applies when twp is empty, turning "" into "00". So
                            ' the emptiness test below always passes, and every SubCondo2 value
                            ' yields a row.
                            twp = twp.PadLeft(2, "0"c)
                            If Not x.EndsWith(Chr(254)) Then
                                range = Right(x, x.Length - (x.LastIndexOf(Chr(254)) + 1))
                            End If
                            x = x.Substring(0, x.Length - (range.Length + 1))
                            ' After five cuts, whatever remains is taken whole as lot, separators
                            ' included.
                            If Not x.EndsWith(Chr(254)) Then
                                lot = x
                            End If

                            If Not String.IsNullOrEmpty(lot) Or Not String.IsNullOrEmpty(range) Or Not String.IsNullOrEmpty(twp) Or Not String.IsNullOrEmpty(sixtyFour) Or Not String.IsNullOrEmpty(sixteen) Or Not String.IsNullOrEmpty(secNo) Then
                                ' The shared counter continues from any Sub rows already added, so
                                ' in a document whose Sub field comes first, SubCondo2 rows get
                                ' higher Sort numbers.
                                sort += 1

                                Dim row As DataRow
                                row = saxLotNoTable.NewRow
                                row("Range") = String.Concat(lot, String.Empty)
                                row("Township") = String.Concat(range, String.Empty)
                                row("Section") = String.Concat(twp, String.Empty)
                                row("Quarter") = String.Concat(sixteen, String.Empty)
                                row("Sixteen") = String.Concat(sixtyFour, String.Empty)
                                row("SixtyFour") = String.Empty
                                row("Legal") = String.Concat(section, String.Empty)
                                row("Remarks") = String.Empty
                                ' The last segment of each value is stored here and later becomes
                                ' the Lot of the Legal entry.
                                row("Lot") = String.Concat(secNo, String.Empty)
                                row("Sort") = sort
                                row("RowCount") = rowCount
                                saxLotNoTable.Rows.Add(row)
                                rowCount += 1
                            End If

                        Next
                    Case "GrantorName"
                        ' SortOrder is 1-based and counts separately for grantors and grantees.
                        Dim sortOrder As Integer = 1
                        ' Each value becomes its own grantor in list order. Empty values are added
                        ' too, since nothing here filters them.
                        For Each value In dirtyDocumentField.Values
                            .Grantors.Add(New Party With {
                                            .PartyName = value,
                                            .PartyType = ConversionStorage.Domain.Enumerations.DocumentPartyType.firstPartyGrantors,
                                            .SortOrder = sortOrder
                                            })
                            sortOrder += 1
                        Next
                    Case "GranteeName"
                        ' This mirrors the grantor case but adds to Grantees with the second-party
                        ' type. Order again starts at 1 for each field.
                        Dim sortOrder As Integer = 1
                        For Each value In dirtyDocumentField.Values
                            .Grantees.Add(New Party With {
                                            .PartyName = value,
                                            .PartyType = ConversionStorage.Domain.Enumerations.DocumentPartyType.secondPartyGrantees,
                                            .SortOrder = sortOrder
                                            })
                            sortOrder += 1
                        Next
                    Case "GroomName"
                        ' GroomName and BrideName always use SortOrder 1. If GrantorName or
                        ' GranteeName values are present as well, two parties can share order 1.
                        .Grantors.Add(New Party With {
                                      .PartyName = dirtyDocumentField.SingleValue,
                                      .PartyType = ConversionStorage.Domain.Enumerations.DocumentPartyType.firstPartyGrantors,
                                      .SortOrder = 1
                                      })
                    ' This works like GroomName but adds the single value to Grantees.
                    Case "BrideName"
                        .Grantees.Add(New Party With {
                                      .PartyName = dirtyDocumentField.SingleValue,
                                      .PartyType = ConversionStorage.Domain.Enumerations.DocumentPartyType.secondPartyGrantees,
                                      .SortOrder = 1
                                      })
                    Case "ParcelNumber"
                        ' Every value becomes its own AssessorNumber, in list order, with no
                        ' trimming or removal of repeats.
                        For Each value In dirtyDocumentField.Values
                            .ParcelNumber.Add(New AssessorNumber With {
                                                .AssessorNumber = value
                                                })
                        Next
                    Case "RelatedBookPage"
                        ' Only this case fills relatedPageTable. Its rows therefore always have an
                        ' empty RelatedDocNumber, and they are never merged with rows from the
                        ' separate RelatedBook or RelatedPage fields.
                        Dim rowCount As Integer = 1
                        For Each value In dirtyDocumentField.Values
                            Dim row As DataRow
                            Dim page, book As String
                            ' Splits at the last separator, so "12þ345" gives book "12" and page
                            ' "345". Values without a separator are skipped and do not use up a
                            ' RowCount.
                            If value.Contains(Chr(254)) Then
                                ' Only the last separator splits the value, so "1þ2þ3" gives page
                                ' "3" and book "1þ2".
                                page = Right(value, value.Length - (value.LastIndexOf(Chr(254)) + 1))
                                book = value.Substring(0, value.LastIndexOf(Chr(254)))
                                row = relatedPageTable.NewRow
                                row("RelatedDocNumber") = String.Empty
                                row("RelatedBook") = String.Concat(book, String.Empty)
                                row("RelatedPage") = String.Concat(page, String.Empty)
                                row("RowCount") = rowCount
                                relatedPageTable.Rows.Add(row)
                                rowCount += 1
                            End If
                        Next
                    Case "RelatedBook"
                        Dim rowCount As Integer = 1
                        ' RelatedBook and RelatedPage share relatedBookTable. Whichever field
                        ' arrives first creates the rows, and the other fills them in by position
                        ' through RowCount.
                        If relatedBookTable.Rows.Count = 0 Then
                            ' Each value opens a new row, with RowCount 1, 2 and so on in list
                            ' order. The page column stays empty until a RelatedPage field fills
                            ' it by position.
                            For Each value In dirtyDocumentField.Values
                                Dim row As DataRow
                                row = relatedBookTable.NewRow
                                row("RelatedDocNumber") = String.Empty
                                row("RelatedBook") = String.Concat(value, String.Empty)
                                row("RelatedPage") = String.Empty
                                row("RowCount") = rowCount
                                relatedBookTable.Rows.Add(row)
                                rowCount += 1
                            Next
                        Else
                            ' Each value fills the row whose RowCount equals the running index. If
                            ' no row matches, rowCount does not advance, so this value and every
                            ' later one are dropped.
                            For Each value In dirtyDocumentField.Values
                                For Each row As DataRow In relatedBookTable.Rows
                                    ' The cell holds the text "1", "2" and so on. The late-bound =
                                    ' converts it, so it matches the Integer rowCount.
                                    If row("RowCount") = rowCount Then
                                        row("RelatedBook") = String.Concat(value, String.Empty)
                                        rowCount += 1
                                        Exit For
                                    End If
                                Next
                            Next
                        End If
                    Case "RelatedPage"
                        ' Pairing is by position and works in either order. Books "10" and "11"
                        ' followed by pages "5" and "6" give the rows 10/5 and 11/6, and the same
                        ' two rows result when the pages come first.
                        Dim rowCount As Integer = 1
                        ' This checks and writes relatedBookTable, not relatedPageTable. Pages
                        ' paired with a separate RelatedBook field therefore land on the same rows
                        ' as those books.
                        If relatedBookTable.Rows.Count = 0 Then
                            For Each value In dirtyDocumentField.Values
                                Dim row As DataRow
                                row = relatedBookTable.NewRow
                                row("RelatedDocNumber") = String.Empty
                                row("RelatedBook") = String.Empty
                                row("RelatedPage") = String.Concat(value, String.Empty)
                                row("RowCount") = rowCount
                                relatedBookTable.Rows.Add(row)
                                rowCount += 1
                            Next
                        Else
                            ' This fills pages into rows that RelatedBook created, by the same
                            ' running RowCount match as the book case.
                            For Each value In dirtyDocumentField.Values
                                For Each row As DataRow In relatedBookTable.Rows
                                    If row("RowCount") = rowCount Then
                                        row("RelatedPage") = String.Concat(value, String.Empty)
                                        rowCount += 1
                                        Exit For
                                    End If
                                Next
                            Next
                        End If
                    Case "RelatedDocumentNumber"
                        Dim rowCount As Integer = 1
                        ' Only this case fills relatedDocNumberTable, so the Else branch runs only
                        ' when the field appears more than once. The later occurrence then
                        ' overwrites numbers by position.
                        If relatedDocNumberTable.Rows.Count = 0 Then
                            For Each value In dirtyDocumentField.Values
                                Dim docNumber As String
                                Dim row As DataRow
                                ' Pads short numbers to eight digits, so "1234" becomes
                                ' "00001234". Longer values are left unchanged.
                                docNumber = value.PadLeft(8, "0"c)
                                row = relatedDocNumberTable.NewRow
                                row("RelatedDocNumber") = String.Concat(docNumber, String.Empty)
                                row("RelatedBook") = String.Empty
                                row("RelatedPage") = String.Empty
                                row("RowCount") = rowCount
                                relatedDocNumberTable.Rows.Add(row)
                                rowCount += 1
                            Next
                        Else
                            For Each value In dirtyDocumentField.Values
                                Dim docNumber As String
                                ' This pads with the same eight-digit rule as the first pass, so a
                                ' repeated field stores numbers in the same form.
                                docNumber = value.PadLeft(8, "0"c)
                                For Each row As DataRow In relatedDocNumberTable.Rows
                                    If row("RowCount") = rowCount Then
                                        row("RelatedDocNumber") = String.Concat(docNumber, String.Empty)
                                        rowCount += 1
                                        Exit For
                                    End If
                                Next
                            Next
                        End If
                    Case "Mailback"
                        ' The value must not be Nothing, because EndsWith is called on it
                        ' directly.
                        Dim returnDate As String = dirtyDocumentField.SingleValue
                        If returnDate.EndsWith("T") Then
                            returnDate = Trim(returnDate.Substring(0, returnDate.Length - 3))
                        End If
                        ' Empty values stay empty. Any non-empty value must parse, or DateValue
                        ' throws.
                        If Not String.IsNullOrEmpty(returnDate) Then returnDate = DateValue(returnDate).ToShortDateString & " " & TimeValue(returnDate).ToLongTimeString
                        ' The result is either empty or a culture-formatted date and time, for
                        ' example "3/4/2012 2:05:00 PM" under en-US.
                        .ReturnDate = returnDate

                    Case "ScanDate"
                        Dim scanDate As String = dirtyDocumentField.SingleValue
                        If scanDate.EndsWith("T") Then
                            scanDate = Trim(scanDate.Substring(0, scanDate.Length - 3))
                        End If
                        ' This uses the same conversion as Mailback. A non-empty value that is not
                        ' a date makes DateValue throw, the exception leaves Clean, and no
                        ' document is returned.
                        If Not String.IsNullOrEmpty(scanDate) Then scanDate = DateValue(scanDate).ToShortDateString & " " & TimeValue(scanDate).ToLongTimeString
                        .ScanDate = scanDate

                    Case "Book"
                        .Book = dirtyDocumentField.SingleValue

                    Case "BookPage"
                        ' bookPage is reassigned on every BookPage field, so only the last one in
                        ' the list reaches .BookPage.
                        bookPage = dirtyDocumentField.SingleValue
                        If Not String.IsNullOrEmpty(bookPage) Then
                            ' The value is split at its last separator, as in RelatedBookPage:
                            ' parsedPage gets the text after it and parsedBook the text before it.
                            If bookPage.Contains(Chr(254)) Then
                                parsedPage = bookPage.Substring(bookPage.LastIndexOf(Chr(254)) + 1, bookPage.Length - (bookPage.LastIndexOf(Chr(254)) + 1))
                                parsedBook = bookPage.Substring(0, bookPage.LastIndexOf(Chr(254)))
                            End If
                        Else
                            parsedBook = parsedBook
                        End If

                        ' The combined book/page text is stored unsplit.
                        .BookPage = bookPage


                    Case "ScanPages"
                        ' ScanPages goes through Val like the fee fields, so an empty or missing
                        ' value gives 0.
                        .ScanPages = Val(dirtyDocumentField.SingleValue & String.Empty)
                    Case "Remarks"
                        ' The Remarks field goes to LegalNotes. It never touches the Remarks
                        ' column of the legal staging tables, which only the merge fills.
                        .LegalNotes = dirtyDocumentField.SingleValue
                    Case "Comments"
                        .Notes = dirtyDocumentField.SingleValue
                    Case "RecordingCountyFileNo"
                        .RecordingCountyFileNumber = dirtyDocumentField.SingleValue
                    Case "RecordingCountyName"
                        .RecordingCountyName = dirtyDocumentField.SingleValue
                    Case "MiscBloodRelated"
                        .AreApplicantsRelated = dirtyDocumentField.SingleValue
                    Case "MiscBloodRelatedHow"
                        .HowRelated = dirtyDocumentField.SingleValue
                    Case "GroomFirstName"
                        .GroomFirstName = dirtyDocumentField.SingleValue
                    Case "GroomMiddleName"
                        .GroomMiddleName = dirtyDocumentField.SingleValue
                    Case "GroomLastName"
                        .GroomLastName = dirtyDocumentField.SingleValue
                    Case "BrideFirstName"
                        .BrideFirstName = dirtyDocumentField.SingleValue
                    Case "BrideMiddleName"
                        .BrideMiddleName = dirtyDocumentField.SingleValue
                    Case "BrideLastName"
                        .BrideLastName = dirtyDocumentField.SingleValue
                    Case "BrideLastNameAtBirth"
                        .BrideLastNameAtBirth = dirtyDocumentField.SingleValue
                    Case "GroomSocialSecurityNumber"
                        .GroomSSN = dirtyDocumentField.SingleValue
                    Case "BrideSocialSecurityNumber"
                        .BrideSSN = dirtyDocumentField.SingleValue
                    Case "GroomStreetAddress"
                        .GroomStreetAddress = dirtyDocumentField.SingleValue
                    Case "BrideStreetAddress"
                        .BrideStreetAddress = dirtyDocumentField.SingleValue
                    Case "GroomCity"
                        .GroomCity = dirtyDocumentField.SingleValue
                    Case "BrideCity"
                        .BrideCity = dirtyDocumentField.SingleValue
                    Case "GroomState"
                        .GroomState = dirtyDocumentField.SingleValue
                    Case "BrideState"
                        .BrideState = dirtyDocumentField.SingleValue
                    Case "GroomCountryZip"
                        Dim zip As String = dirtyDocumentField.SingleValue
                        ' Numeric zips skip this trimming. For others, a dashed value keeps the
                        ' text after the last space, so "Town 12345-6789" becomes "12345-6789". An
                        ' undashed value such as "Town 12345" becomes "12345".
                        If Not IsNumeric(zip) Then
                            If zip.Contains("-") Then
                                If zip.Contains(" ") Then
                                    ' Substring starts at the last space itself, so the space is
                                    ' kept. The Trim on the next line removes it.
                                    zip = zip.Substring(zip.LastIndexOf(" "), zip.Length - zip.LastIndexOf(" "))
                                End If
                                zip = Trim(zip)
                            ElseIf zip.Contains(" ") Then
                                ' Right also keeps the last space, so "Town 12345" first gives "
                                ' 12345", and the Trim that follows leaves "12345".
                                zip = Right(zip, zip.Length - zip.LastIndexOf(" "))
                                zip = Trim(zip)
                            End If
                        End If

                        ' Keeps only the last ten characters, so "123456789012" becomes
                        ' "3456789012".
                        If zip.Length > 10 Then
                            zip = Right(zip, 10)
                        End If
                        ' The final Trim also covers the numeric path, which skips the trims
                        ' above.
                        .GroomZip = Trim(zip)
                    Case "BrideCountryZip"
                        ' The bride's zip goes through the same space and dash handling and the
                        ' same ten-character limit as the groom's.
                        Dim zip As String = dirtyDocumentField.SingleValue
                        If Not IsNumeric(zip) Then
                            If zip.Contains("-") Then
                                If zip.Contains(" ") Then
                                    zip = zip.Substring(zip.LastIndexOf(" "), zip.Length - zip.LastIndexOf(" "))
                                End If
                                zip = Trim(zip)
                            ElseIf zip.Contains(" ") Then
                                zip = Right(zip, zip.Length - zip.LastIndexOf(" "))
                                zip = Trim(zip)
                            End If
                        End If

                        If zip.Length > 10 Then
                            zip = Right(zip, 10)
                        End If
                        .BrideZip = Trim(zip)
                    Case "GroomBirthState"
                        .GroomBirthState = dirtyDocumentField.SingleValue
                    Case "BrideBirthState"
                        .BrideBirthState = dirtyDocumentField.SingleValue
                    Case "CeremonyDate"
                        ' The value must not be Nothing, because EndsWith is called on it before
                        ' IsDate.
                        Dim dateString As String = dirtyDocumentField.SingleValue
                        If dateString.EndsWith("T") Then
                            dateString = Trim(dateString.Substring(0, dateString.Length - 3))
                        End If


                        If IsDate(dateString) Then
                            ' The time part is always midnight, for example "6/1/1999 12:00:00
                            ' AM". Unparseable dates become Nothing and are not logged.
                            dateString = DateValue(dateString).ToShortDateString & " " & TimeValue("12:00:00 AM").ToLongTimeString
                            .CeremonyDate = dateString
                        Else
                            .CeremonyDate = Nothing
                        End If
                    Case "GroomDateOfBirth"
                        Dim dateString As String = dirtyDocumentField.SingleValue
                        If dateString.EndsWith("T") Then
                            dateString = Trim(dateString.Substring(0, dateString.Length - 3))
                        End If


                        ' An unparseable date of birth is left unset.
                        If IsDate(dateString) Then
                            ' Only the date part is kept. For example, "5/6/1970 8:30 AM" becomes
                            ' "5/6/1970" under en-US.
                            dateString = DateValue(dateString).ToShortDateString
                            .GroomDOB = dateString
                        End If
                    Case "BrideDateOfBirth"
                        Dim dateString As String = dirtyDocumentField.SingleValue
                        If dateString.EndsWith("T") Then
                            dateString = Trim(dateString.Substring(0, dateString.Length - 3))
                        End If

                        ' This is the same rule as for the groom: text that IsDate rejects leaves
                        ' BrideDOB as it was.
                        If IsDate(dateString) Then
                            dateString = DateValue(dateString).ToShortDateString
                            .BrideDOB = dateString
                        End If
                    Case "GroomDivorcedDate"
                        Dim dateString As String = dirtyDocumentField.SingleValue
                        ' Drops the first character of this four-character prefix, so
                        ' "009/12/1980" becomes "09/12/1980".
                        If Left(dateString, 4) = "009/" Then
                            dateString = Right(dateString, dateString.Length - 1)
                        End If
                        If dateString.EndsWith("T") Then
                            dateString = Trim(dateString.Substring(0, dateString.Length - 3))
                        End If
                        ' Empty text sets GroomDivorceDate to Nothing without a log entry. Only
                        ' non-empty text that IsDate rejects is logged.
                        If Not String.IsNullOrEmpty(dateString) Then
                            If IsDate(dateString) Then
                                dateString = DateValue(dateString).ToShortDateString
                                .GroomDivorceDate = dateString
                            Else
                                ' ErrorLog entries are separated by newlines, with none before the
                                ' first entry. Only the groom divorce date is logged; a bad bride
                                ' divorce date is silently set to Nothing.
                                If String.IsNullOrEmpty(cleanDocument.ErrorLog) Then
                                    cleanDocument.ErrorLog &= "Invalid groom divorce date: " & dateString
                                Else
                                    cleanDocument.ErrorLog &= Environment.NewLine
                                    cleanDocument.ErrorLog &= "Invalid groom divorce date: " & dateString
                                End If
                                .GroomDivorceDate = Nothing
                            End If
                        Else
                            .GroomDivorceDate = Nothing
                        End If
                    Case "BrideDivorcedDate"
                        Dim dateString As String = dirtyDocumentField.SingleValue
                        ' There is no "009/" prefix handling here, so such a bride date is parsed
                        ' or rejected as it stands.
                        If dateString.EndsWith("T") Then
                            dateString = Trim(dateString.Substring(0, dateString.Length - 3))
                        End If

                        ' Empty text and unparseable text both set BrideDivorceDate to Nothing.
                        If Not String.IsNullOrEmpty(dateString) Then
                            If IsDate(dateString) Then
                                dateString = DateValue(dateString).ToShortDateString
                                .BrideDivorceDate = dateString
                            Else
                                .BrideDivorceDate = Nothing
                            End If
                        Else
                            .BrideDivorceDate = Nothing
                        End If
                    Case "GroomBirthCity"
                        .GroomBirthCity = dirtyDocumentField.SingleValue
                    Case "BrideBirthCity"
                        .BrideBirthCity = dirtyDocumentField.SingleValue
                    Case "GroomDivorcedCourt"
                        .GroomCourtType = dirtyDocumentField.SingleValue
                    Case "BrideDivorcedCourt"
                        .BrideCourtType = dirtyDocumentField.SingleValue
                    Case "GroomDivorcedPlace"
                        .GroomDivorcePlace = dirtyDocumentField.SingleValue
                    Case "BrideDivorcedPlace"
                        .BrideDivorcePlace = dirtyDocumentField.SingleValue
                    Case "GroomOtherSpecify"
                        .GroomOtherSpecify = dirtyDocumentField.SingleValue
                    Case "BrideOtherSpecify"
                        .BrideOtherSpecify = dirtyDocumentField.SingleValue
                    Case "GroomFathersName"
                        .GroomFatherName = dirtyDocumentField.SingleValue
                    Case "GroomMothersName"
                        .GroomMotherName = dirtyDocumentField.SingleValue
                    Case "GroomGuardianName"
                        .GroomGuardianName = dirtyDocumentField.SingleValue
                    Case "BrideFathersName"
                        .BrideFatherName = dirtyDocumentField.SingleValue
                    Case "BrideMothersName"
                        .BrideMotherName = dirtyDocumentField.SingleValue
                    Case "BrideGuardianName"
                        .BrideGuardianName = dirtyDocumentField.SingleValue
                    Case "GroomFathersCity"
                        .GroomFatherCity = dirtyDocumentField.SingleValue
                    Case "GroomFathersState"
                        .GroomFatherState = dirtyDocumentField.SingleValue
                    Case "GroomMothersCity"
                        .GroomMotherCity = dirtyDocumentField.SingleValue
                    Case "GroomMothersState"
                        .GroomMotherState = dirtyDocumentField.SingleValue
                    Case "GroomGuardianCity"
                        .GroomGuardianCity = dirtyDocumentField.SingleValue
                    Case "GroomGuardianState"
                        .GroomGuardianState = dirtyDocumentField.SingleValue
                    Case "BrideFathersCity"
                        .BrideFatherCity = dirtyDocumentField.SingleValue
                    Case "BrideFathersState"
                        .BrideFatherState = dirtyDocumentField.SingleValue
                    Case "BrideMothersCity"
                        .BrideMotherCity = dirtyDocumentField.SingleValue
                    Case "BrideMothersState"
                        .BrideMotherState = dirtyDocumentField.SingleValue
                    Case "BrideGuardianCity"
                        .BrideGuardianCity = dirtyDocumentField.SingleValue
                    Case "BrideGuardianState"
                        .BrideGuardianState = dirtyDocumentField.SingleValue


                End Select
            Next
        End With

        ' RelatedDoc is filled in a fixed order: document numbers first, then split book/page
        ' pairs, then separately indexed book and page rows.
        If relatedDocNumberTable.Rows.Count > 0 Then
            ' Each cell holds a String. RelatedDocNumber is already padded to eight characters,
            ' and RelatedBook and RelatedPage are empty for these rows.
            For Each row In relatedDocNumberTable.Rows
                cleanDocument.RelatedDoc.Add(New RelatedDocument With {
                                    .RelatedDocNumber = row("RelatedDocNumber"),
                                    .RelatedBook = row("RelatedBook"),
                                    .RelatedPage = row("RelatedPage")
                                    })
            Next
        End If

        ' Book/page pairs split from RelatedBookPage come next, each with an empty
        ' RelatedDocNumber.
        If relatedPageTable.Rows.Count > 0 Then
            For Each row In relatedPageTable.Rows
                cleanDocument.RelatedDoc.Add(New RelatedDocument With {
                                    .RelatedDocNumber = row("RelatedDocNumber"),
                                    .RelatedBook = row("RelatedBook"),
                                    .RelatedPage = row("RelatedPage")
                                    })
            Next
        End If

        ' Rows built from the RelatedBook and RelatedPage fields come last. A row filled by only
        ' one of those fields keeps String.Empty in the other column.
        If relatedBookTable.Rows.Count > 0 Then
            For Each row In relatedBookTable.Rows
                cleanDocument.RelatedDoc.Add(New RelatedDocument With {
                                    .RelatedDocNumber = row("RelatedDocNumber"),
                                    .RelatedBook = row("RelatedBook"),
                                    .RelatedPage = row("RelatedPage")
                                    })
            Next
        End If

        If legalTable.Rows.Count > 0 Then
            ' Sixty-fourth values are merged only when their count matches a legal table's row
            ' count exactly. Otherwise they are dropped and Remarks stays empty. The Sub table is
            ' tried first, so if both tables match, SubCondo2 rows are left unchanged.
            If lotBlockTable.Rows.Count > 0 And lotBlockTable.Rows.Count = legalTable.Rows.Count Then
                ' Each sixty-fourth value goes to the first Sub row with an equal RowCount. Exit
                ' For stops the search there, so a later row with a repeated RowCount is not
                ' reached.
                For Each row In legalTable.Rows
                    For Each saxRow In lotBlockTable.Rows
                        ' Both RowCount cells are String columns, so this compares the stored
                        ' text, such as "3" = "3".
                        If saxRow("RowCount") = row("RowCount") Then
                            saxRow("SixtyFour") = row("SixtyFourth")
                            ' The cell always holds a String, never DBNull, because
                            ' SixtyFourthSection values were stored through String.Concat.
                            If String.IsNullOrEmpty(saxRow("SixtyFour")) = False Then
                                ' Remarks joins the calls from smallest to largest. SixtyFour
                                ' "NW", Sixteen "SW" and Quarter "NE4" give "NWSWNE4".
                                saxRow("Remarks") = saxRow("SixtyFour") & saxRow("Sixteen") & saxRow("Quarter")
                            Else
                                ' Without a sixty-fourth value, Remarks still joins the two calls.
                                ' Sixteen "SW" and Quarter "NE4" give "SWNE4".
                                saxRow("Remarks") = saxRow("Sixteen") & saxRow("Quarter")
                            End If
                            Exit For
                        End If
                    Next
                Next
            ElseIf saxLotNoTable.Rows.Count > 0 And saxLotNoTable.Rows.Count = legalTable.Rows.Count Then
                For Each row In legalTable.Rows
                    For Each saxRow In saxLotNoTable.Rows
                        If saxRow("RowCount") = row("RowCount") Then
                            saxRow("SixtyFour") = row("SixtyFourth")
                            If String.IsNullOrEmpty(saxRow("SixtyFour")) = False Then
                                ' In these rows Sixteen and Quarter both hold normalised calls.
                                ' SixtyFour "NW", Sixteen "SW4" and Quarter "NE4" give "NWSW4NE4".
                                saxRow("Remarks") = saxRow("SixtyFour") & saxRow("Sixteen") & saxRow("Quarter")
                            Else
                                saxRow("Remarks") = saxRow("Sixteen") & saxRow("Quarter")
                            End If
                            Exit For
                        End If
                    Next
                Next
            End If
        End If

        ' Sub rows are added before SubCondo2 rows. LegalSort still carries the combined order
        ' from the shared counter. Lot and Block are left empty here, and SubdivisionID is always
        ' 0.
        If lotBlockTable.Rows.Count > 0 Then
            ' Each staged row becomes one Legal. Notes takes Remarks, which is empty unless the
            ' merge above ran for this table.
            For Each row As DataRow In lotBlockTable.Rows
                cleanDocument.Legal.Add(New Legal With {
                                        .Lot = String.Empty,
                                        .Block = String.Empty,
                                        .Notes = row("Remarks"),
                                        .SubdivisionID = 0,
                                        .LegalSort = row("Sort"),
                                        .Twp = row("Township"),
                                        .Rge = row("Range"),
                                        .Sec = row("Section"),
                                        .Legal = row("Legal")
                                    })
            Next
        End If

        If saxLotNoTable.Rows.Count > 0 Then
            ' Lot is the only value that differs from the Sub output. It holds each SubCondo2
            ' value's last segment.
            For Each row As DataRow In saxLotNoTable.Rows
                cleanDocument.Legal.Add(New Legal With {
                                        .Lot = row("Lot"),
                                        .Block = String.Empty,
                                        .Notes = row("Remarks"),
                                        .SubdivisionID = 0,
                                        .LegalSort = row("Sort"),
                                        .Twp = row("Township"),
                                        .Rge = row("Range"),
                                        .Sec = row("Section"),
                                        .Legal = row("Legal")
                                    })
            Next
        End If

        ' ErrorLog carries any messages for invalid groom divorce dates. Other date fields either
        ' fall back, stay unset or throw, as described in their cases.
        Return cleanDocument
    End Function
End Class
