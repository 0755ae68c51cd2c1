' Stand-in for the host's shapefile data source (ESRI.ArcGIS.DataSourcesFile): a folder of
' shapefiles as a workspace.
Imports ESRI.ArcGIS.Geodatabase

Namespace ESRI.ArcGIS.DataSourcesFile
    Public Class ShapefileWorkspaceFactory
        Implements IWorkspaceFactory

        Public Function OpenFromFile(ByVal fileName As String, ByVal hWnd As Integer) As IFeatureWorkspace Implements IWorkspaceFactory.OpenFromFile
            Return New ShapefileWorkspace With {.sFolder = fileName}
        End Function
    End Class

    ''' <summary>The classes it creates are written when StopEditing(True) saves their stored features.</summary>
    Friend Class ShapefileWorkspace
        Implements IFeatureWorkspace, IWorkspaceEdit
        Friend sFolder As String
        Private lstCreated As New List(Of FeatureClass)

        Public Function OpenFeatureClass(ByVal name As String) As IFeatureClass Implements IFeatureWorkspace.OpenFeatureClass
            Dim pClass As New FeatureClass With {.sPath = IO.Path.Combine(sFolder, name), .Workspace = Me}
            pClass.Read()
            Return pClass
        End Function

        ''' <summary>
        ''' Nothing reaches disk until StopEditing(True); ArcObjects creates the shapefile at once.
        ''' </summary>
        Public Function CreateFeatureClass(ByVal name As String, ByVal fields As IFields, ByVal CLSID As Object, ByVal EXTCLSID As Object, ByVal featureType As esriFeatureType, ByVal shapeFieldName As String, ByVal configKeyword As String) As IFeatureClass Implements IFeatureWorkspace.CreateFeatureClass
            Dim pClass As New FeatureClass With {.sPath = IO.Path.Combine(sFolder, name), .pFields = fields, .Workspace = Me}
            lstCreated.Add(pClass)
            Return pClass
        End Function

        Public Sub StartEditing(ByVal withUndoRedo As Boolean) Implements IWorkspaceEdit.StartEditing
        End Sub

        Public Sub StartEditOperation() Implements IWorkspaceEdit.StartEditOperation
        End Sub

        Public Sub StopEditOperation() Implements IWorkspaceEdit.StopEditOperation
        End Sub

        ''' <summary>
        ''' This does nothing, so the operation's stored features stay; ArcObjects rolls them back.
        ''' </summary>
        Public Sub AbortEditOperation() Implements IWorkspaceEdit.AbortEditOperation
        End Sub

        Public Sub StopEditing(ByVal saveEdits As Boolean) Implements IWorkspaceEdit.StopEditing
            If saveEdits Then lstCreated.ForEach(Sub(pClass) pClass.Write())
        End Sub
    End Class
End Namespace
