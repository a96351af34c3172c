Imports System.Reflection
Imports System.Threading

''' <summary>
''' Runs test bodies on one UI thread, the way the program runs, and answers the message boxes
''' (and any other modal form a test names) that the program shows on the way.
''' </summary>
Public Module Gui
    Private ReadOnly colWork As New System.Collections.Concurrent.BlockingCollection(Of Action)
    Private thdUI As Thread
    ''' <summary>The text of every message box answered, oldest first.</summary>
    Public ReadOnly Messages As New List(Of String)
    ''' <summary>Answers for the next message boxes; with none left a box gets its first button.</summary>
    Public ReadOnly Replies As New Queue(Of MsgBoxResult)
    ''' <summary>Paths for the next file and folder dialogs; with none left a dialog is cancelled.</summary>
    Public ReadOnly Files As New Queue(Of String)
    ''' <summary>Called with any other modal form; returns True once it has answered it.</summary>
    Public OnDialog As Func(Of Form, Boolean)
    Private ReadOnly colAnswered As New HashSet(Of Form)
    Private exDialog As Exception

    Public Sub Run(ByVal body As Action)
        SyncLock colWork
            If thdUI Is Nothing Then
                thdUI = New Thread(AddressOf Pump)
                thdUI.SetApartmentState(ApartmentState.STA)
                thdUI.IsBackground = True
                thdUI.Start()
            End If
        End SyncLock
        Dim exFault As Exception = Nothing
        Using evDone As New ManualResetEventSlim
            colWork.Add(Sub()
                            Try
                                exDialog = Nothing
                                body()
                                If exDialog IsNot Nothing Then Throw exDialog
                            Catch ex As Exception
                                exFault = ex
                            Finally
                                Messages.Clear()
                                Replies.Clear()
                                Files.Clear()
                                OnDialog = Nothing
                                evDone.Set()
                            End Try
                        End Sub)
            evDone.Wait()
        End Using
        If exFault IsNot Nothing Then Throw New Exception(exFault.Message, exFault)
    End Sub

    Private Sub Pump()
        Dim tmr As New Windows.Forms.Timer With {.Interval = 50}
        AddHandler tmr.Tick, AddressOf Answer
        tmr.Start()
        For Each job As Action In colWork.GetConsumingEnumerable()
            job()
        Next
    End Sub

    Private Sub Answer(ByVal sender As Object, ByVal e As EventArgs)
        ' A form shown again, such as the reused trace viewer, is answered again.
        colAnswered.RemoveWhere(Function(f) Not f.Visible)
        For Each frm As Form In Application.OpenForms.Cast(Of Form).ToList()
            If Not frm.Visible OrElse Not frm.Modal OrElse colAnswered.Contains(frm) Then Continue For
            colAnswered.Add(frm)
            ' Mono shows its common dialogs in a DialogForm that names the dialog as its owner.
            Dim dlg As Object = If(frm.GetType().Name = "DialogForm", Field(frm, "owner"), Nothing)
            If frm.GetType().Name = "MessageBoxForm" Then
                Messages.Add(CStr(Field(frm, "msgbox_text")))
                Dim btns As MessageBoxButtons = Field(frm, "msgbox_buttons")
                Dim reply As MsgBoxResult = If(Replies.Count > 0, Replies.Dequeue(), If(btns = MessageBoxButtons.OK OrElse btns = MessageBoxButtons.OKCancel, MsgBoxResult.Ok, MsgBoxResult.Yes))
                frm.DialogResult = CType(reply, DialogResult)
            ElseIf TypeOf dlg Is FileDialog OrElse TypeOf dlg Is FolderBrowserDialog Then
                Dim strFile As String = If(Files.Count > 0, Files.Dequeue(), Nothing)
                If strFile Is Nothing Then
                    frm.DialogResult = DialogResult.Cancel
                ElseIf TypeOf dlg Is FolderBrowserDialog Then
                    CType(dlg, FolderBrowserDialog).SelectedPath = strFile
                    frm.DialogResult = DialogResult.OK
                Else
                    CType(Field(dlg, "fileNameComboBox"), ComboBox).Text = strFile
                    CType(Field(dlg, "openSaveButton"), Button).PerformClick()
                End If
            ElseIf OnDialog IsNot Nothing Then
                ' Posted, so that the dialogs it opens in turn are answered by later ticks.
                Dim fnDialog As Func(Of Form, Boolean) = OnDialog
                frm.BeginInvoke(New Action(Sub()
                                               Try
                                                   If Not fnDialog(frm) Then colAnswered.Remove(frm)
                                               Catch ex As Exception
                                                   ' A failed answer closes the dialog, so the test ends with the failure.
                                                   exDialog = ex
                                                   frm.Close()
                                               End Try
                                           End Sub))
            Else
                colAnswered.Remove(frm)
            End If
        Next
    End Sub

    Private Function Field(ByVal obj As Object, ByVal strName As String) As Object
        Dim t As Type = obj.GetType()
        While t.GetField(strName, BindingFlags.NonPublic Or BindingFlags.Instance) Is Nothing
            t = t.BaseType
        End While
        Return t.GetField(strName, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(obj)
    End Function

    ''' <summary>The program's main window, its default instance My.Forms.CpG, shown as at start.</summary>
    Public Function MainWindow() As Form
        Dim asm As Assembly = GetType(Global.CpG.CpG).Assembly
        Dim objForms As Object = asm.GetType("CpG.My.MyProject").GetProperty("Forms", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
        Dim frm As Form = objForms.GetType().GetProperty("CpG").GetValue(objForms)
        If Not frm.Visible Then frm.Show()
        Return frm
    End Function

    ''' <summary>Lets the answering timer tick, so that a dialog shown again straight after is answered again.</summary>
    Public Sub Tick()
        Dim dtEnd As Date = Now.AddMilliseconds(200)
        While Now < dtEnd
            Application.DoEvents()
        End While
    End Sub

    ''' <summary>Clicks a named menu item or button of a form, as the user would.</summary>
    Public Sub Click(ByVal frm As Form, ByVal strItem As String)
        Dim item As Object = Member(frm, strItem)
        item.PerformClick()
    End Sub

    ''' <summary>A private member of the program's own code: a field's value, or a method's result.</summary>
    Public Function Member(ByVal obj As Object, ByVal strName As String, ParamArray args() As Object) As Object
        Dim flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.Static
        Dim t As Type = If(TypeOf obj Is Type, obj, obj.GetType())
        Dim target As Object = If(TypeOf obj Is Type, Nothing, obj)
        Dim fld As FieldInfo = t.GetField(strName, flags)
        If fld IsNot Nothing AndAlso args.Length = 0 Then Return fld.GetValue(target)
        Dim prop As PropertyInfo = t.GetProperty(strName, flags)
        If prop IsNot Nothing AndAlso args.Length = 0 Then Return prop.GetValue(target)
        Dim mi As MethodInfo = t.GetMethods(flags).First(Function(m) m.Name = strName AndAlso m.GetParameters().Length = args.Length)
        Try
            Return mi.Invoke(target, args)
        Catch ex As TargetInvocationException
            Throw ex.InnerException
        End Try
    End Function
End Module
