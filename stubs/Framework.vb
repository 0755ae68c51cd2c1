' Stand-in for the host's application interfaces (ESRI.ArcGIS.Framework, ArcMapUI and SystemUI):
' the host's part in ArcMap/ implements them, the plug-in's command implements ICommand.
Imports ESRI.ArcGIS.Carto

Namespace ESRI.ArcGIS.Framework
    Public Interface IApplication
        ReadOnly Property Document As Object
    End Interface
End Namespace

Namespace ESRI.ArcGIS.ArcMapUI
    Public Interface IMxDocument
        ReadOnly Property FocusMap As IMap
        ReadOnly Property ActiveView As IActiveView
    End Interface
End Namespace

Namespace ESRI.ArcGIS.SystemUI
    Public Interface ICommand
        Sub OnCreate(ByVal hook As Object)
        Sub OnClick()
    End Interface
End Namespace
