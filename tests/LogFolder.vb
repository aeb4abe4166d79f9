Imports System.Diagnostics
Imports System.IO
Imports System.Threading
Imports <xmlns="http://schemas.microsoft.com/win/2004/08/events/event">

''' <summary>
''' A working folder laid out as the start command lays out run/: the logs sit in
''' C:/Windows/System32/winevt/logs/, and beside it the one-name link 'C:\Windows\System32\winevt\logs\'
''' is the folder Form1_Load lists. The logs are written by the stubs' .evtx writer.
''' </summary>
Public Class LogFolder
    Implements IDisposable

    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "eventviewer-" & Guid.NewGuid.ToString("N"))
    Public ReadOnly LogsFolder As String = Path.Combine(Folder, "C:/Windows/System32/winevt/logs")
    Private ReadOnly OldDirectory As String = Environment.CurrentDirectory

    Public Sub New()
        Directory.CreateDirectory(LogsFolder)
        ' Mono splits the arguments as a shell does: the quotes keep the backslashes.
        Run("ln", "-s C:/Windows/System32/winevt/logs 'C:\Windows\System32\winevt\logs\'")
        Environment.CurrentDirectory = Folder
    End Sub

    Private Sub Run(command As String, arguments As String)
        Dim Info As New ProcessStartInfo(command, arguments) With {.UseShellExecute = False, .WorkingDirectory = Folder}
        Using Started As Process = Process.Start(Info)
            Started.WaitForExit()
            Assert.Equal(0, Started.ExitCode)
        End Using
    End Sub

    ''' <summary>
    ''' Writes the events, oldest first, as the log fileName in the logs folder.
    ''' </summary>
    Public Sub WriteLog(fileName As String, ParamArray events As XElement())
        Dim Writer As String = AppDomain.CurrentDomain.BaseDirectory
        Do Until File.Exists(Path.Combine(Writer, "stubs/evtx_writer.py"))
            Writer = Path.GetDirectoryName(Writer.TrimEnd("/"c))
        Loop
        Dim Source As String = Path.Combine(Folder, fileName & ".xml")
        Dim Log As New XElement("Events", events)
        Log.Save(Source)
        Run("python3", "'" & Path.Combine(Writer, "stubs/evtx_writer.py") & "' '" & Source & "' '" & Path.Combine(LogsFolder, fileName) & "'")
    End Sub

    ''' <summary>
    ''' One event at 12:minute UTC on 3 May 2024; each data item is "Name=value", or a value alone.
    ''' </summary>
    Public Shared Function EventXml(id As Integer, level As Integer, minute As Integer, channel As String, provider As String, computer As String, ParamArray data As String()) As XElement
        Return <Event>
                   <System>
                       <Provider Name=<%= provider %>/>
                       <EventID><%= id %></EventID>
                       <Level><%= level %></Level>
                       <Keywords>0x8020000000000000</Keywords>
                       <TimeCreated SystemTime=<%= "2024-05-03T12:" & minute.ToString("00") & ":00.0000000Z" %>/>
                       <Channel><%= channel %></Channel>
                       <Computer><%= computer %></Computer>
                   </System>
                   <EventData>
                       <%= From Item In data Select If(Item.Contains("="), <Data Name=<%= Item.Split("="c)(0) %>><%= Item.Split("="c)(1) %></Data>, <Data><%= Item %></Data>) %>
                   </EventData>
               </Event>
    End Function

    ''' <summary>
    ''' Creates and shows Form1 as the program does. Its awaited loads resume on this thread's
    ''' message loop, which WaitFor pumps.
    ''' </summary>
    Public Function ShowForm() As Form1
        Dim Form As New Form1()
        SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        Form.Show()
        Return Form
    End Function

    ''' <summary>
    ''' Picks the log in the drop-down and waits until the grid is bound to what was read.
    ''' </summary>
    Public Shared Sub Pick(form As Form1, fileName As String)
        form.comboEventLog_Viewer.SelectedItem = fileName
        WaitFor(Function() form.GridControl_Viewer.DataSource IsNot Nothing)
    End Sub

    Public Shared Sub WaitFor(condition As Func(Of Boolean))
        Dim Watch As Stopwatch = Stopwatch.StartNew()
        Do Until condition() OrElse Watch.ElapsedMilliseconds > 20000
            Application.DoEvents()
            Thread.Sleep(10)
        Loop
        Assert.True(condition(), "The load did not finish in time.")
    End Sub

    ''' <summary>
    ''' The text a cell of the grid shows.
    ''' </summary>
    Public Shared Function CellText(form As Form1, row As Integer, fieldName As String) As String
        Return form.GridView_Viewer.Grid.Rows(row).Cells(fieldName).FormattedValue
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.CurrentDirectory = OldDirectory
        Directory.Delete(Folder, True)
    End Sub
End Class
