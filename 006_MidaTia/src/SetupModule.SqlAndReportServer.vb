' Sets up the SQL Server and Reporting Services side of the install. On the report server it
' connects to the web service, builds the nested folder path and points reports at a shared data
' source. On the database it reads version data, waits for inventory views, recreates procedures
' and functions, and grants permissions on them. Most methods share module state: the one
' SqlConnection in moSQLConn, reopened from msSQLConnectionString for each query; the statement
' text in msSQL, which ExecuteSQLStmt runs; and mbCreated, which that method sets to report
' success. Callers therefore set msSQL first and read mbCreated right after the call.
' SetSRSCredentials must run before any oRS2010 call, and folder creation reads gsSRSFolder and
' gsParentFolder, which OrganizeCreationofFolders rewrites.
Imports System.IO
Imports System.Net
Imports System.DirectoryServices
Imports System.DirectoryServices.AccountManagement
Imports System.Management
Imports System.Security.Principal
Imports Ionic
Imports MidaTia.ReportService2010
Partial Module SetupModule

    ''' <summary>
    ''' Repoints a report's first data source to a shared data source reference. The existing data
    ''' sources are read only to copy the first one's name, because the entry sent back must match a
    ''' data source defined in the report. A report with no data sources makes referenceSRSDS(0)
    ''' throw, which is logged and sets gbError. Only one entry is sent, so any further data sources
    ''' on the report keep their settings.
    ''' </summary>
    Private Sub SetReportDataSources(ByVal sReportName As String)
        Dim sDataSourcePath As String

        ' VB declares the upper bound here, so (0) gives a one-element array.
        Dim reportDataSources(0) As DataSource
        Dim dataSourceRef As New DataSourceReference

        Try
            reportDataSources(0) = New DataSource()

            ' The path is built under the top folder held in msSavedSRSFolder, so that folder must
            ' already exist on the report server.
            sDataSourcePath = "/" & msSavedSRSFolder & "/" & "{5C6358F2-4BB6-4a1b-A16E-8D96795D8602}"
            dataSourceRef.Reference = sDataSourcePath
            reportDataSources(0).Item = dataSourceRef

            If gbVerbose Then GeneralModule.AddLine("Setting Report Data Sources to: " & sDataSourcePath, BASIC)
            Dim referenceSRSDS() = oRS2010.GetItemDataSources(sReportName)
            reportDataSources(0).Name = referenceSRSDS(0).Name
            oRS2010.SetItemDataSources(sReportName, reportDataSources)
        Catch ex As Exception
            GeneralModule.AddLine("Error handle triggered in SetReportDataSource." & ex.Message, CRITICAL)
            gbError = True
        End Try
    End Sub

    ''' <summary>
    ''' Creates nothing on the report server. It only resets the two globals, so later folder and
    ''' data source paths are built from the saved values, even after OrganizeCreationofFolders
    ''' failed partway through.
    ''' </summary>
    Public Sub RecreateDefaultFolders()
        If gbVerbose Then GeneralModule.AddLine("Starting RecreateDefaultFolders", BASIC)

        ' OrganizeCreationofFolders rewrites these globals while it walks the path; this puts back
        ' the values held in msSavedSRSFolder and msSavedParentFolder.
        gsSRSFolder = msSavedSRSFolder
        gsParentFolder = msSavedParentFolder

    End Sub

    Private Sub GetSQLVersion()
        Try
            GeneralModule.AddLine("Starting GetSQLVersion", BASIC)
            If moSQLConn IsNot Nothing Then moSQLConn.Close()
            moSQLConn = New SqlClient.SqlConnection(msSQLConnectionString)
            Dim SQL As String = "Select @@Version"

            ' A newly built connection is closed, so the string can be reassigned on the next
            ' lines. SqlConnection only allows changing ConnectionString while it is closed.
            If moSQLConn.State = ConnectionState.Open Then
                moSQLConn.Close()
            End If
            moSQLConn.ConnectionString = msSQLConnectionString
            moSQLConn.Open()
            moSQLcmd = New SqlClient.SqlCommand(SQL, moSQLConn)

            Dim sqlrdr = moSQLcmd.ExecuteReader()

            While sqlrdr.Read()
                GeneralModule.AddLine("SQL Version: " & sqlrdr(0).ToString, BASIC)
                gsSQLVer = sqlrdr(0).ToString
            End While
            sqlrdr.Close()
            moSQLConn.Close()
        Catch ex As Exception
            GeneralModule.AddLine("Error in GetSQLVersion: " & ex.Message, CRITICAL)
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same pattern as GetSQLVersion, reading MonthlyReleaseVersion from vSMSData into
    ''' gsCBFlag. If the view returns no rows, gsCBFlag is left as it was. If it returns several
    ''' rows, the last one wins. Errors are logged only.
    ''' </summary>
    Private Sub GetCBVersion()
        Try
            GeneralModule.AddLine("Starting GetSQLVersion", BASIC)
            If moSQLConn IsNot Nothing Then moSQLConn.Close()
            moSQLConn = New SqlClient.SqlConnection(msSQLConnectionString)
            Dim SQL As String = "Select SMS_Identification.MonthlyReleaseVersion from dbo.vSMSData As SMS_Identification Option(QUERYTRACEON 9481)"

            If moSQLConn.State = ConnectionState.Open Then
                moSQLConn.Close()
            End If
            moSQLConn.ConnectionString = msSQLConnectionString
            moSQLConn.Open()
            moSQLcmd = New SqlClient.SqlCommand(SQL, moSQLConn)

            Dim sqlrdr = moSQLcmd.ExecuteReader()

            While sqlrdr.Read()
                GeneralModule.AddLine("CB Version: " & sqlrdr(0).ToString, BASIC)
                gsCBFlag = sqlrdr(0).ToString
            End While
            sqlrdr.Close()
            moSQLConn.Close()
        Catch ex As Exception
            GeneralModule.AddLine("Error in GetSQLVersion: " & ex.Message, CRITICAL)
        End Try
    End Sub

    ''' <summary>
    ''' Checks each entry of gdViewNames whose bSelected is set, one after another. Each check can
    ''' block on message boxes and one-minute waits, so the total time grows with the number of
    ''' missing views.
    ''' </summary>
    Private Sub CheckForSQLViews()

        GeneralModule.AddLine("Checking for views", BASIC)
        GeneralModule.AddLine("Sql Connection: " & msSQLConnectionString, BASIC)

        For Each kvp As KeyValuePair(Of String, MOFEdit) In gdViewNames
            If kvp.Value.bSelected Then
                GeneralModule.AddLine("Checking for " & kvp.Value.sViewName, BASIC)
                CheckForSQLView(kvp.Value.sViewName)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Probes for a view by running "Select * from" it through ExecuteSQLStmt. A SqlException, such
    ''' as an unknown object, leaves mbCreated False; otherwise it stays True. The loop ends when
    ''' the view exists, the user answers No, or after 5 probes. When gbCreateReports is off there
    ''' is no prompt and no wait, so up to 5 probes run back to back. For example, if the view
    ''' appears during the second wait, the loop exits with iCount = 3.
    ''' </summary>
    Private Sub CheckForSQLView(ByVal sViewName As String)

        Dim iCount As Integer

        ' Starts at Yes so the loop condition lets the first probe run.
        Dim msgReturn As MsgBoxResult = MsgBoxResult.Yes
        mbCreated = False

        Try
            ' A new connection object replaces the shared one (closed first), so later
            ' ExecuteSQLStmt calls reuse this instance.
            If moSQLConn IsNot Nothing Then moSQLConn.Close()
            ' ExecuteSQLStmt does not create a connection, so this object must exist before the
            ' first probe.
            moSQLConn = New SqlClient.SqlConnection(msSQLConnectionString)
            If Not moSQLConn.State = ConnectionState.Open Then
                moSQLConn.Open()
            End If

            Do Until msgReturn = MsgBoxResult.No Or mbCreated = True Or iCount = 5

                msSQL = "Select * from " & sViewName
                ExecuteSQLStmt(sViewName)
                iCount = iCount + 1

                If mbCreated Then
                    GeneralModule.AddLine(sViewName & " View exists.", BASIC)
                Else
                    GeneralModule.AddLine(sViewName & " View does not exist.", BASIC)

                    If gbCreateReports Then
                        msgReturn = MsgBox(sViewName & " view does not exist yet. Would you like to wait for the view to be created?", MsgBoxStyle.YesNo)
                        If msgReturn = MsgBoxResult.No Then
                            MsgBox("Reports will not be created until the view exists. Please re-run this setup to create reports once the view exists.")
                            GeneralModule.AddLine("Reports will not be created until the view exists. Please re-run this setup to create reports once the view exists.", 2)
                            GeneralModule.AddLine("User has decided not to wait for view to be created so has unselected the Create Reports checkbox.", 2)

                            ' Forcing mbCreated True ends the loop and leaves the flag set for any
                            ' later reader. Clearing gbCreateReports stops report creation later
                            ' in the run.
                            mbCreated = True
                            gbCreateReports = False
                        Else
                            ' After the user agrees to wait, the loop asks for a policy refresh
                            ' and an inventory cycle, then waits a minute before the next probe.
                            RunSCCMAction("Request & Evaluate Machine Policy")
                            RunSCCMAction("Hardware Inventory Collection Cycle")
                            RunTimerForOneMinute()
                        End If
                    End If
                End If
            Loop
            ' Advances the progress bar once per view, whether it was found or not. It is skipped
            ' if an exception reaches the catch.
            frmMain.IncrementProgress()
        Catch ex As Exception
            GeneralModule.AddLine("Error occurred in CheckForSQLView: " & ex.Message, CRITICAL)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the text in msSQL as a non-query on moSQLConn, reopening the connection from the
    ''' connection string each time; sName only labels the log. mbCreated is set True first and
    ''' cleared only by a SqlException from the command itself. An exception from Open, or a
    ''' moSQLConn that is Nothing, propagates to the caller with mbCreated still True. A SELECT
    ''' passed here still executes, which is how CheckForSQLView uses it as an existence test. The
    ''' connection is left open afterwards.
    ''' </summary>
    Public Sub ExecuteSQLStmt(ByVal sName As String)
        mbCreated = True
        If moSQLConn.State = ConnectionState.Open Then moSQLConn.Close()
        moSQLConn.ConnectionString = msSQLConnectionString
        moSQLConn.Open()
        moSQLcmd = New SqlClient.SqlCommand(msSQL, moSQLConn)

        Try
            moSQLcmd.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            GeneralModule.AddLine("Error handler triggered in ExecuteSQLStmt: " & ex.Message & sName, CRITICAL)
            GeneralModule.AddLine("Sql query: " & msSQL, BASIC)
            mbCreated = False
        End Try
        moSQLcmd.Dispose()
    End Sub

    ''' <summary>
    ''' Returns True when the query yields at least one row. It returns False when there are no rows
    ''' or when any error occurs, and errors are logged. The reader is closed but the connection
    ''' stays open. The shared moSQLConn must already exist; if it does not, the catch returns
    ''' False.
    ''' </summary>
    Private Function ExecuteReader(ByVal sSql As String) As Boolean
        Dim bSuccess As Boolean = False
        Try
            If moSQLConn.State = ConnectionState.Open Then moSQLConn.Close()
            moSQLConn.ConnectionString = msSQLConnectionString
            moSQLConn.Open()
            moSQLcmd = New SqlClient.SqlCommand(sSql, moSQLConn)
            Dim sqlrdr = moSQLcmd.ExecuteReader()

            While sqlrdr.Read()
                bSuccess = True
            End While
            sqlrdr.Close()
            Return bSuccess
        Catch ex As Exception
            GeneralModule.AddLine("Error in ExecuteReader: " & ex.Message, CRITICAL)
            Return bSuccess
        End Try
    End Function

    ''' <summary>
    ''' Grants SELECT on inventory views to smsschm_users, in groups switched on by the gb...Edit
    ''' flags. Nothing runs when gsSCCMVer is "CM07". Each grant is a separate ExecuteSQLStmt call,
    ''' so a failed grant is logged and the rest still run. Most groups grant both the v_GS_ and
    ''' v_HS_ view of a class; the share group covers two classes.
    ''' </summary>
    Private Sub SetSecurityonSynonyms()
        GeneralModule.AddLine("Setting Security on synonyms", BASIC)

        If Not gsSCCMVer = "CM07" Then
            If gbAppMOFEdit Then
                If gbVerbose Then GeneralModule.AddLine("Starting App_Pkg", BASIC)
                msSQL = "GRANT SELECT ON [dbo].[v_GS_ESP_CM12Package0] TO [smsschm_users]"
                ExecuteSQLStmt("App")

                msSQL = "GRANT SELECT ON [dbo].[v_HS_ESP_CM12Package0] TO [smsschm_users]"
                ExecuteSQLStmt("App")

                msSQL = "GRANT SELECT ON [dbo].[v_GS_ESP_CM12Application0] TO [smsschm_users]"
                ExecuteSQLStmt("App")

                msSQL = "GRANT SELECT ON [dbo].[v_HS_ESP_CM12Application0] TO [smsschm_users]"
                ExecuteSQLStmt("App")
            End If

            If gbSQLMOFEdit Then
                If gbVerbose Then GeneralModule.AddLine("Starting DB", BASIC)
                msSQL = "GRANT SELECT ON [dbo].[v_GS_ESP_Database0] TO [smsschm_users]"
                ExecuteSQLStmt("DB")

                msSQL = "GRANT SELECT ON [dbo].[v_HS_ESP_Database0] TO [smsschm_users]"
                ExecuteSQLStmt("DB")

                msSQL = "GRANT SELECT ON [dbo].[v_GS_ESP_SQL0] TO [smsschm_users]"
                ExecuteSQLStmt("DB")

                msSQL = "GRANT SELECT ON [dbo].[v_HS_ESP_SQL0] TO [smsschm_users]"
                ExecuteSQLStmt("DB")

                GeneralModule.AddLine("Security set on DB", BASIC)
            End If

            ' These two grants run for every version other than CM07, whatever the flags are.
            msSQL = "GRANT SELECT ON [dbo].[v_GS_RALSAZO_Modules0] TO [smsschm_users]"
            ExecuteSQLStmt("ER")

            msSQL = "GRANT SELECT ON [dbo].[v_HS_RALSAZO_Modules0] TO [smsschm_users]"
            ExecuteSQLStmt("ER")

            GeneralModule.AddLine("Security set on EWR Synonym", BASIC)

            If gbLUGMOFEdit Then
                If gbVerbose Then GeneralModule.AddLine("Starting LocalUser-Group", BASIC)
                msSQL = "GRANT SELECT ON [dbo].[v_GS_ESP_LocalGroup0] TO [smsschm_users]"
                ExecuteSQLStmt("LUG")

                msSQL = "GRANT SELECT ON [dbo].[v_HS_ESP_LocalGroup0] TO [smsschm_users]"
                ExecuteSQLStmt("LUG")

                msSQL = "GRANT SELECT ON [dbo].[v_GS_ESP_LocalUser0] TO [smsschm_users]"
                ExecuteSQLStmt("LUG")

                msSQL = "GRANT SELECT ON [dbo].[v_HS_ESP_LocalUser0] TO [smsschm_users]"
                ExecuteSQLStmt("LUG")
                GeneralModule.AddLine("Security set on LocalUser-Group", BASIC)
            End If

            If gbMappedDriveEdit Then
                If gbVerbose Then GeneralModule.AddLine("Starting MappedDrive", BASIC)
                msSQL = "GRANT SELECT ON [dbo].[v_GS_Ralrato_ESP_UserDrive0] TO [smsschm_users]"
                ExecuteSQLStmt("Drive")

                msSQL = "GRANT SELECT ON [dbo].[v_HS_Ralrato_ESP_UserDrive0] TO [smsschm_users]"
                ExecuteSQLStmt("Drive")
                GeneralModule.AddLine("Security set on Mapped Drive", BASIC)
            End If

            If gbMappedPrinterEdit Then
                If gbVerbose Then GeneralModule.AddLine("Starting MappedPrinter", BASIC)
                msSQL = "GRANT SELECT ON [dbo].[v_GS_Ralrato_ESP_UserPrinter0] TO [smsschm_users]"
                ExecuteSQLStmt("Printer")

                msSQL = "GRANT SELECT ON [dbo].[v_HS_Ralrato_ESP_UserPrinter0] TO [smsschm_users]"
                ExecuteSQLStmt("Printer")
                GeneralModule.AddLine("Security set on Mapped Printer", BASIC)
            End If

            If gbMIRMOFEdit Then

                msSQL = "GRANT SELECT ON [dbo].[v_GS_MIR_v50] TO [smsschm_users]"
                ExecuteSQLStmt("MIR")

                msSQL = "GRANT SELECT ON [dbo].[v_HS_MIR_v50] TO [smsschm_users]"
                ExecuteSQLStmt("MIR")

                msSQL = "GRANT SELECT ON [dbo].[v_GS_MIR_Res_v50] TO [smsschm_users]"
                ExecuteSQLStmt("MIR")

                msSQL = "GRANT SELECT ON [dbo].[v_HS_MIR_Res_v50] TO [smsschm_users]"
                ExecuteSQLStmt("MIR")

                GeneralModule.AddLine("Security set on MIR", BASIC)

            End If

            If gbNICMOFEdit Then
                If gbVerbose Then GeneralModule.AddLine("Starting NIC", BASIC)
                msSQL = "GRANT SELECT ON [dbo].[v_GS_ESP_NIC0] TO [smsschm_users]"
                ExecuteSQLStmt("NIC")

                msSQL = "GRANT SELECT ON [dbo].[v_HS_ESP_NIC0] TO [smsschm_users]"
                ExecuteSQLStmt("NIC")

                GeneralModule.AddLine("Security set on NIC", BASIC)
            End If

            If gbProxyMOFEdit Then
                If gbVerbose Then GeneralModule.AddLine("Starting Proxy", BASIC)
                msSQL = "GRANT SELECT ON [dbo].[v_GS_ESP_Proxy0] TO [smsschm_users]"
                ExecuteSQLStmt("Proxy")

                msSQL = "GRANT SELECT ON [dbo].[v_HS_ESP_Proxy0] TO [smsschm_users]"
                ExecuteSQLStmt("Proxy")

                GeneralModule.AddLine("Security set on Proxy", BASIC)
            End If

            If gbServicesEdit Then
                If gbVerbose Then GeneralModule.AddLine("Starting Services", BASIC)
                msSQL = "GRANT SELECT ON [dbo].[v_GS_ES_Services0] TO [smsschm_users]"
                ExecuteSQLStmt("Service")

                msSQL = "GRANT SELECT ON [dbo].[v_HS_ES_Services0] TO [smsschm_users]"
                ExecuteSQLStmt("Service")

                GeneralModule.AddLine("Security set on Services", BASIC)
            End If

            If gbShareEdit Then
                If gbVerbose Then GeneralModule.AddLine("Starting Share Plus", BASIC)
                msSQL = "GRANT SELECT ON [dbo].[v_GS_ESP_Share0] TO [smsschm_users]"
                ExecuteSQLStmt("Share")

                msSQL = "GRANT SELECT ON [dbo].[v_HS_ESP_Share0] TO [smsschm_users]"
                ExecuteSQLStmt("Share")

                GeneralModule.AddLine("Security set on Share Plus", BASIC)

                ' The share group also grants the share-permission views, so it makes four grants
                ' instead of two.
                msSQL = "GRANT SELECT ON [dbo].[v_GS_Ralrato_ESP_SharePerm0] TO [smsschm_users]"
                ExecuteSQLStmt("Share")

                msSQL = "GRANT SELECT ON [dbo].[v_HS_Ralrato_ESP_SharePerm0] TO [smsschm_users]"
                ExecuteSQLStmt("Share")

                GeneralModule.AddLine("Security set on Share Perm", BASIC)
            End If

            If gbSIEdit Then
                If gbVerbose Then GeneralModule.AddLine("Starting msSql Plus", BASIC)
                msSQL = "GRANT SELECT ON [dbo].[v_GS_ES_DotNETFrameworks0] TO [smsschm_users]"
                ExecuteSQLStmt("SQL")

                msSQL = "GRANT SELECT ON [dbo].[v_HS_ES_DotNETFrameworks0] TO [smsschm_users]"
                ExecuteSQLStmt("SQL")

                GeneralModule.AddLine("Security set on Sql", BASIC)
            End If

            If gbUserProgramEdit Then
                If gbVerbose Then GeneralModule.AddLine("Starting UserProgram", BASIC)
                msSQL = "GRANT SELECT ON [dbo].[v_GS_Ralrato_ESP_UserARP0] TO [smsschm_users]"
                ExecuteSQLStmt("ARP")

                msSQL = "GRANT SELECT ON [dbo].[v_HS_Ralrato_ESP_UserARP0] TO [smsschm_users]"
                ExecuteSQLStmt("ARP")

                GeneralModule.AddLine("Security set on UserProgram", BASIC)

            End If

            If gbVolumesMOFEdit Then
                If gbVerbose Then GeneralModule.AddLine("Starting Volumes", BASIC)
                msSQL = "GRANT SELECT ON [dbo].[v_GS_ESP_Volume0] TO [smsschm_users]"
                ExecuteSQLStmt("Volumes")

                msSQL = "GRANT SELECT ON [dbo].[v_HS_ESP_Volume0] TO [smsschm_users]"
                ExecuteSQLStmt("Volumes")
                GeneralModule.AddLine("Security set on Volumes", BASIC)

            End If
        End If

    End Sub

    ''' <summary>
    ''' Drops and then recreates the procedure or function described by goSQL(iPos), and then grants
    ''' access to it. sType uses the sysobjects type codes: P for a procedure, FN for a scalar
    ''' function and TF for a table-valued function. For example, with sType "P" and an expiry date
    ''' set, the text becomes "Create Procedure &lt;name&gt; &lt;declare&gt; with ENCRYPTION as if
    ''' getdate() &gt; '&lt;date&gt;' select '&lt;message&gt;' Else Begin &lt;body&gt; End". Once
    ''' the date has passed, the procedure returns that message row instead of running its body.
    ''' </summary>
    Private Sub CreateSQL(ByVal iPos As Integer, ByVal sType As String)
        Dim sScriptDateStamp As String = ""

        Try
            ' The check compares against the default Date value, so no stamp is added when no
            ' expiry date is set. Only procedures receive the stamp; functions are built without
            ' it.
            If Not gdExpiryDate = Nothing Then sScriptDateStamp = "if getdate() > '" & gsExpiryDate & "' select 'MidaTia (ER) has expired, Please contact Ralrato.' Else "

            If moSQLConn IsNot Nothing Then moSQLConn.Close()
            moSQLConn = New SqlClient.SqlConnection(msSQLConnectionString)
            Dim sName As String = goSQL(iPos).sName
            Select Case sType
                Case "P"
                    msSQL = "IF EXISTS (SELECT name FROM sysobjects WHERE name = '" & sName & "' AND type = 'P') DROP PROCEDURE " & sName
                Case "FN"
                    msSQL = "IF EXISTS (SELECT name FROM sysobjects WHERE name = '" & sName & "' AND type = 'FN') DROP FUNCTION " & sName
                Case "TF"
                    msSQL = "IF EXISTS (SELECT name FROM sysobjects WHERE name = '" & sName & "' AND type = 'TF') DROP FUNCTION " & sName
            End Select

            ' A failed drop is only logged, and the create is still attempted.
            ExecuteSQLStmt("Drop SP")

            Select Case sType
                Case "P"
                    msSQL = "Create Procedure " & sName & " " & goSQL(iPos).sDeclare & " with ENCRYPTION as " & sScriptDateStamp & " Begin " & goSQL(iPos).sSQL & " End"
                Case "FN", "TF"
                    msSQL = "Create Function " & sName & " " & goSQL(iPos).sDeclare & " with ENCRYPTION as Begin " & goSQL(iPos).sSQL & " End"
            End Select

            ' A failed create clears mbCreated. The log then reads that failure as the object's
            ' source data not having been captured yet.
            mbCreated = False
            ExecuteSQLStmt("SP")
            If mbCreated Then
                GeneralModule.AddLine("SQL for: " & sName & " Created.", BASIC)
            Else
                GeneralModule.AddLine("SQL For: " & sName & " needs to have data captured BEFORE this report can be created.", BASIC)
            End If

            ' The grant runs even when the create failed; GrantExecute then logs it as not
            ' granted.
            GrantExecute(sName, sType)
        Catch ex As Exception
            GeneralModule.AddLine("Error in CreateSQL: " & ex.Message, CRITICAL)
        End Try
    End Sub

    ''' <summary>
    ''' Procedures and scalar functions get EXECUTE, while table-valued functions get SELECT,
    ''' because SQL Server queries them like tables. For CM07, webreport_approle is granted as well
    ''' as smsschm_users. The outcome is read from mbCreated, which ExecuteSQLStmt sets.
    ''' </summary>
    Private Sub GrantExecute(ByVal sName As String, ByVal sType As String)
        Try
            If sType = "P" Or sType = "FN" Then
                If gsSCCMVer = "CM07" Then
                    msSQL = "GRANT EXECUTE ON " & sName & " TO [webreport_approle], [smsschm_users]"
                Else
                    msSQL = "GRANT EXECUTE ON " & sName & " TO  [smsschm_users]"
                End If
            ElseIf sType = "TF" Then
                If gsSCCMVer = "CM07" Then
                    msSQL = "GRANT SELECT ON " & sName & " TO [smsschm_users], [webreport_approle]"
                Else
                    msSQL = "GRANT SELECT ON " & sName & " TO [smsschm_users]"
                End If
            End If

            ExecuteSQLStmt("Grant Execute")
            If mbCreated Then
                GeneralModule.AddLine("SQL for: " & sName & " granted permission.", BASIC)
            Else
                GeneralModule.AddLine("SQL for: " & sName & " NOT granted permission.", BASIC)
            End If
        Catch ex As Exception
            GeneralModule.AddLine("Error in GrantExecute: " & ex.Message, CRITICAL)
        End Try
    End Sub

    ''' <summary>
    ''' Connects to reporting point j first. The SQL version read and the folder build run only when
    ''' that connection succeeded. GetSQLVersion uses the database connection, not the report
    ''' server.
    ''' </summary>
    Private Sub SetupSRSReports(ByVal j As Integer)
        GeneralModule.AddLine("Start Setting up for SRS Reports.", BASIC)

        SetSRSCredentials(j)

        If gbConnectedToRP Then
            GetSQLVersion()

            OrganizeCreationofFolders()
            GeneralModule.AddLine("Finish Setting up SRS Reports.", BASIC)
        End If
    End Sub

    ''' <summary>
    ''' Creates every folder along the slash-separated path in gsSRSFolder, and then the
    ''' gsParentFolder folder under its full path. Example with gsSRSFolder "A/B/C" and
    ''' gsParentFolder "P": it creates /A/B, then /A/B/C, checks /A/B/C again, restores the globals,
    ''' and finally creates /A/B/C/P. The first segment ("A") is never created, so it must already
    ''' exist. If an error occurs, the globals keep whatever values they held at that point.
    ''' </summary>
    Private Sub OrganizeCreationofFolders()
        GeneralModule.AddLine("Starting addition of SRS Folder for ER", BASIC)
        Try

            'Get substrings
            Dim sTmpSRSServer As String = gsSRSFolder 'myOrg/ESP management/ Lab1
            Dim sNewSRSFolder As String = gsSRSFolder
            Dim sTmpSRSFolder As String = gsParentFolder
            If sTmpSRSServer.IndexOfAny("/".ToCharArray) > -1 Then
                Dim iPos As Integer
                While sTmpSRSServer.IndexOfAny("/".ToCharArray) <> -1
                    iPos = sTmpSRSServer.IndexOf("/")
                    ' Takes the prefix of the full path up to the current slash. On the second
                    ' pass over "A/B/C", for example, the length is 5 - 3 + 1 = 3, which gives
                    ' "A/B".
                    gsSRSFolder = sNewSRSFolder.Substring(0, sNewSRSFolder.Length - sTmpSRSServer.Length + iPos)
                    sTmpSRSServer = sTmpSRSServer.Substring(iPos + 1)
                    If sTmpSRSServer.IndexOfAny("/".ToCharArray) > -1 Then
                        iPos = sTmpSRSServer.IndexOf("/")
                        gsParentFolder = sTmpSRSServer.Substring(0, iPos)
                    Else
                        gsParentFolder = sTmpSRSServer
                    End If
                    CreateSRSFolder()
                End While
                ' Repeats the last segment step. CreateSRSFolder only logs that the folder already
                ' exists, so this does no harm.
                iPos = sNewSRSFolder.LastIndexOf("/")
                gsSRSFolder = sNewSRSFolder.Substring(0, iPos)
                gsParentFolder = sNewSRSFolder.Substring(iPos + 1)

                CreateSRSFolder()
                ' Restores the caller's values so the final call below creates gsParentFolder
                ' under the full path.
                gsSRSFolder = sNewSRSFolder
                gsParentFolder = sTmpSRSFolder

            End If
            CreateSRSFolder()

            GeneralModule.AddLine("gsParentFolder: " & gsParentFolder, BASIC)
            GeneralModule.AddLine("gsSRSFolder: " & gsSRSFolder, BASIC)

        Catch ex As Exception
            GeneralModule.AddLine("Error handler triggered in OrganizeCreationofFolders", CRITICAL)
            gbError = True
        End Try

    End Sub

    ''' <summary>
    ''' Treats any exception from ListChildren as meaning the folder is missing. The listing result
    ''' is discarded; only whether the call throws matters. The folder is then created as
    ''' gsParentFolder under "/" &amp; gsSRSFolder, so the parent path must exist. A failure in
    ''' CreateFolder goes to the outer catch, which sets gbError.
    ''' </summary>
    Private Sub CreateSRSFolder()
        Dim bFolderExists As Boolean = False
        Try
            If gbVerbose Then GeneralModule.AddLine("Start Creating SRS Folder", BASIC)
            Try
                oRS2010.ListChildren("/" & gsSRSFolder & "/" & gsParentFolder, True)
                bFolderExists = True
            Catch ex As Exception
                bFolderExists = False
            End Try

            If bFolderExists = False Then
                oRS2010.CreateFolder(gsParentFolder, "/" & gsSRSFolder, Nothing)
                GeneralModule.AddLine(gsSRSFolder & "/" & gsParentFolder & "  created successfully.", BASIC)
            Else
                GeneralModule.AddLine(gsSRSFolder & "/" & gsParentFolder & " already exists.", BASIC)
            End If

            If gbVerbose Then GeneralModule.AddLine("Finished Creating SRS Folder", BASIC)
        Catch ex As Exception
            GeneralModule.AddLine(gsSRSFolder & "/" & gsParentFolder & " already exists.", BASIC)
            gbError = True
        End Try
    End Sub

    ''' <summary>
    ''' Points oRS2010 at gsSRSConnect(j) with the current Windows credentials. It calls
    ''' GetSystemPermissions as an authenticated probe. If that fails, it retries once with "https:"
    ''' replaced by "http:". Either success sets gbConnectedToRP True; if both attempts fail, the
    ''' flag is set False, the failure is logged and a message box is shown. oRS2010.Url keeps the
    ''' last URL tried.
    ''' </summary>
    Private Sub SetSRSCredentials(ByVal j As Integer)
        Dim bConnected As Boolean = False
        GeneralModule.AddLine("Setting up SRS Credentials for: " & gsSRSConnect(j), BASIC)

        ' Assumes success, and the catch below clears the flag if the first probe throws.
        bConnected = True
        Dim sSSRS As String

        Try
            oRS2010.Url = gsSRSConnect(j)
            oRS2010.Credentials = CredentialCache.DefaultCredentials
            oRS2010.GetSystemPermissions()
        Catch ex As Exception
            GeneralModule.AddLine("Error when connecting to SRS URL: " & gsSRSConnect(j) & " " & ex.Message, CRITICAL)
            bConnected = False
        End Try

        If bConnected Then
            gbConnectedToRP = True
            Exit Sub
        Else
            Try
                sSSRS = gsSRSConnect(j)
                ' The replacement is case-sensitive. A URL that does not contain "https:" in
                ' lowercase is therefore retried unchanged.
                sSSRS = sSSRS.Replace("https:", "http:")
                GeneralModule.AddLine("Trying http: " & sSSRS, BASIC)
                oRS2010.Url = sSSRS
                oRS2010.Credentials = CredentialCache.DefaultCredentials
                oRS2010.GetSystemPermissions()
                bConnected = True
                gbConnectedToRP = True
            Catch ex As Exception
                GeneralModule.AddLine("Error when connecting to SRS URL: " & sSSRS & " " & ex.Message, CRITICAL)
            End Try
        End If

        If Not bConnected Then
            GeneralModule.AddLine("Unable to connect to SSRS on reporting point: " & gsSRSConnect(j) & ". REPORTS WILL NOT BE CREATED.", 2)
            GeneralModule.AddLine("If Unable to connect to SSRS Error message is displayed the error is likely to be related to Name resolution, Firewall issue or access rights. Please confirm that all items are working correctly from the site server. A quick test to confirm access is to use internet explorer and browse to http://<Your FQDN of you SSRS server>/ReportServer for example http://ssrs.example/Reportserver", 2)
            MsgBox("Unable to connect to SSRS on reporting point: " & gsSRSConnect(j) & ". REPORTS WILL NOT BE CREATED. Please see log file.")
            gbConnectedToRP = False
        End If
    End Sub

End Module
