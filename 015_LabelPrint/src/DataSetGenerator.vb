' Builds DataSets from an Excel sheet or from a whole Oracle or MySQL table, and appends a
' DataSet's rows to an existing Excel sheet. Excel work goes through NetOffice automation. Each
' public Excel method starts its own Excel application, opens the workbook and reads or writes
' cell by cell, treating row 1 as the header. It then passes the application and workbook to
' closeExcel to shut them down. Header text links sheet columns to DataColumn names in both
' directions. The database methods build a connection string from their arguments, run SELECT * on
' one table and fill a new DataSet. Failures are shown in a message box, and the functions then
' return Nothing.
Imports System.Data.OleDb
Imports System.IO
Imports System.Text.RegularExpressions
Imports Oracle.DataAccess.Client
Imports Oracle.DataAccess.Types
Imports Excel = NetOffice.ExcelApi

Imports MySql.Data
Imports MySql.Data.MySqlClient


Public Class DataSetGenerator

    'the path should contain the absolute path, the sheetindex should contain the name of the sheet
    'The dataset should be an existing dataset.
    Public Sub saveDatasetToExcel(path As String, sheetIndex As String, dataset As DataSet)

        Dim oXL As Excel.Application = Nothing
        Dim oWb As Excel.Workbook = Nothing
        Dim oSheet As Excel.Worksheet = Nothing
        Dim xlRange As Excel.Range

        'Parameters not safe -- if file does not exists
        Try
            ' A missing file is caught before Excel is started, so there is nothing to close on
            ' this path.
            If Not File.Exists(path) Then
                frmMessagebox.showMessagebox("Sorry, we couldn't find " & path & ". Is it possible it was moved, " _
                                             & "renamed or deleted?", "Critical Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            'create a new excel application
            oXL = New Excel.Application

            'open the workbook at path
            oWb = oXL.Workbooks.Open(path)

            'open the sheetIndex sheet of this workbook
            oSheet = oWb.Sheets(sheetIndex)

            'get the dimension of the workbook
            xlRange = oSheet.UsedRange
            ' UsedRange counts from its top-left used cell, so appending after nrRows assumes the
            ' used area starts in row 1.
            Dim nrColumns = xlRange.Columns.Count
            Dim nrRows = xlRange.Rows.Count

            'temporary dictionary to save from column name the index of the column
            Dim columnNames As New Dictionary(Of String, Integer)

            'create the dictionary
            'columns start from 1
            For y As Integer = 1 To nrColumns
                ' Maps each header text in row 1 to its 1-based column. A repeated header text
                ' makes Dictionary.Add throw ArgumentException, which lands in the general handler
                ' below.
                columnNames.Add(getValueString(oSheet.Cells(1, y).Value), y)
            Next


            'add from the last row of excel the values from dataset, put them in the right column
            For Each r As DataRow In dataset.Tables.Item(0).Rows

                ' With a header and three data rows, UsedRange has 4 rows, so the first appended
                ' row goes to row 5 and each later row follows directly below.
                nrRows = nrRows + 1


                For Each c As DataColumn In r.Table.Columns
                    ' Cells are matched by column name, not by position, so the DataTable's column
                    ' order need not match the sheet. A DataColumn with no matching header raises
                    ' KeyNotFoundException and ends in the general handler.
                    oSheet.Cells(nrRows, columnNames(c.ColumnName)).Value = r((c.Ordinal))
                Next

            Next

            'save the wb
            oWb.Save()
            ' The workbook is saved first, so closeExcel's Close(False) loses nothing here.
            closeExcel(oXL, oWb)

        Catch e As DuplicateNameException
            ' Each handler logs the exception with a severity tag and tells the user; being a Sub,
            ' this method gives the caller no failure signal.
            Logger.log(e, "WARNING")
            frmMessagebox.showMessagebox("Please check you excel file. You have used the same name for some of your columns. I can't work with that.", "Duplicate Names", MessageBoxButtons.OK, MessageBoxIcon.Error)
            closeExcel(oXL, oWb)
            Exit Sub
        Catch e As Reflection.AmbiguousMatchException
            Logger.log(e, "ERROR")
            frmMessagebox.showMessagebox("Could not convert excel file to internal memory representation." &
                                         " Try updating .NET framework and/or send the log file to Ixmevik Support", "Internal Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        Catch e As Exception
            Logger.log(e, "ERROR")
            frmMessagebox.showMessagebox("Sorry, something went horribly wrong trying to read your excel file." &
                                         " Please check the crash.log for technical details.", "Critical Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End Try
    End Sub

    'import and read from the file at path and the sheet register with sheetIndex
    Public Function ExcelToDataset(path As String, sheetIndex As String) As DataSet

        Dim oXL As Excel.Application = Nothing
        Dim oWb As Excel.Workbook = Nothing
        Dim oSheet As Excel.Worksheet = Nothing
        Dim myDS As New DataSet

        Dim xlRange As Excel.Range

        'variables
        If Not IO.File.Exists(path) Then

            frmMessagebox.showMessagebox("Sorry, we couldn't find " & path & ". Is it possible it was moved, " _
                                         & "renamed or deleted?", "Critical Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' Callers must check for Nothing, which every failure path of this function returns.
            Return Nothing

        End If

        Try
            'create a new excel application
            oXL = New Excel.Application

            'open the workbook at path
            oWb = oXL.Workbooks.Open(path)

            'open the sheetIndex sheet of this workbook
            oSheet = oWb.Sheets(sheetIndex)

            'get the dimension of the workbook
            xlRange = oSheet.UsedRange
            Dim nrColumns = xlRange.Columns.Count
            Dim nrRows = xlRange.Rows.Count

            ' Data starts at row 2 because row 1 supplies the column names.
            Dim tempRow = 2
            Dim tempColumn = 1

            'look for header
            myDS.Tables.Add("TestTable")
            For x As Integer = 1 To nrColumns
                ' Columns are added by name only, so every column holds strings. Two equal header
                ' texts make Columns.Add throw DuplicateNameException, which is handled below.
                myDS.Tables(0).Columns.Add(getValueString(oSheet.Cells(1, x).Value))
            Next

            tempColumn = 1
            While tempRow <= nrRows
                Dim myRow As DataRow = myDS.Tables(0).NewRow()
                While tempColumn <= nrColumns
                    ' Excel columns are 1-based and DataRow indexes are 0-based, hence tempColumn
                    ' - 1. Value2 gives the raw cell value rather than the formatted one, and
                    ' empty cells become "". For example, a used range of 3 columns by 4 rows
                    ' yields 3 columns and 3 rows.
                    myRow(tempColumn - 1) = getValueString(oSheet.Cells(tempRow, tempColumn).Value2)
                    tempColumn = tempColumn + 1
                End While
                myDS.Tables(0).Rows.Add(myRow)
                tempRow = tempRow + 1
                ' The column counter is reset so the next row is read again from column 1.
                tempColumn = 1
            End While

            ' close and release
            closeExcel(oXL, oWb)
            Return myDS


        Catch e As DuplicateNameException
            Logger.log(e, "WARNING")
            frmMessagebox.showMessagebox("Please check you excel file. You have used the same name for some of your columns. I can't work with that.", "Duplicate Names", MessageBoxButtons.OK, MessageBoxIcon.Error)
            closeExcel(oXL, oWb)
            Return Nothing
        Catch e As Reflection.AmbiguousMatchException
            Logger.log(e, "ERROR")
            frmMessagebox.showMessagebox("Could not convert excel file to internal memory representation." &
                                         " Try updating .NET framework and/or send the log file to Ixmevik Support", "Internal Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        Catch e As Exception
            Logger.log(e, "ERROR")
            frmMessagebox.showMessagebox("Sorry, something went horribly wrong trying to read your excel file." &
                                         " Please check the crash.log for technical details.", "Critical Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing

        End Try
    End Function


    ''' <summary>
    ''' Turns empty cells, whose value is Nothing, into "" so headers and fields are never Nothing.
    ''' </summary>
    Private Function getValueString(value As Object) As String
        If value IsNot Nothing Then
            Return value.ToString
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Work is done only when both the application and the workbook exist. ByRef lets book =
    ''' Nothing clear the caller's variable. Close(False) discards unsaved changes, and Dispose
    ''' releases the NetOffice COM wrapper so the Excel process can end.
    ''' </summary>
    Private Sub closeExcel(ByRef app As Excel.Application, ByRef book As Excel.Workbook)

        If Not IsNothing(app) And Not IsNothing(book) Then
            book.Close(False)
            book = Nothing

            app.Workbooks.Close()
            app.Quit()

            app.Dispose()
        End If

    End Sub


    ''' <summary>
    ''' Returns the sheet names, each followed by ";", for example "Sheet1;Sheet2;", for the caller
    ''' to split. An empty path returns Nothing without starting Excel, and any exception shows the
    ''' no-office message and also returns Nothing.
    ''' </summary>
    Public Function getSheetNames(path As String, hasHeader As Boolean) As String

        Try
            If path.Length = 0 Then
                Return Nothing
            End If

            Dim oXL As New Excel.Application
            Dim oWb As Excel.Workbook = oXL.Workbooks.Open(path)

            Dim sheetNameConcat As String = ""
            For Each oSheet As Excel.Worksheet In oWb.Sheets

                sheetNameConcat = sheetNameConcat & oSheet.Name & ";"

            Next

            closeExcel(oXL, oWb)

            Return (sheetNameConcat)

        Catch ex As Exception
            Logger.log(ex, "ERROR")
            frmMessagebox.showMessagebox("It seems you don't have an office package installed. Please install office 2000, 2003, 2007, 2010 or 2013", "No Office", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing

        End Try

    End Function

    Private Function getConnectionStringExcel(path As String, hasHeader As Boolean) As String
        'return the connection string
        Dim usesHeader As String = If(hasHeader, "Yes", "No")

        ' Chooses the provider format by extension: "b.XLSX" lower-cases to ".xlsx" and gets Excel
        ' 12.0, while any other extension gets Excel 8.0. A path with no "." makes Substring(-1)
        ' throw.
        If path.Substring(path.LastIndexOf(".")).ToLower() = ".xlsx" Then
            Return "Provider=Microsoft.Ace.OLEDB.12.0;Data Source=" & path & ";Extended Properties=""Excel 12.0;HDR=" + usesHeader + ";IMEX=0"""
        Else
            Return "Provider=Microsoft.Ace.OLEDB.12.0;Data Source=" & path & ";Extended Properties=""Excel 8.0;HDR=" + usesHeader + ";IMEX=0"""
        End If
    End Function

    Public Function CreateDataSetOracle(serverAdress As String, user As String, password As String, tabelname As String) As DataSet

        'variables
        Try
            Dim myCon As OracleConnection = New OracleConnection
            Dim myCmd As OracleCommand = New OracleCommand
            Dim myAdapter As OracleDataAdapter = New OracleDataAdapter
            Dim myDS As DataSet = New DataSet

            Dim serviceName As String
            Dim hostname As String

            ' The address has the form service=host[:port]. For example, "ORCL=dbhost:1522" gives
            ' service ORCL, host dbhost and port 1522. Only the first two "="-separated parts are
            ' used.
            If serverAdress.Contains("=") Then
                serviceName = serverAdress.Split("="c)(0)
                hostname = serverAdress.Split("="c)(1)
            Else
                serviceName = serverAdress
                hostname = ""
            End If

            Dim connextionString As String


            If hostname.Contains(":") Then
                connextionString = "Data Source=(DESCRIPTION=" + "(ADDRESS_LIST=" + _
            "(ADDRESS=(PROTOCOL=TCP)(HOST=" + hostname.Split(":"c)(0) + ")(PORT=" + hostname.Split(":"c)(1) + ")))" + _
            "(CONNECT_DATA=(SERVER=DEDICATED)(SERVICE_NAME=" + serviceName + ")));" + _
            "User Id=" + user + ";Password=" + password + ";"
            Else
                ' Without ":" the port defaults to 1521. Without "=" the host is empty and only
                ' the service name is set.
                connextionString = "Data Source=(DESCRIPTION=" + "(ADDRESS_LIST=" + _
                        "(ADDRESS=(PROTOCOL=TCP)(HOST=" + hostname.Split(":"c)(0) + ")(PORT=1521)))" + _
                        "(CONNECT_DATA=(SERVER=DEDICATED)(SERVICE_NAME=" + serviceName + ")));" + _
                        "User Id=" + user + ";Password=" + password + ";"
            End If

            'only plain (schema.)table names may be used in the query
            If Not Regex.IsMatch(tabelname, "^[\w$#]+(\.[\w$#]+)?$") Then
                ' The table name is concatenated into the SQL, so only word characters, $ and #
                ' are allowed, with at most one schema dot. "HR.EMPLOYEES" passes, "a;b" throws,
                ' and the handler below shows that message.
                Throw New ArgumentException("Invalid table name: " & tabelname)
            End If

            'get size and columns
            Dim sqlString As String = "SELECT * FROM " + tabelname

            With myCon
                .ConnectionString = connextionString
                ' The connection is opened here, so Fill leaves it open and the explicit Close
                ' below is what ends it.
                .Open()
            End With

            With myCmd
                .Connection = myCon
                .CommandText = sqlString
                .CommandType = CommandType.Text
            End With
            myAdapter.SelectCommand = myCmd

            myAdapter.Fill(myDS)
            myCon.Close()
            Return myDS
        Catch e As Exception
            ' Driver errors often wrap the useful text, so the inner message is preferred when
            ' there is one.
            If IsNothing(e.InnerException) Then
                frmMessagebox.showMessagebox(e.Message, "Connection Failed: ", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                frmMessagebox.showMessagebox(e.InnerException.Message, "Connection Failed: ", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If

            Return Nothing
        End Try
    End Function

    Public Function CreateDataSetMySQL(serverAdress As String, user As String, password As String, database As String, tableName As String) As DataSet
        Try
            Dim connectionstring As MySqlConnection = New MySqlConnection
            Dim myCmd As MySqlCommand = New MySqlCommand
            Dim myAdapter As MySqlDataAdapter = New MySqlDataAdapter
            Dim myDS As DataSet = New DataSet

            Dim myConnectionString As String = "Server=" + serverAdress + ";" + "User Id=" + user +
                "; Password=" + password + "; Database=" + database + ";"
            ' The name is quoted with backticks and any backtick inside is doubled, so "my`tab"
            ' becomes `my``tab` and cannot end the identifier early.
            Dim mySqlString As String = "SELECT * FROM `" + tableName.Replace("`", "``") + "`"

            connectionstring.ConnectionString = myConnectionString

            With myCmd
                .Connection = connectionstring
                .CommandText = mySqlString
                .CommandType = CommandType.Text
            End With

            myAdapter.SelectCommand = myCmd
            ' The connection is never opened explicitly, so Fill opens it for the query and closes
            ' it again afterward.
            myAdapter.Fill(myDS)

            connectionstring.Close()
            Return myDS

        Catch e As Exception
            If IsNothing(e.InnerException) Then
                frmMessagebox.showMessagebox(e.Message, "Connection Failed: ", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                frmMessagebox.showMessagebox(e.InnerException.Message, "Connection Failed: ", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If

            Return Nothing
        End Try
    End Function


End Class
