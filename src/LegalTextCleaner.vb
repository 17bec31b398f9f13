Imports System.Text.RegularExpressions

''' <summary>
''' Copies legal description fields into a CleanedUpLegal. It normalises township, range and
''' section, moves a "PART" legal into the notes, and cuts each value to its column limit.
''' </summary>
Public Class LegalTextCleaner
    Public Shared Function Clean(dirtyFields As List(Of DirtyFieldData)) As CleanedUpLegal
        Dim cleaned As New CleanedUpLegal
        Dim notes As String = String.Empty
        Dim docNum As String = String.Empty


        ' Fields are used in list order. docNum prefixes log lines only after DocNumber has been
        ' read. A "PART" legal adds to whatever Notes came before it, and a later Notes field
        ' replaces that merged text.
        For Each datum In dirtyFields
            Select Case datum.FieldName
                Case "DocNumber"
                    docNum = datum.SingleValue
                Case "City"
                    cleaned.CityName = datum.SingleValue
                Case "Subdivision"
                    cleaned.SubdivisionName = datum.SingleValue
                Case "Block"
                    Dim block As String = datum.SingleValue
                    If block.Length > 3 Then
                        frmMain.WriteLogEntry(docNum & "> truncating Block " & block)
                        block = block.Substring(0, 3)
                    End If
                    cleaned.Block = block
                Case "Lot"
                    Dim lot As String = datum.SingleValue
                    If lot.Length > 10 Then
                        frmMain.WriteLogEntry(docNum & "> truncating Lot " & lot)
                        lot = lot.Substring(0, 10)
                    End If
                    cleaned.Lot = lot
                Case "Twp"
                    Dim twp As String = datum.SingleValue
                    ' Numeric text goes through Val, so "007" becomes "7" and "000" becomes "0",
                    ' which the next step clears. Text that is not numeric is kept as it is.
                    If IsNumeric(twp) Then
                        twp = Val(twp & String.Empty).ToString
                    End If
                    If twp = "0" Then
                        twp = String.Empty
                    End If
                    If twp.Length > 7 Then
                        frmMain.WriteLogEntry(docNum & "> truncating Twp " & twp)
                        twp = twp.Substring(0, 7)
                    End If
                    cleaned.Twp = twp
                Case "Rge"
                    Dim rge As String = datum.SingleValue
                    If IsNumeric(rge) Then
                        rge = Val(rge & String.Empty).ToString
                    End If
                    If rge = "0" Then
                        rge = String.Empty
                    End If
                    If rge.Length > 7 Then
                        frmMain.WriteLogEntry(docNum & "> truncating Rge " & rge)
                        rge = rge.Substring(0, 7)
                    End If
                    cleaned.Rge = rge
                Case "Sec"
                    Dim sec As String = datum.SingleValue
                    ' Only the exact text "00" clears the section. Shorter values are left-padded,
                    ' so "5" becomes "05".
                    If sec <> "00" Then
                        sec = sec.PadLeft(2, "0"c)
                    Else
                        sec = String.Empty
                    End If
                    If sec.Length > 2 Then
                        frmMain.WriteLogEntry(docNum & "> truncating Sec " & sec)
                        sec = sec.Substring(0, 2)
                    End If
                    cleaned.Sec = sec
                Case "Notes"
                    notes = datum.SingleValue
                    cleaned.Notes = notes
                Case "Legal"
                    Dim legal As String = datum.SingleValue
                    ' "PART" goes into the notes on a new line and leaves the legal empty. "ALL"
                    ' is kept as written. Any other text goes through FormatQuarters.
                    If legal = "PART" Then
                        If Not String.IsNullOrEmpty(notes) Then
                            notes = notes & vbNewLine & legal
                        Else
                            notes = notes & legal
                        End If
                        cleaned.Notes = notes
                        cleaned.Legal = String.Empty
                    ElseIf legal = "ALL" Then
                        cleaned.Legal = legal
                    Else
                        legal = FormatQuarters(legal)
                        cleaned.Legal = legal
                    End If
                    ' The 80-character limit applies after FormatQuarters, so the log shows the
                    ' formatted text.
                    If cleaned.Legal.Length > 80 Then
                        frmMain.WriteLogEntry(docNum & "> truncating Legal Desc " & cleaned.Legal)
                        cleaned.Legal = cleaned.Legal.Substring(0, 80)
                    End If

                Case "Custom1"
                    ' Appending String.Empty turns Nothing into "" so that Length can be read.
                    cleaned.Custom1 = datum.SingleValue & String.Empty
                    If cleaned.Custom1.Length > 20 Then
                        frmMain.WriteLogEntry(docNum & "> truncating Custom 1 " & cleaned.Custom1)
                        cleaned.Custom1 = cleaned.Custom1.Substring(0, 20)
                    End If
                Case "Custom2"
                    cleaned.Custom2 = datum.SingleValue & String.Empty
                    If cleaned.Custom2.Length > 20 Then
                        frmMain.WriteLogEntry(docNum & "> truncating Custom 2 " & cleaned.Custom2)
                        cleaned.Custom2 = cleaned.Custom2.Substring(0, 20)
                    End If
                Case "Custom3"
                    cleaned.Custom3 = datum.SingleValue & String.Empty
                    If cleaned.Custom3.Length > 20 Then
                        frmMain.WriteLogEntry(docNum & "> truncating Custom 3 " & cleaned.Custom3)
                        cleaned.Custom3 = cleaned.Custom3.Substring(0, 20)
                    End If
                Case "Sort"
                    ' Sort is converted to Integer, so a value that cannot convert throws here.
                    cleaned.Sort = datum.SingleValue
                Case "SurveyName"
                    cleaned.SurveyName = datum.SingleValue & String.Empty
                    If cleaned.SurveyName.Length > 256 Then
                        frmMain.WriteLogEntry(docNum & "> truncating Survey Name " & cleaned.SurveyName)
                        cleaned.SurveyName = cleaned.SurveyName.Substring(0, 256)
                    End If

            End Select
        Next

        Return cleaned
    End Function

    ''' <summary>
    ''' Writes each quarter call of a description the way DocumentXmlCleaner writes one, a half
    ''' with a 2 and a quarter with a 4, and joins the calls without spaces: "N/2 NE" becomes
    ''' "N2NE4" and "NE1/4 SW1/4" becomes "NE4SW4". Text that is not quarter calls comes back
    ''' unchanged.
    ''' </summary>
    Private Shared Function FormatQuarters(ByVal legal As String) As String
        Dim quarterCall As New Regex("^(N|S|E|W|NE|NW|SE|SW)(1?/?[24])?$", RegexOptions.IgnoreCase)
        Dim calls As String() = legal.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
        If calls.Length = 0 OrElse Not calls.All(Function(c) quarterCall.IsMatch(c)) Then Return legal

        Return String.Concat(calls.Select(Function(c)
                                              Dim direction As String = quarterCall.Match(c).Groups(1).Value.ToUpper()
                                              Return direction & If(direction.Length = 1, "2", "4")
                                          End Function))
    End Function

End Class
