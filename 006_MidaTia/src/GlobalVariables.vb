Module GlobalVariables

    ''' <summary>
    ''' This is a value type: copying an element out of gsListofReports copies it, so changes must
    ''' be made through the array index.
    ''' </summary>
    Public Structure Reports
        Dim sName As String
        Dim sCategory As String
        Dim bSRS As Boolean
        Dim sRDL As String
        Dim bHidden As Boolean
        Dim iLink As Integer
        Dim sSPDeclare As String
        Dim sSP As String
        Dim sSPSQL As String
        Dim iNumPrompts As Integer
        Dim iEntryPoint As Integer
        Dim iNumSQL As Integer
        Dim iSQLEntryPoint As Integer
        Dim sPromptText As String
        Dim sMachineDetail As String 'comma-delimited list of entity names, such as ResourceID, etc.
        Dim sMachineSource As String 'the view or SP the machine details come from
        Dim sDrillThruColumns As String 'comma-delibited list of columns in the report that will contain the list of EntityName, such as ComputerName, etc.
        Dim sDrillThruReportID As String 'the report to drill thru to 
        Dim sAllowEmpty As String 'string that determines whether the report may run without specifying a value for the enitity
        Dim sVariableName As String
        'Graph Info
        Dim sGraphType As String 'supported types are BAR and PIE
        Dim sGraphXCol As String
        Dim sGraphYCol As String 'list of Y columns delimited by commas E.G. 2,3,4
        Dim sGraphXLabel As String
        Dim sGraphYLabel As String 'list of Y column language delimited by commas E.G. 2,3,4
    End Structure

    Public Structure Prompts
        Dim sPromptName As String
        Dim sPromptSQL As String
        Dim sPromptDeclare As String
    End Structure

    Public Structure SQL
        Dim sName As String
        Dim sDeclare As String
        Dim sSQL As String
        Dim sVersion As String
        Dim sType As String 'SP/SQL 
        Dim sSchema As String
    End Structure

    ''' <summary>
    ''' Unlike the structures above, this is a class, so entries taken from gdViewNames are shared
    ''' references and edits show up in the dictionary.
    ''' </summary>
    Public Class MOFEdit
        Public Property sCategory() As String
            Get
                Return _sCategory
            End Get
            Set(ByVal value As String)
                _sCategory = value
            End Set
        End Property
        Dim _sCategory As String
        Public Property sViewName() As String
            Get
                Return _sViewName
            End Get
            Set(ByVal value As String)
                _sViewName = value
            End Set
        End Property
        Dim _sViewName As String
        Public Property bSelected() As Boolean
            Get
                Return _bSelected
            End Get
            Set(ByVal value As Boolean)
                _bSelected = value
            End Set
        End Property
        Dim _bSelected As Boolean
    End Class

    Public gsLogFileName As String
    ''' <summary>
    ''' This is declared without a type, so it is an Object holding the version string.
    ''' </summary>
    Public gsVersion = My.Application.Info.Version.ToString
    Public gsComputerName As String
    Public gsCompanyName As String
    Public gsLicenseKey As String
    Public gsLicenseKeyType As Integer
    ''' <summary>
    ''' These are the values gsLicenseKeyType is compared against.
    ''' </summary>
    Public Const ValidLicenseKey = 1
    Public Const DateExpirerLicenseKey = 2
    Public Const DateExpirerCompanyFilterLicenseKey = 3
    Public Const EvaluationMode = 4
    Public gsLicenseFile As String
    Public gbSiteServer As Boolean
    Public gbCAS As Boolean 'means we are installed on a CAS
    Public gsSiteCode As String
    Public gsDIR As String
    ''' <summary>
    ''' This WMI flag makes a query call return at once instead of waiting for all results.
    ''' </summary>
    Public Const wbemFlagReturnImmediately = &H10
    Public gbVerbose As Boolean
    Public gbTrack As Boolean = True
    Public gsExpiryDate As String
    Public gdExpiryDate As Date
    Public goWQLConnection As Object
    Public gsSCCMVer As String
    Public gsSRSReaderAccount As String = ""
    Public gbRBA As Boolean
    Public gbLinkedServer As Boolean = False
    Public gbConnectedToRP As Boolean = False
    Public gsCBFlag As String
    Public gsSQLVer As String
    Public gbEditMof As Boolean
    Public gsSMSDefMof As String
    Public gbConfigMOFExists As Boolean = True
    Public gsReports As New ArrayList 'contains the list of filenames
    Public gsListofReports() As Reports
    Public goPrompts() As Prompts
    Public giReportCount As Integer  ' <Index> the total reports upload
    Public giTotalPrompts As Integer
    Public gnTotalSQL As Integer
    Public goSQL() As SQL
    ''' <summary>
    ''' 1433 is the default SQL Server TCP port, used when no other port is set.
    ''' </summary>
    Public gsPort As String = "1433"
    Public gsCategory As String
    Public gsServer As String
    Public gsDB As String
    Public gsSRSFolder As String
    Public gbCreatePkg As Boolean
    Public gbCreateReports As Boolean
    Public gsSRSServer() As String
    Public gsReportServerURI() As String
    Public gsSRSConnect() As String
    Public gsParentFolder As String
    Public gbError As Boolean 'used to record that errors arevconfound during the run 
    Public gbServicesEdit As Boolean = False
    Public gbShareEdit As Boolean = False
    Public gbAppMOFEdit As Boolean = False
    Public gbSQLMOFEdit As Boolean = False
    Public gbLUGMOFEdit As Boolean = False
    Public gbNICMOFEdit As Boolean = False
    Public gbVolumesMOFEdit As Boolean = False
    Public gbProxyMOFEdit As Boolean = False
    Public gbMappedDriveEdit As Boolean = False
    Public gbMappedPrinterEdit As Boolean = False
    Public gbUserProgramEdit As Boolean = False
    Public gbMIRMOFEdit As Boolean = False
    Public gbSIEdit As Boolean = False
    Public gbSecurityMOFEdit As Boolean = False
    Public giValue As Integer = 0
    Public gdViewNames As New Dictionary(Of String, MOFEdit)
    Public giMOFEdits As Integer = 0
    Public gsHashCode As String
End Module
