Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.SystemUI

Public Module modGlobals
    ' The host's document, kept by the command when the host creates it.
    Public gMxDoc As IMxDocument
End Module

''' <summary>
''' The command that the host creates and calls: OnCreate keeps the host's document, OnClick shows
''' the dialog.
''' </summary>
Public Class cmdGen3Dflows
    Implements ICommand

    Public Sub OnCreate(ByVal hook As Object) Implements ICommand.OnCreate
        Dim pApp As IApplication
        pApp = hook
        gMxDoc = pApp.Document
    End Sub

    Public Sub OnClick() Implements ICommand.OnClick
        Dim pForm As New frmParam
        pForm.Show()
    End Sub
End Class
