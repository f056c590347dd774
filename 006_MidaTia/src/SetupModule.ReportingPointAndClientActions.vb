' Reads the site's SQL Server Reporting Services point settings into shared globals and triggers
' client schedules on the target computer, both through WMI and with each step logged through
' AddLine. GetBaseFolder relies on goWQLConnection and gsSiteCode being set before it runs. It
' fills gsSRSFolder, gsSRSServer and gsReportServerURI for other code to read.
Imports System.Management
Imports System.Windows.Forms.SelectionMode
Imports System.Data.SqlClient
Imports Microsoft.Win32
Imports System.Reflection

Partial Module SetupModule
    Public Sub GetBaseFolder()
        Dim WMI_PROP As Object = Nothing
        Dim WQLSourceProperty As String
        Dim nServer As Integer
        Dim nURI As Integer

        Try
            ' Cleared first so that a site with no folder property ends with an empty folder and
            ' not one left from an earlier call.
            gsSRSFolder = ""

            ' Backslashes are doubled before quotes are escaped, so the backslash added for a
            ' quote is not doubled again; for example, O'K becomes O\'K inside the WQL literal.
            WQLSourceProperty = "Select Props from SMS_SCI_SysResUse where sitecode='" & Replace(Replace(gsSiteCode, "\", "\\"), "'", "\'") & "' and rolename='SMS SRS Reporting Point'"

            WMI_PROP = goWQLConnection.ExecQuery(WQLSourceProperty, , wbemFlagReturnImmediately)

            For Each o As Object In WMI_PROP
                For Each sVal As Object In o.props
                    ' If both folder property names appear, the one that comes later in the
                    ' property list wins.
                    If UCase(sVal.propertyname) = "REPORT FOLDER" Or UCase(sVal.propertyname) = "ROOTFOLDER" Then
                        gsSRSFolder = sVal.value2.ToString()
                    End If
                    If UCase(sVal.propertyname) = "SERVER REMOTE NAME" Then
                        nServer = nServer + 1
                        ' Preserve keeps the servers already found while the array grows for each
                        ' new one.
                        ReDim Preserve gsSRSServer(nServer)
                        gsSRSServer(nServer - 1) = sVal.value1.ToString
                        AddLine("SSRS Server: " & gsSRSServer(nServer - 1), BASIC)
                    End If
                    If UCase(sVal.propertyname) = "REPORTSERVERURI" Then
                        nURI = nURI + 1
                        ReDim Preserve gsReportServerURI(nURI)
                        gsReportServerURI(nURI) = sVal.value2.ToString
                        AddLine("Report Server URI: " & gsReportServerURI(nURI), BASIC)
                    End If

                Next
            Next
            AddLine("Base folder: " & gsSRSFolder, BASIC)

        Catch ex As Exception
            AddLine("Error handler triggered in GetBaseFolder: " & ex.Message, CRITICAL)
            ' Failures are logged and recorded in gbError rather than rethrown, so callers have to
            ' check that flag.
            gbError = True
            Exit Sub
        End Try
    End Sub
    Private Sub RunSCCMAction(ByVal sAction As String)
        Dim oSMS_Client As Object
        Dim InParams As Object
        Dim sScheduleID As String = ""
        AddLine("Starting the process of: " & sAction, BASIC)
        Try
            ' Only these two names map to a schedule ID. Any other action leaves the ID empty and
            ' still calls TriggerSchedule.
            Select Case sAction
                Case "Hardware Inventory Collection Cycle"
                    sScheduleID = "{00000000-0000-0000-0000-000000000001}"
                Case "Request & Evaluate Machine Policy"
                    sScheduleID = "{00000000-0000-0000-0000-000000000022}"
            End Select

            oSMS_Client = GetObject("winmgmts://" & gsComputerName & "/root/ccm")
            InParams = oSMS_Client.Get("SMS_Client").Methods_("TriggerSchedule").InParameters.SpawnInstance_()
            InParams.sScheduleID = sScheduleID
            oSMS_Client.execMethod("SMS_Client", "TriggerSchedule", InParams)
            AddLine("Completed the process of: " & sAction, BASIC)
            ' Progress advances only on success, because both catch blocks log the error without
            ' it.
            frmMain.IncrementProgress()
        Catch e As ManagementException
            AddLine(e.Message & " : " & e.ErrorCode & " : " & e.ErrorInformation.ClassPath.NamespacePath.ToString, CRITICAL)
        Catch ex As Exception
            AddLine("Error occurred in RunSCCMAction: " & ex.Message, CRITICAL)
        End Try
    End Sub
End Module
