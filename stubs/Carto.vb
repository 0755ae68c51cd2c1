' Stand-in for the host's mapping library (ESRI.ArcGIS.Carto): a map of layers, and feature layers
' over the stand-in's feature classes.
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.Carto
    ''' <summary>
    ''' ILayer and IFeatureLayer here carry only what the tests reach.
    ''' </summary>
    Public Interface ILayer
        Property Name As String
    End Interface

    Public Interface IFeatureLayer
        Inherits ILayer
        Property FeatureClass As IFeatureClass
        Function Search(ByVal queryFilter As Object, ByVal recycling As Boolean) As ICursor
    End Interface

    Public Interface IMap
        ReadOnly Property LayerCount As Integer
        ReadOnly Property Layer(ByVal index As Integer) As ILayer
        Sub AddLayer(ByVal layer As ILayer)
    End Interface

    Public Interface IActiveView
        Sub Refresh()
    End Interface

    Public Class FeatureLayer
        Implements IFeatureLayer, IGeoDataset
        Public Property Name As String Implements ILayer.Name
        Public Property FeatureClass As IFeatureClass Implements IFeatureLayer.FeatureClass

        ''' <summary>
        ''' The query filter and recycling flag are ignored; ArcObjects returns only the features
        ''' that match the filter.
        ''' </summary>
        Public Function Search(ByVal queryFilter As Object, ByVal recycling As Boolean) As ICursor Implements IFeatureLayer.Search
            Return FeatureClass.Search(queryFilter, recycling)
        End Function

        Public ReadOnly Property SpatialReference As ISpatialReference Implements IGeoDataset.SpatialReference
            Get
                ' This is Nothing when the shapefile has no .prj; ArcObjects gives an unknown
                ' coordinate system instead.
                Return CType(FeatureClass, FeatureClass).pSR
            End Get
        End Property
    End Class

    Public Class Map
        Inherits List(Of ILayer)
        Implements IMap

        Public ReadOnly Property LayerCount As Integer Implements IMap.LayerCount
            Get
                Return Count
            End Get
        End Property

        Public ReadOnly Property Layer(ByVal index As Integer) As ILayer Implements IMap.Layer
            Get
                Return Me(index)
            End Get
        End Property

        Public Sub AddLayer(ByVal layer As ILayer) Implements IMap.AddLayer
            Add(layer)
        End Sub
    End Class
End Namespace
