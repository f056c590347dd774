''' <summary>
''' Holds the program-wide constants, shared variables and record layouts that the other modules
''' read and write directly. The log routines depend on gsLogFileName being set before the first
''' entry is written. The report and SQL record arrays stay unallocated until code sizes them.
''' </summary>
Module GlobalVariables
    ' log entry types
    Public Const L_INFO As Integer = 1
    ''' <summary>
    ''' Each type value is written as-is into the type field of a log line, and AddLine accepts any
    ''' Integer here.
    ''' </summary>
    Public Const L_WARN As Integer = 2
    Public Const L_ERR As Integer = 3
    Public gbConnectedToRP As Boolean = False
    Public gsPort As String = "1433"
    ''' <summary>
    ''' Set by GetLogFilePath or by the temp-folder fallback, then read by AddLine and CheckLogfile.
    ''' It stays empty until one of those runs.
    ''' </summary>
    Public gsLogFileName As String
    ''' <summary>
    ''' Filled by AddIntroToLogFile when the log header is written.
    ''' </summary>
    Public gsComputerName As String
    Public gsSiteCode As String

    Public gsSCCMVer As String
    Public gbSiteServer As Boolean 'is installed on the SCCM site server Should be True or False
    Public gsConnectionString As String
    ''' <summary>
    ''' Declared with no type, so it is an Object and calls made on it are late-bound.
    ''' </summary>
    Public goWQLConnection    ' Current WQL Object Connection    
    Public gsReports As New ArrayList
    Public gsServer As String
    Public gsDB As String
    Public gsSRSFolder As String
    Public gsSRSConnect As String
    Public gsParentFolder As String
    Public gsReportServerURI() As String
    Public gsSRSServerName As String
    Public gbSilent As Boolean
    Public gbUninstallReports As Boolean
    Public gbUninstallInventory As Boolean
    Public gbUninstallPkg As Boolean
    Public gsDIR As String

    ' structure for the reports file
    Public Structure Reports
        ''' <summary>
        ''' Holds one record per report. Because this is a Structure, assigning an element copies
        ''' the whole record rather than sharing it.
        ''' </summary>
        Public sName As String
        Public sCategory As String
        Public iFormat As Integer
        Public bSRS As Boolean
        Public sRDL As String
        Public bHidden As Boolean
        Public iLink As Integer
        Public sSPDeclare As String
        Public sSP As String
        Public sSPSQL As String
        Public iNumPrompts As Integer
        Public iEntryPoint As Integer
        Public iNumSQL As Integer
        Public iSQLEntryPoint As Integer
        Public sPromptText As String
        Public sMachineDetail As String
        Public sMachineSource As String
        Public sDrillThruColumns As String
        Public sDrillThruReportID As String
        Public sAllowEmpty As String
        Public sVariableName As String
        Public sGraphType As String
        Public sGraphXCol As String
        Public sGraphYCol As String
        Public sGraphXLabel As String
        Public sGraphYLabel As String
    End Structure
    'Structure for sql.dat file
    Public Structure SQL
        ''' <summary>
        ''' Holds one record per SQL entry stored in goSQL.
        ''' </summary>
        Public sName As String
        Public sDeclare As String
        Public sSQL As String
        Public sVersion As String
        Public sType As String
        Public sSchema As String
    End Structure

    ''' <summary>
    ''' Declared without bounds, so the array is Nothing until it is sized with ReDim.
    ''' </summary>
    Public gsListofReports() As Reports  'structure to store all reports
    Public gnTotalSQL As Integer        ' total sql's in SQL.dat
    Public goSQL() As SQL               'array to store all the sql information
    Public giReportCount As Integer     'total number of reports
    Public giTotalPrompts As Integer
    Public gsCategory As String
End Module
