''' <summary>
''' A fresh working folder in which DDMSprocess.exe runs under mono as a child process, as the
''' calling program starts it, with the test's MapsPath.txt and shapefiles.
''' </summary>
Public Class WorkingFolder
    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "ddms-" & Guid.NewGuid().ToString("N"))

    ''' <summary>
    ''' Writes the lines as MapsPath.txt; with none, the folder holds no MapsPath.txt.
    ''' </summary>
    Public Sub New(ParamArray mapsLines As String())
        Directory.CreateDirectory(Folder)
        If mapsLines.Length > 0 Then
            File.WriteAllLines(Path.Combine(Folder, "MapsPath.txt"), mapsLines)
        End If
    End Sub

    ''' <summary>
    ''' Returns what the program printed.
    ''' </summary>
    Public Function Run() As String
        Dim start As New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "DDMSprocess.exe") & """")
        start.WorkingDirectory = Folder
        start.UseShellExecute = False
        start.RedirectStandardOutput = True
        start.RedirectStandardError = True
        Dim output As New Text.StringBuilder()
        Using program As Process = Process.Start(start)
            Dim collect As DataReceivedEventHandler = Sub(sender, e)
                                                          SyncLock output
                                                              output.AppendLine(e.Data)
                                                          End SyncLock
                                                      End Sub
            AddHandler program.OutputDataReceived, collect
            AddHandler program.ErrorDataReceived, collect
            program.BeginOutputReadLine()
            program.BeginErrorReadLine()
            If Not program.WaitForExit(120000) Then
                program.Kill()
                Throw New TimeoutException("DDMSprocess did not exit: " & output.ToString())
            End If
            ' Waiting with no timeout also waits for the last of the redirected output.
            program.WaitForExit()
        End Using
        Return output.ToString()
    End Function

    Public Function Text(name As String) As String
        Return File.ReadAllText(Path.Combine(Folder, name)).Trim()
    End Function

    Public Function Log() As String()
        Return File.ReadAllLines(Path.Combine(Folder, "TatukTALLEVO.txt"))
    End Function

    ''' <summary>
    ''' Writes a polygon shapefile with text fields of width 10. Each record is "x0 y0 x1 y1|v1,v2":
    ''' a box and its values in the order of the field names.
    ''' </summary>
    Public Sub WritePolygons(name As String, fieldNames As String, ParamArray records As String())
        Dim names As String() = fieldNames.Split(","c)
        Dim fields As DbfField() = names.Select(Function(n) New DbfCharacterField(n, 10)).ToArray()
        Dim factory As New GeometryFactory()
        Using writer = Shapefile.OpenWrite(Path.Combine(Folder, name), New ShapefileWriterOptions(ShapeType.Polygon, fields))
            For Each record As String In records
                Dim c As Double() = record.Split("|"c)(0).Split(" "c).Select(Function(v) Double.Parse(v, Globalization.CultureInfo.InvariantCulture)).ToArray()
                writer.Geometry = factory.ToGeometry(New Envelope(c(0), c(2), c(1), c(3)))
                Dim values As String() = record.Split("|"c)(1).Split(","c)
                For i As Integer = 0 To names.Length - 1
                    writer.Fields(i).Value = values(i)
                Next
                writer.Write()
            Next
        End Using
    End Sub

    ''' <summary>
    ''' A field's values in the shapefile, as text; Nothing where a shape holds none.
    ''' </summary>
    Public Function Column(name As String, field As String) As String()
        Return Shapefile.ReadAllFeatures(Path.Combine(Folder, name)).Select(Function(f) If(f.Attributes(field) Is Nothing, Nothing, CStr(f.Attributes(field)))).ToArray()
    End Function

    Public Function Areas(name As String) As Double()
        Return Shapefile.ReadAllGeometries(Path.Combine(Folder, name)).Select(Function(g) Math.Round(g.Area, 3)).ToArray()
    End Function
End Class
