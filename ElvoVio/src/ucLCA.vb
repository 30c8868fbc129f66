' A Windows Forms user control that declares its child controls and Win32 interop for a Revit
' plugin panel. The fields hold a toolstrip, a chart, a combo box, list boxes, a timer and a
' background worker. Constants identify the originating system and the plugin. The constructor
' lays out the controls through InitializeComponent, and Dispose releases the component container
' before the base control.
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Mechanical
Imports System.Runtime.InteropServices
Imports NPOI.OpenXmlFormats.Dml
Imports System.ComponentModel
Imports System.Windows.Media.TextFormatting
Imports Syncfusion.WinForms.ListView.Enums
Imports Syncfusion.WinForms.ListView
Imports Syncfusion.WinForms.DataGrid
Imports Syncfusion.WinForms.DataGrid.Events
Imports Autodesk

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class ucLCA
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Finally makes the base control dispose even if releasing the components throws. When
        ' disposing is False, as on a finalizer call, the managed component list is left alone.
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents tsbUpdateBenchmarks2 As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbRefresh As System.Windows.Forms.ToolStripButton
    Friend WithEvents cbAssembly As System.Windows.Forms.CheckBox
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents tslhandle As System.Windows.Forms.ToolStripLabel
    Friend WithEvents Graphics As Syncfusion.Windows.Forms.Chart.ChartControl
    Friend WithEvents cbVoid As Syncfusion.WinForms.ListView.SfComboBox
    Friend WithEvents tsbDatabase As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents BackgroundWorker1 As System.ComponentModel.BackgroundWorker
    Friend WithEvents tsbLCAProfileResults As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator14 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lbRevit2 As System.Windows.Forms.ListBox
    Friend WithEvents lbAdditional2 As System.Windows.Forms.ListBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel

    ''' <summary>
    ''' These are the standard Win32 tree-view values. TVIS_STATEIMAGEMASK (0xF000) covers bits 12
    ''' to 15, where a tree item's state image index is stored.
    ''' </summary>
    Private Const TVIF_STATE As Integer = 8
    Private Const TVIS_STATEIMAGEMASK As Integer = 61440
    Private Const TV_FIRST As Integer = 4352
    ''' <summary>
    ''' TVM_SETITEM is TV_FIRST plus 63 (4352 + 63 = 4415).
    ''' </summary>
    Private Const TVM_SETITEM As Integer = 4415

    Private Const securityToken As String = "YOUR_SECURITY_TOKEN"

    Private Const OriginatingSystem As String = "Revit"
    Private Const revitVersion As String = "2021"
    Private Const pluginVersion As String = "v3.0.0"
    Private thicknessunits As Seltator.UnitTypes
    Private retResources As Integer

    Private Declare Function GetActiveWindow Lib "user32" () As Long

    ''' <summary>
    ''' The TVITEM is passed ByRef so Windows receives a pointer to the structure that TVM_SETITEM
    ''' needs.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="SendMessage", CharSet:=CharSet.Auto)>
    Private Shared Function SendMessage(ByVal hWnd As IntPtr, ByVal Msg As Integer, ByVal wParam As IntPtr, ByRef lParam As TVITEM) As IntPtr
    End Function

    Private Declare Function GetForegroundWindow Lib "user32.dll" () As Integer

    ''' <summary>
    ''' The GetWindowTextA alias copies ANSI text into lpString. The caller must pass a string
    ''' already cch characters long, and the return value is the number of characters copied.
    ''' </summary>
    Private Declare Function GetWindowText Lib "user32.dll" Alias "GetWindowTextA" (ByVal hwnd As Integer, ByVal lpString As String, ByVal cch As Integer) As Integer

    Public Sub New()
        InitializeComponent()
    End Sub
End Class
