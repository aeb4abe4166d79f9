' Stand-in for Windows' event-log reader (System.Diagnostics.Eventing.Reader on wevtapi.dll), which
' Mono's runtime does not have: only the types and members Form1 calls, reading .evtx files through
' Debian's libevtx (package libevtx1). Compiled into the exe, where these types take precedence over
' System.Core's reference types of the same names.
Imports System.Globalization
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Text.RegularExpressions

Namespace Global.System.Diagnostics.Eventing.Reader
    Public Enum PathType
        LogName = 1
        FilePath = 2
    End Enum

    Public Class EventLogNotFoundException
        Inherits Exception

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

    ''' <summary>
    ''' Form1 passes file paths with a query that selects every event, and every event of the file
    ''' is what the reader returns: no other query is read.
    ''' </summary>
    Public Class EventLogQuery
        Friend ReadOnly Path As String
        Public Property ReverseDirection As Boolean

        Public Sub New(path As String, pathType As PathType, query As String)
            ' The path is a Windows path: each "\" is read as "/" to reach this machine's file.
            Me.Path = path.Replace("\", "/")
        End Sub
    End Class

    ''' <summary>
    ''' Reads the records of the query's file with libevtx when it is created, and closes the file
    ''' again; ReadEvent then hands them out one by one.
    ''' </summary>
    Public Class EventLogReader
        Implements IDisposable

        Private Const LibEvtx As String = "libevtx.so.1"
        ' The XML of every record, in the order ReadEvent returns them.
        Private ReadOnly RecordsXml As New List(Of String)
        Private NextRecord As Integer = 0

        <DllImport(LibEvtx)>
        Private Shared Function libevtx_file_initialize(ByRef file As IntPtr, ByRef [error] As IntPtr) As Integer
        End Function
        <DllImport(LibEvtx)>
        Private Shared Function libevtx_file_open(file As IntPtr, filename As String, accessFlags As Integer, ByRef [error] As IntPtr) As Integer
        End Function
        <DllImport(LibEvtx)>
        Private Shared Function libevtx_file_get_number_of_records(file As IntPtr, ByRef numberOfRecords As Integer, ByRef [error] As IntPtr) As Integer
        End Function
        <DllImport(LibEvtx)>
        Private Shared Function libevtx_file_get_record_by_index(file As IntPtr, recordIndex As Integer, ByRef record As IntPtr, ByRef [error] As IntPtr) As Integer
        End Function
        <DllImport(LibEvtx)>
        Private Shared Function libevtx_record_get_utf8_xml_string_size(record As IntPtr, ByRef stringSize As UIntPtr, ByRef [error] As IntPtr) As Integer
        End Function
        <DllImport(LibEvtx)>
        Private Shared Function libevtx_record_get_utf8_xml_string(record As IntPtr, utf8String As Byte(), stringSize As UIntPtr, ByRef [error] As IntPtr) As Integer
        End Function
        <DllImport(LibEvtx)>
        Private Shared Function libevtx_record_free(ByRef record As IntPtr, ByRef [error] As IntPtr) As Integer
        End Function
        <DllImport(LibEvtx)>
        Private Shared Function libevtx_file_close(file As IntPtr, ByRef [error] As IntPtr) As Integer
        End Function
        <DllImport(LibEvtx)>
        Private Shared Function libevtx_file_free(ByRef file As IntPtr, ByRef [error] As IntPtr) As Integer
        End Function
        <DllImport(LibEvtx)>
        Private Shared Function libevtx_error_sprint([error] As IntPtr, text As StringBuilder, size As UIntPtr) As Integer
        End Function
        <DllImport(LibEvtx)>
        Private Shared Sub libevtx_error_free(ByRef [error] As IntPtr)
        End Sub

        Public Sub New(eventQuery As EventLogQuery)
            If Not File.Exists(eventQuery.Path) Then
                Throw New EventLogNotFoundException("The system cannot find the file specified: " & eventQuery.Path)
            End If

            Dim LogFile As IntPtr = IntPtr.Zero
            Dim ErrorHandle As IntPtr = IntPtr.Zero
            Check(libevtx_file_initialize(LogFile, ErrorHandle), ErrorHandle)
            Try
                Check(libevtx_file_open(LogFile, eventQuery.Path, 1, ErrorHandle), ErrorHandle)
                Dim RecordCount As Integer = 0
                Check(libevtx_file_get_number_of_records(LogFile, RecordCount, ErrorHandle), ErrorHandle)

                For RecordIndex As Integer = 0 To RecordCount - 1
                    Dim Record As IntPtr = IntPtr.Zero
                    Check(libevtx_file_get_record_by_index(LogFile, RecordIndex, Record, ErrorHandle), ErrorHandle)
                    Try
                        ' The size counts the closing NUL, which the text leaves out.
                        Dim Size As UIntPtr = UIntPtr.Zero
                        Check(libevtx_record_get_utf8_xml_string_size(Record, Size, ErrorHandle), ErrorHandle)
                        Dim Utf8Xml(CInt(Size.ToUInt32) - 1) As Byte
                        Check(libevtx_record_get_utf8_xml_string(Record, Utf8Xml, Size, ErrorHandle), ErrorHandle)
                        RecordsXml.Add(Encoding.UTF8.GetString(Utf8Xml, 0, Utf8Xml.Length - 1))
                    Finally
                        libevtx_record_free(Record, ErrorHandle)
                    End Try
                Next
                libevtx_file_close(LogFile, ErrorHandle)
            Finally
                libevtx_file_free(LogFile, ErrorHandle)
            End Try

            ' The records come in file order, oldest first; Windows' reverse direction is newest first.
            If eventQuery.ReverseDirection Then
                RecordsXml.Reverse()
            End If
        End Sub

        ''' <summary>
        ''' A failed libevtx call returns -1: its error text becomes the exception's message.
        ''' </summary>
        Private Shared Sub Check(result As Integer, ByRef errorHandle As IntPtr)
            If result = -1 Then
                Dim ErrorText As New StringBuilder(4096)
                libevtx_error_sprint(errorHandle, ErrorText, New UIntPtr(CUInt(ErrorText.Capacity)))
                libevtx_error_free(errorHandle)
                Throw New IOException(ErrorText.ToString.Trim)
            End If
        End Sub

        ''' <summary>
        ''' Returns the next event, and Nothing after the last.
        ''' </summary>
        Public Function ReadEvent() As EventRecord
            If NextRecord = RecordsXml.Count Then
                Return Nothing
            End If

            NextRecord += 1
            Return New EventRecord(RecordsXml(NextRecord - 1))
        End Function

        ''' <summary>
        ''' The file is closed once it is read: Dispose lets go of the records' XML the reader holds.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            RecordsXml.Clear()
            NextRecord = 0
        End Sub
    End Class

    Public Class EventProperty
        Public ReadOnly Property Value As Object

        Friend Sub New(value As Object)
            Me.Value = value
        End Sub
    End Class

    ''' <summary>
    ''' One event, each member read from the XML that libevtx renders for its record.
    ''' </summary>
    Public Class EventRecord
        Private ReadOnly RecordXml As String
        ' The elements that hold the event's own values, in order.
        Private ReadOnly Fields As List(Of XElement)

        Public ReadOnly Property Id As Integer
        Public ReadOnly Property Level As Byte?
        Public ReadOnly Property TimeCreated As Date?
        Public ReadOnly Property ProviderName As String
        Public ReadOnly Property MachineName As String
        Public ReadOnly Property LogName As String
        Public ReadOnly Property Properties As IList(Of EventProperty)
        Public ReadOnly Property KeywordsDisplayNames As IEnumerable(Of String)
        ' Publishers' metadata, which names the tasks, is not on this machine.
        Public ReadOnly Property TaskDisplayName As String = Nothing

        Friend Sub New(recordXml As String)
            Me.RecordXml = recordXml
            Dim Root As XElement = XElement.Parse(recordXml)
            Dim Ns As XNamespace = Root.Name.Namespace
            Dim Header As XElement = Root.Element(Ns + "System")

            Id = CInt(Header.Element(Ns + "EventID").Value)
            If Header.Element(Ns + "Level") IsNot Nothing Then
                Level = CByte(Header.Element(Ns + "Level").Value)
            End If
            If Header.Element(Ns + "TimeCreated") IsNot Nothing Then
                TimeCreated = Date.Parse(Header.Element(Ns + "TimeCreated").Attribute("SystemTime").Value, CultureInfo.InvariantCulture, DateTimeStyles.RoundtripKind).ToLocalTime()
            End If
            ProviderName = Header.Element(Ns + "Provider")?.Attribute("Name")?.Value
            MachineName = Header.Element(Ns + "Computer")?.Value
            LogName = Header.Element(Ns + "Channel")?.Value

            ' The values are the Data elements of EventData or, for an event with UserData
            ' instead, each leaf element under it.
            If Root.Element(Ns + "UserData") IsNot Nothing Then
                Fields = Root.Element(Ns + "UserData").Descendants().Where(Function(Field) Not Field.HasElements).ToList()
            Else
                Fields = Root.Elements(Ns + "EventData").Elements(Ns + "Data").ToList()
            End If
            ' Windows types hex fields as numbers, so a value written 0x and hex digits is that
            ' number as UInt64; every other value stays text.
            Properties = Fields.Select(Function(Field) New EventProperty(If(Regex.IsMatch(Field.Value, "^0x[0-9A-Fa-f]{1,16}$"), CObj(Convert.ToUInt64(Field.Value, 16)), Field.Value))).ToList()

            ' The standard keyword bits, named as Windows names them.
            Dim Keywords As ULong = 0
            If Header.Element(Ns + "Keywords") IsNot Nothing Then
                Keywords = Convert.ToUInt64(Header.Element(Ns + "Keywords").Value, 16)
            End If
            Dim KeywordNames As New List(Of String)
            If (Keywords And &H10000000000000UL) <> 0 Then KeywordNames.Add("Audit Failure")
            If (Keywords And &H20000000000000UL) <> 0 Then KeywordNames.Add("Audit Success")
            If (Keywords And &H80000000000000UL) <> 0 Then KeywordNames.Add("Classic")
            KeywordsDisplayNames = KeywordNames
        End Sub

        Public Function ToXml() As String
            Return RecordXml
        End Function

        ''' <summary>
        ''' Publishers' message files are not on this machine, so the description is the event's
        ''' own values, one a line, "Name: value" where the element is named.
        ''' </summary>
        Public Function FormatDescription() As String
            Dim Description As New StringBuilder
            For Each Field As XElement In Fields
                Dim Name As String = Field.Name.LocalName
                If Name = "Data" Then
                    Name = Field.Attribute("Name")?.Value
                End If

                If Description.Length > 0 Then
                    Description.Append(vbCrLf)
                End If
                If Name Is Nothing Then
                    Description.Append(Field.Value)
                Else
                    Description.Append(Name & ": " & Field.Value)
                End If
            Next
            Return Description.ToString
        End Function
    End Class
End Namespace
