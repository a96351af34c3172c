''' <summary>
''' Opens the main window inside Gui.Run and pumps pending messages, then checks that frmMain is set
''' and that the top menu captions, ampersands removed, come in order.
''' </summary>
Public Class StartTests
    <Fact>
    Public Sub MainWindowOpensWithItsMenus()
        Gui.Run(Sub()
                    Dim frm As Form = Gui.MainWindow()
                    Application.DoEvents()
                    Assert.NotNull(Gui.Member(frm, "frmMain"))
                    Dim strMenus As String = String.Join(",", CType(frm.Menu, MainMenu).MenuItems.Cast(Of MenuItem).Select(Function(mi) mi.Text.Replace("&", "")))
                    Assert.Equal("CpG analysis,Edit,Options,Tasks,Tools,Help", strMenus)
                End Sub)
    End Sub
End Class
