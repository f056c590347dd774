Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports Xunit

<Collection("MidaTia")>
Public Class WizardTests

    Private Shared Sub Click(oForm As Form, sHandler As String)
        oForm.GetType().GetMethod(sHandler, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(oForm, {oForm, EventArgs.Empty})
    End Sub

    <Fact>
    Public Sub LogFolderOfTheClientThatCannotBeWrittenGivesWayToTheTempFolder()
        Dim sDir = NewSite()
        Const sKey = "SOFTWARE\Microsoft\SMS\Client\Configuration\Client Properties"
        Dim oOld = Registry.LocalMachine.OpenSubKey(sKey)?.GetValue("Local SMS Path")
        Registry.LocalMachine.CreateSubKey(sKey).SetValue("Local SMS Path", sDir & "\ccm\")
        Try
            GetLogFilePath()
            AddLine("Logged")

            Assert.Equal(Path.Combine(Path.GetTempPath(), "MidaTia.log"), gsLogFileName.Replace("\", "/"))
        Finally
            If oOld Is Nothing Then Registry.LocalMachine.DeleteSubKeyTree(sKey, False) Else Registry.LocalMachine.CreateSubKey(sKey).SetValue("Local SMS Path", oOld)
        End Try
    End Sub

    <Fact>
    Public Sub LicenceFileWithInvalidKeyIsRefusedAndNothingPastItRuns()
        Dim sDir = NewSite()
        gsSiteCode = Nothing
        gsLicenseFile = Path.Combine(sDir, "MidaTia.LIC")
        File.WriteAllText(gsLicenseFile, "Company: Acme" & vbCrLf & "LicenseKey: ABCDE-FGHIJ-KLMNO-PQRST-UVWXY")

        Assert.False(ReadLicenseFile())

        Dim sLog = Log()
        Assert.Contains("Error in CheckLK", sLog)
        Assert.Contains("License Key File is incorrect", sLog)
        Assert.DoesNotContain("is valid", sLog)
        Assert.DoesNotContain("sTemp:", sLog)
        Assert.Null(gsSiteCode)
        Assert.Equal({"MidaTia Setup"}, DisplayFixture.Boxes)
    End Sub

    <Fact>
    Public Sub PackageIsUnzippedAndReadIntoReportsSqlAndMofEdits()
        Dim sDir = NewSite()
        Dim sCat = "Cat" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim sSql = Convert.ToBase64String(New Byte(15) {})
        Dim sXml = "<EWR><Category>" & sCat & "</Category><Info><Version><Major>4</Major><Minor>2</Minor><Date>2020-01-01</Date><Editor>T</Editor></Version></Info>" &
            "<Reports><Report><Name>Summary</Name><NumRDL>2</NumRDL><RDL_Version1>CM12</RDL_Version1><RDL_FileName1>Summary12</RDL_FileName1>" &
            "<RDL_Version2>Both</RDL_Version2><RDL_FileName2>SummaryBoth</RDL_FileName2><Hidden>False</Hidden><Link>2</Link><NumSQL>2</NumSQL>" &
            "<SQLVersion1>CM16</SQLVersion1><SQLName1>sp_Skipped</SQLName1><SQL1>" & sSql & "</SQL1><SQLType1>P</SQLType1>" &
            "<SQLVersion2>Both</SQLVersion2><SQLName2>sp_Summary</SQLName2><SQLDeclare2>@PC varchar(50)</SQLDeclare2><SQL2>" & sSql & "</SQL2><SQLType2>P</SQLType2>" &
            "</Report></Reports>" &
            "<ConfigurationMof><NumEdits>1</NumEdits><Mof1>class ESP_Test_Config {};</Mof1></ConfigurationMof>" &
            "<smsdefMof><NumEdits>1</NumEdits><Mof1><ViewName>v_GS_ESP_Test0</ViewName><MOF_Edit>class ESP_Test {};</MOF_Edit><MOF_Edit>class ESP_Test2 {};</MOF_Edit></Mof1></smsdefMof></EWR>"
        MakePackage(sDir, "Reports/XML/" & sCat & ".xml", sXml)
        gsSCCMVer = "CM12"

        ReadNewXMLFileFormat()

        Assert.Equal(1, giReportCount)
        With gsListofReports(1)
            Assert.Equal({"Summary", "Summary12", sCat}, { .sName, .sRDL, .sCategory})
            Assert.Equal({1, 1, 2}, { .iSQLEntryPoint, .iNumSQL, .iLink})
        End With
        Assert.Equal(1, gnTotalSQL)
        With goSQL(1)
            Assert.Equal({"sp_Summary", "@PC varchar(50)", "P", Decrypt(sSql)}, { .sName, .sDeclare, .sType, .sSQL})
        End With
        Assert.Equal(sCat, gdViewNames("1").sCategory)
        Assert.Equal("v_GS_ESP_Test0", gdViewNames("1").sViewName)
        Assert.Equal("class ESP_Test_Config {};", File.ReadAllText(Path.Combine(sDir, "MOF", sCat & "Config1.mof")).Trim())
        Assert.Equal("class ESP_Test {};" & vbLf & "class ESP_Test2 {};", File.ReadAllText(Path.Combine(sDir, "MOF", sCat & "1.mof")).Replace(vbCr, "").Trim())
        Assert.Equal("4.2", Registry.LocalMachine.OpenSubKey("Software\Ralrato\MidaTia\" & sCat).GetValue("XML_Version"))
    End Sub

    <Fact>
    Public Sub DomainBrowseThatCannotReachADomainSaysSoAndCloses()
        NewSite()
        Using oForm As New frmAD
            Assert.Equal(Windows.Forms.DialogResult.Abort, oForm.ShowDialog())
        End Using
        Assert.Equal({"Error Encountered During Domain Tree Load"}, DisplayFixture.Boxes)
    End Sub

    <Fact>
    Public Sub DomainBrowseOkWithNothingSelectedLeavesTheReaderAccount()
        NewSite()
        gsSRSReaderAccount = "SITE\Report Readers"
        Using oForm As New frmAD
            Click(oForm, "btnOK_Click")
        End Using
        Assert.Equal("SITE\Report Readers", gsSRSReaderAccount)
    End Sub

    <Fact>
    Public Sub OptionsPageOnCM07StaysWhileTheMofIsNoSmsDefAndKeepsTheVersion()
        Dim sDir = NewSite()
        Directory.CreateDirectory(Path.Combine(sDir, "Reports", "XML"))
        gsSCCMVer = "CM07"
        Using oForm As New frmMain
            oForm.Show()
            oForm.txtSrsReader.Text = "SITE\Report Readers"
            oForm.chkCreateReports.Checked = True
            oForm.txtMOF.Text = Path.Combine(sDir, "configuration.mof")

            Click(oForm, "cmdNext2_Click")
            Assert.Equal({"MidaTia"}, DisplayFixture.Boxes)
            Assert.False(oForm.pnl3.Visible)

            oForm.chkEditMof.Checked = False
            Click(oForm, "cmdNext2_Click")
            Assert.True(oForm.pnl3.Visible)
            Assert.Equal("CM07", gsSCCMVer)
        End Using
    End Sub

    <Fact>
    Public Sub ReportServerPageTakesAFolderWithoutSlashAndTheTreeComesBackChecked()
        NewSite()
        gsListofReports = {Nothing, New Reports With {.sName = "Summary", .sCategory = "Volumes"}}
        giReportCount = 1
        Using oForm As New frmMain
            oForm.lstSrsConnect.Items.Add("http://127.0.0.1/ReportServer", True)
            oForm.txtSrsFolder.Text = "Reports"

            Click(oForm, "cmdNext3_Click")
            Assert.Equal({"", "Reports"}, {gsSRSFolder, gsParentFolder})

            Click(oForm, "cmdBack4_Click")
            Click(oForm, "cmdNext3_Click")
            Dim oNode = oForm.tvReports.Nodes.Cast(Of TreeNode).Single()
            Assert.Equal({True, True}, {oNode.Checked, oNode.Nodes(0).Checked})
        End Using
    End Sub

End Class
