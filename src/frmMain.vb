' Converts a Sonel tester database (a SQLite file with Tree, Tests, Config and per-measurement
' Value* tables) into a CSV file of quoted fields. A source path given on the command line makes
' the conversion start at once, writing to a fixed temp path; otherwise the user picks the source
' and destination with dialogs and clicks Convert. Save_As_CSV first writes a customer section
' from the tree's root row. It then visits each appliance and walks up the tree through
' GetLocation to find its site and location. For each of the appliance's tests it reads only the
' result tables that the test list names, normalises readings with Clean_String and verdicts with
' GetStatus, and writes one row into form-level fields. Result fields are cleared after every
' test, and the application exits when the file is done.
Option Explicit On
Imports System.IO
Imports System
Imports System.Data
Imports System.Windows
Imports System.Data.SQLite

Public Class frmMain
    ''' <summary>
    ''' Two carriage-return/line-feed pairs, used to put a blank line between the heading and the
    ''' text of message boxes.
    ''' </summary>
    Public Const C_PARA As String = Chr(13) + Chr(10) + Chr(13) + Chr(10)
    ''' <summary>
    ''' Closes one quoted field, writes the comma, and opens the next quoted field. Every row starts
    ''' and ends with C_Quote, so joining values with this separator quotes each column. Any value
    ''' that holds its own quote or comma would shift the columns, which is why text fields go
    ''' through RemChrs first.
    ''' </summary>
    Public Const C_CSVCom As String = Chr(34) + Chr(44) + Chr(34)
    Public Const C_CSVDateStart As String = Chr(34) + Chr(44) + Chr(35)
    Public Const C_CSVDateEnd As String = Chr(35) + Chr(44) + Chr(34)
    Public Const C_CSVDateEndBN As String = Chr(35) + Chr(44)
    Public Const C_CSVNumStart As String = Chr(34) + Chr(44)
    Public Const C_CSVNumEnd As String = Chr(44) + Chr(34)
    Public Const C_Quote As String = Chr(34)
    ''' <summary>
    ''' Source and destination paths are set by the command line or by the dialogs and read by
    ''' Save_As_CSV. The source path becomes the SQLite Data Source.
    ''' </summary>
    Dim MySourceFile As String = String.Empty
    Dim MyDestinationFile As String = String.Empty
    ''' <summary>
    ''' The cursor for the upward walk through the location tree. Save_As_CSV seeds it with an
    ''' appliance's parent id, and GetLocation moves it to the next parent, or to 0 when no location
    ''' row matches. The walk stops once the value is 0 or below.
    ''' </summary>
    Dim G_LastLocId As Long
    Dim MyData As String
    Dim connectionString As String
    ''' <summary>
    ''' This connection is replaced with a new one, built from the chosen source file, each time
    ''' Save_As_CSV runs. GetLocation reuses that same open connection.
    ''' </summary>
    Dim con As SQLiteConnection = New SQLiteConnection()
    Dim MySQLStr As String
    ''' <summary>
    ''' Customer fields are filled once per conversion from the root tree row and written only in
    ''' the customer section at the top of the file.
    ''' </summary>
    Dim CustomerName As String = String.Empty
    Dim AddressLine1 As String = String.Empty
    Dim AddressLine2 As String = String.Empty
    Dim AddressLine3 As String = String.Empty
    Dim Phone As String = String.Empty
    Dim Email As String = String.Empty
    Dim Contact As String = String.Empty
    ''' <summary>
    ''' Asset fields hold the current appliance's values. They are overwritten for each appliance
    ''' and are repeated on every test row written for it.
    ''' </summary>
    Dim AppId As String = String.Empty
    Dim AppDescription As String = String.Empty
    Dim AppSerial As String = String.Empty
    Dim AppManufacturer As String = String.Empty
    Dim AppModel As String = String.Empty
    Dim RetestPeriod As String = String.Empty
    Dim TestSite As String = String.Empty
    Dim TestLocation As String = String.Empty
    Dim TestDate As String = String.Empty
    Dim DescTop As String = String.Empty
    Dim Desc1 As String = String.Empty
    Dim Desc2 As String = String.Empty
    Dim Desc3 As String = String.Empty
    Dim Engineer As String = String.Empty
    Dim PatTesterSerial As String = String.Empty
    Dim AppClass As String = String.Empty
    ''' <summary>
    ''' Result fields hold one test's readings and verdicts. They are cleared after every test so
    ''' that a measurement missing from one test leaves its columns empty.
    ''' </summary>
    Dim TestCode As String = String.Empty
    Dim OverallVisualStatus As String = String.Empty
    Dim PlugStatus As String = String.Empty
    Dim LeadStatus As String = String.Empty
    Dim CaseStatus As String = String.Empty
    Dim MechanicalStatus As String = String.Empty
    Dim SafetyFeaturesStatus As String = String.Empty
    Dim VisualNotes As String = String.Empty
    Dim PolarityStatus As String = String.Empty
    Dim FailReason As String = String.Empty
    Dim InsulationResult As String = String.Empty
    Dim InsulationLimit As String = String.Empty
    Dim InsulationOutput As String = String.Empty
    Dim InsulationStatus As String = String.Empty
    Dim ContinuityResult As String = String.Empty
    Dim ContinuityLimit As String = String.Empty
    Dim ContinuityOutput As String = String.Empty
    Dim ContinuityStatus As String = String.Empty
    Dim LeakageResult As String = String.Empty
    Dim LeakageLimit As String = String.Empty
    Dim LeakageOutput As String = String.Empty
    Dim LeakageStatus As String = String.Empty
    Dim RCDResult1Times0Degrees As String = String.Empty
    Dim RCDResult1Times180Degrees As String = String.Empty
    Dim RCDOutput As String = String.Empty
    Dim RCDStatus As String = String.Empty
    Dim SubLeakageResult As String = String.Empty
    Dim SubLeakageLimit As String = String.Empty
    Dim SubLeakageOutput As String = String.Empty
    Dim SubLeakageStatus As String = String.Empty
    Dim LoadResult As String = String.Empty
    Dim LoadOutput As String = String.Empty
    Dim LoadStatus As String = String.Empty
    Dim ClampResult As String = String.Empty
    Dim ClampLimit As String = String.Empty
    Dim ClampStatus As String = String.Empty
    Dim TouchLeakageResult As String = String.Empty
    Dim TouchLeakageLimit As String = String.Empty
    Dim TouchLeakageOutput As String = String.Empty
    Dim TouchLeakageStatus As String = String.Empty

    ''' <summary>
    ''' There are two ways in: a command-line argument runs the whole conversion here without user
    ''' input, while a launch with no argument leaves the form waiting for the Source, Destination
    ''' and Convert buttons.
    ''' </summary>
    Private Sub frmMain_Load(sender As Object, e As EventArgs) Handles Me.Load
        Dim startupArgs As String() = System.Environment.GetCommandLineArgs()
        ' GetCommandLineArgs puts the executable path at index 0, so the source file must be the
        ' first real argument. Started without one, the form waits for the user.
        If startupArgs.Length < 2 Then Exit Sub
        MySourceFile = startupArgs(1)
        lblSourceFile.Text = MySourceFile
        ' When the argument names a file that does not exist, the form closes before any database
        ' access happens.
        If File.Exists(MySourceFile) = False Then
            MessageBox.Show("ERROR" & C_PARA & "File not found", "File Not Found", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.Close()
            Exit Sub
        End If
        ' In command-line mode the output always goes to this fixed file under the local
        ' application data folder, and any previous file there is overwritten. Save_As_CSV then
        ' ends with Application.Exit, so the program quits when the conversion finishes.
        MyDestinationFile = System.Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\PELVATOR Systems\SimplyPats7\Temp\Temp Sonel Metro iPAT.csv"
        Save_As_CSV()
    End Sub

    Private Sub cmdConvert_Click(sender As Object, e As EventArgs) Handles cmdConvert.Click
        ' The source is only set by the command line or by cmdSource, and cmdSource also sets a
        ' default destination next to the source file.
        If MySourceFile = String.Empty Then
            MessageBox.Show("Error" & C_PARA & "You must select a Sonel Metro iPAT client file downloaded from your tester", "Select Sonel File", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        Save_As_CSV()
    End Sub

    ''' <summary>
    ''' Makes free text fit inside one quoted CSV field. Quotes are removed, and commas and CRLF
    ''' become spaces, so the text cannot split a field or a row. Example: Kettle, "blue" becomes
    ''' Kettle  blue (with two spaces), and with ToUpper it becomes KETTLE  BLUE.
    ''' </summary>
    Private Function RemChrs(Mystr As String, Optional ToUpper As Boolean = False) As String

        Mystr = Replace(Mystr, C_Quote, String.Empty)
        Mystr = Replace(Mystr, Chr(44), " ")
        Mystr = Replace(Mystr, vbCrLf, " ")
        ' An empty string skips the upper-casing and is returned as it is.
        If ToUpper = True Then If Mystr <> String.Empty Then Mystr = Mystr.ToUpper


        Return Mystr

    End Function

    ''' <summary>
    ''' Turns a test's raw test list into the short code written in the TEST CODE column. Example:
    ''' ValueVisualInspection;ValueRPE;ValueRISO loses "Value" to give VisualInspection;RPE;RISO,
    ''' loses "Inspection" to give Visual;RPE;RISO, and then becomes Visual-RPE-RISO.
    ''' </summary>
    Private Function GetTestCode(MyStr As String) As String

        MyStr = Replace(MyStr, "Value", String.Empty)
        MyStr = Replace(MyStr, "Inspection", String.Empty)
        MyStr = Replace(MyStr, ";", "-")

        Return MyStr

    End Function

    ''' <summary>
    ''' Performs one step of the upward location walk. It looks up the location element (element
    ''' type 1) whose key is MyId, returns its upper-cased short name, and moves G_LastLocId to that
    ''' row's parent. When no row matches, the return value is left unset and G_LastLocId becomes 0,
    ''' which ends the caller's loop.
    ''' </summary>
    Private Function GetLocation(MyId As Long) As String
        Dim LocationAdaptor As System.Data.SQLite.SQLiteDataAdapter
        Dim LocationSet As New DataSet
        MySQLStr = "SELECT * FROM Tree WHERE TRE_ElementType= 1 and TREk_1_ID=@Id"
        LocationAdaptor = New SQLiteDataAdapter(MySQLStr, con)
        LocationAdaptor.SelectCommand.Parameters.AddWithValue("@Id", MyId)

        LocationSet.Clear()
        LocationAdaptor.Fill(LocationSet, "LOCS")
        If LocationSet.Tables("LOCS").Rows.Count > 0 Then
            ' This also writes the TestLocation field as a side effect. Save_As_CSV overwrites
            ' TestLocation after the walk, so only the returned name matters there.
            TestLocation = RemChrs(LocationSet.Tables("LOCS").Rows(0).Item("TRE_ShortName"), True)
            GetLocation = TestLocation
            ' The parent id decides whether the walk goes on. A parent of 0 or below, such as the
            ' root's -1, stops the walk after this name has been recorded.
            G_LastLocId = LocationSet.Tables("LOCS").Rows(0).Item("TRE_ParentId")
        Else
            G_LastLocId = 0
        End If
        LocationAdaptor.Dispose()
        LocationSet.Dispose()
    End Function

    ''' <summary>
    ''' Runs the whole conversion. It opens the database and writes the customer section, the
    ''' appliance header and then one row per test, and it updates the progress bar along the way.
    ''' Nothing checks for an existing destination file, and the file must be writable.
    ''' </summary>
    Private Sub Save_As_CSV()
        Dim MyIpatListSet As New DataSet
        Dim ConfigListSet As New DataSet
        Dim ApplianceSet As New DataSet
        Dim ResultsSet As New DataSet
        Dim TestsSet As New DataSet
        Dim ApplianceAdaptor As System.Data.SQLite.SQLiteDataAdapter
        Dim ConfigAdaptor As System.Data.SQLite.SQLiteDataAdapter
        Dim ipatlistadaptor As System.Data.SQLite.SQLiteDataAdapter
        Dim resultsadaptor As System.Data.SQLite.SQLiteDataAdapter
        Dim testsadaptor As System.Data.SQLite.SQLiteDataAdapter
        Dim MyCount As Integer
        Dim AppCount As Long
        Dim TestId As Long
        Dim WriteToFile As StreamWriter
        Dim TestList As String = String.Empty
        Dim MyLocationName As String
        TestId = 0 : AppCount = 0
        ' The chosen file path is the SQLite Data Source, and a new connection is opened each time
        ' this runs.
        MyData = "Data Source = " & MySourceFile & ""
        connectionString = "Provider=.NET Framework Data Provider for SQLite;" & MyData
        con = New SQLiteConnection(connectionString)
        If con.State = ConnectionState.Closed Then con.Open()

        ' Get customer information
        MySQLStr = "SELECT * FROM Tree WHERE TRE_ParentID=-1"

        ipatlistadaptor = New SQLiteDataAdapter(MySQLStr, con)
        MyIpatListSet.Clear()
        ipatlistadaptor.Fill(MyIpatListSet, "Customer")
        ' The database must contain a root row with TRE_ParentID = -1. If it does not, Rows(0)
        ' throws and no output file is created. Only the first root row is read.
        CustomerName = RemChrs(MyIpatListSet.Tables(0).Rows(0).Item("TRE_ShortName").ToString, False)
        AddressLine1 = RemChrs(MyIpatListSet.Tables(0).Rows(0).Item("TRE_Value1").ToString, False)
        AddressLine2 = RemChrs(MyIpatListSet.Tables(0).Rows(0).Item("TRE_Value2").ToString, False)
        AddressLine3 = RemChrs(MyIpatListSet.Tables(0).Rows(0).Item("TRE_Value3").ToString, False)
        Phone = RemChrs(MyIpatListSet.Tables(0).Rows(0).Item("TRE_Value4").ToString, False)
        Email = RemChrs(MyIpatListSet.Tables(0).Rows(0).Item("TRE_Value5").ToString, False)
        Contact = RemChrs(MyIpatListSet.Tables(0).Rows(0).Item("TRE_Value6").ToString, False)
        MyIpatListSet.Dispose()
        ipatlistadaptor.Dispose()

        ' Start writing data to file
        WriteToFile = New StreamWriter(MyDestinationFile)
        ' The file starts with its own customer header line and one customer data line, ahead of
        ' the appliance header. A reader of the file must skip these two lines.
        WriteToFile.WriteLine(C_Quote + "CUSTOMER NAME" + C_CSVCom + "ADDRESS LINE 1" + C_CSVCom + "ADDRESS LINE 2" + C_CSVCom + "ADDRESS LINE 3" + C_CSVCom + "PHONE" + C_CSVCom + "EMAIL" + C_CSVCom + "CONTACT" + C_Quote)
        WriteToFile.WriteLine(C_Quote & CustomerName & C_CSVCom & AddressLine1 & C_CSVCom & AddressLine2 & C_CSVCom & AddressLine3 & C_CSVCom & Phone & C_CSVCom & Email & C_CSVCom & Contact & C_Quote)


        ' This first appliance query serves only to size the progress bar and to stop early. When
        ' there are no appliances, the file is left holding just the customer section. The
        ' appliances are queried again further down for the real pass.
        MySQLStr = "SELECT * FROM Tree WHERE TRE_ElementType= 2"

        ApplianceAdaptor = New SQLiteDataAdapter(MySQLStr, con)

        ApplianceSet.Clear()
        ApplianceAdaptor.Fill(ApplianceSet, "Apps")
        If ApplianceSet.Tables("Apps").Rows.Count() = 0 Then
            MsgBox("No Data")
            WriteToFile.Close()
            ApplianceAdaptor.Dispose()
            con.Close()
            Exit Sub
        Else
            ' The bar's maximum is the appliance count, and ProgressBar1.Value is later set from
            ' the appliance index, so it stays within range.
            ProgressBar1.Maximum = ApplianceSet.Tables("Apps").Rows.Count
        End If

        ApplianceAdaptor.Dispose()
        ApplianceSet.Dispose()


        ' Write Header Row
        WriteToFile.WriteLine(C_Quote + "RECORD No" + C_CSVCom + "APPLIANCE ID" + C_CSVCom + "APPLIANCE DESCRIPTION" + C_CSVCom + "APPLIANCE SERIAL NUMBER" + C_CSVCom + "APPLIANCE MANUFACTURER" + C_CSVCom + "APPLIANCE MODEL" + C_CSVCom + "RETEST PERIOD" + C_CSVCom + "SITE" + C_CSVCom + "LOCATION" + C_CSVCom + "TEST DATE" + C_CSVCom + "NOTES TOP" + C_CSVCom + "NOTES 1" + C_CSVCom + "NOTES 2" + C_CSVCom + "NOTES 3" + C_CSVCom + "ENGINEER" + C_CSVCom + "PAT TESTER SERIAL NUMBER" + C_CSVCom + "OVERALL VISUAL STATUS" + C_CSVCom + "PLUG STATUS" + C_CSVCom + "LEAD STATUS" + C_CSVCom + "CASE STATUS" + C_CSVCom + "MECHANICAL STATUS" + C_CSVCom + "SAFETY FEATURES STATUS" + C_CSVCom + "VISUAL NOTES" + C_CSVCom + "POLARITY STATUS" + C_CSVCom + "FAIL REASON" + C_CSVCom + "APPLIANCE CLASS" + C_CSVCom + "TEST CODE" + C_CSVCom + "INSULATION READING" + C_CSVCom + "INSULATION LIMIT" + C_CSVCom + "INSULATION OUTPUT" + C_CSVCom + "INSULATION PASS" + C_CSVCom + "CONTINUITY READING" + C_CSVCom + "CONTINUITY LIMIT" + C_CSVCom + "CONTINUITY OUTPUT" + C_CSVCom + "CONTINUITY PASS" + C_CSVCom + "LEAKAGE READING" + C_CSVCom + "LEAKAGE LIMIT" + C_CSVCom + "LEAKAGE OUTPUT" + C_CSVCom + "LEAKAGE PASS" + C_CSVCom + "RCD READING 1x 0DEGREES" + C_CSVCom + "RCD READING 1x 180DEGREES" + C_CSVCom + "RCD OUTPUT" + C_CSVCom + "RCD PASS" + C_CSVCom + "SUB LEAKAGE READING" + C_CSVCom + "SUB LEAKAGE LIMIT" + C_CSVCom + "SUB LEAKAGE OUTPUT" + C_CSVCom + "SUB LEAKAGE PASS" + C_CSVCom + "LOAD READING" + C_CSVCom + "LOAD OUTPUT" + C_CSVCom + "LOAD PASS" + C_CSVCom + "CLAMP READING" + C_CSVCom + "CLAMP LIMIT" + C_CSVCom + "CLAMP PASS" + C_CSVCom + "TOUCH LEAKAGE READING" + C_CSVCom + "TOUCH LEAKAGE LIMIT" + C_CSVCom + "TOUCH LEAKAGE OUTPUT" + C_CSVCom + "TOUCH LEAKAGE PASS" + C_Quote)

        ' Get Config serial Tester Serial Number Config Table
        MySQLStr = "SELECT * FROM Config WHERE CON_Key='MeterSerialNumber'"
        ' The tester serial comes from the single MeterSerialNumber config entry and is repeated
        ' on every row. When the entry is missing, the field keeps its previous value, which is
        ' empty on the first run.
        ConfigAdaptor = New SQLiteDataAdapter(MySQLStr, con)

        ConfigAdaptor.Fill(ConfigListSet, "Config")
        If ConfigListSet.Tables("Config").Rows.Count > 0 Then
            PatTesterSerial = ConfigListSet.Tables(0).Rows(0).Item("CON_Value").ToString
        End If
        ConfigAdaptor.Dispose()
        ConfigListSet.Dispose()

        ' Get appliance details, assign test site and location.
        MySQLStr = "SELECT * FROM Tree WHERE TRE_ElementType= 2"

        ' The appliances are queried a second time for the conversion pass itself, in the order
        ' SQLite returns them.
        ApplianceAdaptor = New SQLiteDataAdapter(MySQLStr, con)

        ApplianceSet.Clear()
        ApplianceAdaptor.Fill(ApplianceSet, "Apps")
        If ApplianceSet.Tables("Apps").Rows.Count() = 0 Then
            MsgBox("No Data")
            Exit Sub
        Else
        End If

        ' Each appliance goes through the same steps: the location walk, then the asset fields,
        ' then its tests, each of which becomes a row.
        For MyCount = 0 To ApplianceSet.Tables("Apps").Rows.Count() - 1
            ' The walk starts at the appliance's direct parent.
            G_LastLocId = CLng(ApplianceSet.Tables("Apps").Rows(MyCount).Item("TRE_ParentId"))
            Dim MyArray As New ArrayList
            ' MyArray fills from the nearest location outward, so index 0 is the appliance's own
            ' location and the last index is the topmost one found. Names that come back empty,
            ' such as a failed lookup, are not added.
            Do While G_LastLocId > 0
                Dim MyLocation As String = GetLocation(G_LastLocId)
                If MyLocation <> String.Empty Then MyArray.Add(MyLocation)

            Loop

            MyLocationName = String.Empty

            ' The location joins every name except the topmost one, running from just under the
            ' site down to the nearest. Example: Building A > Floor 2 > Kitchen gives MyArray =
            ' KITCHEN, FLOOR 2, BUILDING A. The site is BUILDING A and the location is FLOOR 2
            ' KITCHEN. With fewer than two names the loop does not run.
            For MyPosition As Long = MyArray.Count - 2 To 0 Step -1
                MyLocationName = MyLocationName & MyArray(CInt(MyPosition)) & " "
            Next

            ' The topmost location found becomes the site. An appliance with no location above it
            ' gets UNKNOWN for both site and location.
            If MyArray.Count > 0 Then
                TestSite = MyArray.Item(MyArray.Count - 1).ToString.TrimEnd(" ")
            Else
                TestSite = "UNKNOWN"
            End If
            ' When only one level exists, that level counts as the site and the location becomes
            ' UNKNOWN.
            If MyLocationName.TrimEnd(" ") = String.Empty Then
                TestLocation = "UNKNOWN"
            Else
                TestLocation = MyLocationName.TrimEnd(" ")
            End If

            ' The appliance columns come from fixed TRE_Value slots of the tree row. The
            ' description, serial, make, model and the four notes are upper-cased and stripped by
            ' RemChrs.
            AppId = ApplianceSet.Tables("Apps").Rows(MyCount).Item("TRE_ShortName").ToString
            AppDescription = RemChrs(ApplianceSet.Tables("Apps").Rows(MyCount).Item("TRE_Name").ToString, True)
            AppSerial = RemChrs(ApplianceSet.Tables("Apps").Rows(MyCount).Item("TRE_Value2").ToString, True)
            AppManufacturer = RemChrs(ApplianceSet.Tables("Apps").Rows(MyCount).Item("TRE_Value3").ToString, True)
            AppModel = RemChrs(ApplianceSet.Tables("Apps").Rows(MyCount).Item("TRE_Value4").ToString, True)
            RetestPeriod = ApplianceSet.Tables("Apps").Rows(MyCount).Item("TRE_Value8").ToString
            DescTop = RemChrs(ApplianceSet.Tables("Apps").Rows(MyCount).Item("TRE_Value13").ToString, True)
            Desc1 = RemChrs(ApplianceSet.Tables("Apps").Rows(MyCount).Item("TRE_Value14").ToString, True)
            Desc2 = RemChrs(ApplianceSet.Tables("Apps").Rows(MyCount).Item("TRE_Value15").ToString, True)
            Desc3 = RemChrs(ApplianceSet.Tables("Apps").Rows(MyCount).Item("TRE_Value16").ToString, True)
            AppClass = ApplianceSet.Tables("Apps").Rows(MyCount).Item("TRE_Value6").ToString
            TestList = String.Empty
            ' The appliance's tree key links it to its rows in Tests through TRE_ID.
            Dim ApplianceTreeId As Long = CLng(ApplianceSet.Tables("Apps").Rows(MyCount).Item("TREK_1_ID"))
            MySQLStr = "SELECT * FROM Tests WHERE TRE_ID=@TreId"
            testsadaptor = New SQLiteDataAdapter(MySQLStr, con)
            testsadaptor.SelectCommand.Parameters.AddWithValue("@TreId", ApplianceTreeId)
            TestsSet.Clear()
            testsadaptor.Fill(TestsSet, "Tests")

            Dim Mycnt As Integer = 0

            ' Each test row makes a separate CSV line. An appliance tested more than once
            ' therefore appears once per test, and each of those lines gets its own RECORD No.
            For Mycnt = 0 To TestsSet.Tables("Tests").Rows.Count - 1
                Engineer = RemChrs(TestsSet.Tables(0).Rows(Mycnt).Item("TES_Inspector").ToString, True)
                TestList = TestsSet.Tables(0).Rows(Mycnt).Item("TES_TestList").ToString
                ' Every result table below is looked up by the current test's key as TES_ID.
                TestId = CLng(TestsSet.Tables(0).Rows(Mycnt).Item("TESK_1_ID"))
                ' The appliance's own date is only the default. Each result table found below
                ' replaces it with its VAL_DateTime, so the last table read (touch leakage, if
                ' present) sets the date that gets written.
                TestDate = ApplianceSet.Tables("Apps").Rows(MyCount).Item("TRE_Value12").ToString

                testsadaptor.Dispose()
                TestsSet.Dispose()

                ' The test code is taken from the raw list before any result lookup, and the same
                ' list decides which tables are queried below.
                TestCode = GetTestCode(TestList)

                'Get Visual inspection Data
                If InStr(TestList, "ValueVisualInspection") > 0 Then
                    ' The result tables are queried only when their name appears as a substring of
                    ' the test list. Each one reads just the first row matching this test's id.
                    MySQLStr = "SELECT * FROM ValueVisualInspection WHERE TES_ID=@TesId"
                    resultsadaptor = New SQLiteDataAdapter(MySQLStr, con)
                    resultsadaptor.SelectCommand.Parameters.AddWithValue("@TesId", TestId)

                    ResultsSet.Clear()
                    resultsadaptor.Fill(ResultsSet, "Results")
                    If ResultsSet.Tables("Results").Rows.Count() > 0 Then
                        Dim MyStr As String = ResultsSet.Tables(0).Rows(0).Item("VIS_VALUES").ToString
                        ' VIS_VALUES splits on the control character Chr(2). The parts are read by
                        ' position: plug, lead, case, mechanical, safety features, and then notes.
                        Dim MyResults() As String = MyStr.Split(Chr(2))

                        ' When the first part contains "all ok", all five visual checks become P
                        ' and the notes stay empty. Otherwise there must be at least six parts, or
                        ' the MyResults(5) index throws.
                        If MyResults(0).Contains("all ok") = False Then
                            PlugStatus = GetVisualStatus(MyResults(0))
                            LeadStatus = GetVisualStatus(MyResults(1))
                            CaseStatus = GetVisualStatus(MyResults(2))
                            MechanicalStatus = GetVisualStatus(MyResults(3))
                            SafetyFeaturesStatus = GetVisualStatus(MyResults(4))
                            VisualNotes = RemChrs(MyResults(5), True)
                        Else
                            PlugStatus = "P"
                            LeadStatus = "P"
                            CaseStatus = "P"
                            MechanicalStatus = "P"
                            SafetyFeaturesStatus = "P"
                        End If

                        ' The overall visual status and the date come from the row's verdict and
                        ' timestamp, whichever branch was taken above.
                        OverallVisualStatus = GetStatus(ResultsSet.Tables(0).Rows(0).Item("VAL_Verdict").ToString)
                        TestDate = ResultsSet.Tables(0).Rows(0).Item("VAL_DateTime").ToString
                    End If
                    resultsadaptor.Dispose()
                    ResultsSet.Dispose()
                End If

                ' Only the verdict of the IEC table is used, and it goes to the POLARITY STATUS
                ' column.
                If InStr(TestList, "ValueIEC") > 0 Then
                    MySQLStr = "SELECT * FROM ValueIEC WHERE TES_ID=@TesId"
                    resultsadaptor = New SQLiteDataAdapter(MySQLStr, con)
                    resultsadaptor.SelectCommand.Parameters.AddWithValue("@TesId", TestId)

                    ResultsSet.Clear()
                    resultsadaptor.Fill(ResultsSet, "Results")
                    If ResultsSet.Tables("Results").Rows.Count() > 0 Then
                        PolarityStatus = GetStatus(ResultsSet.Tables(0).Rows(0).Item("VAL_Verdict").ToString)
                        TestDate = ResultsSet.Tables(0).Rows(0).Item("VAL_DateTime").ToString
                    End If

                    resultsadaptor.Dispose()
                    ResultsSet.Dispose()
                End If

                If InStr(TestList, "ValueRISO") > 0 Then
                    MySQLStr = "SELECT * FROM ValueRISO WHERE TES_ID=@TesId"

                    resultsadaptor = New SQLiteDataAdapter(MySQLStr, con)
                    resultsadaptor.SelectCommand.Parameters.AddWithValue("@TesId", TestId)

                    ResultsSet.Clear()
                    resultsadaptor.Fill(ResultsSet, "Results")
                    If ResultsSet.Tables("Results").Rows.Count() > 0 Then
                        ' Clean_String starts with a divisor of 0 and can raise it to 1000 from
                        ' the unit text it finds, so these readings may leave here either as bare
                        ' numbers or already scaled.
                        InsulationResult = Clean_String(ResultsSet.Tables(0).Rows(0).Item("VAL_RISO_RISO").ToString, 0)
                        InsulationLimit = Clean_String(ResultsSet.Tables(0).Rows(0).Item("VAL_RISO_RISO_Limit").ToString, 0)
                        InsulationOutput = Clean_String(ResultsSet.Tables(0).Rows(0).Item("VAL_RISO_Un").ToString, 0)
                        InsulationStatus = GetStatus(ResultsSet.Tables(0).Rows(0).Item("VAL_Verdict").ToString)
                        TestDate = ResultsSet.Tables(0).Rows(0).Item("VAL_DateTime").ToString
                    End If

                    resultsadaptor.Dispose()
                    ResultsSet.Dispose()
                End If

                If InStr(TestList, "ValueRPE") > 0 Then
                    MySQLStr = "SELECT * FROM ValueRPE WHERE TES_ID=@TesId"

                    resultsadaptor = New SQLiteDataAdapter(MySQLStr, con)
                    resultsadaptor.SelectCommand.Parameters.AddWithValue("@TesId", TestId)

                    ResultsSet.Clear()
                    resultsadaptor.Fill(ResultsSet, "Results")
                    If ResultsSet.Tables("Results").Rows.Count() > 0 Then
                        ContinuityResult = Clean_String(ResultsSet.Tables(0).Rows(0).Item("VAL_RPE_RPE").ToString, 0)
                        ContinuityLimit = Clean_String(ResultsSet.Tables(0).Rows(0).Item("VAL_RPE_RPE_Limit").ToString, 0)
                        ContinuityOutput = Clean_String(ResultsSet.Tables(0).Rows(0).Item("VAL_RPE_In").ToString, 0)
                        ContinuityStatus = GetStatus(ResultsSet.Tables(0).Rows(0).Item("VAL_Verdict").ToString)
                        TestDate = ResultsSet.Tables(0).Rows(0).Item("VAL_DateTime").ToString
                    End If
                    resultsadaptor.Dispose()
                    ResultsSet.Dispose()
                End If

                If InStr(TestList, "ValueIdelta") > 0 Then
                    MySQLStr = "SELECT * FROM ValueIdelta WHERE TES_ID=@TesId"

                    resultsadaptor = New SQLiteDataAdapter(MySQLStr, con)
                    resultsadaptor.SelectCommand.Parameters.AddWithValue("@TesId", TestId)

                    ResultsSet.Clear()
                    resultsadaptor.Fill(ResultsSet, "Results")
                    If ResultsSet.Tables("Results").Rows.Count() > 0 Then
                        LeakageResult = Clean_String(ResultsSet.Tables(0).Rows(0).Item("VAL_Idelta_Idelta").ToString, 0)
                        LeakageLimit = Clean_String(ResultsSet.Tables(0).Rows(0).Item("VAL_Idelta_Idelta_Limit").ToString, 0)
                        ' The leakage output column is a fixed text and is not read from the
                        ' table. The sub-leakage and touch-leakage outputs below are fixed in the
                        ' same way.
                        LeakageOutput = "240V"
                        LeakageStatus = GetStatus(ResultsSet.Tables(0).Rows(0).Item("VAL_Verdict").ToString)
                        TestDate = ResultsSet.Tables(0).Rows(0).Item("VAL_DateTime").ToString
                    End If

                    resultsadaptor.Dispose()
                    ResultsSet.Dispose()
                End If

                If InStr(TestList, "ValueRCD") > 0 Then
                    MySQLStr = "SELECT * FROM ValueRCD WHERE TES_ID=@TesId"

                    resultsadaptor = New SQLiteDataAdapter(MySQLStr, con)
                    resultsadaptor.SelectCommand.Parameters.AddWithValue("@TesId", TestId)

                    ResultsSet.Clear()
                    resultsadaptor.Fill(ResultsSet, "Results")
                    If ResultsSet.Tables("Results").Rows.Count() > 0 Then
                        ' The two RCD readings are the 1x trip times at positive and negative sine
                        ' polarity, matching the 0 and 180 degree columns in the header.
                        RCDResult1Times0Degrees = Clean_String(ResultsSet.Tables(0).Rows(0).Item("VAL_RCD_taSinPositive1x").ToString, 0)
                        RCDResult1Times180Degrees = Clean_String(ResultsSet.Tables(0).Rows(0).Item("VAL_RCD_taSinNegative1x").ToString, 0)
                        RCDOutput = Clean_String(ResultsSet.Tables(0).Rows(0).Item("VAL_RCD_Idn").ToString, 0)
                        RCDStatus = GetStatus(ResultsSet.Tables(0).Rows(0).Item("VAL_Verdict").ToString)
                        TestDate = ResultsSet.Tables(0).Rows(0).Item("VAL_DateTime").ToString
                    End If

                    resultsadaptor.Dispose()
                    ResultsSet.Dispose()
                End If

                If InStr(TestList, "ValueISUB") > 0 Then
                    MySQLStr = "SELECT * FROM ValueISUB WHERE TES_ID=@TesId"

                    resultsadaptor = New SQLiteDataAdapter(MySQLStr, con)
                    resultsadaptor.SelectCommand.Parameters.AddWithValue("@TesId", TestId)

                    ResultsSet.Clear()
                    resultsadaptor.Fill(ResultsSet, "Results")
                    If ResultsSet.Tables("Results").Rows.Count() > 0 Then
                        SubLeakageResult = Clean_String(ResultsSet.Tables(0).Rows(0).Item("VAL_ISUB_ISUB").ToString, 0)
                        SubLeakageLimit = Clean_String(ResultsSet.Tables(0).Rows(0).Item("VAL_ISUB_ISUB_Limit").ToString, 0)
                        SubLeakageOutput = "40V DC"
                        SubLeakageStatus = GetStatus(ResultsSet.Tables(0).Rows(0).Item("VAL_Verdict").ToString)
                        TestDate = ResultsSet.Tables(0).Rows(0).Item("VAL_DateTime").ToString
                    End If

                    resultsadaptor.Dispose()
                    ResultsSet.Dispose()
                End If

                If InStr(TestList, "ValuePower") > 0 Then
                    MySQLStr = "SELECT * FROM ValuePower WHERE TES_ID=@TesId"

                    resultsadaptor = New SQLiteDataAdapter(MySQLStr, con)
                    resultsadaptor.SelectCommand.Parameters.AddWithValue("@TesId", TestId)

                    ResultsSet.Clear()
                    resultsadaptor.Fill(ResultsSet, "Results")
                    If ResultsSet.Tables("Results").Rows.Count() > 0 Then
                        ' Load takes VAL_S as the reading and VAL_U as the output, and has no
                        ' limit column.
                        LoadResult = Clean_String(ResultsSet.Tables(0).Rows(0).Item("VAL_S").ToString, 0)
                        LoadOutput = Clean_String(ResultsSet.Tables(0).Rows(0).Item("VAL_U").ToString, 0)
                        LoadStatus = GetStatus(ResultsSet.Tables(0).Rows(0).Item("VAL_Verdict").ToString)
                        TestDate = ResultsSet.Tables(0).Rows(0).Item("VAL_DateTime").ToString
                    End If

                    resultsadaptor.Dispose()
                    ResultsSet.Dispose()
                End If

                If InStr(TestList, "ValueIClamp") > 0 Then
                    MySQLStr = "SELECT * FROM ValueIClamp WHERE TES_ID=@TesId"

                    resultsadaptor = New SQLiteDataAdapter(MySQLStr, con)
                    resultsadaptor.SelectCommand.Parameters.AddWithValue("@TesId", TestId)

                    ResultsSet.Clear()
                    resultsadaptor.Fill(ResultsSet, "Results")
                    If ResultsSet.Tables("Results").Rows.Count() > 0 Then
                        ClampResult = Clean_String(ResultsSet.Tables(0).Rows(0).Item("VAL_IClamp").ToString, 0)
                        ClampLimit = Clean_String(ResultsSet.Tables(0).Rows(0).Item("VAL_IClamp_Limit").ToString, 0)
                        ClampStatus = GetStatus(ResultsSet.Tables(0).Rows(0).Item("VAL_Verdict").ToString)
                        TestDate = ResultsSet.Tables(0).Rows(0).Item("VAL_DateTime").ToString
                    End If

                    resultsadaptor.Dispose()
                    ResultsSet.Dispose()
                End If

                If InStr(TestList, "ValueIt") > 0 Then
                    MySQLStr = "SELECT * FROM ValueIt WHERE TES_ID=@TesId"

                    resultsadaptor = New SQLiteDataAdapter(MySQLStr, con)
                    resultsadaptor.SelectCommand.Parameters.AddWithValue("@TesId", TestId)

                    ResultsSet.Clear()
                    resultsadaptor.Fill(ResultsSet, "Results")
                    If ResultsSet.Tables("Results").Rows.Count() > 0 Then
                        TouchLeakageResult = Clean_String(ResultsSet.Tables(0).Rows(0).Item("VAL_It_It").ToString, 0)
                        TouchLeakageLimit = Clean_String(ResultsSet.Tables(0).Rows(0).Item("VAL_It_It_Limit").ToString, 0)
                        TouchLeakageOutput = "240V"
                        TouchLeakageStatus = GetStatus(ResultsSet.Tables(0).Rows(0).Item("VAL_Verdict").ToString)
                        TestDate = ResultsSet.Tables(0).Rows(0).Item("VAL_DateTime").ToString
                    End If

                    resultsadaptor.Dispose()
                    ResultsSet.Dispose()
                End If
                ' A test with an empty test list writes no row and does not increase AppCount,
                ' though its result fields are still cleared afterwards.
                If TestList <> String.Empty Then
                    AppCount = AppCount + 1
                    lblPrompt.Text = "Converting Appliance " & AppCount & " of " & ProgressBar1.Maximum
                    ' AppCount counts written rows, one per test, while the bar follows the
                    ' appliance index. The label can therefore show a count above the number of
                    ' appliances when some appliances have several tests.
                    ProgressBar1.Value = MyCount + 1
                    ' The whole conversion runs on the UI thread. DoEvents lets the label and
                    ' progress bar repaint between rows.
                    Application.DoEvents()
                    WriteToFile.WriteLine(C_Quote & AppCount & C_CSVCom & AppId & C_CSVCom & AppDescription & C_CSVCom & AppSerial & C_CSVCom & AppManufacturer & C_CSVCom & AppModel & C_CSVCom & RetestPeriod & C_CSVCom & TestSite & C_CSVCom & TestLocation & C_CSVCom & TestDate & C_CSVCom & DescTop & C_CSVCom & Desc1 & C_CSVCom & Desc2 & C_CSVCom & Desc3 & C_CSVCom & Engineer & C_CSVCom & PatTesterSerial & C_CSVCom & OverallVisualStatus & C_CSVCom & PlugStatus & C_CSVCom & LeadStatus & C_CSVCom & CaseStatus & C_CSVCom & MechanicalStatus & C_CSVCom & SafetyFeaturesStatus & C_CSVCom & VisualNotes & C_CSVCom & PolarityStatus & C_CSVCom & FailReason & C_CSVCom & AppClass & C_CSVCom & TestCode & C_CSVCom & InsulationResult & C_CSVCom & InsulationLimit & C_CSVCom & InsulationOutput & C_CSVCom & InsulationStatus & C_CSVCom & ContinuityResult & C_CSVCom & ContinuityLimit & C_CSVCom & ContinuityOutput & C_CSVCom & ContinuityStatus & C_CSVCom & LeakageResult & C_CSVCom & LeakageLimit & C_CSVCom & LeakageOutput & C_CSVCom & LeakageStatus & C_CSVCom & RCDResult1Times0Degrees & C_CSVCom & RCDResult1Times180Degrees & C_CSVCom & RCDOutput & C_CSVCom & RCDStatus & C_CSVCom & SubLeakageResult & C_CSVCom & SubLeakageLimit & C_CSVCom & SubLeakageOutput & C_CSVCom & SubLeakageStatus & C_CSVCom & LoadResult & C_CSVCom & LoadOutput & C_CSVCom & LoadStatus & C_CSVCom & ClampResult & C_CSVCom & ClampLimit & C_CSVCom & ClampStatus & C_CSVCom & TouchLeakageResult & C_CSVCom & TouchLeakageLimit & C_CSVCom & TouchLeakageOutput & C_CSVCom & TouchLeakageStatus & C_Quote)
                End If
                ' Result fields are blanked per test so that readings do not carry over into the
                ' next test's row.
                Clear_Result_Variables()
            Next
        Next

        ' The asset fields are cleared only here, once the run is over. Within the loop each
        ' appliance overwrites them instead.
        Clear_Asset_Variables()
        Clear_Result_Variables()

        ' Reset drops the appliance table and its schema before the adapter and set are disposed.
        ApplianceSet.Reset()

        ApplianceAdaptor.Dispose()
        ApplianceSet.Dispose()
        WriteToFile.Close()
        WriteToFile.Dispose()
        lblPrompt.Text = "Finished Converting " & ProgressBar1.Maximum & " Appliances"
        ProgressBar1.Value = 0
        ' Both entry paths end here, so the program exits after a single conversion, including one
        ' started from the Convert button.
        Application.Exit()

    End Sub

    ''' <summary>
    ''' Blanks the per-appliance fields. PatTesterSerial and the customer fields are not touched, so
    ''' they keep their values until the next run sets them again.
    ''' </summary>
    Private Sub Clear_Asset_Variables()
        AppId = String.Empty
        AppDescription = String.Empty
        AppSerial = String.Empty
        AppManufacturer = String.Empty
        AppModel = String.Empty
        RetestPeriod = String.Empty
        TestSite = String.Empty
        TestLocation = String.Empty
        TestDate = String.Empty
        DescTop = String.Empty
        Desc1 = String.Empty
        Desc2 = String.Empty
        Desc3 = String.Empty
        Engineer = String.Empty
        AppClass = String.Empty

    End Sub
    ''' <summary>
    ''' Blanks every per-test field, including TestCode. It runs after each test so that readings
    ''' cannot carry over into the next row.
    ''' </summary>
    Private Sub Clear_Result_Variables()
        TestCode = String.Empty
        OverallVisualStatus = String.Empty
        PlugStatus = String.Empty
        LeadStatus = String.Empty
        CaseStatus = String.Empty
        MechanicalStatus = String.Empty
        SafetyFeaturesStatus = String.Empty
        VisualNotes = String.Empty
        PolarityStatus = String.Empty
        FailReason = String.Empty
        InsulationResult = String.Empty
        InsulationLimit = String.Empty
        InsulationOutput = String.Empty
        InsulationStatus = String.Empty
        ContinuityResult = String.Empty
        ContinuityLimit = String.Empty
        ContinuityOutput = String.Empty
        ContinuityStatus = String.Empty
        LeakageResult = String.Empty
        LeakageLimit = String.Empty
        LeakageOutput = String.Empty
        LeakageStatus = String.Empty
        RCDResult1Times0Degrees = String.Empty
        RCDResult1Times180Degrees = String.Empty
        RCDOutput = String.Empty
        RCDStatus = String.Empty
        SubLeakageResult = String.Empty
        SubLeakageLimit = String.Empty
        SubLeakageOutput = String.Empty
        SubLeakageStatus = String.Empty
        LoadResult = String.Empty
        LoadOutput = String.Empty
        LoadStatus = String.Empty
        ClampResult = String.Empty
        ClampLimit = String.Empty
        ClampStatus = String.Empty
        TouchLeakageResult = String.Empty
        TouchLeakageLimit = String.Empty
        TouchLeakageOutput = String.Empty
        TouchLeakageStatus = String.Empty
    End Sub
    ''' <summary>
    ''' Maps one visual-check part to P or F by its ending. A part ending in 0 or -1 is F and
    ''' anything else is P. Example: text ending "1" gives P, and text ending "10" gives F because
    ''' it ends in 0.
    ''' </summary>
    Private Function GetVisualStatus(MyVerdict As String) As String
        If MyVerdict.EndsWith("0") = True Then Return "F"
        If MyVerdict.EndsWith("-1") = True Then Return "F" Else Return "P"
    End Function
    ''' <summary>
    ''' Maps a numeric verdict to P (1), F (-1) or S (0). With Option Strict off, each comparison
    ''' converts the string to a number. Any other number leaves the result unset, so the column
    ''' comes out empty, and text that cannot be converted raises an exception.
    ''' </summary>
    Private Function GetStatus(MyVerdict As String) As String
        If MyVerdict = 1 Then
            GetStatus = "P"
        ElseIf MyVerdict = -1 Then
            GetStatus = "F"
        ElseIf MyVerdict = 0 Then
            GetStatus = "S"
        End If
    End Function
    ''' <summary>
    ''' Reduces a reading with units to a bare number. The text is first forced to ASCII, so that
    ''' characters such as Ω or µ become "?". Unit letters and symbols are then stripped. A k or m
    ''' prefix, other than kVA or mA, also divides the value by 1000.
    ''' </summary>
    Private Function Clean_String(unicodeString As String, Optional MyDivisor As Integer = 0) As String

        Dim oEncAscii As System.Text.Encoding = System.Text.Encoding.ASCII

        ' Encoding to ASCII turns every non-ASCII character into "?", and the "?" is removed again
        ' below.
        Dim bytesUnicode As Byte() = System.Text.Encoding.Unicode.GetBytes(unicodeString)
        Dim bytesAscii As Byte() = System.Text.Encoding.Convert(System.Text.Encoding.Unicode, oEncAscii, bytesUnicode)

        Dim chars(oEncAscii.GetCharCount(bytesAscii, 0, bytesAscii.Length) - 1) As Char
        oEncAscii.GetChars(bytesAscii, 0, bytesAscii.Length, chars, 0)
        Dim asciiString As New String(chars)

        ' These checks are case-sensitive under VB's default binary comparison, so M (mega) never
        ' sets the divisor while m (milli) does. Example: 1500 m? gives divisor 1000 and becomes
        ' 1500, then 1.5.
        If InStr(asciiString, "k") > 0 And InStr(asciiString, "kVA") = 0 Then MyDivisor = 1000
        If InStr(asciiString, "m") > 0 And InStr(asciiString, "mA") = 0 Then MyDivisor = 1000

        ' Stripping happens after the divisor has been chosen, so kVA and mA readings keep their
        ' values. Example: >299 M? becomes 299 and 1.2 kVA becomes 1.2.
        asciiString = Replace(asciiString, "k", String.Empty)
        asciiString = Replace(asciiString, "s", String.Empty)
        asciiString = Replace(asciiString, ">", String.Empty)
        asciiString = Replace(asciiString, "M", String.Empty)
        asciiString = Replace(asciiString, "m", String.Empty)
        asciiString = Replace(asciiString, "V", String.Empty)
        asciiString = Replace(asciiString, "A", String.Empty)
        asciiString = Replace(asciiString, "-", String.Empty)
        asciiString = Replace(asciiString, " ", String.Empty)
        asciiString = Replace(asciiString, "?", String.Empty)

        ' With no divisor the cleaned text is returned unchanged, decimals included. With a
        ' divisor, empty text becomes 0.00.
        If MyDivisor > 0 Then
            If asciiString <> String.Empty Then
                ' CInt rounds to a whole number before the division, using banker's rounding, so
                ' 2.5 becomes 2 and then 0.002. Leftover text that is not numeric throws here.
                asciiString = CInt(asciiString) / MyDivisor
            Else
                asciiString = "0.00"
            End If
        End If

        Return asciiString

    End Function
    ''' <summary>
    ''' Picks the source database. The filter offers .client and .DB3 files, and the destination is
    ''' defaulted from the chosen file.
    ''' </summary>
    Private Sub cmdSource_Click(sender As System.Object, e As System.EventArgs) Handles cmdSource.Click

        With OpenFileDialog1

            .CheckFileExists = True
            .CheckPathExists = True
            'Set Default extension name
            .DefaultExt = "DB"
            'Set to dereference shortcut and links
            .DereferenceLinks = True
            'Set File Filters
            .Filter = "Sonel Database Files (*.client)|*.client|Sonel Database Files (*.DB3)|*.DB3"
            .Multiselect = False 'Do not allow multi file selection
            'Restore current directory to original setting when done
            .RestoreDirectory = True
            'Do not show help button
            .ShowHelp = False
            'Set dialog window Caption
            .Title = "Open Sonel Database"
            .FileName = ""
        End With

        'Show dialog and process results
        OpenFileDialog1.ShowDialog()
        ' FileName is reset to "" before the dialog opens, so a cancelled dialog leaves it empty
        ' and the current paths are kept.
        If OpenFileDialog1.FileName = String.Empty Then Exit Sub
        MySourceFile = OpenFileDialog1.FileName
        lblSourceFile.Text = MySourceFile
        ' The default destination sits next to the source, with the same name and a .csv
        ' extension. Example: C:\Data\site.client gives C:\Data\site.csv.
        MyDestinationFile = Path.GetDirectoryName(MySourceFile) & "\" & Path.GetFileNameWithoutExtension(MySourceFile) & ".csv"
        lblDestinationFile.Text = MyDestinationFile
    End Sub

    ''' <summary>
    ''' Lets the user override the destination, with the current path filled in as the starting
    ''' name.
    ''' </summary>
    Private Sub cmdDestinationFile_Click(sender As System.Object, e As System.EventArgs) Handles cmdDestinationFile.Click
        With SaveFileDialog1

            .CheckFileExists = False
            .CheckPathExists = True
            'Set Default extension name
            .DefaultExt = "CSV"
            'Set to dereference shortcut and links
            .DereferenceLinks = True
            'Set File Filters
            .Filter = "CSV Files (*.csv)|*.csv"

            'Restore current directory to original setting when done
            .RestoreDirectory = True
            'Do not show help button
            .ShowHelp = False
            'Set dialog window Caption
            .Title = "Save CSV File"
            .FileName = MyDestinationFile
        End With
        'Show dialog and process results
        SaveFileDialog1.ShowDialog()
        ' The dialog's result is not checked, so the destination becomes whatever FileName holds
        ' once the dialog closes.
        MyDestinationFile = SaveFileDialog1.FileName
        lblDestinationFile.Text = MyDestinationFile

    End Sub

End Class
