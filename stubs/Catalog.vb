' Stand-in for the host's catalog and its dialogs (ESRI.ArcGIS.Catalog, ESRI.ArcGIS.CatalogUI): the
' save dialog is a WinForms SaveFileDialog for shapefiles.
Imports ESRI.ArcGIS.Catalog

Namespace ESRI.ArcGIS.Catalog
    Public Interface IGxObjectFilter
    End Interface

    Public Class GxFilterShapefiles
        Implements IGxObjectFilter
    End Class

    Public Interface IGxFile
        ReadOnly Property Path As String
    End Interface
End Namespace

Namespace ESRI.ArcGIS.CatalogUI
    Public Interface IGxDialog
        Property ObjectFilter As IGxObjectFilter
        Property Title As String
        Function DoModalSave(ByVal hParent As Integer) As Boolean
        ReadOnly Property FinalLocation As IGxFile
        Property Name As String
    End Interface

    ''' <summary>The final location is the chosen folder, and Name the shapefile's name without ".shp".</summary>
    Public Class GxDialog
        Implements IGxDialog, IGxFile
        Public Property ObjectFilter As IGxObjectFilter Implements IGxDialog.ObjectFilter
        Public Property Title As String Implements IGxDialog.Title
        Public Property Name As String Implements IGxDialog.Name
        Public Property Path As String Implements IGxFile.Path

        Public ReadOnly Property FinalLocation As IGxFile Implements IGxDialog.FinalLocation
            Get
                Return Me
            End Get
        End Property

        Public Function DoModalSave(ByVal hParent As Integer) As Boolean Implements IGxDialog.DoModalSave
            ' ObjectFilter and hParent are ignored and the filter is always .shp files; ArcObjects
            ' filters by ObjectFilter and owns the dialog by hParent.
            Using pDialog As New SaveFileDialog With {.Title = Title, .Filter = "Shapefile (*.shp)|*.shp"}
                If pDialog.ShowDialog() <> DialogResult.OK Then Return False
                Path = IO.Path.GetDirectoryName(pDialog.FileName)
                Name = IO.Path.GetFileNameWithoutExtension(pDialog.FileName)
            End Using
            Return True
        End Function
    End Class
End Namespace
