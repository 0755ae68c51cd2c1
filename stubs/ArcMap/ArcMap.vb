' Stand-in for the host program (ArcMap): it loads shapefiles into its focus map, creates the
' plug-in's command, calls OnCreate and OnClick, and runs until the dialog is hidden. It draws
' nothing: its view's Refresh writes the map's layer names to standard output.
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.SystemUI

Public Class HostApplication
    Implements IApplication
    Public ReadOnly Property Document As Object = New MxDocument Implements IApplication.Document
End Class

Public Class MxDocument
    Implements IMxDocument, IActiveView
    Public ReadOnly Property FocusMap As IMap = New Map Implements IMxDocument.FocusMap

    Public ReadOnly Property ActiveView As IActiveView Implements IMxDocument.ActiveView
        Get
            Return Me
        End Get
    End Property

    Public Sub Refresh() Implements IActiveView.Refresh
        For i = 0 To FocusMap.LayerCount - 1
            Console.WriteLine(FocusMap.Layer(i).Name)
        Next
    End Sub
End Class

Public Module ArcMap
    ''' <summary>Each argument is a shapefile, added as a layer named after the file.</summary>
    Public Sub Main(ByVal args() As String)
        Dim pApp As New HostApplication
        For Each sFile In args
            Dim pLayer As IFeatureLayer = New FeatureLayer
            pLayer.FeatureClass = New ShapefileWorkspaceFactory().OpenFromFile(IO.Path.GetDirectoryName(IO.Path.GetFullPath(sFile)), 0).OpenFeatureClass(IO.Path.GetFileNameWithoutExtension(sFile))
            pLayer.Name = pLayer.FeatureClass.AliasName
            pApp.Document.FocusMap.AddLayer(pLayer)
        Next
        Dim pCommand As ICommand = New Gen3Dflows.cmdGen3Dflows
        pCommand.OnCreate(pApp)
        pCommand.OnClick()
        Do While Application.OpenForms.Cast(Of Form).Any(Function(pForm) pForm.Visible)
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
    End Sub
End Module
