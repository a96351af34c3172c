' Partial Windows Forms window class. The constructor stretches the form over the screen working
' area, splits the height above the scale combo box among three stacked picture boxes, and
' prepares the print-preview and page-setup objects. The many form-level fields hold shared state
' for drawing, counting, printing and menu options. Every method of the class reads and changes
' these same values, so a value one method writes is what the next one sees. The layout code reads
' cboScale.Top, so it must run after InitializeComponent has placed the controls.
Partial Public Class TracePicture
    Inherits System.Windows.Forms.Form

    'Declare variables()
    Dim ImageArray(5, 0) As Integer
    Dim X As Single = 0
    Dim Y As Integer = 20
    Dim b() As Bitmap
    ''' <summary>
    ''' colPBase is created where it is declared. colRef, colProb and Col_CpG are not, so they hold
    ''' Nothing until some method assigns them; using them before that fails.
    ''' </summary>
    Dim colPBase As Collection = New Collection()
    Dim PicImage As Integer
    Dim pd As System.Drawing.Printing.PrintDocument  'PrintDocument object to be used for printing.
    Dim Preview As System.Windows.Forms.PrintPreviewDialog
    Dim psObj As Printing.PageSettings  'PageSettings object to be used for page setup.
    Dim intGap As Integer
    Dim intStep As Integer

    Dim bAutomatic As Boolean

    Dim strARef As String
    Dim strAQuery As String
    Dim colRef As Collection
    Dim bRef As Boolean
    Dim colProb As Collection

    ''' <summary>
    ''' These four groups each have one variable per letter A, C, G and T, typed Long, Integer,
    ''' Single and Long, so arithmetic mixing groups involves implicit numeric conversions.
    ''' </summary>
    Dim lngAveA As Long
    Dim lngAveC As Long
    Dim lngAveG As Long
    Dim lngAveT As Long

    Dim iCountA As Integer
    Dim iCountC As Integer
    Dim iCountG As Integer
    Dim iCountT As Integer

    Dim sA As Single
    Dim sC As Single
    Dim sG As Single
    Dim sT As Single

    Dim lA As Long
    Dim lC As Long
    Dim lG As Long
    Dim lT As Long

    ''' <summary>
    ''' Public events that outside code can subscribe to; the delegate types CpGResultEventHandler
    ''' and CpGNameEventHandler fix the argument lists a handler must accept.
    ''' </summary>
    Public Event CpGResult As CpGResultEventHandler
    Public Event CpGName As CpGNameEventHandler

    'vaviable for clip...
    Dim blnClip As Boolean = True
    Dim igap As Integer = 3
    Dim bDraw_Average As Boolean = False
    Dim bThisway As Boolean = False
    Dim strDataFile As String
    Dim strType As String
    Dim IMinScore As Integer = 20

    ''' <summary>
    ''' Starts as a one-element array holding only index 0; holding more names needs ReDim (with
    ''' Preserve to keep existing entries).
    ''' </summary>
    Dim strFileNames(0) As String
    Dim iWord As Integer = 10
    Dim bRaw As Boolean

    Dim Col_CpG As Collection
    Dim gCount As Integer
    Dim gWithCpG As Boolean = True
    Dim blnClose_Me As Boolean

    ''' <summary>
    ''' Declared WithEvents so Handles clauses in the class can attach to these menu items' Click
    ''' and other events.
    ''' </summary>
    Friend WithEvents miBatchSCF As System.Windows.Forms.MenuItem
    Friend WithEvents miAlignScore As System.Windows.Forms.MenuItem
    Friend WithEvents miBaseCalling As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents miABIRaw As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents miAlignOptions As System.Windows.Forms.MenuItem
    Friend WithEvents miGapPenalty As System.Windows.Forms.MenuItem
    Friend WithEvents miWord As System.Windows.Forms.MenuItem
    Friend WithEvents mihighmethlyation As System.Windows.Forms.MenuItem

    Dim Current_type As Seq_Type

    Private components As System.ComponentModel.IContainer

    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call
        Dim Bounds As Rectangle
        ' Bounds is still an empty default Rectangle here, so the working area comes from the
        ' screen chosen for that empty rectangle at the origin, not from where the form is.
        Bounds = Screen.GetWorkingArea(Bounds)
        'By default we want maximized window for given resolution
        Me.Width = Bounds.Width
        Me.Height = Bounds.Height
        Me.Left = 0
        Me.Top = 0
        Dim iv As Integer
        ' Three panels plus four 8-pixel gaps fill the space above cboScale (8 + iv + 8 + iv + 8 +
        ' iv + 8 = cboScale.Top). For example, with cboScale.Top = 632, iv = 600 / 3 = 200. The
        ' Double result is rounded when stored in the Integer, so 601 / 3 gives 200.
        iv = (cboScale.Top - 32) / 3
        P1.Height = iv
        P1.Top = 8
        P2.Height = iv
        ' Each Top adds one more 8-pixel gap and one more panel height. With iv = 200, the panels
        ' start at 8, 216 and 424 and end at 208, 416 and 624.
        P2.Top = 16 + iv
        P3.Height = iv
        P3.Top = 24 + iv + iv

        ' A separate preview dialog is built here with anti-aliasing on; it is a different object
        ' from the PrintPreviewDialog field.
        Preview = New System.Windows.Forms.PrintPreviewDialog
        Preview.UseAntiAlias = True
        psObj = New Printing.PageSettings()
        ' The page-setup dialog edits psObj itself, so settings chosen there are visible wherever
        ' psObj is used.
        ps.PageSettings = psObj

    End Sub

    ''' <summary>
    ''' Designer dispose pattern: owned components are released only when disposing is True, that
    ''' is, on an explicit Dispose rather than finalization.
    ''' </summary>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        ' The base form is disposed in both cases so its window handle and controls are released.
        MyBase.Dispose(disposing)

    End Sub

    Friend WithEvents P1 As System.Windows.Forms.PictureBox
    Friend WithEvents P2 As System.Windows.Forms.PictureBox
    Friend WithEvents P3 As System.Windows.Forms.PictureBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cboScale As System.Windows.Forms.ComboBox
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents MenuItem7 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem8 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem9 As System.Windows.Forms.MenuItem
    Friend WithEvents miFile As System.Windows.Forms.MenuItem
    Friend WithEvents miOpen As System.Windows.Forms.MenuItem
    Friend WithEvents miSave As System.Windows.Forms.MenuItem
    Friend WithEvents miClose As System.Windows.Forms.MenuItem
    Friend WithEvents miView As System.Windows.Forms.MenuItem
    Friend WithEvents miRedraw As System.Windows.Forms.MenuItem
    Friend WithEvents txtStop As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtStart As System.Windows.Forms.TextBox
    Friend WithEvents miCpGanalysis As System.Windows.Forms.MenuItem
    Friend WithEvents miPrint As System.Windows.Forms.MenuItem
    Friend WithEvents miPrintP As System.Windows.Forms.MenuItem
    Friend WithEvents PrintDialog As System.Windows.Forms.PrintDialog
    Friend WithEvents ps As System.Windows.Forms.PageSetupDialog
    Friend WithEvents PrintPreviewDialog As System.Windows.Forms.PrintPreviewDialog
    Friend WithEvents miMarker As System.Windows.Forms.MenuItem
    Friend WithEvents miNone As System.Windows.Forms.MenuItem
    Friend WithEvents miScan As System.Windows.Forms.MenuItem
    Friend WithEvents miBase As System.Windows.Forms.MenuItem
    Friend WithEvents btnRedraw As System.Windows.Forms.Button
    Friend WithEvents miPageOri As System.Windows.Forms.MenuItem
    Friend WithEvents miLandscape As System.Windows.Forms.MenuItem
    Friend WithEvents miPortrait As System.Windows.Forms.MenuItem
    Friend WithEvents btnReRead As System.Windows.Forms.Button
    Friend WithEvents lblCutOff As System.Windows.Forms.Label
    Friend WithEvents miStats As System.Windows.Forms.MenuItem
    Friend WithEvents mmPeakHeights As System.Windows.Forms.MenuItem
    Friend WithEvents miVisualStats As System.Windows.Forms.MenuItem
    Friend WithEvents miClip As System.Windows.Forms.MenuItem
    Friend WithEvents miBatchSaveseq As System.Windows.Forms.MenuItem
    Friend WithEvents miSaveSCF As System.Windows.Forms.MenuItem
    Friend WithEvents miCG As System.Windows.Forms.MenuItem
    Friend WithEvents miCpGWeb As System.Windows.Forms.MenuItem
    Friend WithEvents miCpGText As System.Windows.Forms.MenuItem
    Friend WithEvents miCpGPrimer As System.Windows.Forms.MenuItem
    Friend WithEvents miC_to_T As System.Windows.Forms.MenuItem
    Friend WithEvents miG_to_A As System.Windows.Forms.MenuItem

    ''' <summary>
    ''' These form-level values keep whatever was last written across calls, so any method relying
    ''' on them must set them first.
    ''' </summary>
    Dim intStartp As Integer
    Dim intEndp As Integer
    Dim intScansPerPanelp As Integer
    Dim intPanelsPerPagep As Integer
    Dim sp As Integer
    Dim bln As Boolean
    Dim bpg As Integer
    Dim intPage As Integer

End Class
