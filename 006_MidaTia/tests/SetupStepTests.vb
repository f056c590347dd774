Imports System.IO
Imports System.Xml.Linq
Imports System.Management
Imports System.Reflection
Imports Xunit

''' <summary>RunSetup's steps, called directly as the licence check had passed.</summary>
<Collection("MidaTia")>
Public Class SetupStepTests

    Private Shared Sub RunStep(sName As String, ParamArray args() As Object)
        GetType(SetupModule).GetMethod(sName, BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic).Invoke(Nothing, args)
    End Sub

    <Fact>
    Public Sub LicenceKeyAndCompanyAreWrittenIntoBothERConfigFiles()
        Dim sDir = NewSite()
        Directory.CreateDirectory(Path.Combine(sDir, "bin", "ER"))
        For Each sExe In {"ER-Computer", "ER-User"}
            File.WriteAllText(Path.Combine(sDir, "bin", "ER", sExe & ".exe.Config"), "<configuration>" & vbCrLf & "  <appSettings>" & vbCrLf &
                "    <add key=""LicenseKey"" value=""OLD"" />" & vbCrLf & "    <add key=""CompanyName"" value=""Old Co"" />" & vbCrLf & "  </appSettings>" & vbCrLf & "</configuration>")
        Next
        gsLicenseKey = "K-123"
        gsCompanyName = "Acme Ltd"

        RunStep("WriteLKToConfigFiles")

        For Each sExe In {"ER-Computer", "ER-User"}
            Dim sConfig = File.ReadAllText(Path.Combine(sDir, "bin", "ER", sExe & ".exe.Config"))
            Assert.Contains("<add key=""LicenseKey"" value=""K-123""/>", sConfig)
            Assert.Contains("<add key=""CompanyName"" value=""Acme Ltd""/>", sConfig)
        Next
        Assert.False(File.Exists(Path.Combine(sDir, "bin", "EWR-Plus.txt")))
    End Sub

    <Fact>
    Public Sub TrackingDataIsStoredByTheTracker()
        NewSite()
        Using oTracker As New StandIn("reportserver/bin/Debug/ReportServer.exe")
            Global.MidaTia.My.MySettings.Default("MidaTia_com_ralratodownloads_Tracker_Service") = "http://127.0.0.1:" & oTracker.Port & "/Tracker_Service.svc"
            gsCompanyName = "Acme" : gsLicenseKey = "K-123" : gsSCCMVer = "CM16" : gbError = False
            gsSQLVer = "Microsoft SQL Server 2019 - 15.0.2000.5" : gsServer = "sql01" : gsSRSServer = {"rs01", Nothing}

            SendTrackerData()

            Dim sTracker = oTracker.DataFile("tracker.xml")
            For Each sField In {"<sCompany>Acme</sCompany>", "<sLK>K-123</sLK>", "<sProduct>ER</sProduct>", "<sSCCMVer>CM16</sSCCMVer>",
                                "<sSQLVer>Microsoft SQL Server 2019 -</sSQLVer>", "<sRBA>True</sRBA>", "<sErrors>False</sErrors>", "<sRemoteSQL>True</sRemoteSQL>"}
                Assert.Contains(sField, sTracker)
            Next
            Assert.Contains("Telemetry: Record 1 stored", Log())
        End Using
    End Sub

    Private Const DataSourceGuid As String = "{5C6358F2-4BB6-4a1b-A16E-8D96795D8602}"

    Private Shared Function Rdl(sParameter As String) As String
        Return "<Report xmlns=""http://schemas.microsoft.com/sqlserver/reporting/2010/01/reportdefinition""><DataSources><DataSource Name=""CM"">" &
            "<DataSourceReference>" & DataSourceGuid & "</DataSourceReference></DataSource></DataSources>" &
            "<ReportParameters><ReportParameter Name=""" & sParameter & """><DataType>String</DataType><Prompt>" & sParameter & "</Prompt></ReportParameter></ReportParameters></Report>"
    End Function

    Private Shared Function Report(sName As String, sRdl As String, bHidden As Boolean) As String
        Return "<Report><Name>" & sName & "</Name><NumRDL>1</NumRDL><RDL_Version1>CM12</RDL_Version1><RDL_FileName1>" & sRdl & "</RDL_FileName1>" &
            "<Hidden>" & bHidden & "</Hidden><Link>1</Link><NumSQL>0</NumSQL></Report>"
    End Function

    <Fact>
    Public Sub ReportsAreCreatedInTheirFolderWithDataSourceAndTheLinkedReportHidden()
        Dim sDir = NewSite()
        Using oServer As New StandIn("reportserver/bin/Debug/ReportServer.exe")
            File.WriteAllText(Path.Combine(oServer.Data, "catalog.xml"), "<Catalog><Item Path=""/ConfigMgr_ABC"" Type=""Folder""/>" &
                "<Item Path=""/ConfigMgr_ABC/" & DataSourceGuid & """ Type=""DataSource""/></Catalog>")
            MakePackage(sDir, "Reports/XML/Hardware.xml", "<EWR><Category>Hardware</Category><Reports>" & Report("Summary", "Summary12", False) &
                        Report("Summary Detail", "Detail12", True) & "</Reports></EWR>",
                        "Reports/Hardware/CM12/Summary12.rdl", Rdl("Machine"), "Reports/Hardware/CM12/Detail12.rdl", Rdl("PC"))
            gsSCCMVer = "CM12" : gbRBA = True
            ReadNewXMLFileFormat()
            gbCreateReports = True
            gsSRSConnect = {"http://127.0.0.1:" & oServer.Port & "/ReportServer/ReportService2010.asmx"}
            gsSRSFolder = "ConfigMgr_ABC" : gsParentFolder = "MidaTia"
            gsReports.Add("Hardware-Summary")

            RunStep("CreateReports")

            Dim oItems = XDocument.Parse(oServer.DataFile("catalog.xml")).Root.Elements("Item").ToDictionary(Function(e) e.@Path, Function(e) e)
            Assert.Equal("Folder", oItems("/ConfigMgr_ABC/MidaTia").@Type)
            Assert.Equal("Folder", oItems("/ConfigMgr_ABC/MidaTia/Hardware").@Type)
            For Each sReport In {"Summary", "Summary Detail"}
                Dim oReport = oItems("/ConfigMgr_ABC/MidaTia/Hardware/" & sReport)
                Assert.Equal("Report", oReport.@Type)
                Assert.Equal("/ConfigMgr_ABC/" & DataSourceGuid, oReport.<DataSource>.@Reference)
            Next
            Assert.Null(oItems("/ConfigMgr_ABC/MidaTia/Hardware/Summary").<Property>.FirstOrDefault())
            Assert.Equal("True", oItems("/ConfigMgr_ABC/MidaTia/Hardware/Summary Detail").<Property>.Single(Function(p) p.@Name = "Hidden").@Value)
            Assert.Equal({"ConfigMgr_ABC", "MidaTia"}, {gsSRSFolder, gsParentFolder})
        End Using
    End Sub

    <Fact>
    Public Sub ConfigurationMofIsEditedAndTheCategoryMofImported()
        Dim sDir = NewSite()
        Directory.CreateDirectory(Path.Combine(sDir, "hinv"))
        File.WriteAllText(Path.Combine(sDir, "hinv", "Configuration.mof"), "// site configuration" & vbCrLf)
        MakePackage(sDir, "Reports/XML/Volumes.xml", "<EWR><Category>Volumes</Category><Reports>" & Report("Summary", "Summary12", False) & "</Reports>" &
            "<ConfigurationMof><NumEdits>1</NumEdits><Mof1>Class ESP_Volume_Config {};</Mof1></ConfigurationMof>" &
            "<smsdefMof><NumEdits>1</NumEdits><Mof1><ViewName>v_GS_ESP_Volume0</ViewName><MOF_Edit>Class ESP_Volume {};</MOF_Edit></Mof1></smsdefMof></EWR>")
        gsSCCMVer = "CM12" : gsSiteCode = "ABC" : gbConfigMOFExists = True
        gsSMSDefMof = sDir & "\hinv\configuration.mof"
        SeedWmi("root/sms/site_ABC", "SMS_InventoryReport", "  InventoryReportID : string key" & vbLf)
        ReadNewXMLFileFormat()
        gsReports.Add("Volumes-Summary")

        RunStep("EditSMSDefMof")

        Assert.Equal("// site configuration" & vbCrLf, File.ReadAllText(Path.Combine(sDir, "hinv", "ConfigurationBackup.mof")))
        Assert.Equal("// site configuration" & vbLf & "Class ESP_Volume_Config {};" & vbLf, File.ReadAllText(Path.Combine(sDir, "hinv", "Configuration.mof")).Replace(vbCr, ""))
        Dim sCalls = File.ReadAllText(Path.Combine(sDir, "wmi", "root", "sms", "site_ABC", "__MethodCall.txt"))
        Assert.Contains("ImportInventoryReport", sCalls)
        Assert.Contains("Class ESP_Volume {};", sCalls)
        Assert.DoesNotContain("ESP_Volume_Config", sCalls)
        Assert.Contains("Volumes1.mof MOF File was imported", Log())
    End Sub

    Private Shared Function SqlEntry(i As Integer, sName As String, sType As String, Optional sDeclare As String = "(@PC varchar(50))") As String
        Return String.Format("<SQLVersion{0}>Both</SQLVersion{0}><SQLName{0}>{1}</SQLName{0}><SQLDeclare{0}>{3}</SQLDeclare{0}>" &
                             "<SQL{0}>AAAAAAAAAAAAAAAAAAAAAA==</SQL{0}><SQLType{0}>{2}</SQLType{0}>", i, sName, sType, sDeclare)
    End Function

    <Fact>
    Public Sub SqlObjectsOfTheReportsAreCreatedWithTheirGrants()
        Dim sDir = NewSite()
        Using oSql = SqlServer("object" & vbTab & "CM_ABC" & vbTab & "rpt_Summary" & vbTab & "P" & vbTab & "ENCRYPTION")
            MakePackage(sDir, "Reports/XML/Hardware.xml", "<EWR><Category>Hardware</Category><Reports><Report><Name>Summary</Name><NumRDL>0</NumRDL>" &
                        "<RDL_Version1>CM12</RDL_Version1><Hidden>False</Hidden><Link>0</Link><NumSQL>2</NumSQL>" &
                        SqlEntry(1, "rpt_Summary", "P") & SqlEntry(2, "fn_Machines", "TF", "(@PC varchar(50)) RETURNS @T TABLE (Name varchar(50))") & "</Report></Reports></EWR>")
            gsSCCMVer = "CM12"
            ReadNewXMLFileFormat()

            For i = 1 To gnTotalSQL
                RunStep("CreateSQL", i, goSQL(i).sType)
            Next

            Dim sCatalog = oSql.DataFile("catalog.txt")
            For Each sLine In {"object|CM_ABC|rpt_Summary|P|ENCRYPTION", "grant|CM_ABC|EXECUTE|rpt_Summary|smsschm_users",
                               "object|CM_ABC|fn_Machines|TF|ENCRYPTION", "grant|CM_ABC|SELECT|fn_Machines|smsschm_users"}
                Assert.Contains(sLine.Replace("|", vbTab), sCatalog)
            Next
            Assert.Contains("DROP PROCEDURE rpt_Summary", oSql.DataFile("batches.log"))
        End Using
    End Sub

    <Fact>
    Public Sub ViewsOfTheChosenReportsAreCheckedAndAMissingOneStopsTheReports()
        NewSite()
        Using oSql = SqlServer("object" & vbTab & "CM_ABC" & vbTab & "v_GS_ESP_Volume0" & vbTab & "V" & vbTab & "ResourceID")
            gdViewNames.Add("1", New MOFEdit With {.sCategory = "Volumes", .sViewName = "v_GS_ESP_Volume0", .bSelected = True})
            gdViewNames.Add("2", New MOFEdit With {.sCategory = "Share", .sViewName = "v_GS_ESP_Share0", .bSelected = True})
            gdViewNames.Add("3", New MOFEdit With {.sCategory = "NIC", .sViewName = "v_GS_ESP_NIC0", .bSelected = False})
            gbCreateReports = True

            RunStep("CheckForSQLViews")

            Dim sLog = Log()
            Assert.Contains("v_GS_ESP_Volume0 View exists.", sLog)
            Assert.Contains("v_GS_ESP_Share0 View does not exist.", sLog)
            Assert.DoesNotContain("v_GS_ESP_NIC0", oSql.DataFile("batches.log"))
            Assert.False(gbCreateReports)
            Assert.Equal(2, DisplayFixture.Boxes.Count)
        End Using
    End Sub

    <Fact>
    Public Sub ComputerDetailsGetsReaderLoginLinkedServerAndHiddenPrompt()
        Dim sDir = NewSite()
        Using oServer As New StandIn("reportserver/bin/Debug/ReportServer.exe"),
              oSql = SqlServer("database" & vbTab & "ReportServer" & vbTab & "130")
            File.WriteAllText(Path.Combine(oServer.Data, "catalog.xml"), "<Catalog><Item Path=""/ConfigMgr_ABC"" Type=""Folder""/>" &
                "<Item Path=""/ConfigMgr_ABC/" & DataSourceGuid & """ Type=""DataSource""/></Catalog>")
            MakePackage(sDir, "Reports/XML/CD.xml", "<EWR><Category>Computer Details</Category><Reports>" & Report("Computer Details", "CD12", False) & "</Reports></EWR>",
                        "Reports/Computer Details/CM12/CD12.rdl", Rdl("RPS2").Replace("</ReportParameters>", "<ReportParameter Name=""PC""><DataType>String</DataType></ReportParameter></ReportParameters>"))
            gsSCCMVer = "CM12" : gbRBA = True
            ReadNewXMLFileFormat()
            gbCreateReports = True : gbLinkedServer = False
            gsSRSConnect = {"http://127.0.0.1:" & oServer.Port & "/ReportServer/ReportService2010.asmx"}
            gsSRSFolder = "ConfigMgr_ABC" : gsParentFolder = "MidaTia"
            gsServer = "sql01" : gsSRSServer = {"rs02.corp.example", Nothing}
            gsSRSReaderAccount = "SITE\Report Readers"
            gsReports.Add("Computer Details-Computer Details")

            RunStep("CreateReports")

            Dim sCatalog = oSql.DataFile("catalog.txt")
            For Each sLine In {"login|SITE\Report Readers|master", "user|ReportServer|SITE\Report Readers|SITE\Report Readers",
                               "member|ReportServer|db_datareader|SITE\Report Readers", "linkedserver|rs02.corp.example", "linkedlogin|rs02.corp.example||True"}
                Assert.Contains(sLine.Replace("|", vbTab), sCatalog)
            Next
            Dim oReport = XDocument.Parse(oServer.DataFile("catalog.xml")).Root.Elements("Item").Single(Function(e) e.@Path = "/ConfigMgr_ABC/MidaTia/Computer Details/Computer Details")
            Dim oRps2 = oReport.<Parameter>.Single(Function(p) p.@Name = "RPS2")
            Assert.Equal({"[rs02.corp.example].ReportServer", "false"}, {oRps2.<Value>.Value, oRps2.@PromptUser.ToLower()})
            Dim oPc = oReport.<Parameter>.Single(Function(p) p.@Name = "PC")
            Assert.Equal({"PC1", "true", "Select Computer Name"}, {oPc.<Value>.Value, oPc.@PromptUser.ToLower(), oPc.@Prompt})
        End Using
    End Sub

    Private Shared Function Instances(sNamespace As String, sClass As String) As List(Of ManagementBaseObject)
        Using oSearcher As New ManagementObjectSearcher(New ManagementScope(sNamespace), New ObjectQuery("select * from " & sClass))
            Return oSearcher.Get().Cast(Of ManagementBaseObject).ToList()
        End Using
    End Function

    <Fact>
    Public Sub AssignVariablesReadsTheSiteFromWmiAndItsDatabase()
        NewSite()
        Using oSql = SqlServer("object" & vbTab & "CM_ABC" & vbTab & "vSMSData" & vbTab & "V" & vbTab & "MonthlyReleaseVersion", "row" & vbTab & "CM_ABC" & vbTab & "vSMSData" & vbTab & "1810")
            SeedSiteWmi(oSql.Port, "http://127.0.0.1:8080/ReportServer")

            GetType(LicenseKeyModule).GetMethod("AssignVariables", BindingFlags.Static Or BindingFlags.NonPublic).Invoke(Nothing, Nothing)

            Assert.Equal({"ABC", "CM16", "127.0.0.1", "CM_ABC", CStr(oSql.Port), "ConfigMgr_ABC", "1810"}, {gsSiteCode, gsSCCMVer, gsServer, gsDB, gsPort, gsSRSFolder, gsCBFlag})
            Assert.True(gbRBA)
            Assert.Equal("127.0.0.1", gsSRSServer(0))
            Assert.Equal("http://127.0.0.1:8080/ReportServer", gsReportServerURI(1))
            Assert.Contains("Connection string: Server=127.0.0.1," & oSql.Port & ";Database=CM_ABC;", Log())
        End Using
    End Sub

    <Fact>
    Public Sub PackagesForMirAndErAreCreatedWithTheirPrograms()
        Dim sDir = NewSite()
        SeedSiteWmi(1433, "http://127.0.0.1/ReportServer")
        SeedWmi("root/sms/site_ABC", "SMS_Package", "  PackageID : string key" & vbLf & "  Name : string" & vbLf & "  Description : string" & vbLf & "  PkgSourceFlag : uint32" & vbLf &
                "  PkgSourcePath : string" & vbLf & "  Version : string" & vbLf & "  Language : string" & vbLf & "  ForcedDisconnectDelay : uint32" & vbLf &
                "  ForcedDisconnectEnabled : boolean" & vbLf & "  ForcedDisconnectNumRetries : uint32" & vbLf & "  Manufacturer : string" & vbLf & "  Priority : uint32" & vbLf &
                "  ShareType : uint32" & vbLf)
        SeedWmi("root/sms/site_ABC", "SMS_Program", "  PackageID : string key" & vbLf & "  ProgramName : string key" & vbLf & "  Comment : string" & vbLf & "  CommandLine : string" & vbLf &
                "  Duration : uint32" & vbLf & "  ProgramFlags : uint32" & vbLf)
        goWQLConnection = ConnectToWMI("", "", "")
        gsCompanyName = "Acme" : gsLicenseKey = "K-123" : gbCreatePkg = True

        RunStep("CreatePackageandProgram")

        Dim oPackages = Instances("root\sms\site_ABC", "SMS_Package").ToDictionary(Function(o) CStr(o("Name")), Function(o) o)
        Assert.Equal(sDir & "\bin\MIR\", oPackages("MidaTia -MIR")("PkgSourcePath"))
        Assert.Equal(sDir & "\bin\ER\", oPackages("MidaTia -ER")("PkgSourcePath"))
        Dim oPrograms = Instances("root\sms\site_ABC", "SMS_Program").ToDictionary(Function(o) CStr(o("ProgramName")), Function(o) o)
        Assert.Equal({"MIRv5", "MIRv5_Uninstall", "ER-User", "ER-Computer", "ER-Uninstall"}.OrderBy(Function(n) n), oPrograms.Keys.OrderBy(Function(n) n))
        Assert.Equal(oPackages("MidaTia -MIR")("PackageID"), oPrograms("MIRv5")("PackageID"))
        Assert.Equal("MIRClientInstall.exe /CO""Acme"" /LK""K-123"" /qn", oPrograms("MIRv5")("CommandLine"))
        Assert.Equal(oPackages("MidaTia -ER")("PackageID"), oPrograms("ER-Uninstall")("PackageID"))
        Assert.Equal(152077376UI, oPrograms("ER-Uninstall")("ProgramFlags"))
    End Sub

    <Fact>
    Public Sub MirQueryReplacesTheOldOne()
        NewSite()
        SeedSiteWmi(1433, "http://127.0.0.1/ReportServer")
        SeedWmi("root/sms/site_ABC", "SMS_Query", "  QueryID : string key" & vbLf & "  Name : string" & vbLf & "  Comments : string" & vbLf & "  Expression : string" & vbLf & "  LimitToCollectionID : string" & vbLf & "  TargetClassName : string" & vbLf &
                "instance" & vbLf & "  QueryID = ABC00007" & vbLf & "  Name = MIR_Query" & vbLf & "  Expression = select old" & vbLf &
                "instance" & vbLf & "  QueryID = ABC00008" & vbLf & "  Name = Other" & vbLf & "  Expression = select other" & vbLf)
        goWQLConnection = ConnectToWMI("", "", "")

        RunStep("CreateCMQuery")

        Dim oQueries = Instances("root\sms\site_ABC", "SMS_Query")
        Assert.Equal({"MIR_Query", "Other"}, oQueries.Select(Function(o) CStr(o("Name"))).OrderBy(Function(n) n))
        Dim oMir = oQueries.Single(Function(o) CStr(o("Name")) = "MIR_Query")
        Assert.NotEqual("ABC00007", oMir("QueryID"))
        Assert.StartsWith("select * from SMS_R_System left join SMS_G_System_Ralrato_MIR_v5_1_0", CStr(oMir("Expression")))
        Assert.Equal("SMS_R_System", oMir("TargetClassName"))
    End Sub

    <Fact>
    Public Sub ClientActionTriggersItsSchedule()
        NewSite()
        SeedWmi("root/ccm", "SMS_Client", "  ClientVersion : string" & vbLf)
        gsComputerName = Environment.MachineName

        RunStep("RunSCCMAction", "Hardware Inventory Collection Cycle")

        Dim oCall = Instances("root\ccm", "__MethodCall").Single()
        Assert.Equal({"SMS_Client", "TriggerSchedule", "{00000000-0000-0000-0000-000000000001}"}, {oCall("Class"), oCall("Method"), oCall("sScheduleID")})
    End Sub

End Class
