Imports System.IO
Imports System.Reflection
Imports NetTopologySuite.IO.Esri
Imports Xunit

''' <summary>
''' Each test starts the host's stand-in on the sample shapefiles, as the README's start command does,
''' and acts on the forms on top from a timer, as a user would.
''' </summary>
Public Class Gen3DflowsTests
    Private ReadOnly sData As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data")
    Private ReadOnly sOut As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
    Private ReadOnly lstSteps As New Queue(Of Func(Of Boolean))
    Private ReadOnly lstMessages As New List(Of String)

    ''' <summary>Runs the host on the layers until the dialog hides; returns what the host wrote.</summary>
    Private Function Run(ParamArray sLayers() As String) As String
        Dim pOut As New StringWriter
        Console.SetOut(pOut)
        Dim dEnd = Now.AddSeconds(60)
        Using pTimer As New Timer With {.Interval = 50}
            AddHandler pTimer.Tick, Sub()
                                        If lstSteps.Count > 0 AndAlso lstSteps.Peek()() Then lstSteps.Dequeue()
                                        ' A step that never comes ends the run, and the test fails.
                                        If Now > dEnd Then Application.OpenForms.Cast(Of Form).Where(Function(f) f.Visible).ToList().ForEach(Sub(f) f.Close())
                                    End Sub
            pTimer.Start()
            ArcMap.Main(sLayers.Select(Function(s) Path.Combine(sData, s & ".shp")).ToArray())
        End Using
        Assert.Empty(lstSteps)
        Return pOut.ToString()
    End Function

    ''' <summary>Posts the action to the top form once it is the one wanted.</summary>
    Private Sub OnTop(ByVal pWanted As Func(Of Form, Boolean), ByVal pAction As Action(Of Form))
        lstSteps.Enqueue(Function()
                             Dim pTop = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(f) f.Visible)
                             If pTop Is Nothing OrElse Not pWanted(pTop) Then Return False
                             pTop.BeginInvoke(pAction, pTop)
                             Return True
                         End Function)
    End Sub

    Private Sub OnDialog(ByVal pAction As Action(Of Form))
        OnTop(Function(f) TypeOf f Is frmParam, pAction)
    End Sub

    Private Sub Click(ByVal sButton As String)
        OnDialog(Sub(f) CType(f.Controls(sButton), Button).PerformClick())
    End Sub

    Private Sub SetText(ByVal sControl As String, ByVal sText As String)
        OnDialog(Sub(f) f.Controls(sControl).Text = sText)
    End Sub

    Private Function Items(ByVal pForm As Form, ByVal sList As String) As String()
        Return CType(pForm.Controls(sList), ListBox).Items.Cast(Of String).ToArray()
    End Function

    ''' <summary>Keeps the message box's text and presses one of its buttons.</summary>
    Private Sub Answer(ByVal sButton As String)
        OnTop(Function(f) f.GetType().Name = "MessageBoxForm",
              Sub(f)
                  lstMessages.Add(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f))
                  f.Controls.OfType(Of Button).First(Function(b) b.Text = sButton).PerformClick()
              End Sub)
    End Sub

    ''' <summary>Types a file name into the save dialog and saves, or cancels it when there is none.</summary>
    Private Sub Save(ByVal sFile As String)
        OnTop(Function(f) f.Text = "Enter a Name for Output Shapefile.",
              Sub(f)
                  f.Controls.OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = sFile
                  f.Controls.OfType(Of Button).First(Function(b) b.Text = If(sFile Is Nothing, "Cancel", "Save")).PerformClick()
              End Sub)
    End Sub

    <Fact>
    Public Sub StartListsTheMapLayersAndCancelHidesTheDialog()
        Dim sLayers() As String = Nothing
        OnDialog(Sub(f) sLayers = Items(f, "lstLayer"))
        Click("btnCancel")
        Run("zones", "lakes")
        Assert.Equal({"zones", "lakes"}, sLayers)
    End Sub
End Class
