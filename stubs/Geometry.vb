' Stand-in for the host's geometry library (ESRI.ArcGIS.Geometry): polygons read from shapefiles,
' measured by NetTopologySuite, and the points, lines and polylines that the plug-in builds.
Imports NetTopologySuite.Geometries

Namespace ESRI.ArcGIS.Geometry
    Public Enum esriGeometryType
        esriGeometryPoint
        esriGeometryPolyline
        esriGeometryPolygon
    End Enum

    Public Interface ISpatialReference
    End Interface

    ''' <summary>A coordinate system as the text of a shapefile's .prj.</summary>
    Public Class SpatialReference
        Implements ISpatialReference
        Friend Wkt As String
    End Class

    Public Class UnknownCoordinateSystem
        Inherits SpatialReference
    End Class

    Public Interface IZAware
        Property ZAware As Boolean
    End Interface

    Public Interface IPoint
        Property Z As Double
    End Interface

    Public Class Point
        Implements IPoint, IZAware
        Friend X, Y As Double
        Public Property Z As Double Implements IPoint.Z
        Public Property ZAware As Boolean Implements IZAware.ZAware
    End Class

    Public Interface IArea
        ReadOnly Property Centroid As IPoint
    End Interface

    Public Class Polygon
        Implements IArea
        Friend Shape As NetTopologySuite.Geometries.Geometry

        Public ReadOnly Property Centroid As IPoint Implements IArea.Centroid
            Get
                Return New Point With {.X = Shape.Centroid.X, .Y = Shape.Centroid.Y}
            End Get
        End Property
    End Class

    Public Interface ILine
        Property FromPoint As IPoint
        Property ToPoint As IPoint
    End Interface

    Public Class Line
        Implements ILine
        Public Property FromPoint As IPoint Implements ILine.FromPoint
        Public Property ToPoint As IPoint Implements ILine.ToPoint
    End Class

    Public Interface ISegmentCollection
        Sub AddSegment(ByVal segment As ILine)
    End Interface

    Public Class Path
        Inherits List(Of ILine)
        Implements ISegmentCollection

        Public Sub AddSegment(ByVal segment As ILine) Implements ISegmentCollection.AddSegment
            Add(segment)
        End Sub
    End Class

    Public Interface IGeometryCollection
        Sub AddGeometry(ByVal geometry As Object)
    End Interface

    Public Class Polyline
        Inherits List(Of Path)
        Implements IGeometryCollection, IZAware
        ''' <summary>
        ''' ZAware is kept but never read, and Write stores Z values either way; ArcObjects rejects
        ''' a geometry that is not Z-aware for a class with Z values.
        ''' </summary>
        Public Property ZAware As Boolean Implements IZAware.ZAware

        Public Sub AddGeometry(ByVal geometry As Object) Implements IGeometryCollection.AddGeometry
            Add(geometry)
        End Sub

        ''' <summary>Each path becomes a line string through its segments' end points.</summary>
        Friend Function ToGeometry() As MultiLineString
            Dim pLines As New List(Of LineString)
            For Each pPath As Path In Me
                Dim pPoints As New List(Of IPoint) From {pPath(0).FromPoint}
                pPoints.AddRange(pPath.Select(Function(pSeg) pSeg.ToPoint))
                pLines.Add(New LineString(pPoints.Select(Function(pPoint As Point) New CoordinateZ(pPoint.X, pPoint.Y, pPoint.Z)).ToArray()))
            Next
            Return New MultiLineString(pLines.ToArray())
        End Function
    End Class
End Namespace
