' Turns a packaged report archive into in-memory report and SQL tables, registry values and MOF
' files. ReadNewXMLFileFormat first extracts the archive, then loads each .xml file from
' gsDIR\Reports\XML into one shared XmlDocument and runs four readers on it in a fixed order. The
' header reader sets gsCategory and gsHashCode, and the version, report and MOF readers then use
' gsCategory for registry keys, report entries and file names. Reports and their SQL statements
' are appended to the global arrays gsListofReports and goSQL, filtered by gsSCCMVer through
' ContinueReading. During extraction a progress handler advances a progress bar on frmMain and
' cycles its status text.
Imports System.Xml

Module XMLReaderModule
    ''' <summary>
    ''' Reused for every file, and each Load replaces its content, so the readers see only the file
    ''' just loaded.
    ''' </summary>
    Private m_xmld As Xml.XmlDocument = New Xml.XmlDocument()
    ''' <summary>
    ''' m_nodelist and m_node are shared by all readers and overwritten by each SelectNodes and For
    ''' Each, so no value carries over from one reader to the next.
    ''' </summary>
    Private m_nodelist As XmlNodeList
    Private m_node As XmlNode
    ''' <summary>
    ''' Counts extracted archive entries for UpdateText; ReadMOFEdits declares its own local iCtr,
    ''' so MOF numbering does not move this counter.
    ''' </summary>
    Private iCtr As Integer
    Sub ReadNewXMLFileFormat()
        ' Extraction failures are only logged inside UnzipReportPackage, so any .xml files already
        ' in the folder are still read afterwards.
        UnzipReportPackage()
        Dim sFile As String
        Try

            For Each sFile In IO.Directory.GetFiles(gsDIR & "\Reports\XML")
                ' GetExtension keeps the case, so only names ending in lowercase .xml are read,
                ' and a file named A.XML is skipped.
                If IO.Path.GetExtension(sFile) = ".xml" Then
                    ' A failure in one file is logged and the loop moves to the next file.
                    ' Steps already done for that file stay done.
                    Try
                        m_xmld.Load(sFile)
                        ' ReadHeader must run first because the later readers take gsCategory from
                        ' it; if a file has no Category, gsCategory keeps the previous file's
                        ' value.
                        ReadHeader()
                        ReadVersion()
                        ReadReports()
                        ReadMOFEdits()
                    Catch ex As Exception
                        AddLine("Error reading " & sFile & ": " & ex.Message, CRITICAL)
                    End Try
                End If
            Next

        Catch ex As Exception
            ' Reached when the folder itself can't be listed, for example when gsDIR\Reports\XML
            ' doesn't exist; then no file is read.
            MsgBox(ex.Message)
        End Try

    End Sub

    Private Sub ReadHeader()
        Try
            m_node = m_xmld.GetElementsByTagName("SQL")(0)
        Catch  'this node is the older one, so not an issue
        End Try

        Try
            ' Indexing an empty node list yields Nothing rather than throwing, so the exception
            ' comes from reading InnerText, and the catch leaves the global as it was.
            m_node = m_xmld.GetElementsByTagName("Category")(0)
            gsCategory = m_node.InnerText
            AddLine("XML Category: " & gsCategory, BASIC)
        Catch
        End Try

        Try
            m_node = m_xmld.GetElementsByTagName("Hash")(0)
            gsHashCode = m_node.InnerText
        Catch
        End Try

    End Sub
    ''' <summary>
    ''' Records each /EWR/Info/Version node under HKLM\Software\Ralrato\MidaTia\&lt;category&gt;.
    ''' Writing to HKLM needs administrative rights; without them the open fails and the error is
    ''' only logged.
    ''' </summary>
    Private Sub ReadVersion()
        Dim sTemp As String
        Dim objSubKey As Microsoft.Win32.RegistryKey = Nothing
        Try
            ' Every Version node writes the same values to the same key, so with several nodes the
            ' last one's values remain.
            m_nodelist = m_xmld.SelectNodes("/EWR/Info/Version")
            For Each m_node In m_nodelist
                sTemp = m_node.Item("Major").InnerText
                sTemp = sTemp & "." & m_node.Item("Minor").InnerText
                AddLine("XML File Version: " & sTemp, BASIC)
                'WRITE THE REGISTRY FOR THIS CATEGORY
                objSubKey = My.Computer.Registry.LocalMachine.OpenSubKey("Software", True)
                ' CreateSubKey builds every missing level of the path in one call, so the category
                ' key exists before it is reopened for writing.
                objSubKey.CreateSubKey("Ralrato\MidaTia\" & gsCategory)
                objSubKey.Close()
                ' Reopened with write access because SetValue needs a writable key.
                objSubKey = My.Computer.Registry.LocalMachine.OpenSubKey("Software\Ralrato\MidaTia\" & gsCategory, True)
                objSubKey.SetValue("XML_Version", sTemp)
                sTemp = m_node.Item("Date").InnerText
                AddLine("XML File Last Date Edited: " & sTemp, BASIC)
                objSubKey.SetValue("XML_DateEdited", sTemp)
                sTemp = m_node.Item("Editor").InnerText
                AddLine("XML File Last Editor: " & sTemp, BASIC)
                objSubKey.SetValue("XML_Editor", sTemp)
                objSubKey.SetValue("Install Date", Now.ToString)
                objSubKey.Close()
            Next
        Catch ex As Exception
            AddLine("Error in Read Version (XML): " & ex.Message, 2)
            ' Closing here too means a failure between opening the key and writing to it doesn't
            ' leave the key open.
            If objSubKey IsNot Nothing Then objSubKey.Close()
        End Try
    End Sub
    Private Sub ReadReports()
        'Read Reports
        Dim nNumSQL As Integer
        Dim bEntryPoint As Boolean
        Dim sTemp As String
        Try
            ' A missing child element other than SQLDeclare makes Item return Nothing and throw.
            ' That ends reading of this report and every later one in the file, since the catch
            ' sits outside the loop.
            m_nodelist = m_xmld.SelectNodes("/EWR/Reports/Report")
            For Each m_node In m_nodelist
                sTemp = m_node.Item("RDL_Version1").InnerText
                ' The first RDL version tag decides whether the report is kept at all; see
                ' ContinueReading for which tags pass.
                If ContinueReading(sTemp) Then
                    giReportCount += 1
                    ' The count is raised before the resize, so the new report lands in the last
                    ' slot, at index giReportCount.
                    ReDim Preserve gsListofReports(giReportCount)
                    sTemp = m_node.Item("Name").InnerText
                    gsListofReports(giReportCount).sName = sTemp
                    'GET THE RDL
                    nNumSQL = m_node.Item("NumRDL").InnerText
                    ' nNumSQL briefly holds the RDL count here, and non-numeric text throws on
                    ' conversion. The loop takes the file name of the first matching RDL_Version,
                    ' and unlike ContinueReading, Both matches any gsSCCMVer here; if nothing
                    ' matches, sRDL stays unset.
                    For i = 1 To nNumSQL
                        sTemp = "RDL_Version" & i.ToString
                        sTemp = m_node.Item(sTemp).InnerText
                        If sTemp = gsSCCMVer Or sTemp = "Both" Or (sTemp = "CM12R2" And gsSCCMVer = "CM16") Then
                            sTemp = "RDL_FileName" & i.ToString
                            gsListofReports(giReportCount).sRDL = m_node.Item(sTemp).InnerText
                            Exit For
                        End If
                    Next
                    sTemp = m_node.Item("Hidden").InnerText
                    ' The text is converted to Boolean, so it must read True, False or a number;
                    ' anything else throws.
                    gsListofReports(giReportCount).bHidden = sTemp
                    sTemp = m_node.Item("Link").InnerText
                    ' Non-numeric Link text is ignored, leaving iLink unset for this report.
                    If IsNumeric(sTemp) Then
                        gsListofReports(giReportCount).iLink = sTemp
                    End If
                    gsListofReports(giReportCount).sCategory = gsCategory

                    'GET THE SQL
                    sTemp = m_node.Item("NumSQL").InnerText
                    nNumSQL = sTemp
                    ' iNumSQL starts at the declared count and drops by one for each skipped
                    ' statement, so it ends as the number kept.
                    gsListofReports(giReportCount).iNumSQL = nNumSQL
                    ' The statements kept for one report are appended in a row, so
                    ' goSQL(iSQLEntryPoint) through goSQL(iSQLEntryPoint + iNumSQL - 1) belong to
                    ' it. Example: with gsSCCMVer CM12, gnTotalSQL 10 and versions CM12, CM07,
                    ' CM12, the first and third land at 11 and 12, the entry point is 11 and
                    ' iNumSQL ends at 2. If none is kept, iSQLEntryPoint is not set.
                    bEntryPoint = True
                    'loop each SQL
                    For i = 1 To nNumSQL
                        sTemp = "SQLVersion" & i.ToString
                        sTemp = m_node.Item(sTemp).InnerText
                        If ContinueReading(sTemp) Then
                            gnTotalSQL += 1
                            If bEntryPoint Then
                                gsListofReports(giReportCount).iSQLEntryPoint = gnTotalSQL
                                bEntryPoint = False
                            End If

                            ReDim Preserve goSQL(gnTotalSQL)
                            sTemp = "SQLName" & i.ToString
                            goSQL(gnTotalSQL).sName = m_node.Item(sTemp).InnerText
                            ' SQLDeclare is optional: a missing element throws only inside this
                            ' inner Try and leaves sDeclare unset, while the other SQL fields are
                            ' required.
                            Try
                                sTemp = "SQLDeclare" & i.ToString
                                goSQL(gnTotalSQL).sDeclare = m_node.Item(sTemp).InnerText
                            Catch

                            End Try
                            sTemp = "SQL" & i.ToString
                            ' The element text goes through Decrypt, and sSQL holds the result
                            ' rather than the raw text.
                            goSQL(gnTotalSQL).sSQL = Decrypt(m_node.Item(sTemp).InnerText)
                            sTemp = "SQLType" & i.ToString
                            goSQL(gnTotalSQL).sType = m_node.Item(sTemp).InnerText
                        Else
                            gsListofReports(giReportCount).iNumSQL = gsListofReports(giReportCount).iNumSQL - 1
                            If gbVerbose Then
                                AddLine("Removed icount: " & gsListofReports(giReportCount).sName, BASIC)
                            End If

                        End If

                    Next
                End If
            Next
        Catch ex As Exception
            AddLine("Error in ReadReports: " & ex.Message, CRITICAL)
        End Try

    End Sub
    ''' <summary>
    ''' An exact match with gsSCCMVer passes, Both passes only for CM07 and CM12, and under CM16 the
    ''' tag CM12R2 also passes. Example: with CM16, the tags CM16 and CM12R2 return True while Both
    ''' and CM12 return False; with CM12, CM12R2 returns False.
    ''' </summary>
    Private Function ContinueReading(ByVal sTemp As String) As Boolean
        'this function will compare with the globalvariable to see if the version supports it
        If gsSCCMVer = sTemp Then Return True
        If sTemp = "Both" Then
            If gsSCCMVer = "CM07" Or gsSCCMVer = "CM12" Then
                Return True
            Else
                Return False
            End If
        End If
        If gsSCCMVer = "CM16" Then
            If sTemp = "CM12R2" Then
                Return True
            Else
                Return False
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Works inside gsDIR\Reports\XML: it removes ER.zip and .xml files, renames .eis files to
    ''' ER.zip and extracts that archive into the same folder. Both loops walk the one listing taken
    ''' before the deletions, and a second .eis file can't be renamed once ER.zip exists, so the
    ''' exception skips extraction.
    ''' </summary>
    Private Sub Unzip()

        Dim di As New IO.DirectoryInfo(gsDIR & "\Reports\XML")
        Dim aryFi As IO.FileInfo() = di.GetFiles
        Dim fi As IO.FileInfo
        Dim sFileName As String = gsDIR & "\Reports\XML\ER.zip"
        Dim sDirectory As String = gsDIR & "\Reports\XML"
        Try
            For Each fi In aryFi
                AddLine("File: " & fi.FullName, BASIC)
                If fi.FullName.IndexOf("ER.zip") > 0 Then
                    My.Computer.FileSystem.DeleteFile(fi.FullName)
                    AddLine("Deleted (zip): " & fi.FullName, BASIC)
                End If
                If fi.FullName.ToUpper.IndexOf(".XML") > 0 Then
                    My.Computer.FileSystem.DeleteFile(fi.FullName)
                    AddLine("Deleted (xml): " & fi.FullName, BASIC)
                End If
            Next
            For Each fi In aryFi
                If fi.Extension = ".eis" Then
                    My.Computer.FileSystem.RenameFile(fi.FullName, "ER.zip")
                End If
            Next
            System.IO.Compression.ZipFile.ExtractToDirectory(sFileName, sDirectory)
            AddLine("Direct: " & gsDIR & "\Reports\XML", BASIC)
            AddLine("Unzipped correctly", BASIC)
        Catch ex As Exception
            AddLine("Error in Unzip; " & ex.Message, CRITICAL)
        End Try
        fi = Nothing

    End Sub
    'Now used!
    Private Sub UpdateText()
        ' Called once per extracted entry. The text changes at counts 1 and 2 and at each even
        ' count up to 52, where the counter resets; other counts keep the last text. Example: the
        ' 3rd entry still shows Applications and Packages, and the 53rd shows Adobe again.
        iCtr += 1
        Select Case iCtr
            Case 1 : frmMain.txtText.Text = "Adobe"
            Case 2 : frmMain.txtText.Text = "Applications and Packages"
            Case 4 : frmMain.txtText.Text = "Computer"
            Case 6 : frmMain.txtText.Text = "Computer Details"
            Case 8 : frmMain.txtText.Text = "ConfigMgr Site"
            Case 10 : frmMain.txtText.Text = "Dashboard"
            Case 12 : frmMain.txtText.Text = "Endpoint Protection"
            Case 14 : frmMain.txtText.Text = "ER Base Reports"
            Case 16 : frmMain.txtText.Text = "Local Accounts and Groups"
            Case 18 : frmMain.txtText.Text = "Mapped Drives"
            Case 20 : frmMain.txtText.Text = "Mapped Printers"
            Case 22 : frmMain.txtText.Text = "Microsoft Office"
            Case 24 : frmMain.txtText.Text = "Mobile Device"
            Case 26 : frmMain.txtText.Text = "Monitor Information Reporting"
            Case 28 : frmMain.txtText.Text = "Network Interface Controllers"
            Case 30 : frmMain.txtText.Text = "Proxy"
            Case 32 : frmMain.txtText.Text = "Roles and Features"
            Case 34 : frmMain.txtText.Text = "Security"
            Case 36 : frmMain.txtText.Text = "Services"
            Case 38 : frmMain.txtText.Text = "Share"
            Case 40 : frmMain.txtText.Text = "Software Inventory"
            Case 42 : frmMain.txtText.Text = "Software Updates"
            Case 44 : frmMain.txtText.Text = "SQL Server"
            Case 46 : frmMain.txtText.Text = "System Enclosure"
            Case 48 : frmMain.txtText.Text = "User Programs"
            Case 50 : frmMain.txtText.Text = "Volumes"
            Case 52 : frmMain.txtText.Text = "XML" : iCtr = 0
        End Select
        ' Refresh repaints the controls at once, so the new text shows while ExtractAll is still
        ' running.
        frmMain.Label16.Refresh()
        frmMain.PictureBox8.Refresh()
        frmMain.txtText.Refresh()
    End Sub
    Public Sub UnzipReportPackage()
        Dim di As New IO.DirectoryInfo(gsDIR & "\Reports")
        Dim aryFi As IO.FileInfo() = di.GetFiles
        Dim fi As IO.FileInfo
        AddLine("Unzipping", BASIC)
        Try
            For Each fi In aryFi
                ' An old ER.zip is deleted first because RenameFile throws when the target name
                ' already exists.
                If fi.Name = "ER.zip" Then
                    My.Computer.FileSystem.DeleteFile(fi.FullName)
                    AddLine("ER.zip file already existed and has been deleted", BASIC)
                End If
            Next
            ' RenameFile takes a bare name, so the .eis file becomes ER.zip in the same folder;
            ' with several .eis files only the first rename can succeed, and the exception skips
            ' extraction.
            For Each fi In aryFi
                If fi.Extension = ".eis" Then
                    My.Computer.FileSystem.RenameFile(fi.FullName, "ER.zip")
                End If
            Next
            AddLine("File renamed successfully", BASIC)
            Using zip As New Ionic.Zip.ZipFile(gsDIR & "\Reports\ER.zip")
                AddHandler zip.ExtractProgress, New EventHandler(Of Ionic.Zip.ExtractProgressEventArgs)(AddressOf ExtractionProgress)
                ' The maximum is the entry count, and ExtractionProgress adds one per finished
                ' entry, so the bar fills as the last entry completes.
                frmMain.prgExtract.Maximum = zip.Entries.Count
                frmMain.prgExtract.Step = 1
                zip.Password = "ZIP_PASSWORD_PLACEHOLDER"
                ' Extracts under gsDIR itself, not gsDIR\Reports, and DoNotOverwrite keeps any
                ' file already present instead of replacing it with the archive's copy.
                zip.ExtractAll(gsDIR, Ionic.Zip.ExtractExistingFileAction.DoNotOverwrite)
            End Using
            AddLine("File: " & gsDIR & "\ER.zip", BASIC)
            AddLine("Unzipping successful", BASIC)

        Catch ex As Exception
            AddLine("Error in Unzip: " & ex.Message, CRITICAL)
        End Try
    End Sub

    Private Sub ExtractionProgress(sender As Object, e As Ionic.Zip.ExtractProgressEventArgs)
        ' The library raises this event for several stages of each entry, and only the
        ' after-extract stage counts, so the bar and text advance once per entry.
        If e.EventType = Ionic.Zip.ZipProgressEventType.Extracting_AfterExtractEntry Then
            frmMain.prgExtract.Increment(1)
            UpdateText()
        End If
    End Sub

    Private Sub ReadMOFEdits()
        'read the number of MOF Edits
        Dim sTemp As String = ""
        Dim iCtr As Integer
        Dim nNumMOF As Integer
        Dim sPath As String

        Try
            ' The MOF folder is made here, before the first file is written into it.
            IO.Directory.CreateDirectory(gsDIR & "\MOF")
            ' Only the first ConfigurationMof node's NumEdits is read before the loop exits; if
            ' there is no such node, sTemp stays empty and nothing is written.
            m_nodelist = m_xmld.SelectNodes("/EWR/ConfigurationMof")
            For Each m_node In m_nodelist
                sTemp = m_node.Item("NumEdits").InnerText
                AddLine("Number of Config Mof edits: " & sTemp, BASIC)
                Exit For
            Next
            If sTemp <> "" Then
                AddLine("Writing Config Mof", BASIC)
                ' A non-numeric count throws and lands in the catch below, which logs it as if
                ' there were no edit.
                nNumMOF = sTemp
                For iCtr = 1 To nNumMOF
                    sPath = gsDIR & "\MOF\" & gsCategory & "Config" & iCtr.ToString & ".mof"
                    ' GetFullPath resolves .. segments coming from gsCategory before the check.
                    ' Example: a category of ..\x gives gsDIR\MOF\..\xConfig1.mof, which resolves
                    ' to gsDIR\xConfig1.mof and is skipped.
                    If Not IsInsideFolder(sPath, gsDIR & "\MOF") Then
                        AddLine("Skipped MOF path outside the MOF folder: " & sPath, CRITICAL)
                        Continue For
                    End If
                    ' Every node with this number writes to the same path, so if several share it,
                    ' the last one's text remains.
                    m_nodelist = m_xmld.SelectNodes("/EWR/ConfigurationMof/Mof" & iCtr.ToString)
                    For Each m_node In m_nodelist
                        sTemp = m_node.InnerText
                        ' StreamWriter replaces an existing file.
                        Dim objwriter As New System.IO.StreamWriter(sPath)
                        objwriter.WriteLine(sTemp)
                        objwriter.Close()
                    Next
                Next
            End If
        Catch ex As Exception
            AddLine("There was no Configuration MOF edit", BASIC)
        End Try

        ' Cleared so that the configuration section's count can't be taken as the smsdef count.
        sTemp = ""

        Try
            'read number of computer Edits
            m_nodelist = m_xmld.SelectNodes("/EWR/smsdefMof")
            For Each m_node In m_nodelist
                sTemp = m_node.Item("NumEdits").InnerText
                AddLine("Number of SMSDef edits: " & sTemp, BASIC)
                Exit For
            Next
            If sTemp <> "" Then
                AddLine("Writing SMSDef Mof", BASIC)
                nNumMOF = sTemp
                For iCtr = 1 To nNumMOF
                    ' These names lack Config, so they don't collide with configuration MOF files
                    ' of the same category and number.
                    sPath = gsDIR & "\MOF\" & gsCategory & iCtr.ToString & ".mof"
                    If Not IsInsideFolder(sPath, gsDIR & "\MOF") Then
                        AddLine("Skipped MOF path outside the MOF folder: " & sPath, CRITICAL)
                        Continue For
                    End If
                    m_nodelist = m_xmld.SelectNodes("/EWR/smsdefMof/Mof" & iCtr.ToString)
                    For Each m_node In m_nodelist
                        'save the information into the arrays
                        giMOFEdits += 1
                        ' giMOFEdits is raised first, so each view gets the next number as its
                        ' key; a missing ViewName throws and ends the smsdef section.
                        gdViewNames.Add(giMOFEdits, New MOFEdit() With {.sCategory = gsCategory, .sViewName = m_node.Item("ViewName").InnerText, .bSelected = False})

                        ' Reassigning m_nodelist doesn't disturb the enclosing For Each, which
                        ' already holds its own enumerator over the Mof node list.
                        m_nodelist = m_xmld.SelectNodes("/EWR/smsdefMof/Mof" & iCtr.ToString & "/MOF_Edit")
                        ' The file is begun afresh for this item and each MOF_Edit is appended to
                        ' it, so every edit's text remains, in document order.
                        IO.File.Delete(sPath)
                        For Each oEdit As Object In m_nodelist
                            sTemp = oEdit.InnerText
                            Dim oWriter As New System.IO.StreamWriter(sPath, True)
                            oWriter.WriteLine(sTemp)
                            oWriter.Close()
                        Next
                    Next
                Next
            End If
        Catch ex As Exception
            AddLine("There was no smsdef MOF edit: " & ex.Message, BASIC)
        End Try

    End Sub

    Private Function IsInsideFolder(ByVal sPath As String, ByVal sFolder As String) As Boolean
        ' The trailing separator makes the check compare whole folder names, so gsDIR\MOF2\a.mof
        ' doesn't start with gsDIR\MOF\ and is rejected. Case is ignored, as it is in Windows
        ' paths.
        Dim sBase As String = IO.Path.GetFullPath(sFolder).TrimEnd(IO.Path.DirectorySeparatorChar) & IO.Path.DirectorySeparatorChar
        Return IO.Path.GetFullPath(sPath).StartsWith(sBase, StringComparison.OrdinalIgnoreCase)
    End Function

End Module
