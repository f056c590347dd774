Imports System.IO
Imports System.Xml.Linq
Imports System.Management
Imports System.Reflection
Imports Xunit

''' <summary>RunSetup's steps, called directly as the licence check had passed.</summary>
<Collection("MidaTia")>
Public Class SetupStepTests

    Private Shared Function RunStep(sName As String, ParamArray args() As Object) As Object
        Return GetType(SetupModule).GetMethod(sName, BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic).Invoke(Nothing, args)
    End Function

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
    Public Sub EachLevelOfADeepReportFolderIsCreatedUnderItsParent()
        NewSite()
        Using oServer As New StandIn("reportserver/bin/Debug/ReportServer.exe")
            File.WriteAllText(Path.Combine(oServer.Data, "catalog.xml"), "<Catalog><Item Path=""/ConfigMgr_ABC"" Type=""Folder""/></Catalog>")
            gsSRSConnect = {"http://127.0.0.1:" & oServer.Port & "/ReportServer/ReportService2010.asmx"}
            gsSRSFolder = "ConfigMgr_ABC/Org/Dept/Team" : gsParentFolder = "MidaTia" : gbError = False
            RunStep("SetSRSCredentials", 0)

            RunStep("OrganizeCreationofFolders")

            Dim sFolders = XDocument.Parse(oServer.DataFile("catalog.xml")).Root.Elements("Item").Select(Function(e) e.@Path)
            Assert.Equal({"/ConfigMgr_ABC", "/ConfigMgr_ABC/Org", "/ConfigMgr_ABC/Org/Dept", "/ConfigMgr_ABC/Org/Dept/Team", "/ConfigMgr_ABC/Org/Dept/Team/MidaTia"}, sFolders.OrderBy(Function(f) f))
            Assert.False(gbError)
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
    Public Sub DotNetFrameworkViewsAreBothGrantedToTheReportUsers()
        NewSite()
        Using oSql = SqlServer("object" & vbTab & "CM_ABC" & vbTab & "v_GS_ES_DotNETFrameworks0" & vbTab & "V" & vbTab & "ResourceID",
                               "object" & vbTab & "CM_ABC" & vbTab & "v_HS_ES_DotNETFrameworks0" & vbTab & "V" & vbTab & "ResourceID")
            gsSCCMVer = "CM12" : gbSIEdit = True
            Try
                RunStep("GetSQLVersion")

                RunStep("SetSecurityonSynonyms")

                Dim sCatalog = oSql.DataFile("catalog.txt")
                For Each sView In {"v_GS_ES_DotNETFrameworks0", "v_HS_ES_DotNETFrameworks0"}
                    Assert.Contains("grant|CM_ABC|SELECT|".Replace("|", vbTab) & sView & vbTab & "smsschm_users", sCatalog)
                Next
            Finally
                gbSIEdit = False
            End Try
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
            Assert.Equal({"[rs02.corp.example].ReportServer", "false"}, {oRps2.<Value>.Single().Value, oRps2.@PromptUser.ToLower()})
            Dim oPc = oReport.<Parameter>.Single(Function(p) p.@Name = "PC")
            Assert.Equal({"PC1", "true", "Select Computer Name"}, {oPc.<Value>.Single().Value, oPc.@PromptUser.ToLower(), oPc.@Prompt})
        End Using
    End Sub

    <Fact>
    Public Sub RdlUploadSetsUpComputerDetailsForEachReportingPointsOwnServer()
        Dim sDir = NewSite()
        Dim sKey = "SOFTWARE\Microsoft\SMS\SRSRP"
        Dim bOwnKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(sKey) Is Nothing
        Using oServer As New StandIn("reportserver/bin/Debug/ReportServer.exe"),
              oSql = SqlServer()
            Try
                Using oKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(sKey)
                    oKey.SetValue("InstallDIR", sDir & "\rp\")
                End Using
                Directory.CreateDirectory(Path.Combine(sDir, "Reports", "Computer Details", "CM12"))
                File.WriteAllText(Path.Combine(sDir, "Reports", "Computer Details", "CM12", "Computer Details.rdl"), Rdl("RPS2"))
                GetType(SetupModule).GetField("oRS2010", BindingFlags.Static Or BindingFlags.NonPublic).GetValue(Nothing).Url = "http://127.0.0.1:" & oServer.Port & "/ReportServer/ReportService2010.asmx"
                gsComputerName = Environment.MachineName : gbRBA = True : gbLinkedServer = False
                gsSRSConnect = {"http://" & gsComputerName & "/ReportServer/ReportService2010.asmx", "http://" & gsComputerName & "/ReportServer/ReportService2010.asmx"}
                gsServer = "sql01" : gsSRSServer = {"sql01", "rs02.corp.example"}
                gsReports.Add("Computer Details-Computer Details")

                RunStep("UploadRDLs")

                Assert.True(File.Exists(Path.Combine(sDir, "rp", "Reports", "MidaTia", "Computer Details", "Computer Details.rdl")))
                Assert.Contains("linkedserver|rs02.corp.example".Replace("|", vbTab), oSql.DataFile("catalog.txt"))
            Finally
                If bOwnKey Then Microsoft.Win32.Registry.LocalMachine.DeleteSubKeyTree(sKey, False)
            End Try
        End Using
    End Sub

    Private Shared Function Instances(sNamespace As String, sClass As String) As List(Of ManagementBaseObject)
        Using oSearcher As New ManagementObjectSearcher(New ManagementScope(sNamespace), New ObjectQuery("select * from " & sClass))
            Return oSearcher.Get().Cast(Of ManagementBaseObject).ToList()
        End Using
    End Function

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
    Public Sub PackageIdOfThePackageJustSavedIsReturned()
        NewSite()
        SeedSiteWmi(1433, "http://127.0.0.1/ReportServer")
        SeedWmi("root/sms/site_ABC", "SMS_Package", String.Join(vbLf, {"PackageID : string key", "Name : string", "Description : string", "PkgSourceFlag : uint32", "PkgSourcePath : string",
                "Version : string", "Language : string", "ForcedDisconnectDelay : uint32", "ForcedDisconnectEnabled : boolean", "ForcedDisconnectNumRetries : uint32",
                "Manufacturer : string", "Priority : uint32", "ShareType : uint32"}) & vbLf)
        goWQLConnection = ConnectToWMI("", "", "")

        Dim sID = RunStep("CreatePackage", "Acme -ER", "Acme", 4, "C:\Acme\bin\ER\")

        Assert.Equal(Instances("root\sms\site_ABC", "SMS_Package").Single()("PackageID"), sID)
    End Sub

End Class
