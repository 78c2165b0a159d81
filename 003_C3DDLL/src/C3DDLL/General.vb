Imports System
Imports System.IO
Imports System.Drawing.Color

Imports Microsoft.Office
Imports Microsoft.Office.Core

''-- GetPath
Imports System.Drawing.Text
Imports System.IO.IsolatedStorage
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.Marshal


''  Civil3D Object Enablers Interop
Imports Autodesk.AECC.Interop.UiLand
Imports Autodesk.AECC.Interop.Land
Imports Autodesk.AECC.Interop.UiRoadway


Namespace C3DDLL
Public Module General

	Public Const MODVER = "13.2"

    ' AutoCAD Constants

    'HTML help editor 
    Public Const HH_HELP_CONTEXT = &HF
    ''' <summary>
    ''' VB.NET Long is 64-bit, the same type the Declare signatures below use for handles.
    ''' </summary>
    Public ReportsHH_hWnd As Long


    ''Reports Constants
    Public Const IDH_AECC_REPORTS_CREATE_PI_STATION_REPORT = 5789
    Public Const IDH_AECC_REPORTS_CREATE_INCREMENTAL_STATIONING_REPORT_ALIGNMENTS = 5790
    Public Const IDH_AECC_REPORTS_CREATE_STAKEOUT_ALIGNMENT_REPORT = 5791
    Public Const IDH_AECC_REPORTS_CREATE_PVI_STATION_AND_CURVE_REPORT = 5792
    Public Const IDH_AECC_REPORTS_CREATE_INCREMENTAL_STATIONING_REPORT_PROFILES = 5793
    Public Const IDH_AECC_REPORTS_CREATE_VERTICAL_CURVE_REPORT = 5794
    Public Const IDH_AECC_REPORTS_CREATE_SLOPE_GRADE_REPORT = 5795
    Public Const IDH_AECC_REPORTS_CREATE_SECTION_DESIGN_REPORT = 5796
    Public Const IDH_AECC_REPORTS_CREATE_PARCEL_VOLUMES_REPORT = 5797
    Public Const IDH_AECC_REPORTS_CREATE_PARCEL_MAPCHECK_REPORT = 5798
    Public Const IDH_AECC_REPORTS_CREATE_STATION_OFFSET_TO_POINTS_REPORT = 5799
    Public Const IDH_AECC_REPORTS_CREATE_HEC_RAS_REPORT = 5800

    Private Declare Function ShellExecute Lib "shell32.dll" _
        Alias "ShellExecuteA" _
        (ByVal hwnd As Long, _
        ByVal lpOperation As String, _
        ByVal lpFile As String, _
        ByVal lpParameters As String, _
        ByVal lpDirectory As String, _
        ByVal nShowCmd As Long) As Long

        Public Declare Function ReportsHtmlHelp Lib "hhctrl.ocx" Alias "HtmlHelpA" (ByVal hwndCaller As Long, _
                                                                                        ByVal pszFile As String, _
                                                                                        ByVal uCommand As Long, _
                                                                                        ByVal dwData As Long) As Long

  ''' <summary>
  ''' Unlike g_oAeccDb, this is fetched fresh on each call, so it does not depend on InitCivil3D
  ''' having run.
  ''' </summary>
  Public Function getAeccDb() As AeccDatabase

		Dim m_oCivilApp As AeccApplication

		m_oCivilApp = CType(Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication, Autodesk.AutoCAD.Interop.IAcadApplication).GetInterfaceObject("AeccXUiLand.AeccApplication.13.2")
		getAeccDb = m_oCivilApp.ActiveDocument.Application.ActiveDocument.Database

	End Function

	''-- Função para abrir o manual
	Public Function getReportsHelpFile() As String

		' Opens the help file with its default handler as a side effect and returns the path.
		' Process.Start throws if the file is missing.
		Dim acadApp As Autodesk.AutoCAD.Interop.AcadApplication
		Dim helpFile As String

		acadApp = Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication
		helpFile = acadApp.Path & "\Help\Civil3D2020.chm"
		System.Diagnostics.Process.Start(helpFile)

		getReportsHelpFile = helpFile

	End Function

	''-- Get the Raw station from a string expressed in Equation format
	''-------------------------------------------------------------
	Public Function GetRawStation(equaStation As String) As Double
		' Only the first "+" is removed, and Val always reads "." as the decimal mark and stops at
		' the first invalid character. For example, "12+345.67" gives 12345.67, and non-numeric
		' text gives 0.
		GetRawStation = Val(Replace(equaStation, "+", "", 1, 1))
	End Function

	''-- Get a descriptive unit
	''-- This code is extremely basic and mainly used to port older VBA code.
	''-- So far only the Holes unit is returning a different unit and Geographic unit has not been tested.

	Public Function GetUnitStr() As String

		' g_oAeccDb must already be set by InitCivil3D, or this throws NullReferenceException.
		Select Case (DLLC3DDLLCommands.g_oAeccDb.Settings.DrawingSettings.AmbientSettings.DistanceSettings.Unit.Value)
			Case AeccCoordinateUnitType.aeccCoordinateUnitFoot
				GetUnitStr = "Feet"
			Case AeccCoordinateUnitType.aeccCoordinateUnitMeter
				GetUnitStr = "Meters"
			Case Else
				GetUnitStr = ""
		End Select

	End Function

	''' <summary>
	''' Sorts in place with late-bound &lt; and &gt;, so elements must be mutually comparable. The
	''' default -2 means the whole array, so -2 cannot be passed as a real bound.
	''' </summary>
	Public Sub QuickSort(ByVal varArray As Object, _
									   Optional ByVal iLeft As Integer = -2, _
									   Optional ByVal iRight As Integer = -2)

		Dim i As Integer
		Dim j As Integer
		Dim varTest As Object
		Dim iMid As Integer
		' Set the default start / end points
		' for the section of the array to be
		' sorted, if none have been supplied
		If iLeft = -2 Then iLeft = LBound(varArray)
		If iRight = -2 Then iRight = UBound(varArray)
		' No point sorting one (or zero) elements...
		If iLeft >= iRight Then Exit Sub

		' The comparison value
		iMid = (iLeft + iRight) \ 2
		varTest = varArray(iMid)
		i = iLeft
		j = iRight

		Do

			' Search the array for out of sequence items
			' and then swap them around
			Do While varArray(i) < varTest : i = i + 1 : Loop
			Do While varArray(j) > varTest : j = j - 1 : Loop

			' Have the two searches passed each other?
			If i <= j Then

				' No they haven't, so swap the items over...
				SwapElements(varArray, i, j)
				i = i + 1
				j = j - 1

			End If

		Loop Until i > j

		' Have the searches reached the end of the array?
		' If not, then use recursion to sort what's left.
		' Search for the set with the fewest elements
		' first, so as to minimise the recursion stack
		If j <= iMid Then

			QuickSort(varArray, iLeft, j)
			QuickSort(varArray, i, iRight)

		Else

			QuickSort(varArray, i, iRight)
			QuickSort(varArray, iLeft, j)

		End If

	End Sub


	''' <summary>
	''' The array is a reference type, so writes through varItems change the caller's array even
	''' though it is passed ByVal.
	''' </summary>
	Public Sub SwapElements(ByVal varItems As Object, _
		ByVal iItem1 As Integer, _
		ByVal iItem2 As Integer)

		Dim varTemp As Object

		' Temporary storage
		varTemp = varItems(iItem2)

		' Copy item 1 over item 2
		varItems(iItem2) = varItems(iItem1)

		' Copy temporary value to item 1
		varItems(iItem1) = varTemp

	End Sub

	''' <summary>
	''' This opens the file in a new visible Excel instance, not a browser, and leaves Excel running
	''' afterwards.
	''' </summary>
	Public Sub OpenFileByDefaultBrowser(ByVal fileName As String)
		Dim oXLApp As New Microsoft.Office.Interop.Excel.Application

		oXLApp.Visible = True
		oXLApp.Workbooks.Open(fileName)
	End Sub

End Module
End Namespace
