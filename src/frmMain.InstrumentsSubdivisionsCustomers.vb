Imports System.Data.Odbc
Imports System.Data.OleDb
Imports ConversionStorage
Imports ConversionStorage.Domain

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form


#Region "Instruments"

    ''' <summary>
    ''' Reads distinct instrument code and description pairs and inserts each as an active document
    ''' type with book type 0. Names are cut to 50 characters and codes to 15.
    ''' </summary>
    Public Sub ConvertInstrumentsDeprecated(ByVal conSrc As OdbcConnection, ByVal conDest As OleDbConnection)
        Dim cmdSrc As New OdbcCommand
        Dim cmdDest As New OleDbCommand
        Dim rdr As OdbcDataReader
        Dim sSQL As String
        Dim sInstrCode As String
        Dim sInstrName As String
        Dim nBookTypeID As Integer

        cmdSrc.Connection = conSrc
        cmdDest.Connection = conDest

        ' DISTINCT applies to the code and description pair, so one code with two descriptions
        ' produces two instruments.
        sSQL = "SELECT DISTINCT [Instrument Code], [Instrument Description] FROM CCAFREP.txt"
        cmdSrc.CommandText = sSQL
        rdr = cmdSrc.ExecuteReader

        While rdr.Read()
            'Read the fields....
            sInstrName = rdr.Item("Instrument Description") & ""
            ' The name is logged before it is cut to 50 characters, but the code message below
            ' shows the already shortened name.
            If sInstrName.Length > 50 Then
                WriteLogEntry("Truncating Instrument " & sInstrName)
                sInstrName = sInstrName.Substring(0, 50)
            End If
            sInstrCode = rdr.Item("Instrument Code") & ""
            If sInstrCode.Length > 15 Then
                WriteLogEntry("Truncating code " & sInstrCode & " for instrument " & sInstrName)
                sInstrCode = sInstrCode.Substring(0, 15)
            End If
            nBookTypeID = 0

            UpdateStatus("Converting instrument " & sInstrName, False)

            'Insert the record....
            sSQL = "INSERT INTO Instruments ([Name], [Code], [BookTypeID], [Party1], [Party2], " & _
                "IsDocumentType, Active, CanRelease, Restricted, ShowMainTab, ShowFeeTab, ShowRelatingTab, ShowLegalsTab) " & _
                "VALUES ('" & SqlSafe(sInstrName) & "', '" & SqlSafe(sInstrCode) & "', " & nBookTypeID.ToString & _
                ", '', '', " & 1 & ", " & 1 & ", " & 0 & ", " & 0 & ", " & _
                1 & ", " & 1 & ", " & 1 & ", " & 1 & ")"
            cmdDest.CommandText = sSQL
            ' A failed insert is logged and skipped, and the conversion goes on with the next row.
            Try
                cmdDest.ExecuteNonQuery()
            Catch ex As Exception
                WriteLogEntry("Skipping Instrument " & sInstrName)
            End Try

            ' DoEvents keeps the form repainting and the status text updating during a long
            ' import.
            System.Windows.Forms.Application.DoEvents()

        End While
        rdr.Close()
        cmdSrc.Dispose()
        cmdDest.Dispose()

    End Sub

    ''' <summary>
    ''' Trims each instrument name and code, cleans them with InstrumentTextCleaner, and stores the
    ''' result through DataController with book type 0 and empty party labels.
    ''' </summary>
    Public Sub ConvertInstruments(ByVal conSrc As OdbcConnection, ByVal conDest As OleDbConnection)
        Dim cmdSrc As New OdbcCommand
        Dim cmdDest As New OleDbCommand
        Dim rdr As OdbcDataReader
        Dim sSQL As String
        Dim ciProps As CleanedUpInstrument

        cmdSrc.Connection = conSrc
        cmdDest.Connection = conDest

        sSQL = "SELECT DISTINCT [InstrumentCode], [InstrumentDescription] FROM CCCCAFREP_CCAFREP.TXT"
        cmdSrc.CommandText = sSQL
        rdr = cmdSrc.ExecuteReader

        While rdr.Read()
            Dim sInstrName As String = String.Empty
            Dim sInstrCode As String = String.Empty
            Dim fdtField As DirtyFieldData
            Dim colFields As New List(Of DirtyFieldData)
            ' Rows with a null description are skipped entirely, with no instrument stored and no
            ' log entry.
            If rdr.Item("InstrumentDescription") IsNot System.Convert.DBNull Then
                sInstrName = Trim(rdr.Item("InstrumentDescription")) & String.Empty
                fdtField = New DirtyFieldData
                fdtField.DataType = ConvertedDataType.String
                fdtField.FieldName = "InstrumentName"
                fdtField.SingleValue = sInstrName
                colFields.Add(fdtField)
                sInstrCode = Trim(rdr.Item("InstrumentCode") & String.Empty)
                fdtField = New DirtyFieldData
                fdtField.DataType = ConvertedDataType.String
                fdtField.FieldName = "InstrumentCode"
                fdtField.SingleValue = sInstrCode
                ' The name is always added to the list, even when trimming leaves it empty. The
                ' code is added only with a non-empty name.
                If Not String.IsNullOrEmpty(sInstrName) Then
                    colFields.Add(fdtField)
                End If
                'Clean up the name and code ...
                ciProps = InstrumentTextCleaner.Clean(colFields)
                'Using the cleaned upped values ...
                'Insert the instrument into the instruments table ...
                Dim inst As New Instrument
                inst.Name = ciProps.InstName
                inst.Code = ciProps.InstCode
                inst.BookTypeID = 0
                inst.Party1 = String.Empty
                inst.Party2 = String.Empty
                DataController.Instruments.StoreInstrument(inst)

            End If

        End While
        rdr.Close()
        cmdSrc.Dispose()
        cmdDest.Dispose()

    End Sub

#End Region

#Region "Subs&Cities"

    ''' <summary>
    ''' Imports city names, then subdivisions linked by city name. Subdivision names are cut to 70
    ''' characters.
    ''' </summary>
    Public Sub ConvertCitiesAndSubsDeprecated(ByVal conSrc As OdbcConnection, ByVal conDest As OleDbConnection)
        Dim cmdSrc As New OdbcCommand
        Dim cmdDest As New OleDbCommand
        Dim daSubs As New OdbcDataAdapter
        Dim tblSource As New DataTable
        Dim rdr As OdbcDataReader
        Dim sSQL As String
        Dim sCityCode As String
        Dim sCityName As String
        Dim sSubCode As String
        Dim sSubName As String
        Dim colCities As New Collection
        Dim nCityID As Integer = 0

        cmdSrc.Connection = conSrc
        cmdDest.Connection = conDest

        'First convert all the cities...
        sSQL = "SELECT * FROM CCAXREP.txt"
        cmdSrc.CommandText = sSQL
        rdr = cmdSrc.ExecuteReader

        While rdr.Read()
            'Read the fields....
            sCityName = rdr.Item("Municipality Description") & String.Empty
            If Not String.IsNullOrEmpty(sCityName) Then
                sSQL = "INSERT INTO Cities ([CityName]) " & _
                    "VALUES ('" & SqlSafe(sCityName) & "')"
                cmdDest.CommandText = sSQL
                cmdDest.ExecuteNonQuery()
            End If
        End While
        rdr.Close()

        'Now do the subs...
        sSQL = "SELECT * FROM CCAYREP.txt"
        cmdSrc.CommandText = sSQL
        rdr = cmdSrc.ExecuteReader

        While rdr.Read()
            'Read the fields....
            sCityName = rdr.Item("MunicipalityDescription") & ""
            ' DBNull.ToString gives an empty string, so a missing code becomes "UNKNOWN" below.
            sSubCode = rdr.Item("SubdivisionCode").ToString & ""
            sSubName = rdr.Item("SubdivisionDescription") & ""
            If sSubName.Length > 70 Then
                sSubName = sSubName.Substring(0, 70) & ""
                WriteLogEntry("Truncating subdivision " & sSubName)
            End If
            'Find the corresponding city
            nCityID = GetCityID(conDest, sCityName)

            If sSubCode = "" Then
                sSubCode = "UNKNOWN"
            End If

            UpdateStatus("Converting Subdivisions " & sSubName)

            'Insert the record....
            sSQL = "INSERT INTO Subdivisions ([CityID], [SubCode], [SubdivisionName]) VALUES (" & _
                nCityID & ", '" & SqlSafe(sSubCode) & "', '" & SqlSafe(sSubName) & "')"
            cmdDest.CommandText = sSQL

            Try
                cmdDest.ExecuteNonQuery()
            Catch ex As Exception
                WriteLogEntry("Exception occurred writing subdivision " & sSubName & ": " & ex.Message)
            End Try

        End While

        rdr.Close()
        cmdDest.Dispose()
        cmdSrc.Dispose()
    End Sub

    ''' <summary>
    ''' Adds CityCode to Cities if needed, imports cities with their codes, then imports
    ''' subdivisions linked to those cities by name.
    ''' </summary>
    Public Sub ConvertCitiesAndSubs(ByVal conSrc As OdbcConnection, ByVal conDest As OleDbConnection)
        Dim cmdSrc As New OdbcCommand
        Dim cmdDest As New OleDbCommand
        Dim daSubs As New OdbcDataAdapter
        Dim tblSource As New DataTable
        Dim rdr As OdbcDataReader
        Dim sSQL As String
        Dim sCityCode As String
        Dim sCityName As String
        Dim sSubCode As String
        Dim sSubName As String
        Dim colCities As New Collection
        Dim nCityID As Integer = 0

        cmdSrc.Connection = conSrc
        cmdDest.Connection = conDest

        'First convert all the cities...
        'Add the CityCode column to the Cities table if it does not already exist ...
        sSQL = "IF NOT EXISTS (" & _
                "SELECT * FROM INFORMATION_SCHEMA.COLUMNS " & _
                "WHERE TABLE_NAME = 'Cities' AND COLUMN_NAME = 'CityCode'" & _
                ") " & _
                "ALTER TABLE Cities " & _
                "ADD CityCode varchar(10)"
        ' The IF NOT EXISTS guard lets this run again on a database that already has CityCode. It
        ' must run before the city inserts below, which write that column.
        cmdDest.CommandText = sSQL
        cmdDest.ExecuteNonQuery()

        'Now import the Cities ...
        sSQL = "SELECT * FROM CCCCAXREP_CCAXREP.TXT"
        cmdSrc.CommandText = sSQL
        rdr = cmdSrc.ExecuteReader

        While rdr.Read()
            'Read the fields....
            sCityName = rdr.Item("MunicipalityDescription") & String.Empty
            sCityCode = rdr.Item("MunicipalityCode") & String.Empty
            If Not String.IsNullOrEmpty(sCityName) Then
                sSQL = "INSERT INTO Cities ([CityName], [CityCode]) " & _
                    "VALUES ('" & SqlSafe(sCityName) & "', '" & SqlSafe(sCityCode) & "')"
                cmdDest.CommandText = sSQL
                ' Unlike the subdivision inserts, an error here is not caught and ends the method.
                cmdDest.ExecuteNonQuery()
            End If
        End While
        rdr.Close()

        'Now do the subs...
        sSQL = "SELECT * FROM CCCCAYREP_CCAYREP.TXT"
        cmdSrc.CommandText = sSQL
        rdr = cmdSrc.ExecuteReader

        While rdr.Read()
            'Read the fields....
            sCityName = rdr.Item("MunicipalityDescription") & ""
            ' DBNull.ToString gives an empty string, so a missing code also ends up as "UNKNOWN"
            ' below.
            sSubCode = rdr.Item("SubdivisionCode").ToString & ""
            sSubName = rdr.Item("SubdivisionDescription") & ""
            ' The name is cut to 70 characters before logging, so the log shows the shortened
            ' name, e.g. an 85-character name appears as its first 70.
            If sSubName.Length > 70 Then
                sSubName = sSubName.Substring(0, 70) & ""
                WriteLogEntry("Truncating subdivision " & sSubName)
            End If
            'Find the corresponding city
            nCityID = GetCityID(conDest, sCityName)

            ' Subdivisions without a code are stored under the code "UNKNOWN", so several of them
            ' can share it.
            If sSubCode = "" Then
                sSubCode = "UNKNOWN"
            End If

            UpdateStatus("Converting Subdivisions " & sSubName)

            'Insert the record....
            sSQL = "INSERT INTO Subdivisions ([CityID], [SubCode], [SubdivisionName]) VALUES (" & _
                nCityID & ", '" & SqlSafe(sSubCode) & "', '" & SqlSafe(sSubName) & "')"
            cmdDest.CommandText = sSQL

            ' A failed subdivision insert is logged, and the loop goes on.
            Try
                cmdDest.ExecuteNonQuery()
            Catch ex As Exception
                WriteLogEntry("Exception occurred writing subdivision " & sSubName & ": " & ex.Message)
            End Try

        End While
        rdr.Close()
        cmdDest.Dispose()
        cmdSrc.Dispose()
    End Sub

#End Region

#Region "Customer Accounts"

    ''' <summary>
    ''' Each customer row is written twice, to Customers and to PartyLookup, with a six-character
    ''' limit applied only to the PartyLookup code.
    ''' </summary>
    Public Sub ConvertCustomers(ByVal conSrc As OdbcConnection, ByVal conDest As OleDbConnection)
        Dim cmdSrc As New OdbcCommand
        Dim cmdDest As New OleDbCommand
        Dim rdr As OdbcDataReader
        Dim sSQL As String
        Dim sName As String
        Dim sAddress1 As String
        Dim sAddress2 As String
        Dim sCity As String
        Dim sState As String
        Dim sZip As String
        Dim sCode As String

        cmdSrc.Connection = conSrc
        cmdDest.Connection = conDest

        sSQL = "SELECT * FROM rcabr.txt"
        cmdSrc.CommandText = sSQL
        rdr = cmdSrc.ExecuteReader

        While rdr.Read()
            'Process each customer account row
            sName = (rdr.Item("CustName") & "")
            sAddress1 = (rdr.Item("Address1") & "")
            sAddress2 = (rdr.Item("Address2") & "")
            sCity = (rdr.Item("City") & "")
            sState = (rdr.Item("State") & "")
            ' Only a non-null Zip is trimmed, since a DBNull value cannot be converted to a string
            ' for Trim.
            If rdr.Item("Zip") IsNot System.Convert.DBNull Then
                sZip = Trim(rdr.Item("Zip")) & ""
            Else
                sZip = ""
            End If
            If sZip.Length > 5 Then
                ' Nine characters become ZIP+4, e.g. "123456789" becomes "12345-6789". Any other
                ' length over five is logged and stored unchanged. Five or fewer pass through as
                ' is.
                If sZip.Length = 9 Then
                    sZip = sZip.Substring(0, 5) & "-" & Strings.Right(sZip, 4)
                Else
                    WriteLogEntry("Invalid zip code " & sZip & " for " & sName)
                End If
            End If
            sCode = Trim(rdr.Item("CustCode") & "")

            UpdateStatus("Converting customer " & sName)

            'Insert the record....
            sSQL = "INSERT INTO Customers ([Name], [Address1], [Address2], [City], [State], [Zip], " & _
                    "[Credit], [Debit], [Active], [PrintReturnLabels], [ExternalID] ) " & _
                    "VALUES ('" & SqlSafe(sName) & "', '" & SqlSafe(sAddress1) & "', '" & _
                    SqlSafe(sAddress2) & "', '" & SqlSafe(sCity) & "', '" & _
                    SqlSafe(sState) & "', '" & SqlSafe(sZip) & "', " & _
                    0 & ", " & 0 & ", " & 1 & ", " & 1 & ", '" & _
                    SqlSafe(sCode) & "')"
            'Execute customer insert ...
            cmdDest.CommandText = sSQL
            ' Customers gets the full code as ExternalID. Only the PartyLookup row below is cut to
            ' six characters, so the two tables can hold different codes for the same customer.
            cmdDest.ExecuteNonQuery()
            'If the code is more than six characters ... issue a warning
            'and truncate to six characters ...
            If sCode.Length > 6 Then
                WriteLogEntry("Truncated PartyCode " & sCode & " for " & sName & " to six characters")
                sCode = sCode.Substring(0, 6)
            End If
            'Add the customer to the PartyLookup table ...
            sSQL = "INSERT INTO PartyLookup ([PartyName], [Address1], [Address2], [City], [State], [Zip], [PartyCode] ) " & _
                    "VALUES ('" & SqlSafe(sName) & "', '" & SqlSafe(sAddress1) & "', '" & _
                    SqlSafe(sAddress2) & "', '" & SqlSafe(sCity) & "', '" & _
                    SqlSafe(sState) & "', '" & SqlSafe(sZip) & "', '" & _
                    SqlSafe(sCode) & "')"
            'Execute party lookup insert ...
            cmdDest.CommandText = sSQL
            cmdDest.ExecuteNonQuery()

        End While
        rdr.Close()
        cmdSrc.Dispose()
        cmdDest.Dispose()
    End Sub

#End Region

End Class
