' Test helpers: a temporary copy of the sample data, the program run on it as a child process
' (Driver.vb) with its message boxes answered through xdotool as a user would, and readers for what
' it leaves in the project file and the working copy of the template.
Imports System.IO
Imports System.Xml
Imports ClosedXML.Excel
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class Sample
    Public Const Template As String = "Pump model.xlsx"
    Public ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "rentaren-" & Guid.NewGuid().ToString("N"))
    Public ReadOnly ProjectFile As String = Path.Combine(Root, "projects", "Sample.xml")
    Public ReadOnly Work As String = Path.Combine(Root, "work")
    Private exeDir As String = AppDomain.CurrentDomain.BaseDirectory
    ' The titles of the message boxes that the last run showed and that were answered.
    Public Answered As New List(Of String)

    Public Sub New()
        Copy(Path.Combine(exeDir, "sample"), Root)
    End Sub

    Private Shared Sub Copy(source As String, target As String)
        Directory.CreateDirectory(target)
        For Each file In Directory.GetFiles(source)
            IO.File.Copy(file, Path.Combine(target, Path.GetFileName(file)))
        Next
        For Each folder In Directory.GetDirectories(source)
            Copy(folder, Path.Combine(target, Path.GetFileName(folder)))
        Next
    End Sub

    ' Runs the program from a copy of its folder whose APIConfig.xml is this text (none for Nothing).
    Public Sub UseConfig(xml As String)
        Dim bin As String = Path.Combine(Root, Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(bin)
        For Each file In Directory.GetFiles(exeDir)
            If Path.GetFileName(file) <> "APIConfig.xml" Then IO.File.Copy(file, Path.Combine(bin, Path.GetFileName(file)))
        Next
        If xml IsNot Nothing Then IO.File.WriteAllText(Path.Combine(bin, "APIConfig.xml"), xml)
        exeDir = bin
    End Sub

    Public Sub CustomModel(mode As String, ParamArray components() As String)
        IO.File.WriteAllText(Path.Combine(Work, "CustomModel.xml"), "<CustomModel><Project Name=""Sample""><Scenario Name=""Base""><Mode Name=""" & mode & """/>" & String.Concat(components.Select(Function(c) "<Component " & c & "/>")) & "</Scenario></Project></CustomModel>")
    End Sub

    Public Function Slot(objectName As String, slotName As String) As String
        Dim doc As New XmlDocument
        doc.Load(ProjectFile)
        Dim node = doc.SelectSingleNode("//*[@ObjectName='" & objectName & "' or @Name='" & objectName & "']//Slot[@Name='" & slotName & "']/@Value")
        Return If(node Is Nothing, Nothing, node.Value.Trim())
    End Function

    Public Sub SetSlot(objectName As String, slotName As String, value As String)
        Dim doc As New XmlDocument
        doc.Load(ProjectFile)
        Dim owner = CType(doc.SelectSingleNode("//*[@ObjectName='" & objectName & "']"), XmlElement)
        Dim slot = CType(owner.AppendChild(doc.CreateElement("Slot")), XmlElement)
        slot.SetAttribute("Name", slotName)
        slot.SetAttribute("Value", value)
        doc.Save(ProjectFile)
    End Sub

    ' The cells of a sheet of the working copy, by address.
    Public Function Cells(sheet As String) As Func(Of String, Object)
        Using book As New XLWorkbook(Path.Combine(Work, "Copy of " & Template))
            Dim values As New Dictionary(Of String, Object)
            For Each cell In book.Worksheet(sheet).CellsUsed()
                values(cell.Address.ToStringRelative()) = If(cell.Value.IsNumber, CObj(cell.Value.GetNumber()), cell.Value.ToString())
            Next
            Return Function(address) If(values.ContainsKey(address), values(address), Nothing)
        End Using
    End Function

    ' Runs the program with these steps; each answer is "Title=Button" for a message box it shows,
    ' which clicks that button of that box, or "Title=xdotool command" with %w for that window. An
    ' answer counts only when a window with that very title appeared and was answered.
    Public Function Run(steps() As String, ParamArray answers() As String) As Dictionary(Of String, String)
        Dim waiters As New Dictionary(Of String, Process)
        For Each answer In answers
            Dim parts() As String = answer.Split(New Char() {"="c}, 2)
            Dim action As String = If(parts(1).Contains(" "), "xdotool " & parts(1).Replace("%w", "--window $id"),
                "b=$(xwininfo -tree -id $id | grep -m1 -F '""" & parts(1) & """:' | awk '{print $1}') && [ -n ""$b"" ] && xdotool mousemove --window $b 5 5 click 1")
            Dim script As String = "id=$(timeout 60 xdotool search --sync --name '^" & parts(0) & "$' | head -1); [ -n ""$id"" ] && sleep 0.5 && " & action
            waiters(parts(0)) = Start("bash", "-c """ & script.Replace("""", "\""") & """")
        Next
        Dim program = Start("mono", String.Join(" ", {Path.Combine(exeDir, "RENTAREN.Tests.exe")}.Concat(steps).Select(Function(s) """" & s & """")))
        Dim output = program.StandardOutput.ReadToEndAsync()
        Dim errors = program.StandardError.ReadToEndAsync()
        If Not program.WaitForExit(120000) Then program.Kill() : program.WaitForExit()
        If program.ExitCode <> 0 Then Throw New Exception("The program ended with " & program.ExitCode & ": " & errors.Result)
        Answered.Clear()
        For Each waiter In waiters
            If waiter.Value.WaitForExit(2000) AndAlso waiter.Value.ExitCode = 0 Then Answered.Add(waiter.Key)
            If Not waiter.Value.HasExited Then waiter.Value.Kill()
        Next
        Dim state As New Dictionary(Of String, String)
        For Each line In output.Result.Split(New Char() {vbLf(0)}, StringSplitOptions.RemoveEmptyEntries)
            If line.Contains("=") Then state(line.Split("="c)(0)) = line.Substring(line.IndexOf("="c) + 1).TrimEnd()
        Next
        Return state
    End Function

    Private Function Start(file As String, args As String) As Process
        Dim info As New ProcessStartInfo(file, args) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = file = "mono", .WorkingDirectory = Work}
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        info.EnvironmentVariables("APICustomModelsDir") = Path.Combine(Root, "templates")
        info.EnvironmentVariables("ClipboardDir") = Work
        info.EnvironmentVariables("ProjectsDir") = Path.Combine(Root, "projects")
        Return Process.Start(info)
    End Function
End Class
