Imports System.Data.OleDb
Imports System.Data.Odbc

''' <summary>
''' Lookups on the destination database (GetCityName reads the source). Each gives 0, "" or an
''' empty date when no row matches.
''' </summary>
Module modMain

    ''' <summary>
    ''' Runs a scalar query with its values bound in the order given, because OLE DB fills each "?"
    ''' placeholder by position, not by name. ExecuteScalar gives Nothing when no row matches and
    ''' DBNull when the matched column is null, and callers turn both into their empty result.
    ''' </summary>
    Private Function Lookup(ByVal con As OleDbConnection, ByVal sql As String, ByVal ParamArray values() As Object) As Object
        Dim cmd As New OleDbCommand
        cmd.Connection = con
        cmd.CommandText = sql
        For Each value In values
            ' Nothing is sent as DBNull so the parameter becomes SQL NULL; a "column = NULL"
            ' comparison matches no row, so such a lookup gives the no-row result.
            cmd.Parameters.AddWithValue("?", If(value, DBNull.Value))
        Next
        ' The result is held in the function's name so the command can be disposed before the
        ' function returns.
        Lookup = cmd.ExecuteScalar()
        cmd.Dispose()
    End Function

    Public Function GetDepartmentID(ByVal con As OleDbConnection, ByVal deptName As String) As Integer
        ' Concatenating String.Empty turns Nothing or DBNull into "", and Val("") is 0. Val reads
        ' leading digits, so "42" gives 42, and the Double is narrowed to Integer on return.
        Return Val(Lookup(con, "SELECT DepartmentID FROM Departments WHERE DeptName = ?", deptName) & String.Empty)
    End Function

    Public Function GetDocID(ByVal con As OleDbConnection, ByVal docNumber As String) As Integer
        Return Val(Lookup(con, "SELECT DocID FROM Documents WHERE DocNumber = ?", docNumber) & String.Empty)
    End Function

    Public Function GetDocID(ByVal con As OleDbConnection, ByVal docNumber As String, ByVal deptID As Integer) As Integer
        ' The values go in as docNumber then deptID, matching the order of the two placeholders.
        Return Val(Lookup(con, "SELECT DocID FROM Documents WHERE DocNumber = ? AND DepartmentID = ?", docNumber, deptID) & String.Empty)
    End Function

    Public Function GetUserID(ByVal con As OleDbConnection, ByVal userName As String) As Integer
        Return Val(Lookup(con, "SELECT UserID FROM Users WHERE UserName = ?", userName) & String.Empty)
    End Function

    Public Function GetInstIDByCode(ByVal con As OleDbConnection, ByVal code As String) As Integer
        Return Val(Lookup(con, "SELECT InstrumentID FROM Instruments WHERE Code = ?", code) & String.Empty)
    End Function

    Public Function GetCityID(ByVal con As OleDbConnection, ByVal cityName As String) As Integer
        Return Val(Lookup(con, "SELECT CityID FROM Cities WHERE CityName = ?", cityName) & String.Empty)
    End Function

    Public Function GetCityIDByCode(ByVal con As OleDbConnection, ByVal cityCode As String) As Integer
        Return Val(Lookup(con, "SELECT CityID FROM Cities WHERE CityCode = ?", cityCode) & String.Empty)
    End Function

    Public Function GetSubID(ByVal con As OleDbConnection, ByVal subdivisionName As String) As Integer
        Return Val(Lookup(con, "SELECT SubdivisionID FROM Subdivisions WHERE SubdivisionName = ?", subdivisionName) & String.Empty)
    End Function

    Public Function GetSubIDByCode(ByVal con As OleDbConnection, ByVal subCode As String) As Integer
        Return Val(Lookup(con, "SELECT SubdivisionID FROM Subdivisions WHERE SubCode = ?", subCode) & String.Empty)
    End Function

    ''' <summary>
    ''' The municipality's description in the source's municipality export.
    ''' </summary>
    Public Function GetCityName(ByVal sourceCon As OdbcConnection, ByVal municipalityCode As String) As String
        Dim cmd As New OdbcCommand
        Dim rdr As OdbcDataReader
        cmd.Connection = sourceCon
        ' The export file is addressed as a table, and the brackets let column names contain
        ' spaces.
        cmd.CommandText = "SELECT [Municipality Description] FROM CCAXREP.txt WHERE [Municipality Code] = ?"
        ' The "?" placeholder is filled by position, so the parameter name given here does not
        ' decide the binding.
        cmd.Parameters.AddWithValue("Municipality Code", municipalityCode)
        rdr = cmd.ExecuteReader()
        ' Stays "" unless the reader yields a row, and only the first matching row is read.
        GetCityName = String.Empty
        ' Concatenation turns a DBNull description into "".
        If rdr.Read() Then GetCityName = rdr.Item("Municipality Description") & String.Empty
        rdr.Close()
        cmd.Dispose()
    End Function

    ''' <summary>
    ''' State and city are looked up by the first five digits of a zip code.
    ''' </summary>
    Public Function GetStateFromZip(ByVal con As OleDbConnection, ByVal zip As String) As String
        ' Left keeps at most five characters, so "12345-6789" is looked up as "12345" and a
        ' shorter string is passed whole.
        Return Lookup(con, "SELECT State FROM ZipCodes WHERE Zip = ?", Left(zip, 5)) & String.Empty
    End Function

    Public Function GetCityFromZip(ByVal con As OleDbConnection, ByVal zip As String) As String
        Return Lookup(con, "SELECT City FROM ZipCodes WHERE Zip = ?", Left(zip, 5)) & String.Empty
    End Function

    Public Function GetDocNotes(ByVal con As OleDbConnection, ByVal docID As Integer) As String
        Return Lookup(con, "SELECT Notes FROM Documents WHERE DocID = ?", docID) & String.Empty
    End Function

    Public Function GetFileNumber(ByVal con As OleDbConnection, ByVal docID As Integer) As String
        Return Lookup(con, "SELECT FileNumber FROM Documents WHERE DocID = ?", docID) & String.Empty
    End Function

    Public Function GetConsideration(ByVal con As OleDbConnection, ByVal docID As Integer) As Decimal
        Dim consideration As Object = Lookup(con, "SELECT Consideration FROM Documents WHERE DocID = ?", docID)
        ' IsNumeric rejects Nothing and DBNull, so a missing or null value gives 0 instead of a
        ' conversion error.
        If IsNumeric(consideration) Then Return CDec(consideration)
        Return 0
    End Function

    Public Function GetUCCDesc(ByVal con As OleDbConnection, ByVal docID As Integer) As String
        Return Lookup(con, "SELECT UCCDesc FROM Documents WHERE DocID = ?", docID) & String.Empty
    End Function

    Public Function GetRecordDate(ByVal con As OleDbConnection, ByVal docID As Integer) As Date
        Dim recordDate As Object = Lookup(con, "SELECT RecordDateTime FROM Documents WHERE DocID = ?", docID)
        ' Nothing in a Date function is the default Date value, Date.MinValue, which callers can
        ' test for.
        If IsDate(recordDate) Then Return CDate(recordDate)
        Return Nothing
    End Function

    ''' <summary>
    ''' The grantee of the document whose SortOrder is the given record number.
    ''' </summary>
    Public Function GetPartyID(ByVal con As OleDbConnection, ByVal docID As Integer, ByVal sortOrder As Integer) As Integer
        ' If more than one row matches this DocID, type and SortOrder, ExecuteScalar gives the
        ' first row's PartyID.
        Return Val(Lookup(con, "SELECT PartyID FROM Parties WHERE DocID = ? AND PartyType = 2 AND SortOrder = ?", docID, sortOrder) & String.Empty)
    End Function

    Public Function GetMachineName() As String
        ' Environment.MachineName is the local computer's NetBIOS name.
        Return Environment.MachineName
    End Function

End Module
