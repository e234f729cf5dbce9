Imports System.Data.SqlClient

Public Class Form1
    ''' <summary>
    ''' Holds the recipient data between clicks: Button1_Click fills it and binds its first table to
    ''' the grid, and Button2_Click later reads the rows back through the grid's DataSource.
    ''' </summary>
    Private dsempfaenger As New DataSet
    ''' <summary>
    ''' Loads the stored result file of the serial letter whose number is in TextBox1, using the
    ''' connection string in ComboBox1. The bytes are written to the path in TextBox2, read back as
    ''' XML into dsempfaenger, and the file is then deleted.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Try
            Dim xml_file As Object = TextBox2.Text
            dsempfaenger.Tables.Clear()  'Resets the datasource

            Dim cn As SqlConnection = New SqlConnection
            Dim da As SqlDataAdapter = New SqlDataAdapter("select * from edex_sb_empfaenger where serienbriefnr=" & Str(TextBox1.Text), cn)
            Dim cb As SqlCommandBuilder = New SqlCommandBuilder(da)
            Dim ds As New DataSet
            Dim dr As DataRow

            Dim fstr As System.IO.FileStream
            Dim l As Long
            Dim res() As Byte

            Try
                cn.ConnectionString = ComboBox1.Text
                cn.Open()
                da.Fill(ds, "empf")
                If ds.Tables(0).Rows.Count = 0 Then
                    MsgBox("Fehler beim Laden der Serienbriefdaten")
                Else
                    dr = ds.Tables(0).Rows(0)
                    ' Takes the column at zero-based index 2 of the first matching row as a Byte
                    ' array, so a DBNull or non-binary value throws and is reported by the inner
                    ' Catch.
                    res = dr(2)      ' Die ResultateDatei der SB ist in 2. Spalte

                    ' UBound returns the last index, so a 10-byte array gives UBound 9 and l = 10,
                    ' the full length written below.
                    l = UBound(res) + 1
                    fstr = New System.IO.FileStream(xml_file, IO.FileMode.OpenOrCreate, IO.FileAccess.Write)
                    fstr.Write(res, 0, CInt(l))
                    fstr.Close()
                    fstr = Nothing

                    ' ReadXml builds the tables and columns from the file's content, so the table
                    ' layout depends on the stored file.
                    dsempfaenger.ReadXml(xml_file)

                End If
            Catch ex As Exception
                MsgBox(ex.Message)
            Finally
                If Not fstr Is Nothing Then fstr.Close()
                ' Runs whether or not the load succeeded, so the temporary file at TextBox2's path
                ' does not remain on disk.
                System.IO.File.Delete(xml_file)
            End Try

            cb = Nothing
            ds = Nothing
            da = Nothing
            cn.Close()
            cn = Nothing

            Try
                ' If the third table is not named "Layout", a new empty table called
                ' "empfdatatable" is placed at index 0, ahead of copies of all the loaded tables.
                ' If there are fewer than three tables, Tables(2) throws, the empty Catch runs,
                ' and the data is left unchanged.
                If dsempfaenger.Tables(2).TableName <> "Layout" Then
                    Dim dscopy As New DataSet
                    Dim i As Integer
                    dscopy.Tables.Add("empfdatatable")
                    For i = 0 To dsempfaenger.Tables(0).Columns.Count - 1
                        Dim s As String = dsempfaenger.Tables(0).Columns(i).ColumnName
                        Try
                            ' A column name that is already present throws here; the error is
                            ' ignored, so each name is added only once.
                            dscopy.Tables(0).Columns.Add(s)
                        Catch
                        End Try
                        ' A DRUCKJOBID column is inserted directly after ERSTELLER, matched in any
                        ' case, so columns A, Ersteller, B become A, Ersteller, DRUCKJOBID, B.
                        If UCase(s) = "ERSTELLER" Then dscopy.Tables(0).Columns.Add("DRUCKJOBID")
                    Next
                    For i = 0 To dsempfaenger.Tables.Count - 1
                        dscopy.Tables.Add(dsempfaenger.Tables(i).Copy())
                    Next
                    dsempfaenger.Tables.Clear()
                    ' A DataTable can belong to only one DataSet, so each table is copied again
                    ' instead of being moved out of dscopy.
                    For i = 0 To dscopy.Tables.Count - 1
                        dsempfaenger.Tables.Add(dscopy.Tables(i).Copy)
                    Next
                    Try
                        dsempfaenger.Tables(0).Rows(0).Delete()
                    Catch ex As Exception

                    End Try
                    dscopy.Dispose()
                End If
            Catch
            End Try

            C1TrueDBGrid1.DataSource = Nothing
            C1TrueDBGrid1.DataSource = dsempfaenger.Tables(0)
            C1TrueDBGrid1.DataMember = dsempfaenger.Tables(0).TableName

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Reads params.txt from the program folder. The first value sets the temporary XML path, the
    ''' second sets the report path, and every later value is added as a connection string choice.
    ''' Input reads one comma- or line-delimited field per call.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim par As String

        FileSystem.FileOpen(1, ApplicationPath() & "params.txt", OpenMode.Input)
        Dim i As Integer = 0
        Do While EOF(1) = False
            Input(1, par)
            If i = 0 Then TextBox2.Text = par
            If i = 1 Then TextBox3.Text = par
            If i > 1 Then ComboBox1.Items.Add(par)
            i = i + 1
        Loop
        FileSystem.FileClose(1)
    End Sub
    Function ApplicationPath() As String
        ' Returns the entry assembly's folder with a trailing backslash, so that file names can be
        ' appended directly.
        Return System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetEntryAssembly.Location) & "\"
    End Function
    
    ''' <summary>
    ''' Looks up every Dokumentid shown in the grid in the dokument table, opening a new connection
    ''' for each row. Missing entries are written to the file in TextBox3 as "Partnernr: Dokumentid"
    ''' lines and are also collected in s for the message box.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        FileOpen(2, TextBox3.Text, OpenMode.Output)
        Try
            ' Requires the grid to be bound to a DataTable that has Dokumentid and Partnernr
            ' columns; otherwise the error is shown by the Catch.
            Dim dtkomplett As DataTable = C1TrueDBGrid1.DataSource
            Cursor = Cursors.WaitCursor
            Dim s As String = "Folgende Dokumente sind nicht im EDOKA:"
            ' WriteLine with a file number encloses strings in quotation marks in the output file.
            WriteLine(2, s)
            For i As Integer = 0 To dtkomplett.Rows.Count - 1
                Dim cn As SqlConnection = New SqlConnection
                Dim da As SqlDataAdapter = New SqlDataAdapter("select nrpar00 as partnernr, dokumentid from dokument where dokumentid=@dokumentid", cn)
                da.SelectCommand.Parameters.AddWithValue("@dokumentid", dtkomplett.Rows(i).Item("Dokumentid").ToString)
                Dim cb As SqlCommandBuilder = New SqlCommandBuilder(da)
                Dim ds As New DataSet
                cn.ConnectionString = ComboBox1.Text
                cn.Open()
                Try
                    da.Fill(ds, "Dok")
                    If ds.Tables(0).Rows.Count = 0 Then
                        s = s & vbCrLf & dtkomplett.Rows(i).Item("Partnernr").ToString & ": " & dtkomplett.Rows(i).Item("Dokumentid").ToString
                        WriteLine(2, dtkomplett.Rows(i).Item("Partnernr").ToString & ": " & dtkomplett.Rows(i).Item("Dokumentid").ToString)
                    End If
                Finally
                    cn.Close()
                End Try
                cn = Nothing
                cb = Nothing
                ds = Nothing
                da = Nothing
            Next
            ' If s still equals the heading, no document was missing.
            If s <> "Folgende Dokumente sind nicht im EDOKA:" Then
                MsgBox(s, MsgBoxStyle.Critical)
            Else
                MsgBox("Alle Dokumente im EDOKA vorhanden.")
            End If
        Catch ex As Exception
            MsgBox("Bei der Prüfung ist ein Fehler aufgetreten:" & ex.Message)
            Cursor = Cursors.Default
        End Try
        Cursor = Cursors.Default
        FileClose(2)
    End Sub

    Private Sub Label3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label3.Click

    End Sub
End Class
