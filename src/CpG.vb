' Declares part of a Windows Forms form. The constructor builds the designer controls, and Dispose
' releases the designer's component container. WithEvents fields expose a picture box, a label, a
' progress bar, a quit button, a classic main menu and a context menu strip to event handlers.
' Class-level fields then hold runtime drawing state shared by the rest of the class: a bitmap
' with its width and height, default cell sizes of 10, collections, a two-dimensional string
' array, counters and several Boolean flags.
#Region "Options"

Option Explicit On 

Imports Microsoft.Office.Interop
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Reflection

#End Region

#Region "Start up Form"

Partial Public Class CpG
    Inherits System.Windows.Forms.Form

#Region "Windows Form Designer "

    ''' <summary>
    ''' The base form must be constructed before InitializeComponent creates the controls and adds
    ''' them to it.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Managed components are released only when this is called through Dispose rather than from
    ''' the finalizer. The base call runs last, so the form itself is torn down after its
    ''' components.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' Stays Nothing unless the designer adds non-control components, which is why Dispose checks
    ''' it before use.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    Friend WithEvents pCpG As System.Windows.Forms.PictureBox
    Friend WithEvents lblInfo As System.Windows.Forms.Label
    ''' <summary>
    ''' The older MainMenu model uses MenuItem objects. WithEvents lets methods bind to their Click
    ''' events with Handles clauses.
    ''' </summary>
    Friend WithEvents mmStrips As System.Windows.Forms.MainMenu
    Friend WithEvents miTask As System.Windows.Forms.MenuItem
    Friend WithEvents miImageparent As System.Windows.Forms.MenuItem
    Friend WithEvents miText As System.Windows.Forms.MenuItem
    Friend WithEvents miData As System.Windows.Forms.MenuItem
    Friend WithEvents miCon As System.Windows.Forms.MenuItem
    Friend WithEvents miSaveCon As System.Windows.Forms.MenuItem
    Friend WithEvents miTextVTrace As System.Windows.Forms.MenuItem
    Friend WithEvents miCpGAnalysis As System.Windows.Forms.MenuItem
    Friend WithEvents miCpG As System.Windows.Forms.MenuItem
    Friend WithEvents miCpGWeb As System.Windows.Forms.MenuItem
    Friend WithEvents miMinAlign As System.Windows.Forms.MenuItem
    Friend WithEvents miABI_Raw As System.Windows.Forms.MenuItem
    Friend WithEvents miCpGPrimer As System.Windows.Forms.MenuItem
    Friend WithEvents miOptionsAlign As System.Windows.Forms.MenuItem
    Friend WithEvents miTwoColours As System.Windows.Forms.MenuItem
    Friend WithEvents miTrace As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents miImage As System.Windows.Forms.MenuItem
    Friend WithEvents miImageLolli As System.Windows.Forms.MenuItem
    Friend WithEvents miImageScale As System.Windows.Forms.MenuItem
    Friend WithEvents progFiles As System.Windows.Forms.ProgressBar
    Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents btnQuit As System.Windows.Forms.Button
    Friend WithEvents miConvert As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem4 As System.Windows.Forms.MenuItem
    Friend WithEvents miEdit As System.Windows.Forms.MenuItem
    Friend WithEvents miEditClear As System.Windows.Forms.MenuItem
    Friend WithEvents miEditSave As System.Windows.Forms.MenuItem
    Friend WithEvents miImageEdits As System.Windows.Forms.MenuItem
    ''' <summary>
    ''' A separate ToolStrip-based menu, so its items are ToolStripMenuItem rather than MenuItem and
    ''' cannot be mixed with the main menu's items.
    ''' </summary>
    Friend WithEvents cmiEdit As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents cmiCpG As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmiTpG As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmiCpA As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmiOther As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmiOriginal As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmiNotAligned As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmiCancel As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miOpenedits As System.Windows.Forms.MenuItem
    Friend WithEvents miCutOff As System.Windows.Forms.MenuItem
    Friend WithEvents miWord As System.Windows.Forms.MenuItem
    Friend WithEvents miLabels As System.Windows.Forms.MenuItem
    Friend WithEvents mihighmethlyation As System.Windows.Forms.MenuItem
    Friend WithEvents miOptions As System.Windows.Forms.MenuItem
#End Region

#Region "Class and Module Variables"
    Private blnTwoColours As Boolean
    Private strRef As String
    ''' <summary>
    ''' Visual Basic Collection objects use 1-based indexes, unlike arrays.
    ''' </summary>
    Private colCpG As Collection
    Private colAlign As Collection
    ' Bitmap for drawing at runtime.
    Private btm As Bitmap
    'Initial width of the CpGs that runs North-South on the
    ' diagram when seen in the default orientation.
    Private intWidth As Integer = 10
    ' Height of the CpGs that runs East-West on the
    ' diagram when seen in the default orientation.
    Private intHeight As Integer = 10
    ' Height of the bitmap.
    Private btmHeight As Integer
    ' Width of the bitmap.
    Private btmWidth As Integer
    ''' <summary>
    ''' Declared without bounds, so it is Nothing until a ReDim gives it both dimensions.
    ''' </summary>
    Private strConCpGArray(,) As String
    Private bText As Boolean
    ''' <summary>
    ''' An upper bound of 4 gives five elements, indexes 0 through 4.
    ''' </summary>
    Private iCount(4) As Integer
    Private sCount As String
    Private bStop As Boolean
    Private bEdit As Boolean
    ''' <summary>
    ''' Starts at 1 rather than the Integer default of 0.
    ''' </summary>
    Private iEdit As Integer = 1
    Private bMask As Boolean
    ''' <summary>
    ''' Point is a structure, so this starts as (0, 0) rather than Nothing.
    ''' </summary>
    Private pCell As Point
    Private sRef_File As String

#End Region

End Class
#End Region
