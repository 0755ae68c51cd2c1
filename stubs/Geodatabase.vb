' Stand-in for the host's geodatabase library (ESRI.ArcGIS.Geodatabase): fields, feature classes and
' features of shapefiles, read and written by NetTopologySuite.IO.Esri.Shapefile.
Imports ESRI.ArcGIS.Geometry
Imports NetTopologySuite.IO.Esri
Imports NetTopologySuite.IO.Esri.Dbf
Imports NetTopologySuite.IO.Esri.Dbf.Fields
Imports NetTopologySuite.IO.Esri.Shapefiles.Writers

Namespace ESRI.ArcGIS.Geodatabase
    Public Enum esriFieldType
        esriFieldTypeInteger
        esriFieldTypeDouble
        esriFieldTypeString
        esriFieldTypeOID
        esriFieldTypeGeometry
    End Enum

    Public Enum esriFeatureType
        esriFTSimple
    End Enum

    Public Interface IField
        ReadOnly Property Name As String
        ReadOnly Property Type As esriFieldType
    End Interface

    Public Interface IFieldEdit
        WriteOnly Property Name_2 As String
        WriteOnly Property Type_2 As esriFieldType
        WriteOnly Property Length_2 As Integer
        WriteOnly Property GeometryDef_2 As IGeometryDef
    End Interface

    Public Class Field
        Implements IField, IFieldEdit
        Public Property Name As String Implements IField.Name, IFieldEdit.Name_2
        Public Property Type As esriFieldType Implements IField.Type, IFieldEdit.Type_2
        Public Property Length As Integer Implements IFieldEdit.Length_2
        Public Property GeometryDef As IGeometryDef Implements IFieldEdit.GeometryDef_2
    End Class

    Public Interface IFields
        ReadOnly Property FieldCount As Integer
        ReadOnly Property Field(ByVal index As Integer) As IField
        Function FindField(ByVal name As String) As Integer
    End Interface

    Public Interface IFieldsEdit
        Sub AddField(ByVal field As IField)
    End Interface

    Public Class Fields
        Inherits List(Of IField)
        Implements IFields, IFieldsEdit

        Public ReadOnly Property FieldCount As Integer Implements IFields.FieldCount
            Get
                Return Count
            End Get
        End Property

        Public ReadOnly Property Field(ByVal index As Integer) As IField Implements IFields.Field
            Get
                Return Me(index)
            End Get
        End Property

        Public Function FindField(ByVal name As String) As Integer Implements IFields.FindField
            Return FindIndex(Function(pField) pField.Name = name)
        End Function

        Public Sub AddField(ByVal field As IField) Implements IFieldsEdit.AddField
            Add(field)
        End Sub
    End Class

    Public Interface IGeometryDef
    End Interface

    Public Interface IGeometryDefEdit
        WriteOnly Property GeometryType_2 As esriGeometryType
        WriteOnly Property HasM_2 As Boolean
        WriteOnly Property HasZ_2 As Boolean
        WriteOnly Property SpatialReference_2 As ISpatialReference
    End Interface

    Public Class GeometryDef
        Implements IGeometryDef, IGeometryDefEdit
        Public Property GeometryType As esriGeometryType Implements IGeometryDefEdit.GeometryType_2
        Public Property HasM As Boolean Implements IGeometryDefEdit.HasM_2
        Public Property HasZ As Boolean Implements IGeometryDefEdit.HasZ_2
        Public Property SpatialReference As ISpatialReference Implements IGeometryDefEdit.SpatialReference_2
    End Class

    Public Interface IGeoDataset
        ReadOnly Property SpatialReference As ISpatialReference
    End Interface

    Public Interface ICursor
        Function NextRow() As IFeature
    End Interface

    Public Interface IFeatureCursor
        Function NextFeature() As IFeature
    End Interface

    Friend Class Cursor
        Implements ICursor, IFeatureCursor
        Friend pClass As FeatureClass
        Private lNext As Integer

        Public Function NextRow() As IFeature Implements ICursor.NextRow, IFeatureCursor.NextFeature
            If lNext = pClass.pRows.Count Then Return Nothing
            lNext += 1
            Return pClass.pRows(lNext - 1)
        End Function
    End Class

    Public Interface IDataStatistics
        Property Field As String
        Property Cursor As ICursor
        ReadOnly Property Statistics As IStatisticsResults
    End Interface

    Public Interface IStatisticsResults
        ReadOnly Property Maximum As Double
    End Interface

    Public Class DataStatistics
        Implements IDataStatistics, IStatisticsResults
        Public Property Field As String Implements IDataStatistics.Field
        Public Property Cursor As ICursor Implements IDataStatistics.Cursor
        Public ReadOnly Property Maximum As Double Implements IStatisticsResults.Maximum

        ''' <summary>Reads the cursor to its end; the maximum is 0 when it has no rows.</summary>
        Public ReadOnly Property Statistics As IStatisticsResults Implements IDataStatistics.Statistics
            Get
                Dim lstValues As New List(Of Double)
                Dim pRow As Feature = Cursor.NextRow()
                Do Until pRow Is Nothing
                    lstValues.Add(pRow.Value(pRow.pClass.FindField(Field)))
                    pRow = Cursor.NextRow()
                Loop
                _Maximum = lstValues.DefaultIfEmpty().Max()
                Return Me
            End Get
        End Property
    End Class

    Public Interface IFeature
        Property Shape As Object
        ReadOnly Property ShapeCopy As Object
        Property Value(ByVal index As Integer) As Object
        Sub Store()
    End Interface

    Public Class Feature
        Implements IFeature
        Friend pClass As FeatureClass
        Friend pValues() As Object
        Public Property Shape As Object Implements IFeature.Shape

        Public ReadOnly Property ShapeCopy As Object Implements IFeature.ShapeCopy
            Get
                ' Shape is cast to Polygon, so any other shape throws here; ArcObjects copies any
                ' geometry.
                Return New Polygon With {.Shape = CType(Shape, Polygon).Shape.Copy()}
            End Get
        End Property

        Public Property Value(ByVal index As Integer) As Object Implements IFeature.Value
            Get
                Return pValues(index)
            End Get
            Set(ByVal value As Object)
                pValues(index) = value
            End Set
        End Property

        Public Sub Store() Implements IFeature.Store
            ' Only the in-memory list changes, so a class opened by OpenFeatureClass is never
            ' written back; ArcObjects saves a stored edit to the shapefile.
            If Not pClass.pRows.Contains(Me) Then pClass.pRows.Add(Me)
        End Sub
    End Class

    Public Interface IFeatureClass
        ReadOnly Property Fields As IFields
        ReadOnly Property AliasName As String
        ReadOnly Property ShapeType As esriGeometryType
        Function FeatureCount(ByVal queryFilter As Object) As Integer
        Function FindField(ByVal name As String) As Integer
        Function Search(ByVal queryFilter As Object, ByVal recycling As Boolean) As IFeatureCursor
        Function CreateFeature() As IFeature
    End Interface

    Public Interface IDataset
        ReadOnly Property Workspace As Object
    End Interface

    ''' <summary>
    ''' A shapefile's class: FID (its record number), Shape, then its dBASE fields. Records marked
    ''' deleted are left out, with their numbers. sPath is the shapefile's path without ".shp".
    ''' </summary>
    Public Class FeatureClass
        Implements IFeatureClass, IDataset
        Friend sPath As String
        Friend pFields As New Fields
        Friend pRows As New List(Of Feature)
        Friend pSR As ISpatialReference
        Public Property Workspace As Object Implements IDataset.Workspace
        Public Property GeometryType As esriGeometryType Implements IFeatureClass.ShapeType

        Public ReadOnly Property Fields As IFields Implements IFeatureClass.Fields
            Get
                Return pFields
            End Get
        End Property

        Public ReadOnly Property AliasName As String Implements IFeatureClass.AliasName
            Get
                Return IO.Path.GetFileName(sPath)
            End Get
        End Property

        Public Function FeatureCount(ByVal queryFilter As Object) As Integer Implements IFeatureClass.FeatureCount
            ' The query filter is ignored and every row is counted; ArcObjects counts only the
            ' features that match it.
            Return pRows.Count
        End Function

        Public Function FindField(ByVal name As String) As Integer Implements IFeatureClass.FindField
            Return pFields.FindField(name)
        End Function

        Public Function Search(ByVal queryFilter As Object, ByVal recycling As Boolean) As IFeatureCursor Implements IFeatureClass.Search
            ' The filter and recycling flag are ignored, and the cursor hands out the class's own
            ' Feature objects; ArcObjects filters the rows it returns.
            Return New Cursor With {.pClass = Me}
        End Function

        Public Function CreateFeature() As IFeature Implements IFeatureClass.CreateFeature
            ' No object ID is given, so FID stays Nothing like every other value; ArcObjects
            ' assigns the new feature its OID.
            Return New Feature With {.pClass = Me, .pValues = New Object(pFields.Count - 1) {}}
        End Function

        ''' <summary>Numbers without decimals are Integer fields, other numbers Double, the rest String.</summary>
        Friend Sub Read()
            pFields.AddField(New Field With {.Name = "FID", .Type = esriFieldType.esriFieldTypeOID})
            pFields.AddField(New Field With {.Name = "Shape", .Type = esriFieldType.esriFieldTypeGeometry})
            Using pReader = Shapefile.OpenRead(sPath & ".shp")
                For Each pDbfField As DbfField In pReader.Fields
                    Dim eType = esriFieldType.esriFieldTypeString
                    If pDbfField.FieldType = DbfType.Numeric Or pDbfField.FieldType = DbfType.Float Then
                        eType = If(pDbfField.NumericScale = 0, esriFieldType.esriFieldTypeInteger, esriFieldType.esriFieldTypeDouble)
                    End If
                    pFields.AddField(New Field With {.Name = pDbfField.Name, .Type = eType})
                Next
                If pReader.Projection IsNot Nothing Then pSR = New SpatialReference With {.Wkt = pReader.Projection}
                Select Case pReader.ShapeType
                    Case ShapeType.Polygon, ShapeType.PolygonM, ShapeType.PolygonZM
                        GeometryType = esriGeometryType.esriGeometryPolygon
                    Case ShapeType.PolyLine, ShapeType.PolyLineM, ShapeType.PolyLineZM
                        GeometryType = esriGeometryType.esriGeometryPolyline
                    Case Else
                        ' Multipoint and null shape types also land here as points; ArcObjects
                        ' reports esriGeometryMultipoint for a multipoint shapefile.
                        GeometryType = esriGeometryType.esriGeometryPoint
                End Select
                Dim bDeleted As Boolean, lRecord As Integer = -1
                Do While pReader.Read(bDeleted)
                    lRecord += 1
                    If bDeleted Then Continue Do
                    Dim lstValues As New List(Of Object) From {lRecord, Nothing}
                    lstValues.AddRange(pReader.Fields.Select(Function(pDbfField) pDbfField.Value))
                    ' Every shape is wrapped as a Polygon, whatever the shapefile's type;
                    ' ArcObjects gives a Point or a Polyline for those shapefiles.
                    pRows.Add(New Feature With {.pClass = Me, .pValues = lstValues.ToArray(), .Shape = New Polygon With {.Shape = pReader.Geometry}})
                Loop
            End Using
        End Sub

        ''' <summary>
        ''' Writes the stored features as polylines with the Integer fields, each a dBASE number of
        ''' its Length, and a .prj unless the coordinate system is unknown.
        ''' </summary>
        Friend Sub Write()
            Dim pDef As GeometryDef = pFields.OfType(Of Field).First(Function(pField) pField.Type = esriFieldType.esriFieldTypeGeometry).GeometryDef
            ' Only Integer fields are written, and the shape is always a polyline; ArcObjects
            ' writes every field, with the geometry type that the class declares.
            Dim lstIndex = Enumerable.Range(0, pFields.Count).Where(Function(i) pFields(i).Type = esriFieldType.esriFieldTypeInteger).ToList()
            Dim pOptions As New ShapefileWriterOptions(If(pDef.HasZ, ShapeType.PolyLineZM, ShapeType.PolyLine),
                lstIndex.Select(Function(i) New DbfNumericInt64Field(pFields(i).Name, CType(pFields(i), Field).Length)).ToArray())
            pOptions.Projection = CType(pDef.SpatialReference, SpatialReference)?.Wkt
            Using pWriter = Shapefile.OpenWrite(sPath & ".shp", pOptions)
                For Each pFeature In pRows
                    pWriter.Geometry = CType(pFeature.Shape, Polyline).ToGeometry()
                    For i = 0 To lstIndex.Count - 1
                        pWriter.Fields(i).Value = CLng(pFeature.pValues(lstIndex(i)))
                    Next
                    pWriter.Write()
                Next
            End Using
        End Sub
    End Class

    Public Interface IFeatureWorkspace
        Function OpenFeatureClass(ByVal name As String) As IFeatureClass
        Function CreateFeatureClass(ByVal name As String, ByVal fields As IFields, ByVal CLSID As Object, ByVal EXTCLSID As Object, ByVal featureType As esriFeatureType, ByVal shapeFieldName As String, ByVal configKeyword As String) As IFeatureClass
    End Interface

    Public Interface IWorkspaceEdit
        Sub StartEditing(ByVal withUndoRedo As Boolean)
        Sub StartEditOperation()
        Sub StopEditOperation()
        Sub AbortEditOperation()
        Sub StopEditing(ByVal saveEdits As Boolean)
    End Interface

    Public Interface IWorkspaceFactory
        Function OpenFromFile(ByVal fileName As String, ByVal hWnd As Integer) As IFeatureWorkspace
    End Interface
End Namespace
