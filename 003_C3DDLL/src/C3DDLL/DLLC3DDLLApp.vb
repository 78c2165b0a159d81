' Acts as the AutoCAD extension entry point: when the assembly loads, AutoCAD calls Initialize,
' which creates the land and roadway COM application objects and binds each one to the running
' AutoCAD instance through Init. Terminate does nothing.
Imports Autodesk.AECC.Interop.UiLand
Imports Autodesk.AECC.Interop.UiRoadway

Namespace C3DDLL


Public Class DLLC3DDLLApp
    Implements Autodesk.AutoCAD.Runtime.IExtensionApplication

    Private Shared _aeccXApplication As AeccApplication
    Private Shared _aeccXRoadwayApplication As AeccRoadwayApplication

    Public Sub Initialize() Implements Autodesk.AutoCAD.Runtime.IExtensionApplication.Initialize

        ' Initialize AeccApplication

        Dim acadApp As Autodesk.AutoCAD.Interop.IAcadApplication
        acadApp = Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication

        ' Init must run right after construction; until then the object is not tied to the AutoCAD
        ' session.
        _aeccXApplication = New AeccApplicationClass
        _aeccXApplication.Init(acadApp)

        '' Initialize AeccRoadwayApplication

        _aeccXRoadwayApplication = New AeccRoadwayApplicationClass
        _aeccXRoadwayApplication.Init(acadApp)

    End Sub

    Public Sub Terminate() Implements Autodesk.AutoCAD.Runtime.IExtensionApplication.Terminate

    End Sub

End Class

End Namespace
