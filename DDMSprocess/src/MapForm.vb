' Runs one batch GIS job for an outside caller and then exits. On load it opens a text log, checks
' that MapsPath.txt exists, reads a ten-line job description from it and dispatches on the process
' type to one of three shapefile jobs. The TC job tags child shapes that lie inside matching
' parent polygons with parent values. The SUBBASIN job writes each parent polygon's area into a
' field, and the COOKYCUT job intersects parent and child polygons into a new clipped shapefile
' whose attribute table is copied to the results path. The form-level input fields, the
' processError flag and log file number 5 are shared by every step, so the log must be opened
' before any check runs, and AppExit reports the outcome by writing a pass or fail text file
' before closing the application.
Imports EvvaVik
Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports Microsoft.VisualBasic.FileIO

Public Class MapForm
    Dim GisUtils As New XGIS_Utils()
    Dim SymbolList As New XGIS_SymbolList()
    Dim editLayer As XGIS_LayerAbstract
    ''' <summary>
    ''' Prefix for every working file; it is set to an empty string on load, so MapsPath.txt, the
    ''' log and ClippedResult.shp resolve against the current working directory.
    ''' </summary>
    Dim dPath As String
    Dim logPath As String

    'Variables used for mapping inputs coming from the TMDL Processor
    Dim inpMajorBasinID As String
    Dim inpProcessType As String
    Dim inpPathResultsFile As String
    Dim inpPathParentFile As String
    Dim inpPathChildFile As String
    Dim inpFieldNameParent As String
    Dim inpFieldNameChild1 As String
    Dim inpFieldNameChild2 As String

    ''' <summary>
    ''' Both start True on load and are cleared only when the matching child field name read from
    ''' the maps file is empty; LayerIntersect then skips creating and filling that field.
    ''' </summary>
    Dim bChild1 As Boolean
    Dim bChild2 As Boolean

    Dim inpXScreenCenter As Integer
    Dim inpYScreenCenter As Integer

    'Specific Outputs
    Dim outPathClippedFile As String

    'Global variables for passing various types of input files
    Dim DDMSmapfile As Integer
    ''' <summary>
    ''' Together with DDMSmapfile these are the selector codes compared in checkInputFiles;
    ''' MapForm_Load assigns them 0 to 3, and before that all four hold zero, so they must be set
    ''' before any check is made.
    ''' </summary>
    Dim DDMSresult As Integer
    Dim DDMSchild As Integer
    Dim DDMSparent As Integer

    Dim mapsPath As String
    Dim debug As Boolean
    ''' <summary>
    ''' Set True by any failed check or step; DataProcess uses it to skip reading the maps file, and
    ''' AppExit uses it to choose between the pass and fail files.
    ''' </summary>
    Dim processError As Boolean
    '-------------------------------------------

    Private Sub MapForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        processError = False 'Reset the process error to false when mapping initializes
        debug = False 'Set to true to turn on debugging messages

        If debug = True Then
            MsgBox("Form Loaded")
        End If

        ' Shows the form before the long-running work below, because that work runs inside this
        ' Load handler itself.
        Me.Show()

        ' These codes pick the branch in checkInputFiles.
        DDMSmapfile = 0
        DDMSresult = 1
        DDMSparent = 2
        DDMSchild = 3

        dPath = ""

        bChild1 = True
        bChild2 = True

        'Working file paths
        mapsPath = dPath + "MapsPath.txt"
        logPath = dPath + "TatukTALLEVO.txt"
        ' Fixed output name for the COOKYCUT job; deleteLayer derives the .dbf and .shx companions
        ' from it.
        outPathClippedFile = dPath + "ClippedResult.shp"

        If debug = True Then
            MsgBox("Form Loaded [1]" + dPath)
        End If

        ProgressBar.Visible = False

        If debug = True Then
            MsgBox("Form Loaded [2]" + mapsPath)
        End If

        'Start Log
        pLog(1)

        If debug = True Then
            MsgBox("Form Loaded [3]" + logPath)
        End If

        'Begin the processing of the data
        DataProcess()

    End Sub

    ''' <summary>
    ''' Runs the whole job: the maps-file check comes first, and GetMapPathData, which also
    ''' dispatches the job and calls AppExit, runs only if no error has been flagged by then.
    ''' </summary>
    Public Sub DataProcess()
        If debug = True Then
            MsgBox("Data Process [1]")
        End If

        'Check input file
        checkInputFiles(DDMSmapfile)

        If debug = True Then
            MsgBox("Data Process [2]")
        End If

        'Read the data in the Maps file
        If processError = False Then
            GetMapPathData(mapsPath)
        End If

    End Sub

    Private Sub ProgressBar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ProgressBar.Click

    End Sub
#Region "Log Routine"

    ''' <summary>
    ''' Writes the plain-text log through file number 5. Mode 1 opens logPath for output, replacing
    ''' any earlier log, and writes a banner with the date and time through mode 2; mode 2 appends
    ''' one message; mode 3 closes the file. Mode 2 needs mode 1 to have run first, which
    ''' MapForm_Load ensures before any check writes to the log.
    ''' </summary>
    Public Sub pLog(ByVal Mode As Integer, Optional ByVal logMsg As String = "")
        Dim FN As Integer = 5

        If Mode = 1 Then
            FileOpen(FN, logPath, OpenMode.Output)
            pLog(2, "*************************")
            pLog(2, "* TALLEVO Log File")
            pLog(2, "* " & Today & " " & TimeOfDay)
            pLog(2, "*************************")
        End If

        'Write Message to Log File
        If Mode = 2 Then
            ' Print adds no line break of its own, so CR and LF are written explicitly to end each
            ' entry.
            Print(FN, logMsg)
            Print(FN, vbCr)
            Print(FN, vbLf)
        End If

        If Mode = 3 Then
            FileClose(FN)
        End If
    End Sub

#End Region

#Region "TheMiddleMan"
    'used for getting the passed name to data files of interest
    Public Sub GetMapPathData(ByVal path As String)
        ' Reads the job description and then dispatches it; the parser is opened directly on path,
        ' so the caller must already have confirmed that the file exists.
        StatusBar.Text = "Reading MapsPath"

        Using MyReader As New Microsoft.VisualBasic.FileIO.TextFieldParser(path)
            'Set the type of file being read
            MyReader.TextFieldType = FieldType.Delimited
            ' The delimiter has no effect on the ReadLine calls below, which take whole lines, so
            ' a value that contains commas is kept intact.
            MyReader.SetDelimiters(",")

            'Read from the map file
            Do While MyReader.EndOfData = False
                ' Each pass consumes ten lines in a fixed order and overwrites the previous
                ' values, so with more than ten lines the last block read is the one processed. A
                ' missing child field name, whether an empty line or a read past the end of the
                ' file, compares equal to an empty string in VB.
                Try
                    'Read data from the files - Each line being a seperate shape file coming from the TMDL Creation 
                    inpMajorBasinID = MyReader.ReadLine
                    inpProcessType = MyReader.ReadLine
                    inpPathResultsFile = MyReader.ReadLine
                    inpPathParentFile = MyReader.ReadLine
                    inpPathChildFile = MyReader.ReadLine
                    inpFieldNameParent = MyReader.ReadLine
                    inpFieldNameChild1 = MyReader.ReadLine
                    inpFieldNameChild2 = MyReader.ReadLine
                    ' The screen-centre lines are converted to Integer implicitly; a non-numeric
                    ' line raises a cast error, not the MalformedLineException caught below.
                    inpXScreenCenter = MyReader.ReadLine
                    inpYScreenCenter = MyReader.ReadLine

                    ' The child flags only ever change from True to False, so an empty name in any
                    ' block read disables that child field for the rest of the run.
                    If inpFieldNameChild1 = "" Then
                        bChild1 = False
                    End If

                    If inpFieldNameChild2 = "" Then
                        bChild2 = False
                    End If

                Catch ex As FileIO.MalformedLineException
                    MsgBox("Line " & ex.Message & "is not valid and will be skipped.")
                End Try
            Loop
        End Using


        ' Dispatch is an exact, case-sensitive match on the process type. Any other value runs no
        ' job and falls through to AppExit with processError unchanged.
        If inpProcessType = "TC" Then
            ProcessTc()
        End If

        If inpProcessType = "SUBBASIN" Then
            ProcessSubBasin()
        End If

        If inpProcessType = "COOKYCUT" Then
            CookieCut()
        End If

        ' Reached after whichever job ran, so the application closes after a single job.
        AppExit()

    End Sub
#End Region

#Region "ProcessTc"
    ''' <summary>
    ''' Copies a value from each parent polygon whose BASINID matches the major basin ID onto the
    ''' child shapes found inside it, then exports the child layer back to its own path.
    ''' </summary>
    Public Sub ProcessTc()
        Dim abstractLayer As New XGIS_LayerAbstract()
        Dim parentLayer As IXGIS_LayerVector
        Dim childLayer As IXGIS_LayerVector
        Dim cutLayer As IXGIS_LayerVector = Nothing

        ' Both files are checked first; a missing file flags the error and calls AppExit.
        checkInputFiles(DDMSchild)
        checkInputFiles(DDMSparent)

        'Do nothing if GIS was not defined
        If GIS Is Nothing Then
            Return
        End If

        ToolStripStatus.Text = "Processing Tc Lines"

        'Open the Subbasin (child) file
        GIS.Open(inpPathChildFile)
        childLayer = GIS.Items(0)
        GIS.FullExtent()
        ' The job header is written to the log only here, after the child layer has been opened
        ' into the map.
        LogFileHeader()

        If Not childLayer.IsOpened Then
            pLog(2, "- Child could be not opened [T1]")
            processError = True
            Return
        Else
            pLog(2, "+ Child was opened")
        End If

        'make all shapes editable
        childLayer.FindFirst(childLayer.Extent, "", Nothing)?.MakeEditable()

        Dim lCountChild As Integer = childLayer.Items.Count()
        If lCountChild < 1 Then
            pLog(2, "- No records found in child [T2]")
            processError = True
            Return
        Else
            pLog(2, "+ Records found in child")
        End If

        GIS.FullExtent()
        ' Makes sure the three fields written below exist: BASINID and the child field as
        ' 4-character text, LENGTH as a 12-wide float. An existing field is left as it is.
        If childLayer.FindField("BASINID") < 0 Then
            childLayer.AddField("BASINID", XGIS_FieldType.String, 4, 0)
            pLog(2, "+ Field BASINID was Added")
        Else
            pLog(2, "+ Field BASINID already exists")
        End If

        If childLayer.FindField(inpFieldNameChild1) < 0 Then
            childLayer.AddField(inpFieldNameChild1, XGIS_FieldType.String, 4, 0)
            pLog(2, "+ Field " & inpFieldNameChild1 & " was added")
        Else
            pLog(2, "+ Field " & inpFieldNameChild1 & " already exists")
        End If

        If childLayer.FindField("LENGTH") < 0 Then
            childLayer.AddField("LENGTH", XGIS_FieldType.Float, 12, 0)
            pLog(2, "+ Field LENGTH was Added")
        Else
            pLog(2, "+ Field LENGTH already exists")
        End If

        'Layer to be cut with
        parentLayer = New XGIS_LayerSHP()
        parentLayer.Path = inpPathParentFile
        parentLayer.ImportLayer(cutLayer, GisUtils.GisWholeWorld, XGIS_ShapeType.Polygon)
        GIS.Add(parentLayer)
        GIS.FullExtent()

        If Not parentLayer.IsOpened Then
            pLog(2, "- Parent could be not opened [T3]")
            processError = True
            Return
        Else
            pLog(2, "+ Parent was opened")
        End If

        GIS.FullExtent()

        Dim lCount As Integer = parentLayer.Items.Count()
        If lCount < 1 Then
            pLog(2, "- No records found in parent [T4]")
            processError = True
            Return
        Else
            pLog(2, "+ Records found in parent")
        End If

        Dim parentShape As IXGIS_Shape
        Dim childShape As IXGIS_Shape

        ' Both scans start from the first shape within their layer's full extent; FindNext then
        ' continues each layer's own scan.
        childShape = childLayer.FindFirst(childLayer.Extent, "", childShape)
        parentShape = parentLayer.FindFirst(parentLayer.Extent, "", parentShape)

        ProgressBar.Visible = True
        ProgressBar.Minimum = 1
        ProgressBar.Maximum = childLayer.Items.Count
        ProgressBar.Value = 1
        ProgressBar.Step = 1

        ' For each parent polygon with the matching BASINID, the child scan walks forward until a
        ' child lies inside the polygon. That child receives the parent's field value, BASINID and
        ' its own length, and setting childShape to Nothing then ends the inner loop. The child
        ' scan restarts from the first shape before the next matching parent is handled.
        Do While Not (parentShape Is Nothing)
            If parentShape.GetField("BASINID") = inpMajorBasinID Then 'find the first shape (subbasin) 
                Do While Not (childShape Is Nothing)
                    parentShape = parentShape.MakeEditable()

                    If (childShape.IsInsidePolygon(parentShape, XGIS_InsideType.Inside)) Then 'If this subbasin is inside the Tc line polygon
                        childShape = childShape.MakeEditable()
                        childShape.SetField(inpFieldNameChild1, parentShape.GetField(inpFieldNameParent)) 'set Tc values to the shapes.
                        childShape.SetField("BASINID", parentShape.GetField("BASINID"))
                        childShape.SetField("Length", childShape.Length())
                        childShape = Nothing
                    Else
                        childShape = childLayer.FindNext()
                    End If
                Loop

                childShape = childLayer.FindFirst(childLayer.Extent, "", childShape)
            End If

            ProgressBar.PerformStep()
            parentShape = parentLayer.FindNext()
        Loop

        ProgressBar.Visible = False 'parent lines used
        pLog(2, "+ Tc mapped to subbasins")

        GIS.Update()

        GIS.FullExtent()

        'Export the results
        childLayer.Path = inpPathChildFile
        ' Writes the edited child layer over the same child path it was read from.
        childLayer.ExportLayer(childLayer, GisUtils.GisWholeWorld, XGIS_ShapeType.Unknown)
        pLog(2, "+ Tc Completed successfully")

        'clean up
        parentLayer = Nothing
        childLayer = Nothing
        ToolStripStatus.Text = "Processing Complete"
    End Sub
#End Region

#Region "ProcessSubBasin"
    ''' <summary>
    ''' Walks every polygon in the parent file, writes its area into the parent field, then exports
    ''' the layer back over the same path.
    ''' </summary>
    Public Sub ProcessSubBasin()
        Dim parentLayer As IXGIS_LayerVector
        Dim cutLayer As IXGIS_LayerVector
        Dim tUtil As New XGIS_Utils()
        Dim abstractLayer As New XGIS_LayerAbstract()

        checkInputFiles(DDMSparent)
        'Do nothing if GIS was not defined

        If GIS Is Nothing Then
            pLog(2, "- GIS not found")
            processError = True
            Return
        End If

        ToolStripStatus.Text = "Processing SubBasins"

        'Open the Subbasin (parent) file
        GIS.Open(inpPathParentFile)
        parentLayer = GIS.Items(0)
        GIS.FullExtent()
        LogFileHeader()

        If Not parentLayer.IsOpened Then
            pLog(2, "- Parent could not be opened [B1]")
            processError = True
            Return
        Else
            pLog(2, "+ Parent was opened")
        End If

        'make all shapes editable
        Dim parentShape As IXGIS_Shape

        parentLayer.FindFirst(parentLayer.Extent, "", parentShape)?.MakeEditable()

        Dim lCount As Int64 = 0

        ' Counts the shapes by walking the whole extent, because that count both sizes the
        ' progress bar and decides the empty-layer failure.
        parentShape = parentLayer.FindFirst(parentLayer.Extent)
        Do While Not (parentShape Is Nothing)
            lCount = lCount + 1
            parentShape = parentLayer.FindNext()
        Loop

        If lCount < 1 Then
            pLog(2, "- No records found in parent [B2]")
            processError = True
            Return
        Else
            pLog(2, "+ Records found in parent")
        End If

        If parentLayer.FindField(inpFieldNameParent) < 0 Then
            ' If the field has to be created, it is made as 12-character text, which then holds
            ' the area value.
            parentLayer.AddField(inpFieldNameParent, XGIS_FieldType.String, 12, 0)
            pLog(2, "+ Field " & inpFieldNameParent & " was added")
        Else
            pLog(2, "+ Field " & inpFieldNameParent & " already exists")
        End If

        parentShape = parentLayer.FindFirst(parentLayer.Extent)

        ProgressBar.Visible = True
        ProgressBar.Minimum = 1
        ' With the minimum at 1 and one step per shape, a layer of 3 shapes moves the bar from 1
        ' to 4, hence the maximum of lCount + 1.
        ProgressBar.Maximum = lCount + 1
        ProgressBar.Value = 1
        ProgressBar.Step = 1

        Do While Not (parentShape Is Nothing)
            ' Each shape is replaced by its editable form before its fill colour and area field
            ' are set.
            parentShape = parentShape.MakeEditable()
            parentShape.Params.Area.Color = RGB(0, 0, 255)
            parentShape.SetField(inpFieldNameParent, parentShape.Area)    'only works if DBASE4 & SHP

            parentShape = parentLayer.FindNext()
            ProgressBar.PerformStep()
        Loop

        pLog(2, "+ Processed all shapes to add area")
        'Export the results
        parentLayer.Path = inpPathParentFile
        Dim exportType As String = "" 'try exporting to DBF4 (dbf)
        parentLayer.ExportLayer(parentLayer, tUtil.GisWholeWorld, XGIS_ShapeType.Polygon, exportType)
        ProgressBar.Visible = False
        pLog(2, "+ SubBasins Completed successfully")

        'clean up
        cutLayer = Nothing
        parentLayer = Nothing
        ToolStripStatus.Text = "Processing Complete"
    End Sub
#End Region

#Region "CookieCut"
    ''' <summary>
    ''' Deletes any earlier ClippedResult files first, because LayerIntersect stops with an error
    ''' when it cannot build its result file. It then clips with the parent as the target and the
    ''' child as the cutter.
    ''' </summary>
    Public Sub CookieCut()
        'Remove the old result files
        deleteLayer(outPathClippedFile)

        'Create the new clipped file - land use is Parent
        LayerIntersect(inpPathParentFile, inpPathChildFile, outPathClippedFile)
    End Sub
#End Region

#Region "LayerIntersect"
    ''' <summary>
    ''' Intersects each target polygon in the major basin with the cutter polygons found for it and
    ''' writes every non-empty piece to a new result shapefile. Each piece carries the target's
    ''' attributes, its own area and up to two cutter fields, and the result's attribute table is
    ''' finally copied to the results path.
    ''' </summary>
    Public Sub LayerIntersect(ByVal inpShpTarget As String, ByVal inpShpClip As String, ByVal inpShpResult As String)
        Dim lCount As Long
        Dim rLayer As IXGIS_LayerSHP
        Dim tLayer As IXGIS_LayerVector
        Dim cLayer As IXGIS_LayerVector
        Dim rShape As IXGIS_Shape
        Dim cShape As IXGIS_Shape
        Dim tShape As IXGIS_Shape
        Dim tUtil As New XGIS_Topology()

        checkInputFiles(DDMSparent)
        checkInputFiles(DDMSchild)

        ToolStripStatus.Text = "Processing Polygon Intersect"

        'wait for process
        LogFileHeader()

        'open the target layer
        GIS.Open(inpShpTarget)
        ' The target is opened through the map and taken as its first item; the cutter is opened
        ' as a separate layer and is not added to the map.
        tLayer = GIS.Items(0)
        If Not tLayer.IsOpened Then
            pLog(2, "- Target could be not opened [C1]")
            processError = True
            Return
        Else
            pLog(2, "+ Target was opened")
        End If

        'opned cutter layer
        cLayer = GisUtils.GisCreateLayer("", inpShpClip)
        cLayer.Open()

        If Not cLayer.IsOpened Then
            pLog(2, "- Cut could be not opened [C2]")
            processError = True
            Return
        Else
            pLog(2, "+ Cut was opened")
        End If

        rLayer = New XGIS_LayerSHP()

        Try  'if file exists
            ' Build creates the result file. If it throws, the message asks for the file to be
            ' deleted, the job is flagged as failed and the method stops.
            rLayer.Build(inpShpResult, GisUtils.GisNoWorld, XGIS_ShapeType.Polygon)
            ' Copies the target's field layout so that CopyFields below has matching fields to
            ' fill.
            rLayer.ImportStructure(tLayer)
            pLog(2, "+ Result was opened")

        Catch ex As Exception
            MessageBox.Show(ex.Message & vbCr & vbCr & "Delete this file first!", "Error")
            pLog(2, "- Result file must be deleted first. Result could be not opened [C3]")
            processError = True
            Return
        End Try

        If rLayer.FindField(inpFieldNameParent) < 0 Then
            rLayer.AddField(inpFieldNameParent, XGIS_FieldType.String, 12, 0)
            pLog(2, "+ Field " & inpFieldNameParent & " was added")
        Else
            pLog(2, "- Field " & inpFieldNameParent & " already exists")
        End If

        If (bChild1 = True) Then
            If rLayer.FindField(inpFieldNameChild1) < 0 Then
                rLayer.AddField(inpFieldNameChild1, XGIS_FieldType.String, 12, 0)
                pLog(2, "+ Field " & inpFieldNameChild1 & " was added")
            Else
                pLog(2, "- Field " & inpFieldNameChild1 & " already exists")
            End If
        End If

        If (bChild2 = True) Then
            If rLayer.FindField(inpFieldNameChild2) < 0 Then
                rLayer.AddField(inpFieldNameChild2, XGIS_FieldType.String, 12, 0)
                pLog(2, "+ Field " & inpFieldNameChild2 & " was added")
            Else
                pLog(2, "- Field " & inpFieldNameChild2 & " already exists")
            End If
        End If

        'get the count of items for later
        lCount = 0
        ' The count is taken by a full walk of the target and sizes the progress bar in the same
        ' way as in ProcessSubBasin.
        tShape = tLayer.FindFirst(tLayer.Extent, "", Nothing)
        Do While Not (tShape Is Nothing)
            lCount = lCount + 1
            tShape = tLayer.FindNext()
        Loop

        ProgressBar.Visible = True
        ProgressBar.Minimum = 1
        ProgressBar.Maximum = lCount + 1
        ProgressBar.Value = 1
        ProgressBar.Step = 1

        'add the confluences based on location
        tShape = tLayer.FindFirst(tLayer.Extent, "", Nothing)

        Do While Not (tShape Is Nothing)
            If tShape.GetField("BASINID") = inpMajorBasinID Then
                ' The cutter search is given the target shape and the "T" argument; each cutter
                ' shape returned is intersected with the target in the inner loop.
                cShape = cLayer.FindFirst(tLayer.Extent, "", tShape, "T", False)

                Do While Not (cShape Is Nothing)
                    rShape = tUtil.Combine(tShape, cShape, XGIS_TopologyCombineType.Intersection)
                    ' An intersection that yields no shape is skipped, so only overlapping pieces
                    ' are added.
                    If Not (rShape Is Nothing) Then
                        rShape = rLayer.AddShape(rShape, False)
                        ' The added shape first takes all target fields, and then the parent field
                        ' is overwritten with the piece's area.
                        rShape.CopyFields(tShape)
                        rShape = rShape.MakeEditable
                        ' The area is formatted with at most two decimals and no forced digits:
                        ' 1234.5678 becomes "1234.57", and 0.5 becomes ".5".
                        rShape.SetField(inpFieldNameParent, Format(rShape.Area, "##########.##"))
                        'add the child1s into the parent layer
                        If (bChild1 = True) Then
                            rShape.SetField(inpFieldNameChild1, cShape.GetField(inpFieldNameChild1))
                        End If

                        'add the child2s into the parent layer
                        If (bChild2 = True) Then
                            rShape.SetField(inpFieldNameChild2, cShape.GetField(inpFieldNameChild2))
                        End If
                    End If

                    cShape = cLayer.FindNext()
                Loop
            End If

            tShape = tLayer.FindNext()
            ProgressBar.PerformStep()
        Loop

        ProgressBar.Visible = False 'parent lines used
        pLog(2, "+ Clipped landuse for each basin")
        ' Saves the result shapefile before it is reopened in the map and before its .dbf is
        ' copied.
        rLayer.SaveAll()
        GIS.Open(inpShpResult)

        pLog(2, "+ Clip completed successfully")
        ' The results file receives a copy of the result's attribute table, replacing any earlier
        ' file.
        copyDBF(inpShpResult, inpPathResultsFile)
        ToolStripStatus.Text = "Processing Complete"

    End Sub
#End Region

#Region "deleteLayer"
    Public Sub deleteLayer(ByVal shpFileName As String)
        Dim dbfName As String

        ' The base keeps the path up to and including its first dot: "ClippedResult.shp" gives
        ' "ClippedResult.", and from that the .shp, .dbf and .shx names. A dot earlier in the path
        ' cuts there instead, and a path with no dot yields an empty base, so the names become
        ' bare "shp", "dbf" and "shx".
        Dim base As String = Mid(shpFileName, 1, InStr(1, shpFileName, ".", CompareMethod.Binary))
        Dim shpName As String = base & "shp"
        dbfName = base & "dbf"
        Dim shxName As String = base & "shx"

        ' Each companion is removed only if it is present, so a missing part is not an error.
        If My.Computer.FileSystem.FileExists(shpName) Then
            My.Computer.FileSystem.DeleteFile(shpName)
        End If
        If My.Computer.FileSystem.FileExists(dbfName) Then
            My.Computer.FileSystem.DeleteFile(dbfName)
        End If
        If My.Computer.FileSystem.FileExists(shxName) Then
            My.Computer.FileSystem.DeleteFile(shxName)
        End If
    End Sub
#End Region

#Region "copyDBF"

    Public Sub copyDBF(ByVal shpFileName As String, ByVal DBF_Name As String)
        Dim dbfName As String

        ' Derives the .dbf name from the first dot, in the same way as deleteLayer.
        Dim base As String = Mid(shpFileName, 1, InStr(1, shpFileName, ".", CompareMethod.Binary))

        dbfName = base & "dbf"

        ' The existing target is removed first because CopyFile without an overwrite flag fails
        ' when the destination already exists.
        If My.Computer.FileSystem.FileExists(DBF_Name) Then
            My.Computer.FileSystem.DeleteFile(DBF_Name)
        End If

        My.Computer.FileSystem.CopyFile(dbfName, DBF_Name)

    End Sub

#End Region

#Region "Saving Settings"
    Private Sub MapForm_SystemColorsChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SystemColorsChanged

    End Sub
#End Region


#Region "AppExit"
    Public Sub AppExit()
        Dim FN As Integer = 99

        'IF ERROR OCCURS THEN WRITE THIS TO TEXT FILE AND READ BY TCL
        If processError = False Then
            ' The file name tells the outcome: Tatuk_Pass.txt holding True or Tatuk_Fail.txt
            ' holding False, both in the working directory. File number 99 keeps clear of the
            ' log's number 5, which may still be open.
            FileOpen(FN, "Tatuk_Pass.txt", OpenMode.Output)
            Print(FN, "True")
            Print(FN, vbCr)
            Print(FN, vbLf)
            FileClose(FN)
        Else
            FileOpen(FN, "Tatuk_Fail.txt", OpenMode.Output)
            Print(FN, "False")
            Print(FN, vbCr)
            Print(FN, vbLf)
            FileClose(FN)
        End If

        'Close the application
        Application.Exit()

    End Sub
#End Region

#Region "LogFileHeader"
    ''' <summary>
    ''' Records the job's inputs in the log between star lines; an empty child field name shows up
    ''' as a bare asterisk.
    ''' </summary>
    Public Sub LogFileHeader()
        pLog(2, "*************************")
        pLog(2, "* " & inpProcessType)
        pLog(2, "* " & inpPathResultsFile)
        pLog(2, "* " & inpPathParentFile)
        pLog(2, "* " & inpPathChildFile)
        pLog(2, "* " & inpFieldNameParent)
        pLog(2, "* " & inpFieldNameChild1)
        pLog(2, "* " & inpFieldNameChild2)
        pLog(2, "*************************")
    End Sub
#End Region

#Region "checkInputFiles"
    ''' <summary>
    ''' Checks only the file selected by fileCode. A missing file is logged, flags processError and
    ''' calls AppExit, while a found file is logged with a plus sign. Every branch writes to the
    ''' log, so pLog mode 1 must already have run.
    ''' </summary>
    Public Sub checkInputFiles(ByVal fileCode As Integer)

        'Map Path File
        If fileCode = DDMSmapfile Then
            If My.Computer.FileSystem.FileExists(mapsPath) = False Then
                pLog(2, "- Map file path could not be found")
                processError = True
                AppExit()
            Else
                pLog(2, "+ Map file found")
            End If
        End If

        'Results path file
        If fileCode = DDMSresult Then
            If My.Computer.FileSystem.FileExists(inpPathResultsFile) = False Then
                pLog(2, "- Results file path could not be found")
                processError = True
                AppExit()
            Else
                pLog(2, "+ Results file found")
            End If
        End If

        'Parent path file
        If fileCode = DDMSparent Then
            If My.Computer.FileSystem.FileExists(inpPathParentFile) = False Then
                pLog(2, "- Parent file path could not be found")
                processError = True
                AppExit()
            Else
                pLog(2, "+ Parent file found")
            End If
        End If

        'Child path file
        If fileCode = DDMSchild Then
            If My.Computer.FileSystem.FileExists(inpPathChildFile) = False Then
                pLog(2, "- Child file path could not be found")
                processError = True
                AppExit()
            Else
                pLog(2, "+ Child file found")
            End If
        End If


    End Sub
#End Region

End Class
