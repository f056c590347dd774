Imports System.IO
Imports System.Management
Imports System.Reflection
Imports System.Xml.Linq
Imports System.Drawing
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports Xunit

''' <summary>The wizard once its licence page has passed (the site read by AssignVariables, as a valid key does): the
''' next pages with their default choices and the reader account, ending in RunSetup on the stand-ins.</summary>
<Collection("MidaTia")>
Public Class RunSetupTests

    ''' <summary>The site server's keys: site type and folder, inventory loader, a monitor seen, the wizard's own key.</summary>
    Private ReadOnly msKeys() As String = {"SOFTWARE\Microsoft\SMS\Setup", "SOFTWARE\Microsoft\SMS\Components\SMS_Inventory_Data_Loader",
                                          "SYSTEM\CurrentControlSet\Enum\Display", "Software\Ralrato\MidaTia"}

    Private Shared Sub Click(oForm As Form, sHandler As String)
        GetType(frmMain).GetMethod(sHandler, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(oForm, {oForm, EventArgs.Empty})
    End Sub

    Private Shared Function Count(sNamespace As String, sQuery As String) As Integer
        Using oSearcher As New ManagementObjectSearcher(New ManagementScope(sNamespace), New ObjectQuery(sQuery))
            Return oSearcher.Get().Count
        End Using
    End Function

    <Fact>
    Public Sub WizardPagesAfterTheLicenceLeadToASetupRunWhoseResultsTheStandInsHold()
        Dim sDir = NewSite()
        Dim sGuid = "{5C6358F2-4BB6-4a1b-A16E-8D96795D8602}"
        Dim sRdl = "<Report><DataSources><DataSource Name=""CM""><DataSourceReference>" & sGuid & "</DataSourceReference></DataSource></DataSources></Report>"
        Dim sReport = "<Report><Name>{0}</Name><NumRDL>1</NumRDL><RDL_Version1>CM12</RDL_Version1><RDL_FileName1>{0}</RDL_FileName1><Hidden>False</Hidden>" &
            "<Link>0</Link><NumSQL>1</NumSQL><SQLVersion1>Both</SQLVersion1><SQLName1>{1}</SQLName1><SQL1>AAAAAAAAAAAAAAAAAAAAAA==</SQL1><SQLType1>P</SQLType1></Report>"
        Using oServer As New StandIn("reportserver/bin/Debug/ReportServer.exe"),
              oSql = SqlServer("database" & vbTab & "ReportServer" & vbTab & "130", "object" & vbTab & "CM_ABC" & vbTab & "vSMSData" & vbTab & "V" & vbTab & "MonthlyReleaseVersion",
                               "row" & vbTab & "CM_ABC" & vbTab & "vSMSData" & vbTab & "1810", "object" & vbTab & "CM_ABC" & vbTab & "v_GS_ESP_Volume0" & vbTab & "V" & vbTab & "ResourceID")
            Dim bOwnKeys = msKeys.Select(Function(k) Registry.LocalMachine.OpenSubKey(k) Is Nothing).ToArray()
            Using oKey = Registry.LocalMachine.CreateSubKey(msKeys(0))
                oKey.SetValue("Type", 1)
                oKey.SetValue("Installation Directory", sDir & "\site")
            End Using
            Using oKey = Registry.LocalMachine.CreateSubKey(msKeys(1))
                oKey.SetValue("Max MIF Size", 50000000)
            End Using
            Registry.LocalMachine.CreateSubKey(msKeys(2)).Close()
            Try
                File.WriteAllText(Path.Combine(oServer.Data, "catalog.xml"), "<Catalog><Item Path=""/ConfigMgr_ABC"" Type=""Folder""/>" &
                    "<Item Path=""/ConfigMgr_ABC/" & sGuid & """ Type=""DataSource""/></Catalog>")
                SeedSiteWmi(oSql.Port, "http://127.0.0.1:" & oServer.Port & "/ReportServer")
                SeedWmi("root/sms/site_ABC", "SMS_InventoryReport", "  InventoryReportID : string key" & vbLf)
                SeedWmi("root/sms/site_ABC", "SMS_Package", "  PackageID : string key" & vbLf & "  Name : string" & vbLf & "  Description : string" & vbLf & "  PkgSourceFlag : uint32" & vbLf &
                        "  PkgSourcePath : string" & vbLf & "  Version : string" & vbLf & "  Language : string" & vbLf & "  ForcedDisconnectDelay : uint32" & vbLf &
                        "  ForcedDisconnectEnabled : boolean" & vbLf & "  ForcedDisconnectNumRetries : uint32" & vbLf & "  Manufacturer : string" & vbLf & "  Priority : uint32" & vbLf & "  ShareType : uint32" & vbLf)
                SeedWmi("root/sms/site_ABC", "SMS_Program", "  PackageID : string key" & vbLf & "  ProgramName : string key" & vbLf & "  Comment : string" & vbLf & "  CommandLine : string" & vbLf &
                        "  Duration : uint32" & vbLf & "  ProgramFlags : uint32" & vbLf)
                SeedWmi("root/sms/site_ABC", "SMS_Query", "  QueryID : string key" & vbLf & "  Name : string" & vbLf & "  Comments : string" & vbLf & "  Expression : string" & vbLf &
                        "  LimitToCollectionID : string" & vbLf & "  TargetClassName : string" & vbLf)
                SeedWmi("root/ccm", "SMS_Client", "  ClientVersion : string" & vbLf)
                Dim sHinv = Path.Combine(sDir, "site", "inboxes", "clifiles.src", "hinv")
                Directory.CreateDirectory(sHinv)
                File.WriteAllText(Path.Combine(sHinv, "Configuration.mof"), "// site configuration" & vbCrLf)
                ' The wizard names it in both cases, one file on the site server's file system.
                Process.Start("ln", "-s Configuration.mof """ & Path.Combine(sHinv, "configuration.mof") & """").WaitForExit()
                Directory.CreateDirectory(Path.Combine(sDir, "bin", "ER"))
                For Each sExe In {"ER-Computer", "ER-User"}
                    File.WriteAllText(Path.Combine(sDir, "bin", "ER", sExe & ".exe.Config"), "<add key=""LicenseKey"" value="""" />" & vbCrLf & "<add key=""CompanyName"" value="""" />")
                Next
                MakePackage(sDir, "Reports/XML/Volumes.xml", "<EWR><Category>Volumes</Category><Reports>" & String.Format(sReport, "Volumes Summary", "rpt_Volumes") & "</Reports>" &
                            "<smsdefMof><NumEdits>1</NumEdits><Mof1><ViewName>v_GS_ESP_Volume0</ViewName><MOF_Edit>Class ESP_Volume {};</MOF_Edit></Mof1></smsdefMof></EWR>",
                            "Reports/XML/CD.xml", "<EWR><Category>Computer Details</Category><Reports>" & String.Format(sReport, "Computer Details", "rpt_CD") & "</Reports></EWR>",
                            "Reports/Volumes/CM07/Volumes Summary.rdl", sRdl, "Reports/Computer Details/CM07/Computer Details.rdl", sRdl)
                Global.MidaTia.My.MySettings.Default("MidaTia_com_ralratodownloads_Tracker_Service") = "http://127.0.0.1:" & oServer.Port & "/Tracker_Service.svc"
                gsCompanyName = "Acme" : gsLicenseKey = "K-123" : gsComputerName = Environment.MachineName

                GetType(LicenseKeyModule).GetMethod("AssignVariables", BindingFlags.Static Or BindingFlags.NonPublic).Invoke(Nothing, Nothing)
                Assert.Equal({"ABC", "CM16", "127.0.0.1", "CM_ABC", CStr(oSql.Port), "ConfigMgr_ABC", "1810"}, {gsSiteCode, gsSCCMVer, gsServer, gsDB, gsPort, gsSRSFolder, gsCBFlag})
                Dim oForm = Global.MidaTia.My.MyProject.Forms.frmMain
                oForm.Show()

                Click(oForm, "cmdNext1_Click")
                Assert.True(oForm.pnl1a.Visible)
                Assert.Equal({Color.Green, Color.Green, Color.Green}, {oForm.pnlSite.BackColor, oForm.pnlCM.BackColor, oForm.pnlMIF.BackColor})
                Click(oForm, "cmdNext1a_Click")
                Assert.True(oForm.pnl2.Visible)
                oForm.txtSrsReader.Text = "SITE\Report Readers"
                Click(oForm, "cmdNext2_Click")
                Assert.True(oForm.pnl3.Visible)
                Assert.Equal("ConfigMgr_ABC/MidaTia", oForm.txtSrsFolder.Text)
                Click(oForm, "cmdNext3_Click")
                Assert.True(oForm.pnl4.Visible)
                Assert.Equal({"Computer Details", "Volumes"}, oForm.tvReports.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
                Click(oForm, "cmdNext4_Click")
                Assert.True(oForm.pnl6.Visible)
                oForm.Close()

                Assert.Equal("K-123", Registry.LocalMachine.OpenSubKey(msKeys(3)).GetValue("LicenseKey"))
                Assert.Equal(1, Count("root\sms\site_ABC", "select * from __MethodCall where Method = 'ImportInventoryReport'"))
                Assert.Equal(2, Count("root\ccm", "select * from __MethodCall where Method = 'TriggerSchedule'"))
                Assert.Equal(1, Count("root\ccm", "select * from __MethodCall where sScheduleID = '{00000000-0000-0000-0000-000000000001}'"))
                Assert.Equal(2, Count("root\sms\site_ABC", "select * from SMS_Package"))
                Assert.Equal(1, Count("root\sms\site_ABC", "select * from SMS_Package where Name = 'MidaTia -ER' and PkgSourcePath = '" & (sDir & "\bin\ER\").Replace("\", "\\") & "'"))
                Assert.Equal(5, Count("root\sms\site_ABC", "select * from SMS_Program"))
                Assert.Equal(1, Count("root\sms\site_ABC", "select * from SMS_Program where ProgramName = 'MIRv5' and CommandLine = 'MIRClientInstall.exe /CO""Acme"" /LK""K-123"" /qn'"))
                Assert.Equal(1, Count("root\sms\site_ABC", "select * from SMS_Query where Name = 'MIR_Query'"))
                For Each sExe In {"ER-Computer", "ER-User"}
                    Dim sConfig = File.ReadAllText(Path.Combine(sDir, "bin", "ER", sExe & ".exe.Config"))
                    Assert.Contains("<add key=""LicenseKey"" value=""K-123""/>", sConfig)
                    Assert.Contains("<add key=""CompanyName"" value=""Acme""/>", sConfig)
                Next
                Dim sCatalog = oSql.DataFile("catalog.txt")
                For Each sLine In {"object|CM_ABC|rpt_Volumes|P", "grant|CM_ABC|EXECUTE|rpt_Volumes|smsschm_users", "object|CM_ABC|rpt_CD|P",
                                   "login|SITE\Report Readers|master", "login|SITE\svc-reports|master"}
                    Assert.Contains(sLine.Replace("|", vbTab), sCatalog)
                Next
                Dim oItems = XDocument.Parse(oServer.DataFile("catalog.xml")).Root.Elements("Item").ToDictionary(Function(e) e.@Path, Function(e) e)
                For Each sReport In {"/ConfigMgr_ABC/MidaTia/Volumes/Volumes Summary", "/ConfigMgr_ABC/MidaTia/Computer Details/Computer Details"}
                    Assert.Equal("/ConfigMgr_ABC/" & sGuid, oItems(sReport).<DataSource>.@Reference)
                Next
                Assert.Contains("<sCompany>Acme</sCompany>", oServer.DataFile("tracker.xml"))
                Assert.Empty(Directory.GetDirectories(Path.Combine(sDir, "Reports")))
                Assert.Contains("Setup complete.", Log())
                Assert.Empty(DisplayFixture.Boxes)
            Finally
                For i = 0 To msKeys.Length - 1
                    If bOwnKeys(i) Then Registry.LocalMachine.DeleteSubKeyTree(msKeys(i), False)
                Next
            End Try
        End Using
    End Sub

End Class
