' Holds a date and time as eight separate 16-bit parts so that XmlSerializer can read and write it
' in the report server's XML namespace named on the class. Each public property passes straight
' through to its private field with no range checks and no link between parts. A caller can
' therefore store a month of 13 or a day that does not exist in that month.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace ReportService2010
    '''<remarks/>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.3394.0"),  _
     System.SerializableAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://schemas.microsoft.com/sqlserver/reporting/2010/03/01/ReportServer")>  _
    Public Class SYSTEMTIME
        
        ''' <summary>
        ''' Short limits every part to -32768 through 32767, so a four-digit year fits, and negative
        ''' values are accepted too.
        ''' </summary>
        Private yearField As Short
        
        Private monthField As Short
        
        ''' <summary>
        ''' Stored apart from year, month and day, so nothing keeps it consistent with the date
        ''' those fields describe.
        ''' </summary>
        Private dayOfWeekField As Short
        
        Private dayField As Short
        
        Private hourField As Short
        
        Private minuteField As Short
        
        Private secondField As Short
        
        ''' <summary>
        ''' Like every other field, it is zero in a new instance, so an instance that was never set
        ''' reads as all zeros.
        ''' </summary>
        Private millisecondsField As Short
        
        '''<remarks/>
        Public Property year() As Short
            Get
                Return Me.yearField
            End Get
            Set
                ' Accepts any Short, so any validation is left to the caller.
                Me.yearField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property month() As Short
            Get
                Return Me.monthField
            End Get
            Set
                Me.monthField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property dayOfWeek() As Short
            Get
                Return Me.dayOfWeekField
            End Get
            Set
                Me.dayOfWeekField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property day() As Short
            Get
                Return Me.dayField
            End Get
            Set
                Me.dayField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property hour() As Short
            Get
                Return Me.hourField
            End Get
            Set
                ' Hour, minute and second do not affect each other, so setting minute to 75 does
                ' not carry into hour.
                Me.hourField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property minute() As Short
            Get
                Return Me.minuteField
            End Get
            Set
                Me.minuteField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property second() As Short
            Get
                Return Me.secondField
            End Get
            Set
                Me.secondField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property milliseconds() As Short
            Get
                Return Me.millisecondsField
            End Get
            Set
                ' Kept as its own part rather than as a fraction of second, so a full time needs
                ' second and milliseconds read together.
                Me.millisecondsField = value
            End Set
        End Property
    End Class
End Namespace
