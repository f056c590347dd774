' Holds a date and time as eight separate 16-bit parts that the XmlSerializer maps to and from the
' Report Server schema's SYSTEMTIME type. Each public property reads or writes its private backing
' field directly, with no validation, so any Short value, including zero or a negative number, is
' kept and serialized exactly as set.
Option Strict On
Option Explicit On


Namespace ReportService2010
    
    ''' <summary>
    ''' The XmlType namespace ties this class to the Report Server 2010 schema, and
    ''' DebuggerStepThrough makes the debugger step over these accessors.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.3394.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://schemas.microsoft.com/sqlserver/reporting/2010/03/01/ReportServer")>  _
    Public Class SYSTEMTIME
        
        ''' <summary>
        ''' The serializer reads and writes the public properties, not these private fields.
        ''' </summary>
        Private yearField As Short
        
        Private monthField As Short
        
        Private dayOfWeekField As Short
        
        Private dayField As Short
        
        Private hourField As Short
        
        Private minuteField As Short
        
        Private secondField As Short
        
        Private millisecondsField As Short
        
        ''' <summary>
        ''' No XmlElement attribute renames these properties, so each property name is its element
        ''' name, and renaming a property changes the XML.
        ''' </summary>
        Public Property year() As Short
            Get
                Return Me.yearField
            End Get
            Set
                Me.yearField = value
            End Set
        End Property
        
        Public Property month() As Short
            Get
                Return Me.monthField
            End Get
            Set
                Me.monthField = value
            End Set
        End Property
        
        ''' <summary>
        ''' dayOfWeek is stored separately, and nothing here keeps it in step with year, month and
        ''' day.
        ''' </summary>
        Public Property dayOfWeek() As Short
            Get
                Return Me.dayOfWeekField
            End Get
            Set
                Me.dayOfWeekField = value
            End Set
        End Property
        
        Public Property day() As Short
            Get
                Return Me.dayField
            End Get
            Set
                Me.dayField = value
            End Set
        End Property
        
        Public Property hour() As Short
            Get
                Return Me.hourField
            End Get
            Set
                Me.hourField = value
            End Set
        End Property
        
        Public Property minute() As Short
            Get
                Return Me.minuteField
            End Get
            Set
                Me.minuteField = value
            End Set
        End Property
        
        Public Property second() As Short
            Get
                Return Me.secondField
            End Get
            Set
                Me.secondField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Short allows values up to 32767, and no range is enforced for milliseconds or any other
        ''' part.
        ''' </summary>
        Public Property milliseconds() As Short
            Get
                Return Me.millisecondsField
            End Get
            Set
                Me.millisecondsField = value
            End Set
        End Property
    End Class
    
End Namespace
