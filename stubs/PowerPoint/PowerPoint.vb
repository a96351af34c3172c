' A stand-in for PowerPoint, which no machine here has: it keeps the shapes that the program adds
' to a slide, and SaveAs writes them as a plain text listing (the slide size, then one line per
' shape: kind, left, top, width, height, fill colour, line colour, text), not a real .ppt file.
' Only the members that the program calls are here.
Imports System.Collections.Generic
Imports System.IO

Namespace Microsoft.Office.Core
    Public Enum MsoTriState
        msoTrue = -1
        msoFalse = 0
        msoTriStateMixed = -2
    End Enum
    Public Enum MsoOrientation
        msoOrientationHorizontal = 1
        msoOrientationVertical = 2
    End Enum
    Public Enum MsoAutoShapeType
        msoShapeRectangle = 1
        msoShapeOval = 9
    End Enum
    Public Enum MsoTextOrientation
        msoTextOrientationHorizontal = 1
        msoTextOrientationVerticalFarEast = 4
    End Enum
End Namespace

Namespace Microsoft.Office.Interop.PowerPoint
    Public Enum PpSlideLayout
        ppLayoutBlank = 12
    End Enum
    Public Enum PpSaveAsFileType
        ppSaveAsPresentation = 1
    End Enum

    Public Class Application
        Public Visible As Boolean
        Public ReadOnly Presentations As New Presentations()
        ''' <summary>
        ''' Quit does nothing in this stub, whereas PowerPoint's Application.Quit closes PowerPoint.
        ''' </summary>
        Public Sub Quit()
        End Sub
    End Class

    Public Class Presentations
        Public Function Add(Optional ByVal WithWindow As Core.MsoTriState = Core.MsoTriState.msoTrue) As Presentation
            Return New Presentation()
        End Function
    End Class

    Public Class Presentation
        Public ReadOnly Slides As New Slides()
        Public ReadOnly PageSetup As New PageSetup()
        Public Sub SaveAs(ByVal FileName As String, Optional ByVal FileFormat As PpSaveAsFileType = PpSaveAsFileType.ppSaveAsPresentation, Optional ByVal EmbedTrueTypeFonts As Core.MsoTriState = Core.MsoTriState.msoTriStateMixed)
            Using sw As New StreamWriter(FileName)
                sw.WriteLine("slide " & PageSetup.SlideWidth & " x " & PageSetup.SlideHeight)
                For Each sld As Slide In Slides.Items
                    For Each shp As Shape In sld.Shapes.Items
                        sw.WriteLine(String.Join(vbTab, New String() {shp.Kind, shp.Left, shp.Top, shp.Width, shp.Height, shp.Fill.ForeColor.RGB.ToString("X6"), shp.Line.ForeColor.RGB.ToString("X6"), shp.TextFrame.TextRange.Text}))
                    Next
                Next
            End Using
        End Sub
        ''' <summary>
        ''' Close does nothing in this stub, while PowerPoint's Presentation.Close closes the
        ''' presentation.
        ''' </summary>
        Public Sub Close()
        End Sub
    End Class

    Public Class PageSetup
        Public SlideOrientation As Core.MsoOrientation
        Public SlideHeight As Single
        Public SlideWidth As Single
    End Class

    Public Class Slides
        Friend ReadOnly Items As New List(Of Slide)
        ''' <summary>
        ''' Layout is ignored in this stub, whereas PowerPoint lays out the new slide by it.
        ''' </summary>
        Public Function Add(ByVal Index As Integer, ByVal Layout As PpSlideLayout) As Slide
            Dim sld As New Slide()
            Items.Insert(Index - 1, sld)
            Return sld
        End Function
    End Class

    Public Class Slide
        Public ReadOnly Shapes As New Shapes()
    End Class

    Public Class Shapes
        Friend ReadOnly Items As New List(Of Shape)
        Public Function AddShape(ByVal Type As Core.MsoAutoShapeType, ByVal Left As Single, ByVal Top As Single, ByVal Width As Single, ByVal Height As Single) As Shape
            ' Any type other than the oval is recorded as a rectangle in this stub, whereas
            ' PowerPoint draws the AutoShape that Type names.
            Return Add(If(Type = Core.MsoAutoShapeType.msoShapeOval, "oval", "rectangle"), Left, Top, Width, Height)
        End Function
        Public Function AddLine(ByVal BeginX As Single, ByVal BeginY As Single, ByVal EndX As Single, ByVal EndY As Single) As Shape
            Return Add("line", BeginX, BeginY, EndX - BeginX, EndY - BeginY)
        End Function
        Private Function Add(ByVal strKind As String, ByVal Left As Single, ByVal Top As Single, ByVal Width As Single, ByVal Height As Single) As Shape
            Dim shp As New Shape With {.Kind = strKind, .Left = Left, .Top = Top, .Width = Width, .Height = Height}
            Items.Add(shp)
            Return shp
        End Function
    End Class

    Public Class Shape
        Public Kind As String
        Public Left, Top, Width, Height As Single
        Public ReadOnly Fill As New FillFormat()
        Public ReadOnly Line As New LineFormat()
        Public ReadOnly TextFrame As New TextFrame()
    End Class

    Public Class ColorFormat
        Public RGB As Integer
    End Class

    Public Class FillFormat
        Public ReadOnly ForeColor As New ColorFormat()
    End Class

    Public Class LineFormat
        Public ReadOnly ForeColor As New ColorFormat()
        Public Weight As Single = 1
    End Class

    Public Class TextFrame
        Public Orientation As Core.MsoTextOrientation = Core.MsoTextOrientation.msoTextOrientationHorizontal
        Public ReadOnly TextRange As New TextRange()
    End Class

    Public Class TextRange
        Public Text As String = ""
        Public ReadOnly Font As New Font()
    End Class

    Public Class Font
        Public ReadOnly Color As New ColorFormat()
    End Class
End Namespace
