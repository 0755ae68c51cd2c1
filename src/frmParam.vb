' Builds a 3D flow-line shapefile from a polygon layer of the focus map. Every ordered pair of
' polygons, self-pairs included, gets one straight line. Each line runs from the first polygon's
' centroid, raised to a height the user gives, down to the second polygon's centroid at height
' zero. The handlers fill the layer and field lists and take the output folder and name. On OK
' they validate the input, derive field names and a digit count from the chosen integer ID field,
' then call CreateShapeFile and then CreateLine. The form-level fields carry these values between
' handlers, and both routines read some of them directly instead of taking them as parameters.
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.CatalogUI

Public Class frmParam
    ''' <summary>
    ''' Set once on Load; every layer lookup in the form goes through this map.
    ''' </summary>
    Dim pMap As IMap
    ''' <summary>
    ''' sPath and sFilename are set only by btnFolder_Click, so they stay empty until an output is
    ''' chosen, which btnOK_Click checks.
    ''' </summary>
    Dim sPath As String
    Dim sFilename As String
    ''' <summary>
    ''' Set in btnOK_Click from the chosen field; CreateLine reads it to find the ID in each
    ''' polygon.
    ''' </summary>
    Dim sPntIDName As String
    ''' <summary>
    ''' sFidName and sTidName are derived in btnOK_Click and must be set before CreateShapeFile
    ''' names its from and to fields with them.
    ''' </summary>
    Dim sFidName As String
    Dim sTidName As String
    Const sNetIDName = "NetID"
    Dim dFpointZ As Double
    ''' <summary>
    ''' Number of decimal digits in the largest ID, used by CreateLine as the scale when packing two
    ''' IDs into one NetID.
    ''' </summary>
    Dim intDigits As Integer
    Private Sub frmParam_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The focus map is captured when the form loads, so the layer list reflects the map at
        ' that moment.
        pMap = gMxDoc.FocusMap

        LoadLayers(pMap)
    End Sub

    Sub LoadLayers(ByVal pMap As IMap)
        lstLayer.Items.Clear()

        Dim i As Integer

        For i = 0 To pMap.LayerCount - 1
            Dim pLayer As ILayer
            pLayer = pMap.Layer(i)

            ' Only polygon feature layers are listed, as each flow joins the centroids of two polygons.
            If TypeOf pLayer Is IFeatureLayer AndAlso CType(pLayer, IFeatureLayer).FeatureClass.ShapeType = esriGeometryType.esriGeometryPolygon Then
                lstLayer.Items.Add(pLayer.Name)
            End If
        Next i
    End Sub
    ''' <summary>
    ''' Lists every field of the chosen layer whatever its type; the integer check waits until OK is
    ''' pressed.
    ''' </summary>
    Private Sub lstLayer_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstLayer.SelectedIndexChanged
        lstField.Items.Clear()

        Dim sLayerName As String
        Dim pFeaturelayer As IFeatureLayer
        sLayerName = lstLayer.Text
        If sLayerName = "" Then
            Exit Sub
        End If

        pFeaturelayer = GetLayer(pMap, esriGeometryType.esriGeometryPolygon, sLayerName)

        Dim pFields As IFields
        pFields = pFeaturelayer.FeatureClass.Fields
        Dim i As Integer

        For i = 0 To pFields.FieldCount - 1
            lstField.Items.Add(pFields.Field(i).Name)
        Next i

    End Sub
    ''' <summary>
    ''' Scans layers in index order and returns the first whose name matches, leaving the loop
    ''' through the GoTo. An empty map gives Nothing. Matching is by name only, so two layers with
    ''' the same name resolve to the lower index.
    ''' </summary>
    Function GetLayer(ByVal pMap As IMap, ByVal iGeometryType As esriGeometryType, ByVal sLayerName As String) As IFeatureLayer
        'search esrigeometryType may be useful to program flow.
        Dim i As Integer
        Dim pLayer As ILayer = Nothing
        If pMap.LayerCount = 0 Then
            GetLayer = Nothing
            Exit Function
        End If
        For i = 0 To pMap.LayerCount - 1
            pLayer = pMap.Layer(i)
            If pLayer.Name = sLayerName Then
                GoTo 10
            End If

        Next i

10:
        Return pLayer
    End Function


    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Hiding keeps the form object and its field values alive rather than disposing them.
        Me.Hide()
    End Sub

#Region "drawline"
    ''' <summary>
    ''' Validates the inputs, derives the output field names and the NetID scale from the ID field,
    ''' creates the empty shapefile, fills it with lines, and then offers to add it to the map.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click

        If lstLayer.Text = "" Then

            MessageBox.Show("A polygon layer needs to be selected!", "Error...", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        If lstField.Text = "" Then
            MessageBox.Show("An ID field needs to be selected!", "Error...", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        ' OrElse stops before the string-to-number comparison when the text is not numeric, so
        ' that comparison never sees non-numeric text.
        If IsNumeric(txtHeight.Text) = False OrElse txtHeight.Text < 0 Then
            MessageBox.Show("A positive number should be assigned", "Error...", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        ' Only the folder dialog sets these, so pressing OK before choosing an output stops here.
        If sFilename = "" Or sPath = "" Then
            MessageBox.Show("An output name is not specified", "Error...", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        dFpointZ = CDbl(txtHeight.Text)

        Dim sLayerName As String
        Dim pFeaturelayer As IFeatureLayer
        sLayerName = lstLayer.Text
        If sLayerName = "" Then
            Exit Sub
        End If
        sPntIDName = lstField.Text
        pFeaturelayer = GetLayer(pMap, esriGeometryType.esriGeometryPolygon, sLayerName)

        Dim pGeoDataSet As IGeoDataset
        Dim lFldIndex As Long
        Dim pField As IField
        Dim lFldType As Integer
        pGeoDataSet = pFeaturelayer 'polygon data set; get spatial reference from the dataset
        ' The field name comes from the layer's own field list, so FindField finds it.
        lFldIndex = pFeaturelayer.FeatureClass.Fields.FindField(sPntIDName)
        pField = pFeaturelayer.FeatureClass.Fields.Field(lFldIndex)
        lFldType = pField.Type

        'check if the field type is integer or object ID
        If lFldType <> esriFieldType.esriFieldTypeInteger And lFldType <> esriFieldType.esriFieldTypeOID Then
            MessageBox.Show("The field type of " & sPntIDName & " is not INTEGER!", "Error...", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            ' Clearing the selection makes the user pick another field before trying again.
            lstField.SelectedIndex = -1
            Exit Sub
        End If

        Dim pCursor As ICursor
        Dim pDataStatistics As IDataStatistics
        Dim pResult As IStatisticsResults
        Dim pOutputLayer As IFeatureLayer
        Dim pFeatureClass As IFeatureClass
        Dim lMaxValue As Long

        ' A cursor with no filter covers every feature, so the statistic is taken over the whole
        ' layer.
        pCursor = pFeaturelayer.Search(Nothing, False)
        pDataStatistics = New DataStatistics
        pDataStatistics.Field = sPntIDName
        pDataStatistics.Cursor = pCursor

        pResult = pDataStatistics.Statistics
        lMaxValue = pResult.Maximum
        ' The digit count of the largest ID sets the NetID scale; with a maximum of 345 this gives
        ' 3, so IDs are shifted by 1000.
        intDigits = CStr(lMaxValue).Length
        ' Shapefile field names are limited to 10 characters; an ID field named POLYGON_ID gives
        ' f_POLYGON_ here and t_POLYGON_ below.
        sFidName = Strings.Left("f_" & sPntIDName, 10)
        sTidName = Strings.Left("t_" & sPntIDName, 10)
        Dim pSR As ISpatialReference
        ' A layer without a spatial reference still gets one, so the new geometry definition is
        ' never left without it.
        If pGeoDataSet.SpatialReference Is Nothing Then
            pSR = New UnknownCoordinateSystem
        Else
            pSR = pGeoDataSet.SpatialReference
        End If

        ' sFidName and sTidName must already be set above, because CreateShapeFile names its
        ' fields from them.
        pFeatureClass = CreateShapeFile(sPath, sFilename, esriGeometryType.esriGeometryPolyline, pField.Name, False, True, pSR)

        CreateLine(pFeatureClass, pFeaturelayer.FeatureClass, dFpointZ)
        Dim pMsgBoxResult As DialogResult
        pMsgBoxResult = MessageBox.Show(sFilename & " is created in " & sPath & " folder." & vbCrLf & "Do you want to add the output in the current map?", "3D flow lines", MessageBoxButtons.YesNo, MessageBoxIcon.Question)

        ' On No the shapefile stays on disk; only adding it to the map is skipped.
        If pMsgBoxResult = Windows.Forms.DialogResult.Yes Then
            pOutputLayer = New FeatureLayer
            pOutputLayer.FeatureClass = pFeatureClass
            pOutputLayer.Name = pFeatureClass.AliasName
            pMap.AddLayer(pOutputLayer)
            gMxDoc.ActiveView.Refresh()
        End If
        Me.Hide()
    End Sub
    ''' <summary>
    ''' Opens a save dialog filtered to shapefiles and records the chosen folder and name for
    ''' btnOK_Click.
    ''' </summary>
    Private Sub btnFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFolder.Click
        Dim pgxDialog As IGxDialog
        Dim pgxObjFilter As IGxObjectFilter
        Dim pGxFile As IGxFile

        pgxDialog = New GxDialog
        pgxObjFilter = New GxFilterShapefiles
        pgxDialog.ObjectFilter = pgxObjFilter
        pgxDialog.Title = "Enter a Name for Output Shapefile."
        ' On cancel the earlier path and name, if any, are kept.
        If Not pgxDialog.DoModalSave(0) Then
            Exit Sub
        End If
        pGxFile = pgxDialog.FinalLocation

        sPath = pGxFile.Path
        sFilename = pgxDialog.Name
        lblOutputLocation.Text = sPath & "\" & sFilename

        Me.Focus()
    End Sub
    ''' <summary>
    ''' Opens the folder as a shapefile workspace and creates a feature class with a Z-aware
    ''' polyline shape field plus integer from, to and NetID fields.
    ''' </summary>
    Function CreateShapeFile(ByVal sPath As String, ByVal sFilename As String, ByVal geometryType As esriGeometryType, ByVal pIDFldName As String, ByVal hasM As Boolean, ByVal hasZ As Boolean, ByVal pSR As ISpatialReference) As IFeatureClass
        Dim pWSF As IWorkspaceFactory
        pWSF = New ShapefileWorkspaceFactory
        Dim pFeatureWorkspace As IFeatureWorkspace

        ' The folder path serves as the workspace; the file itself comes from CreateFeatureClass
        ' below.
        pFeatureWorkspace = pWSF.OpenFromFile(sPath, 0)

        ' Create Fields
        Dim pFields As IFields
        Dim pFieldsEdit As IFieldsEdit
        pFields = New ESRI.ArcGIS.Geodatabase.Fields
        pFieldsEdit = pFields
        Dim pField As IField
        Dim pFieldEdit As IFieldEdit

        ''''''SHAPE Field
        pField = New ESRI.ArcGIS.Geodatabase.Field
        pFieldEdit = pField
        pFieldEdit.Name_2 = "shape"
        pFieldEdit.Type_2 = esriFieldType.esriFieldTypeGeometry
        ''''''optional to assign different geometry definition
        'create a new geometry definition for shapefile's geometry field
        Dim pGeometryDef As IGeometryDef
        Dim pGeometryDefEdit As IGeometryDefEdit

        pGeometryDef = New GeometryDef
        pGeometryDefEdit = pGeometryDef
        With pGeometryDefEdit
            .GeometryType_2 = esriGeometryType.esriGeometryPolyline
            .HasM_2 = hasM
            ' Called with hasZ True, so each stored line keeps the start and end heights that
            ' CreateLine sets.
            .HasZ_2 = hasZ
            .SpatialReference_2 = pSR
        End With
        pFieldEdit.GeometryDef_2 = pGeometryDefEdit

        pFieldsEdit.AddField(pField)

        '''''Flow_From Field 
        pField = New Field
        pFieldEdit = pField
        pFieldEdit.Name_2 = sFidName
        pFieldEdit.Type_2 = esriFieldType.esriFieldTypeInteger
        pFieldEdit.Length_2 = 8
        pFieldsEdit.AddField(pField)

        '''''Flow_To Field
        pField = New Field
        pFieldEdit = pField
        pFieldEdit.Name_2 = sTidName
        pFieldEdit.Type_2 = esriFieldType.esriFieldTypeInteger
        pFieldEdit.Length_2 = 8
        pFieldsEdit.AddField(pField)


        '''''Net_ID Field
        pField = New Field
        pFieldEdit = pField
        pFieldEdit.Name_2 = sNetIDName
        pFieldEdit.Type_2 = esriFieldType.esriFieldTypeInteger
        ' NetID is given a longer width than the from and to fields because it holds two IDs
        ' packed together.
        pFieldEdit.Length_2 = 16
        pFieldsEdit.AddField(pField)

        '''''create feature class


        CreateShapeFile = pFeatureWorkspace.CreateFeatureClass(sFilename, pFields, Nothing, Nothing, esriFeatureType.esriFTSimple, "shape", "")

    End Function
    ''' <summary>
    ''' Writes one polyline for every ordered pair of polygons in pPointFeatClass into
    ''' pFlowFeatClass, tagging each line with both IDs and their packed NetID.
    ''' </summary>
    Sub CreateLine(ByRef pFlowFeatClass As IFeatureClass, ByRef pPointFeatClass As IFeatureClass, ByVal dFpointZ As Double)
        Dim sFidIndex As Integer
        Dim sTidIndex As Integer
        Dim pPntIDIndex As Integer
        Dim sNetIDIndex As Long
        Dim i As Integer, j As Integer
        Dim pFeature As IFeature
        Dim pPntFeature As IFeature
        Dim pNewFeature As IFeature
        Dim pArea As IArea
        Dim pPoint As IPoint
        Dim newPoint As IPoint
        Dim pPolyline As IGeometryCollection
        Dim pSeg As ILine
        Dim pSegColl As ISegmentCollection
        Dim lPntFeatCount As Long
        Dim pDataset As IDataset
        Dim pWorkspaceEdit As IWorkspaceEdit
        Dim pFeatureCursor As IFeatureCursor
        Dim pFeatures As New List(Of IFeature)
        ' This count bounds both loops below, which index into the list built from the cursor.
        lPntFeatCount = pPointFeatClass.FeatureCount(Nothing)

        pDataset = pFlowFeatClass
        pWorkspaceEdit = pDataset.Workspace
        ' All inserts happen inside one edit session and operation, and StopEditing(True) saves
        ' them. An error aborts them and stops the session unsaved before it goes on.
        pWorkspaceEdit.StartEditing(False)
        pWorkspaceEdit.StartEditOperation()
        Try
            pSeg = New Line
            sFidIndex = pFlowFeatClass.FindField(sFidName)
            sTidIndex = pFlowFeatClass.FindField(sTidName)
            pPntIDIndex = pPointFeatClass.FindField(sPntIDName)
            sNetIDIndex = pFlowFeatClass.FindField(sNetIDName)
            ' The features are read through a cursor, as object IDs may start at 1 or have gaps.
            pFeatureCursor = pPointFeatClass.Search(Nothing, False)
            ' All features are held in a list so that both nested loops can reach any polygon by
            ' position.
            pFeature = pFeatureCursor.NextFeature
            Do Until pFeature Is Nothing
                pFeatures.Add(pFeature)
                pFeature = pFeatureCursor.NextFeature
            Loop

            ' For n polygons this makes n × n lines; the pair with i = j gives a vertical line
            ' from the raised centroid down to the same spot at zero.
            For i = 0 To lPntFeatCount - 1 'CF start from ZERO

                pPntFeature = pFeatures(i)
                ' The polygon shape is read through IArea to get its centroid.
                pArea = pPntFeature.Shape
                pPoint = pArea.Centroid
                Dim newZA As IZAware
                newZA = pPoint
                newZA.ZAware = True
                ' The start point takes the user's height, so every line falls from dFpointZ to 0.
                pPoint.Z = dFpointZ

                For j = 0 To lPntFeatCount - 1
                    pFeature = pFeatures(j)
                    pSeg = New Line
                    pSeg.FromPoint = pPoint
                    Dim pArea1 As IArea
                    ' Z is set on this centroid next, so it is taken from a copy of the shape.
                    pArea1 = pFeature.ShapeCopy
                    newPoint = pArea1.Centroid
                    newZA = newPoint
                    newZA.ZAware = True
                    newPoint.Z = 0
                    pSeg.ToPoint = newPoint
                    ' The polyline is made Z-aware before the path is added, so the Z values of
                    ' both ends are kept when it is stored.
                    pPolyline = New Polyline
                    newZA = pPolyline
                    newZA.ZAware = True
                    pSegColl = New Path
                    pSegColl.AddSegment(pSeg)
                    pPolyline.AddGeometry(pSegColl)
                    pNewFeature = pFlowFeatClass.CreateFeature
                    pNewFeature.Shape() = pPolyline
                    pNewFeature.Value(sFidIndex) = pPntFeature.Value(pPntIDIndex)
                    pNewFeature.Value(sTidIndex) = pFeature.Value(pPntIDIndex)
                    ' The from ID is shifted left by intDigits decimal places and the to ID is
                    ' added; with 3 digits, from 12 to 7 gives 12 × 1000 + 7 = 12007.
                    pNewFeature.Value(sNetIDIndex) = pPntFeature.Value(pPntIDIndex) * 10 ^ (intDigits) + pFeature.Value(pPntIDIndex)
                    pNewFeature.Store()
                Next j

            Next i
        Catch
            pWorkspaceEdit.AbortEditOperation()
            pWorkspaceEdit.StopEditing(False)
            Throw
        End Try
        pWorkspaceEdit.StopEditOperation()
        pWorkspaceEdit.StopEditing(True)
    End Sub
#End Region

End Class
