Imports System.IO
Imports System.Reflection
Imports NetTopologySuite.IO.Esri
Imports Xunit

''' <summary>
''' Each test starts the host's stand-in on the sample shapefiles, as the README's start command does,
''' and acts on the forms on top from a timer, as a user would.
''' </summary>
Public Class Gen3DflowsTests
    ''' <summary>
    ''' The shapefiles named in the tests, such as zones, wells and lakes, are looked up in a data
    ''' folder beside the test assembly.
    ''' </summary>
    Private ReadOnly sData As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data")
    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test writes into its own new, empty
    ''' temporary folder.
    ''' </summary>
    Private ReadOnly sOut As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
    ''' <summary>
    ''' Steps run in queue order, at most one per tick; a step returns False while its form is not
    ''' yet on top and is tried again on the next tick.
    ''' </summary>
    Private ReadOnly lstSteps As New Queue(Of Func(Of Boolean))
    ''' <summary>
    ''' These are the message box texts that Answer collected, in the order they were shown.
    ''' </summary>
    Private ReadOnly lstMessages As New List(Of String)

    ''' <summary>Runs the host on the layers until the dialog hides; returns what the host wrote.</summary>
    Private Function Run(ParamArray sLayers() As String) As String
        Dim pOut As New StringWriter
        ' The host's view Refresh prints layer names to the console, so redirecting the console
        ' lets a test see which layers the map holds after OK.
        Console.SetOut(pOut)
        Dim dEnd = Now.AddSeconds(60)
        ' A WinForms timer ticks through the message loop, which Main pumps with DoEvents and
        ' modal dialogs pump too, so steps keep running while a message box or save dialog is
        ' open.
        Using pTimer As New Timer With {.Interval = 50}
            AddHandler pTimer.Tick, Sub()
                                        ' The step is dequeued only once it has acted, so a step
                                        ' that is still waiting stays at the head and holds back
                                        ' every later step.
                                        If lstSteps.Count > 0 AndAlso lstSteps.Peek()() Then lstSteps.Dequeue()
                                        ' A step that never comes ends the run, and the test fails.
                                        If Now > dEnd Then Application.OpenForms.Cast(Of Form).Where(Function(f) f.Visible).ToList().ForEach(Sub(f) f.Close())
                                    End Sub
            pTimer.Start()
            ' Main returns only when no form is visible, that is after a step hides or closes the
            ' dialog, or after the deadline closes every form.
            ArcMap.Main(sLayers.Select(Function(s) Path.Combine(sData, s & ".shp")).ToArray())
        End Using
        ' A step left in the queue means the dialog went away before that step could act.
        Assert.Empty(lstSteps)
        Return pOut.ToString()
    End Function

    ''' <summary>Posts the action to the top form once it is the one wanted.</summary>
    Private Sub OnTop(ByVal pWanted As Func(Of Form, Boolean), ByVal pAction As Action(Of Form))
        lstSteps.Enqueue(Function()
                             ' The last visible form in OpenForms, which is the most recently
                             ' opened, is taken as the one on top.
                             Dim pTop = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(f) f.Visible)
                             If pTop Is Nothing OrElse Not pWanted(pTop) Then Return False
                             ' The action is posted rather than run, so a click that opens a modal
                             ' dialog does not block the tick handler inside it.
                             pTop.BeginInvoke(pAction, pTop)
                             Return True
                         End Function)
    End Sub

    Private Sub OnDialog(ByVal pAction As Action(Of Form))
        OnTop(Function(f) TypeOf f Is frmParam, pAction)
    End Sub

    Private Sub Click(ByVal sButton As String)
        ' The control is found by name among the form's direct children only.
        OnDialog(Sub(f) CType(f.Controls(sButton), Button).PerformClick())
    End Sub

    Private Sub SetText(ByVal sControl As String, ByVal sText As String)
        OnDialog(Sub(f) f.Controls(sControl).Text = sText)
    End Sub

    Private Function Items(ByVal pForm As Form, ByVal sList As String) As String()
        ' Items are cast to String, so a list that holds other objects throws here.
        Return CType(pForm.Controls(sList), ListBox).Items.Cast(Of String).ToArray()
    End Function

    ''' <summary>Keeps the message box's text and presses one of its buttons.</summary>
    Private Sub Answer(ByVal sButton As String)
        OnTop(Function(f) f.GetType().Name = "MessageBoxForm",
              Sub(f)
                  ' The text is read by reflection from the box form's non-public msgbox_text
                  ' field.
                  lstMessages.Add(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f))
                  ' The button is matched by its caption, so the answer must be written as the box
                  ' shows it: Yes, No or OK.
                  f.Controls.OfType(Of Button).First(Function(b) b.Text = sButton).PerformClick()
              End Sub)
    End Sub

    ''' <summary>Types a file name into the save dialog and saves, or cancels it when there is none.</summary>
    Private Sub Save(ByVal sFile As String)
        ' The save dialog is recognised only by this title, which must match the one the dialog
        ' code sets.
        OnTop(Function(f) f.Text = "Enter a Name for Output Shapefile.",
              Sub(f)
                  ' The first editable combo box is taken as the file-name box, and a full path
                  ' typed there gives both the folder and the name.
                  f.Controls.OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = sFile
                  f.Controls.OfType(Of Button).First(Function(b) b.Text = If(sFile Is Nothing, "Cancel", "Save")).PerformClick()
              End Sub)
    End Sub

    <Fact>
    Public Sub StartListsThePolygonLayersAndCancelHidesTheDialog()
        Dim sLayers() As String = Nothing
        ' Steps only queue actions here, and they run inside Run, so sLayers is filled during Run
        ' and read after it.
        OnDialog(Sub(f) sLayers = Items(f, "lstLayer"))
        Click("btnCancel")
        Run("zones", "wells", "lakes")
        ' wells is left out of the list, while zones and lakes keep their map order.
        Assert.Equal({"zones", "lakes"}, sLayers)
    End Sub

    <Fact>
    Public Sub PickingALayerListsItsFields()
        Dim sZones() As String = Nothing, sLakes() As String = Nothing
        ' Setting a ListBox's Text selects the item with that text; the test expects the dialog to
        ' refill lstField on that change.
        SetText("lstLayer", "zones")
        OnDialog(Sub(f) sZones = Items(f, "lstField"))
        SetText("lstLayer", "lakes")
        OnDialog(Sub(f) sLakes = Items(f, "lstField"))
        Click("btnCancel")
        Run("zones", "lakes")
        ' FID and Shape come first because FeatureClass.Read adds them ahead of the dBASE fields.
        Assert.Equal({"FID", "Shape", "ZONE_ID", "AREA", "NAME"}, sZones)
        Assert.Equal({"FID", "Shape", "LAKE_NO"}, sLakes)
    End Sub

    <Fact>
    Public Sub FolderButtonSetsTheOutputAndACancelledDialogKeepsIt()
        Dim sLabels As New List(Of String)
        Click("btnFolder")
        Save(Path.Combine(sOut, "flows"))
        OnDialog(Sub(f) sLabels.Add(f.Controls("lblOutputLocation").Text))
        Click("btnFolder")
        Save(Nothing)
        OnDialog(Sub(f) sLabels.Add(f.Controls("lblOutputLocation").Text))
        Click("btnCancel")
        Run("zones")
        ' The label joins folder and name with a backslash, and the cancelled second dialog leaves
        ' it as it was.
        Assert.Equal({sOut & "\flows", sOut & "\flows"}, sLabels)
    End Sub

    ''' <summary>Picks the layer, field and height, chooses the output, presses OK and answers the question.</summary>
    Private Sub Generate(ByVal sLayer As String, ByVal sField As String, ByVal sHeight As String, ByVal sAnswer As String)
        SetText("lstLayer", sLayer)
        SetText("lstField", sField)
        SetText("txtHeight", sHeight)
        Click("btnFolder")
        Save(Path.Combine(sOut, "flows"))
        ' Answer is queued after OK because OK asks a question before it finishes.
        Click("btnOK")
        Answer(sAnswer)
    End Sub

    <Fact>
    Public Sub OkWritesTheFlowLinesAndAddsThemToTheMap()
        Generate("zones", "ZONE_ID", "2.6", "Yes")
        ' The answer Yes adds the flows layer after zones; vbCr is stripped so the comparison
        ' works with either line ending.
        Assert.Equal("zones" & vbLf & "flows" & vbLf, Run("zones").Replace(vbCr, ""))
        Dim sFile = Path.Combine(sOut, "flows.shp")
        Assert.Equal(ShapeType.PolyLineZM, Shapefile.GetShapeType(sFile))
        ' Every ordered pair of zones, including a zone with itself, gets a line from the
        ' from-centroid at height 2.6 to the to-centroid at 0; NetID joins the two IDs, with the
        ' to ID padded to the digits of the largest ID (12), so 3 and 12 give 312 and 12 and 3
        ' give 1203.
        Assert.Equal({"3 3 303: 1 1 2.6, 1 1 0", "3 12 312: 1 1 2.6, 12 2 0", "12 3 1203: 12 2 2.6, 1 1 0", "12 12 1212: 12 2 2.6, 12 2 0"},
                     Shapefile.ReadAllFeatures(sFile).Select(Function(p) $"{p.Attributes("f_ZONE_ID")} {p.Attributes("t_ZONE_ID")} {p.Attributes("NetID")}: " &
                         String.Join(", ", p.Geometry.Coordinates.Select(Function(c) $"{c.X} {c.Y} {c.Z}"))))
        ' The output's .prj is an unchanged copy of the input layer's.
        Assert.Equal(File.ReadAllText(Path.Combine(sData, "zones.prj")), File.ReadAllText(Path.Combine(sOut, "flows.prj")))
    End Sub

    <Fact>
    Public Sub OkTakesTheObjectIdsPastADeletedFeatureAndWritesNoPrjForALayerWithoutOne()
        Generate("lakes", "FID", "1", "No")
        Assert.Equal("", Run("lakes"))
        ' The one lake left has FID 1, its record number counted past the deleted record; the
        ' largest ID has one digit, so NetID is 1 and 1 joined, which gives 11.
        Assert.Equal({11L}, Shapefile.ReadAllFeatures(Path.Combine(sOut, "flows.shp")).Select(Function(p) CLng(p.Attributes("NetID"))))
        ' lakes has no .prj, so its spatial reference is Nothing and no projection reaches the
        ' writer.
        Assert.False(File.Exists(Path.Combine(sOut, "flows.prj")))
    End Sub

    <Fact>
    Public Sub OkChecksEachInputWithItsOwnMessage()
        Dim iPicked As Integer
        ' OK stops at the first input that is missing or wrong, in the order layer, field, height,
        ' output and field type, so the inputs are supplied one at a time.
        Click("btnOK")
        Answer("OK")
        SetText("lstLayer", "zones")
        Click("btnOK")
        Answer("OK")
        SetText("lstField", "ZONE_ID")
        ' "high" and "-1" each fail the height check, and "1" passes on to the missing-output
        ' message.
        For Each sHeight In {"high", "-1", "1"}
            SetText("txtHeight", sHeight)
            Click("btnOK")
            Answer("OK")
        Next
        Click("btnFolder")
        Save(Path.Combine(sOut, "flows"))
        ' AREA is not an Integer field, so OK refuses it and the test expects the field selection
        ' to be cleared, which gives -1.
        SetText("lstField", "AREA")
        Click("btnOK")
        Answer("OK")
        OnDialog(Sub(f) iPicked = CType(f.Controls("lstField"), ListBox).SelectedIndex)
        Click("btnCancel")
        Run("zones")
        Assert.Equal({"A polygon layer needs to be selected!", "An ID field needs to be selected!", "A positive number should be assigned",
                      "A positive number should be assigned", "An output name is not specified", "The field type of AREA is not INTEGER!"}, lstMessages)
        Assert.Equal(-1, iPicked)
        ' None of the refused attempts writes any file.
        Assert.Empty(Directory.GetFiles(sOut))
    End Sub
End Class
